' Holds the application settings kept in settings.json: the monitoring schedule, network limits,
' tray and notification behaviour, history size, window geometry, splitter positions and last-used
' CSV folders. The constructor supplies defaults, and Normalize clamps or resets out-of-range
' values. Nullable window and splitter values mean "not recorded", and Normalize leaves a Nothing
' value as Nothing. Splitter positions are not range-checked.
Namespace Models
''' <summary>
''' 監視設定（settings.json に保存されるアプリケーション設定）
''' </summary>
Public Class MonitorSettings
    Public Sub New()
        ScheduleEnabled = False
        ScheduleIntervalHours = 1
        SslWarningDays = 30
        TimeoutSeconds = 15
        MaxConcurrency = 4
        IgnoreDynamicTokens = True
        MinimizeToTray = True
        CloseToTray = False
        NotifyOnAlertOnly = True
        MaxHistoryEntries = 5000
        WindowMaximized = False
        LastCsvImportDirectory = String.Empty
        LastCsvExportDirectory = String.Empty
    End Sub

    ''' <summary>
    ''' These limits are used only by Normalize. A width or height above 16384 is capped, and a
    ''' corner coordinate whose absolute value exceeds 100000 discards the saved position.
    ''' </summary>
    Private Const MaxWindowLogicalSize As Integer = 16384
    Private Const MaxWindowCoordinate As Long = 100000

    ''' <summary>定期自動監視 ON/OFF</summary>
    Public Property ScheduleEnabled As Boolean
    ''' <summary>自動監視間隔（1／6／24時間）</summary>
    Public Property ScheduleIntervalHours As Integer
    ''' <summary>SSL有効期限の警告日数</summary>
    Public Property SslWarningDays As Integer
    ''' <summary>通信タイムアウト秒</summary>
    Public Property TimeoutSeconds As Integer
    ''' <summary>最大同時通信数</summary>
    Public Property MaxConcurrency As Integer
    ''' <summary>動的トークン系URL（署名付きダウンロードURL等）を原則無視するか</summary>
    Public Property IgnoreDynamicTokens As Boolean
    ''' <summary>最小化時にトレイへ格納するか</summary>
    Public Property MinimizeToTray As Boolean
    ''' <summary>バツで閉じる時にトレイへ格納するか</summary>
    Public Property CloseToTray As Boolean
    ''' <summary>本日監視完了時のサマリ通知を「異常・要確認がある時のみ」に限定するか</summary>
    Public Property NotifyOnAlertOnly As Boolean
    ''' <summary>アクセス履歴の最大保持件数（古い履歴から自動削除）</summary>
    Public Property MaxHistoryEntries As Integer
    ''' <summary>ウィンドウ左上隅（X）</summary>
    Public Property WindowX As Integer?
    ''' <summary>ウィンドウ左上隅（Y）</summary>
    Public Property WindowY As Integer?
    ''' <summary>ウィンドウ幅</summary>
    Public Property WindowWidth As Integer?
    ''' <summary>ウィンドウ高さ</summary>
    Public Property WindowHeight As Integer?
    ''' <summary>前回終了時に最大化状態だったか</summary>
    Public Property WindowMaximized As Boolean
    ''' <summary>全体／サイト詳細タブの分割比（最新結果と履歴のスプリッタ）</summary>
    Public Property MainSplitterPosition As Integer?
    ''' <summary>監視サイトタブの上部と下部（状況）の分割比</summary>
    Public Property SitesDetailSplitterPosition As Integer?
    ''' <summary>前回の CSV 取り込みでユーザーが選んだフォルダパス</summary>
    Public Property LastCsvImportDirectory As String
    ''' <summary>前回の CSV 書き出しでユーザーが選んだフォルダパス</summary>
    Public Property LastCsvExportDirectory As String

    ''' <summary>
    ''' 保存前・読み込み後の整合性補正（範囲外値のクランプ）
    ''' </summary>
    Public Sub Normalize()
        ' Only 1, 6 or 24 are accepted. Any other value, such as 12, falls back to 1 rather than
        ' to the nearest allowed choice.
        If ScheduleIntervalHours <> 1 AndAlso ScheduleIntervalHours <> 6 AndAlso ScheduleIntervalHours <> 24 Then
            ScheduleIntervalHours = 1
        End If
        ' Each numeric setting is clamped independently into a fixed range: warning days 1 to 365,
        ' timeout 3 to 120 seconds, concurrency 1 to 16, and history 100 to 50000 entries.
        If SslWarningDays < 1 Then SslWarningDays = 1
        If SslWarningDays > 365 Then SslWarningDays = 365
        If TimeoutSeconds < 3 Then TimeoutSeconds = 3
        If TimeoutSeconds > 120 Then TimeoutSeconds = 120
        If MaxConcurrency < 1 Then MaxConcurrency = 1
        If MaxConcurrency > 16 Then MaxConcurrency = 16
        If MaxHistoryEntries < 100 Then MaxHistoryEntries = 100
        If MaxHistoryEntries > 50000 Then MaxHistoryEntries = 50000
        ' The 880x640 minimum is applied before the maximum cap. A size that was never recorded
        ' stays Nothing.
        If WindowWidth IsNot Nothing AndAlso WindowWidth.Value < 880 Then WindowWidth = 880
        If WindowHeight IsNot Nothing AndAlso WindowHeight.Value < 640 Then WindowHeight = 640
        If WindowWidth IsNot Nothing AndAlso WindowWidth.Value > MaxWindowLogicalSize Then WindowWidth = MaxWindowLogicalSize
        If WindowHeight IsNot Nothing AndAlso WindowHeight.Value > MaxWindowLogicalSize Then WindowHeight = MaxWindowLogicalSize
        ' X and Y are reset together, so a half-valid position is never kept. For example, X=5000
        ' with Y=-200000 clears both. Widening to Long before Math.Abs avoids the
        ' OverflowException that Math.Abs(Integer.MinValue) would raise.
        If WindowX IsNot Nothing AndAlso Math.Abs(CLng(WindowX.Value)) > MaxWindowCoordinate Then
            WindowX = Nothing
            WindowY = Nothing
        ElseIf WindowY IsNot Nothing AndAlso Math.Abs(CLng(WindowY.Value)) > MaxWindowCoordinate Then
            WindowX = Nothing
            WindowY = Nothing
        End If
        ' Restores the non-Nothing state that the constructor gives these folder paths, for
        ' example after a null value was assigned.
        If LastCsvImportDirectory Is Nothing Then LastCsvImportDirectory = String.Empty
        If LastCsvExportDirectory Is Nothing Then LastCsvExportDirectory = String.Empty
    End Sub
End Class
End Namespace
