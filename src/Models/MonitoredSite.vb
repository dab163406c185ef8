' Holds one monitored site's editable settings, its approved baseline and the outcome of its
' latest check, and raises PropertyChanged so bound views refresh. A check result arrives through
' ApplyCheckResult, which copies its fields and may adopt its snapshot as the baseline.
' ApproveCurrentAsBaseline and ResetBaseline later move the baseline and the tamper result by
' hand. The JsonIgnore properties are display strings derived on every read, so only the raw
' fields persist, and each public mutator ends with NotifyAllChanged.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Newtonsoft.Json

Namespace Models
    ''' <summary>
    ''' 監視対象サイトの定義情報。
    ''' 管理画面で編集する項目と、ベースライン承認状態、最終チェック結果を保持する。
    ''' </summary>
    Public Class MonitoredSite
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Only the settings setters raise this directly; the baseline and result auto-properties
        ''' raise nothing, so code that sets them must call NotifyAllChanged afterward.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "ベースライン (改ざん検知のリファレンス)"

        ''' <summary>
        ''' HasBaseline is True only while all three baseline hashes are non-empty; ResetBaseline
        ''' blanks them together.
        ''' </summary>
        Public Property BaselineHeadHash As String = String.Empty
        Public Property BaselineBodyHash As String = String.Empty
        Public Property BaselineExternalScriptsHash As String = String.Empty
        Public Property BaselineExternalScripts As New List(Of String)
        Public Property BaselineHeadPreview As String = String.Empty
        Public Property BaselineBodyPreview As String = String.Empty
        ''' <summary>
        ''' Set to the check time on auto-initialization, to Date.Now on manual approval, and to
        ''' Nothing by ResetBaseline.
        ''' </summary>
        Public Property BaselineApprovedAt As Date?

#End Region

#Region "最終チェック結果"

        Public Property OverallStatus As OverallHealthStatus = OverallHealthStatus.Unchecked
        Public Property LastCheckedAt As Date?
        Public Property LastFinalUrl As String = String.Empty
        Public Property LastHttpStatusCode As Integer
        Public Property LastHttpCategory As HttpStatusCategory = HttpStatusCategory.NotChecked
        Public Property LastHttpStatusText As String = String.Empty
        Public Property LastResponseTimeMs As Integer
        Public Property LastHttpErrorMessage As String = String.Empty
        ''' <summary>
        ''' ApplyCheckResult swaps Nothing for a default instance, yet the display getters still
        ''' guard against Nothing because these setters accept it.
        ''' </summary>
        Public Property LastSslResult As SslInspectionResult = New SslInspectionResult()
        Public Property LastTamperResult As TamperCheckResult = New TamperCheckResult()
        Public Property LastSummaryMessage As String = String.Empty

#End Region

#Region "設定プロパティ"

        ''' <summary>
        ''' A new site gets a 32-hex-digit GUID (format N, no hyphens) before any setter runs.
        ''' </summary>
        Private _id As String = Guid.NewGuid().ToString("N")
        Public Property Id As String
            Get
                Return _id
            End Get
            Set(value As String)
                ' Blank input generates a fresh GUID instead of storing empty, so Id is never
                ' empty; other values are trimmed, e.g. " abc " becomes "abc".
                If String.IsNullOrWhiteSpace(value) Then
                    _id = Guid.NewGuid().ToString("N")
                Else
                    _id = value.Trim()
                End If

                OnPropertyChanged(NameOf(Id))
            End Set
        End Property

        Private _siteName As String = String.Empty
        Public Property SiteName As String
            Get
                Return _siteName
            End Get
            Set(value As String)
                ' Nothing becomes empty and surrounding whitespace is dropped; Url,
                ' CustomExcludeRegex and Memo normalize the same way, so their getters never
                ' return Nothing.
                _siteName = If(value, String.Empty).Trim()
                OnPropertyChanged(NameOf(SiteName))
            End Set
        End Property

        Private _url As String = String.Empty
        Public Property Url As String
            Get
                Return _url
            End Get
            Set(value As String)
                _url = If(value, String.Empty).Trim()
                OnPropertyChanged(NameOf(Url))
            End Set
        End Property

        Private _isEnabled As Boolean = True
        Public Property IsEnabled As Boolean
            Get
                Return _isEnabled
            End Get
            Set(value As Boolean)
                ' Unlike the other setters this one notifies only on a real change, and it also
                ' notifies OverallStatusLabel because that label depends on IsEnabled.
                If _isEnabled <> value Then
                    _isEnabled = value
                    OnPropertyChanged(NameOf(IsEnabled))
                    OnPropertyChanged(NameOf(OverallStatusLabel))
                End If
            End Set
        End Property

        Private _customExcludeRegex As String = String.Empty
        Public Property CustomExcludeRegex As String
            Get
                Return _customExcludeRegex
            End Get
            Set(value As String)
                _customExcludeRegex = If(value, String.Empty).Trim()
                OnPropertyChanged(NameOf(CustomExcludeRegex))
            End Set
        End Property

        Private _memo As String = String.Empty
        Public Property Memo As String
            Get
                Return _memo
            End Get
            Set(value As String)
                _memo = If(value, String.Empty).Trim()
                OnPropertyChanged(NameOf(Memo))
            End Set
        End Property

        Private _createdAt As Date = Date.Now
        Public Property CreatedAt As Date
            Get
                Return _createdAt
            End Get
            Set(value As Date)
                _createdAt = value
                OnPropertyChanged(NameOf(CreatedAt))
            End Set
        End Property

