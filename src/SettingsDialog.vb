' A modal settings editor that copies a MonitorSettings into its controls, lets the user change
' them, and on OK copies the control values into the Result properties. It then sets DialogResult
' to OK and closes. The caller reads those properties or calls ApplyTo, which writes them into a
' MonitorSettings and normalizes it. The schedule interval moves between whole hours and a
' three-entry combo index, and LoadFromSettings and btnOk_Click convert it in opposite directions.
' Layout sizing runs in the constructor, OnLoad and OnShown, and the loaded icon is released when
' the form closes.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports SiteHealthMonitor.Models
Imports SiteHealthMonitor.Services

''' <summary>モダン設定ダイアログ（Microsoft 365 Outlook 風）</summary>
Partial Public Class SettingsDialog
    Inherits XtraForm

    ''' <summary>
    ''' Owned by this dialog: it is set as the form icon only when loading succeeds, and is detached
    ''' and disposed in OnFormClosed.
    ''' </summary>
    Private _dialogIcon As Icon

    ''' <summary>ダイアログを閉じた直後に取得される確定済み設定群。</summary>
    Public Property ResultScheduleEnabled As Boolean
    ''' <summary>
    ''' These keep their initializer values until btnOk_Click runs; the constructor does not copy
    ''' the incoming settings into them.
    ''' </summary>
    Public Property ResultScheduleIntervalHours As Integer = 1
    Public Property ResultSslWarningDays As Integer = 30
    Public Property ResultTimeoutSeconds As Integer = 15
    Public Property ResultMaxConcurrency As Integer = 4
    Public Property ResultIgnoreDynamicTokens As Boolean = True
    Public Property ResultMinimizeToTray As Boolean = True
    Public Property ResultCloseToTray As Boolean = False
    Public Property ResultNotifyOnAlertOnly As Boolean = True

    Public Sub New()
        ' Shows whatever values a freshly constructed MonitorSettings carries.
        Me.New(New MonitorSettings())
    End Sub

    ''' <summary>
    ''' InitializeComponent must come first because every later step touches controls it creates; a
    ''' Nothing argument is replaced by a default MonitorSettings.
    ''' </summary>
    Public Sub New(ByVal currentSettings As MonitorSettings)
        InitializeComponent()

        _dialogIcon = AppIconLoader.LoadApplicationIcon()
        If _dialogIcon IsNot Nothing Then
            Me.Icon = _dialogIcon
        End If

        LoadFromSettings(If(currentSettings, New MonitorSettings()))

        ApplySvgIcons()
        ConfigureToolTips()
        ' Also run again from OnLoad and OnShown, where sizes and scaling may differ from
        ' construction time.
        AdjustLayoutForDpi()
    End Sub

    ''' <summary>確定された値を MonitorSettings に書き込み正規化する。</summary>
    Public Sub ApplyTo(ByVal target As MonitorSettings)
        ' A Nothing target is silently ignored.
        If target Is Nothing Then Return

        target.ScheduleEnabled = ResultScheduleEnabled
        target.ScheduleIntervalHours = ResultScheduleIntervalHours
        target.SslWarningDays = ResultSslWarningDays
        target.TimeoutSeconds = ResultTimeoutSeconds
        target.MaxConcurrency = ResultMaxConcurrency
        target.IgnoreDynamicTokens = ResultIgnoreDynamicTokens
        target.MinimizeToTray = ResultMinimizeToTray
        target.CloseToTray = ResultCloseToTray
        target.NotifyOnAlertOnly = ResultNotifyOnAlertOnly
        ' Normalize runs after every field is assigned, so it sees the complete set of values.
        target.Normalize()
    End Sub

    Private Sub LoadFromSettings(ByVal settings As MonitorSettings)
        chkScheduleEnabled.Checked = settings.ScheduleEnabled
        ' Only 6 and 24 have their own index; any other value, such as 12, falls to index 0, which
        ' btnOk_Click later reads back as 1 hour.
        Select Case settings.ScheduleIntervalHours
            Case 6
                cmbScheduleInterval.SelectedIndex = 1
            Case 24
                cmbScheduleInterval.SelectedIndex = 2
            Case Else
                cmbScheduleInterval.SelectedIndex = 0
        End Select

        ' Clamping avoids assigning a stored value outside the spin editor's allowed range.
        spnSslWarningDays.Value = ClampDecimal(settings.SslWarningDays,
            spnSslWarningDays.Properties.MinValue, spnSslWarningDays.Properties.MaxValue)
        spnTimeoutSec.Value = ClampDecimal(settings.TimeoutSeconds,
            spnTimeoutSec.Properties.MinValue, spnTimeoutSec.Properties.MaxValue)
        spnConcurrency.Value = ClampDecimal(settings.MaxConcurrency,
            spnConcurrency.Properties.MinValue, spnConcurrency.Properties.MaxValue)

        chkIgnoreDynamicTokens.Checked = settings.IgnoreDynamicTokens
        chkMinimizeToTray.Checked = settings.MinimizeToTray
        chkCloseToTray.Checked = settings.CloseToTray
        chkNotifyOnAlertOnly.Checked = settings.NotifyOnAlertOnly
    End Sub

    ''' <summary>
    ''' The Integer is widened to Decimal and pinned to the range; with MinValue 1 and MaxValue 90,
    ''' 120 gives 90, -5 gives 1, and 30 stays 30.
    ''' </summary>
    Private Shared Function ClampDecimal(ByVal value As Integer, ByVal minVal As Decimal, ByVal maxVal As Decimal) As Decimal
        Dim d As Decimal = value
        If d < minVal Then Return minVal
        If d > maxVal Then Return maxVal
        Return d
    End Function

    Private Sub ApplySvgIcons()
        ' All three buttons get the same 16x16 SVG, left-aligned, 6-pixel indent setup, differing
        ' only in the icon.
        btnOk.ImageOptions.SvgImage = SvgIconProvider.GetIcon(AppIcon.SaveCheck)
        btnOk.ImageOptions.SvgImageSize = New Size(16, 16)
        btnOk.ImageOptions.SvgImageColorizationMode = SvgImageColorizationMode.Default
        btnOk.ImageOptions.ImageToTextAlignment = ImageAlignToText.LeftCenter
        btnOk.ImageOptions.ImageToTextIndent = 6

        btnCancel.ImageOptions.SvgImage = SvgIconProvider.GetIcon(AppIcon.CancelClose)
        btnCancel.ImageOptions.SvgImageSize = New Size(16, 16)
        btnCancel.ImageOptions.SvgImageColorizationMode = SvgImageColorizationMode.Default
        btnCancel.ImageOptions.ImageToTextAlignment = ImageAlignToText.LeftCenter
        btnCancel.ImageOptions.ImageToTextIndent = 6

        btnResetDefaults.ImageOptions.SvgImage = SvgIconProvider.GetIcon(AppIcon.ResetBaseline)
        btnResetDefaults.ImageOptions.SvgImageSize = New Size(16, 16)
        btnResetDefaults.ImageOptions.SvgImageColorizationMode = SvgImageColorizationMode.Default
        btnResetDefaults.ImageOptions.ImageToTextAlignment = ImageAlignToText.LeftCenter
        btnResetDefaults.ImageOptions.ImageToTextIndent = 6
    End Sub

    Private Sub ConfigureToolTips()
        SetButtonSuperTip(btnOk, "設定を保存して反映", "変更した巡回タイマー・チェック条件・トレイ通知設定を保存し、即座に反映します。")
        SetButtonSuperTip(btnCancel, "変更をキャンセル", "設定を変更せずにダイアログを閉じます。")
        SetButtonSuperTip(btnResetDefaults, "既定値に戻す",
            "定期巡回・チェック条件・タスクトレイ通知の各設定を初期値へ戻します（［保存する］を押すまで確定しません）。")
    End Sub

    ''' <summary>
    ''' Each call builds a separate SuperToolTip with a title and body, and binds the button to the
    ''' dialog's shared tooltip controller.
    ''' </summary>
    Private Sub SetButtonSuperTip(ByVal button As SimpleButton, ByVal title As String, ByVal description As String)
        Dim superTip As New SuperToolTip()
        superTip.Items.AddTitle(title)
        superTip.Items.Add(description)
        button.SuperTip = superTip
        button.ToolTipController = toolTipControllerDialog
    End Sub

    Private Sub AdjustLayoutForDpi()
        FormLocationHelper.EnsureButtonsFitText(Me, New SimpleButton() {btnOk, btnCancel, btnResetDefaults})

        ' Keeps the button strip at least tall enough for the OK button plus its margins, the
        ' panel padding and 6 extra pixels.
        Dim minPanelHeight As Integer = btnOk.Height + btnOk.Margin.Vertical + pnlButtons.Padding.Vertical + 6
        pnlButtons.Height = Math.Max(pnlButtons.Height, minPanelHeight)

        Dim dpiScale As Double = FormLocationHelper.GetDpiScale(Me)
        ' The fallback minimum heights scale with DPI; at a scale of 1.5, 98 becomes 147.
        FitGroupHeight(grpSchedule, tblSchedule, CInt(98 * dpiScale))
        FitGroupHeight(grpCheckOptions, tblCheckOptions, CInt(160 * dpiScale))
        FitGroupHeight(grpTrayOptions, tblTrayOptions, CInt(148 * dpiScale))

        ' Sums the header, button strip, body padding, all three groups with their margins, and a
        ' scaled 16-pixel allowance.
        Dim neededHeight As Integer = pnlHeader.Height + pnlButtons.Height + pnlBody.Padding.Vertical +
                                      grpSchedule.Height + grpSchedule.Margin.Vertical +
                                      grpCheckOptions.Height + grpCheckOptions.Margin.Vertical +
                                      grpTrayOptions.Height + grpTrayOptions.Margin.Vertical +
                                      CInt(16 * dpiScale)

        Dim buttonRowPadding As Integer = CInt(80 * dpiScale)
        Dim neededWidth As Integer = btnResetDefaults.Width + btnOk.Width + btnCancel.Width + buttonRowPadding

        ' Math.Max means the client area only grows here and is never shrunk below its current
        ' size.
        Dim targetClientWidth As Integer = Math.Max(ClientSize.Width, neededWidth)
        Dim targetClientHeight As Integer = Math.Max(ClientSize.Height, neededHeight)

        If targetClientWidth <> ClientSize.Width OrElse targetClientHeight <> ClientSize.Height Then
            ClientSize = New Size(targetClientWidth, targetClientHeight)
        End If
    End Sub

    Private Shared Sub FitGroupHeight(ByVal grp As GroupControl, ByVal innerTable As TableLayoutPanel, ByVal fallbackMin As Integer)
        ' Measures the inner table as if it were at least 420 pixels wide, even when the group is
        ' currently narrower.
        Dim childTargetWidth As Integer = Math.Max(420, grp.ClientSize.Width - grp.Padding.Horizontal - 4)
        Dim pref As Size = innerTable.GetPreferredSize(New Size(childTargetWidth, 0))
        ' The caption is measured with its own font plus 12 pixels, with a floor of 26.
        Dim captionHeight As Integer = Math.Max(26, TextRenderer.MeasureText(grp.Text, grp.AppearanceCaption.Font).Height + 12)
        ' With a preferred table height of 100, a caption of 26, vertical padding of 8 and a
        ' fallback of 98, the height is max(98, 144) = 144.
        grp.Height = Math.Max(fallbackMin, pref.Height + captionHeight + grp.Padding.Vertical + 10)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        AdjustLayoutForDpi()
        ' Positioning happens after the final resize, so it uses the dialog's adjusted size.
        FormLocationHelper.ApplyChildFormLocation(Me, Me.Owner)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        AdjustLayoutForDpi()
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        If _dialogIcon IsNot Nothing Then
            ' The icon is detached from the form before being disposed, so the form does not keep
            ' referencing a disposed icon.
            Me.Icon = Nothing
            _dialogIcon.Dispose()
            _dialogIcon = Nothing
        End If
    End Sub

    Private Sub btnResetDefaults_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnResetDefaults.Click
        ' Only the controls are reset; the Result properties change only when OK is pressed.
        LoadFromSettings(New MonitorSettings())
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        ResultScheduleEnabled = chkScheduleEnabled.Checked

        ' This is the inverse of the mapping in LoadFromSettings, and any unexpected index is
        ' treated as 1 hour.
        Select Case cmbScheduleInterval.SelectedIndex
            Case 1
                ResultScheduleIntervalHours = 6
            Case 2
                ResultScheduleIntervalHours = 24
            Case Else
                ResultScheduleIntervalHours = 1
        End Select

        ResultSslWarningDays = CInt(spnSslWarningDays.Value)
        ResultTimeoutSeconds = CInt(spnTimeoutSec.Value)
        ResultMaxConcurrency = CInt(spnConcurrency.Value)
        ResultIgnoreDynamicTokens = chkIgnoreDynamicTokens.Checked
        ResultMinimizeToTray = chkMinimizeToTray.Checked
        ResultCloseToTray = chkCloseToTray.Checked
        ResultNotifyOnAlertOnly = chkNotifyOnAlertOnly.Checked

        ' The Result properties are fully populated before DialogResult is set, so a caller
        ' checking for OK can read them at once.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
