' Carries a snapshot of bulk-monitoring progress to the UI: total and completed counts, the most
' recently finished site name and URL, an overall status message, an optional latest result, and
' completion and cancellation flags. The constructor sets the three strings to empty, so readers
' get an empty string rather than Nothing.
Namespace Models
''' <summary>
''' 一括監視時のUI受渡し用進捗情報
''' </summary>
Public Class MonitorProgressInfo
    Public Sub New()
        CurrentSiteName = String.Empty
        CurrentUrl = String.Empty
        StatusMessage = String.Empty
    End Sub

    ''' <summary>監視対象件数の合計</summary>
    Public Property TotalCount As Integer
    ''' <summary>完了済み件数</summary>
    Public Property CompletedCount As Integer
    ''' <summary>直近に完了したサイト名</summary>
    Public Property CurrentSiteName As String
    ''' <summary>直近に完了したURL</summary>
    Public Property CurrentUrl As String
    ''' <summary>全体ステータスメッセージ</summary>
    Public Property StatusMessage As String
    ''' <summary>直近の結果（１件更新時のみ設定）</summary>
    Public Property LatestResult As SiteCheckResult
    ''' <summary>全件完了したか</summary>
    Public Property IsCompleted As Boolean
    ''' <summary>キャンセルされたか</summary>
    Public Property IsCancelled As Boolean

    ''' <summary>
    ''' 進捗パーセント（0-100）
    ''' </summary>
    Public ReadOnly Property ProgressPercent As Integer
        Get
            If TotalCount <= 0 Then Return 0
            ' The division is floating point, and CInt then rounds half to even. For example, 1 of
            ' 3 gives 33.33, which becomes 33, and 1 of 8 gives 12.5, which becomes 12. A total of
            ' zero or less returns 0 earlier, which avoids dividing by zero. The clamps below
            ' cover counts that fall outside the total.
            Dim percent As Integer = CInt(CompletedCount / TotalCount * 100)
            If percent < 0 Then Return 0
            If percent > 100 Then Return 100
            Return percent
        End Get
    End Property
End Class
End Namespace