#End Region

#Region "表示用プロパティ (JSON には保存しない)"

        <JsonIgnore>
        Public ReadOnly Property HasBaseline As Boolean
            Get
                ' A partial baseline counts as none, e.g. head and body hashes set but the scripts
                ' hash empty gives False.
                Return Not String.IsNullOrEmpty(BaselineHeadHash) AndAlso
                       Not String.IsNullOrEmpty(BaselineBodyHash) AndAlso
                       Not String.IsNullOrEmpty(BaselineExternalScriptsHash)
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property CanApproveCurrentState As Boolean
            Get
                ' ApproveCurrentAsBaseline refuses unless the latest tamper result carries a
                ' snapshot to copy.
                Return LastTamperResult IsNot Nothing AndAlso LastTamperResult.HasSnapshot
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property OverallStatusLabel As String
            Get
                ' A disabled site shows the disabled label whatever status is stored.
                If Not IsEnabled Then Return "監視無効"
                Select Case OverallStatus
                    Case OverallHealthStatus.Healthy : Return "正常"
                    Case OverallHealthStatus.Warning : Return "警告"
                    Case OverallHealthStatus.Critical
                        ' Critical is split by cause: a tampered result gets the tampering label,
                        ' and any other critical cause gets the generic abnormal label.
                        If LastTamperResult IsNot Nothing AndAlso LastTamperResult.IsTampered Then Return "改ざん検知"
                        Return "異常"
                    Case Else : Return "未チェック"
                End Select
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property HttpDisplay As String
            Get
                Select Case LastHttpCategory
                    ' Categories with a real response show the code plus reason text, e.g. 404 and
                    ' "Not Found" give "404 Not Found", or just "404" when the text is blank.
                    Case HttpStatusCategory.Ok, HttpStatusCategory.Redirect, HttpStatusCategory.ClientError, HttpStatusCategory.ServerError
                        If String.IsNullOrWhiteSpace(LastHttpStatusText) Then
                            Return LastHttpStatusCode.ToString()
                        End If
                        Return $"{LastHttpStatusCode} {LastHttpStatusText}"

                    Case HttpStatusCategory.Timeout
                        Return "タイムアウト"

                    Case HttpStatusCategory.NetworkError
                        Return "接続エラー"

                    Case Else
                        Return "-"
                End Select
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property ResponseTimeDisplay As String
            Get
                ' Shows a dash until a check has recorded a category; otherwise N0 adds group
                ' separators, e.g. 1234 becomes "1,234 ms" in a comma-grouping culture.
                If Not LastCheckedAt.HasValue OrElse LastHttpCategory = HttpStatusCategory.NotChecked Then Return "-"
                Return $"{LastResponseTimeMs:N0} ms"
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property SslDaysRemainingDisplay As String
            Get
                If LastSslResult Is Nothing Then Return "-"
                Return LastSslResult.DaysRemainingDisplay
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property SslNotAfterDisplay As String
            Get
                If LastSslResult Is Nothing Then Return "-"
                Return LastSslResult.NotAfterDisplay
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property TamperStatusDisplay As String
            Get
                If LastTamperResult Is Nothing Then Return "-"
                Return LastTamperResult.StatusLabel
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property LastCheckedAtDisplay As String
            Get
                If LastCheckedAt.HasValue Then
                    Return LastCheckedAt.Value.ToString("yyyy-MM-dd HH:mm:ss")
                End If
                Return "未実施"
            End Get
        End Property

        <JsonIgnore>
        Public ReadOnly Property BaselineApprovedAtDisplay As String
            Get
                If BaselineApprovedAt.HasValue Then
                    Return BaselineApprovedAt.Value.ToString("yyyy-MM-dd HH:mm:ss")
                End If
                Return "未登録"
            End Get
        End Property

#End Region

#Region "パブリックメソッド"

        ''' <summary>
        ''' Copies a finished check onto this site field by field; a Nothing result is ignored and
        ''' raises no notification.
        ''' </summary>
        Public Sub ApplyCheckResult(result As SiteCheckResult)
            If result Is Nothing Then
                Return
            End If

            LastCheckedAt = result.CheckedAt
            LastFinalUrl = result.FinalUrl
            LastHttpStatusCode = result.HttpStatusCode
            LastHttpCategory = result.HttpCategory
            LastHttpStatusText = result.HttpStatusText
            LastResponseTimeMs = result.ResponseTimeMs
            LastHttpErrorMessage = result.HttpErrorMessage
            ' Nothing sub-results become default instances, so the code below can read
            ' LastTamperResult.HasSnapshot without a null check.
            LastSslResult = If(result.SslResult, New SslInspectionResult())
            LastTamperResult = If(result.TamperResult, New TamperCheckResult())
            OverallStatus = result.OverallStatus
            LastSummaryMessage = result.SummaryMessage

            ' ベースライン自動初期化の指示があれば、今回のスナップショットをベースラインとして登録
            If result.IsBaselineAutoInitialized AndAlso LastTamperResult.HasSnapshot Then
                ' Auto-initialization is honoured only when a snapshot exists; the copy mirrors
                ' manual approval but stamps the check time and leaves the tamper result and
                ' status as received.
                BaselineHeadHash = LastTamperResult.CurrentHeadHash
                BaselineBodyHash = LastTamperResult.CurrentBodyHash
                BaselineExternalScriptsHash = LastTamperResult.CurrentExternalScriptsHash
                ' Copying the list keeps later edits to the tamper result's script list from
                ' changing the baseline; a Nothing list becomes empty.
                BaselineExternalScripts = New List(Of String)(If(LastTamperResult.CurrentExternalScripts, New List(Of String)))
                BaselineHeadPreview = LastTamperResult.CurrentHeadPreview
                BaselineBodyPreview = LastTamperResult.CurrentBodyPreview
                BaselineApprovedAt = result.CheckedAt
            End If

            ' One blanket notification covers all the auto-properties set above, which raise
            ' nothing on their own.
            NotifyAllChanged()
        End Sub

        ''' <summary>
        ''' Returns False and changes nothing without a snapshot; otherwise it adopts the snapshot,
        ''' clears the tamper findings and re-derives the overall status.
        ''' </summary>
        Public Function ApproveCurrentAsBaseline() As Boolean
            If Not CanApproveCurrentState Then
                Return False
            End If

            BaselineHeadHash = LastTamperResult.CurrentHeadHash
            BaselineBodyHash = LastTamperResult.CurrentBodyHash
            BaselineExternalScriptsHash = LastTamperResult.CurrentExternalScriptsHash
            BaselineExternalScripts = New List(Of String)(If(LastTamperResult.CurrentExternalScripts, New List(Of String)))
            BaselineHeadPreview = LastTamperResult.CurrentHeadPreview
            BaselineBodyPreview = LastTamperResult.CurrentBodyPreview
            BaselineApprovedAt = Date.Now

            ' 直前の改ざん検知結果をリセットし、ステータスを再計算
            LastTamperResult.Status = TamperStatus.Normal
            ' Along with Status set to Normal, the tamper result object is changed in place rather
            ' than replaced, so every other reference to it sees the cleared flags and lists too.
            LastTamperResult.HeadChanged = False
            LastTamperResult.BodyChanged = False
            LastTamperResult.ExternalScriptsChanged = False
            LastTamperResult.AddedExternalScripts.Clear()
            LastTamperResult.RemovedExternalScripts.Clear()
            LastTamperResult.Summary = "現在の状態を正常として承認済み"

            ' Must run after the tamper fields are cleared; the recomputation reads only the HTTP
            ' and SSL fields, so tampering can no longer keep the site critical.
            RecalculateOverallStatusAfterApproval()
            NotifyAllChanged()
            Return True
        End Function

        ''' <summary>
        ''' Clears every baseline field so HasBaseline becomes False and replaces the tamper result
        ''' with a fresh default; OverallStatus and the summary are left as they were.
        ''' </summary>
        Public Sub ResetBaseline()
            BaselineHeadHash = String.Empty
            BaselineBodyHash = String.Empty
            BaselineExternalScriptsHash = String.Empty
            BaselineExternalScripts = New List(Of String)
            BaselineHeadPreview = String.Empty
            BaselineBodyPreview = String.Empty
            BaselineApprovedAt = Nothing
            LastTamperResult = New TamperCheckResult()
            NotifyAllChanged()
        End Sub

        ''' <summary>改ざん承認後の総合ステータス再計算。</summary>
        Private Sub RecalculateOverallStatusAfterApproval()
            ' Client errors, server errors, timeouts and network errors count as HTTP failure;
            ' Redirect is handled separately as a warning, and NotChecked as neither.
            Dim httpFailure As Boolean = (LastHttpCategory = HttpStatusCategory.ClientError OrElse
                                          LastHttpCategory = HttpStatusCategory.ServerError OrElse
                                          LastHttpCategory = HttpStatusCategory.Timeout OrElse
                                          LastHttpCategory = HttpStatusCategory.NetworkError)
            Dim sslCritical As Boolean = (LastSslResult IsNot Nothing AndAlso LastSslResult.IsCritical)
            Dim sslWarning As Boolean = (LastSslResult IsNot Nothing AndAlso LastSslResult.IsWarning)

            Dim reasons As New List(Of String)
            If httpFailure Then
                ' Prefers the recorded error message and otherwise falls back to the HTTP display,
                ' e.g. "HTTP異常: 503 Service Unavailable".
                reasons.Add(If(String.IsNullOrWhiteSpace(LastHttpErrorMessage), "HTTP異常: " & HttpDisplay, LastHttpErrorMessage))
            ElseIf LastHttpCategory = HttpStatusCategory.Redirect Then
                reasons.Add("HTTPリダイレクト: " & HttpDisplay)
            End If

            If sslCritical Then
                reasons.Add("SSL異常: " & If(String.IsNullOrWhiteSpace(LastSslResult.ErrorMessage), LastSslResult.DaysRemainingDisplay, LastSslResult.ErrorMessage))
            ElseIf sslWarning Then
                reasons.Add("SSL期限警告: " & LastSslResult.DaysRemainingDisplay)
            End If

            ' An HTTP failure or critical SSL gives Critical; else an SSL warning or a redirect
            ' gives Warning; else a plain OK gives Healthy; anything else resets to Unchecked.
            ' E.g. a 301 with a certificate expiring soon yields Warning.
            If httpFailure OrElse sslCritical Then
                OverallStatus = OverallHealthStatus.Critical
            ElseIf sslWarning OrElse LastHttpCategory = HttpStatusCategory.Redirect Then
                OverallStatus = OverallHealthStatus.Warning
            ElseIf LastHttpCategory = HttpStatusCategory.Ok Then
                OverallStatus = OverallHealthStatus.Healthy
            Else
                OverallStatus = OverallHealthStatus.Unchecked
            End If

            ' With no reasons the summary records the approval; otherwise the reasons are joined
            ' with " / ", e.g. the redirect reason followed by the SSL warning reason.
            If reasons.Count = 0 Then
                LastSummaryMessage = "正常（現在の状態をベースライン承認済み）"
            Else
                LastSummaryMessage = String.Join(" / ", reasons)
            End If
        End Sub

        Public Sub NotifyAllChanged()
            ' An empty property name is the INotifyPropertyChanged convention for "all properties
            ' changed", so bindings re-read every property, including the computed display ones.
            OnPropertyChanged(String.Empty)
        End Sub

#End Region

#Region "Internal"

        Protected Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

#End Region

    End Class
End Namespace
