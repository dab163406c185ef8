' Shows one monitored site's HTTP, SSL and tamper-check results as two text blocks and lets the
' user approve the current state as the new baseline. The constructor stores the site, the
' checking flag and the approval callback. It then sets button images and tooltips, builds both
' text blocks and sizes the buttons. Approval itself is left to the callback; when it returns
' True, the dialog rebuilds its text from the same site object. Button sizing runs again in OnLoad
' and OnShown. The loaded icon belongs to the form and is disposed when the form closes.
Imports System.ComponentModel
Imports System.Text
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports SiteHealthMonitor.Models
Imports SiteHealthMonitor.Services

Public Class SiteDetailDialog
    Inherits XtraForm

    Private ReadOnly _site As MonitoredSite
    Private ReadOnly _isChecking As Boolean
    ''' <summary>
    ''' Receives the displayed site and returns whether approval succeeded; when Nothing, the
    ''' approve button stays disabled and the click handler does nothing.
    ''' </summary>
    Private ReadOnly _approveCallback As Func(Of MonitoredSite, Boolean)
    Private _dialogIcon As Icon

    ''' <summary>
    ''' Passes a Nothing site, so RenderSiteDetails shows the placeholder text and disables
    ''' approval.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing, False, Nothing)
    End Sub

    Public Sub New(site As MonitoredSite, isChecking As Boolean, approveCallback As Func(Of MonitoredSite, Boolean))
        InitializeComponent()

        ' アイコンを設定
        _dialogIcon = AppIconLoader.LoadApplicationIcon()
        ' The icon is assigned only when the loader returned one; this same instance is disposed
        ' in OnFormClosed.
        If _dialogIcon IsNot Nothing Then
            Me.Icon = _dialogIcon
        End If

        _site = site
        _isChecking = isChecking
        _approveCallback = approveCallback

        ' Sizing comes last, after the buttons already have their images and tooltips.
        ApplySvgIcons()
        ConfigureToolTips()
        RenderSiteDetails()
        AdjustButtonSizesForDpi()
    End Sub

    ''' <summary>
    ''' Both buttons get a 16x16 image placed left of the text with a 6-pixel gap.
    ''' </summary>
    Private Sub ApplySvgIcons()
        btnApprove.ImageOptions.SvgImage = SvgIconProvider.GetIcon(AppIcon.ApproveShield)
        btnApprove.ImageOptions.SvgImageSize = New Size(16, 16)
        btnApprove.ImageOptions.SvgImageColorizationMode =
            DevExpress.Utils.SvgImageColorizationMode.Default
        btnApprove.ImageOptions.ImageToTextAlignment =
            DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        btnApprove.ImageOptions.ImageToTextIndent = 6

        btnClose.ImageOptions.SvgImage = SvgIconProvider.GetIcon(AppIcon.CancelClose)
        btnClose.ImageOptions.SvgImageSize = New Size(16, 16)
        btnClose.ImageOptions.SvgImageColorizationMode =
            DevExpress.Utils.SvgImageColorizationMode.Default
        btnClose.ImageOptions.ImageToTextAlignment =
            DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        btnClose.ImageOptions.ImageToTextIndent = 6
    End Sub

    Private Sub ConfigureToolTips()
        SetButtonSuperTip(
            btnApprove,
            "現在の状態を正常として承認",
            "このサイトの最新チェック結果を「正常な比較基準」として承認し、改ざんアラートを解除します。" & Environment.NewLine &
            "正規のサイト更新・記事公開の後に実行してください。")
        SetButtonSuperTip(
            btnClose,
            "詳細ダイアログを閉じる",
            "メイン画面の監視サイト一覧へ戻ります。")
    End Sub

    ''' <summary>
    ''' Each call builds a new SuperToolTip, while every button shares the form's
    ''' toolTipControllerDialog.
    ''' </summary>
    Private Sub SetButtonSuperTip(button As SimpleButton, title As String, description As String)
        Dim superTip As New SuperToolTip()
        superTip.Items.AddTitle(title)
        superTip.Items.Add(description)
        button.SuperTip = superTip
        button.ToolTipController = toolTipControllerDialog
    End Sub

    Private Sub RenderSiteDetails()
        ' A missing site blanks every field and returns before any site property is read.
        If _site Is Nothing Then
            Me.Text = "死活・SSL・改ざん詳細"
            lblSiteTitle.Text = "サイト情報が選択されていません"
            lnkSiteUrl.Text = String.Empty
            lblLastChecked.Text = String.Empty
            txtSslDetail.Text = String.Empty
            txtTamperDetail.Text = String.Empty
            btnApprove.Enabled = False
            Return
        End If

        Me.Text = $"死活・SSL・改ざん詳細 - {_site.SiteName}"
        lblSiteTitle.Text = $"【{_site.OverallStatusLabel}】 {_site.SiteName}"
        lnkSiteUrl.Text = _site.Url
        lblLastChecked.Text = $"最終チェック：{_site.LastCheckedAtDisplay}"

        ' 承認ボタン：チェック中・改ざんなし・コールバック未設定の場合は無効
        btnApprove.Enabled = Not _isChecking AndAlso _site.CanApproveCurrentState AndAlso _approveCallback IsNot Nothing

        ' ---- SSL・サイト稼働状況 ----
        Dim sslDetail As New StringBuilder()
        ' Labels are padded with spaces so the colons line up from row to row.
        sslDetail.AppendLine($"監視URL      : {_site.Url}")
        If Not String.IsNullOrWhiteSpace(_site.LastFinalUrl) AndAlso
           Not String.Equals(_site.Url, _site.LastFinalUrl, StringComparison.OrdinalIgnoreCase) Then
            sslDetail.AppendLine($"最終到達URL  : {_site.LastFinalUrl}")
        End If
        sslDetail.AppendLine($"HTTP応答     : {_site.HttpDisplay}（応答速度: {_site.ResponseTimeDisplay}）")
        If Not String.IsNullOrWhiteSpace(_site.LastHttpErrorMessage) Then
            sslDetail.AppendLine($"HTTP詳細     : {_site.LastHttpErrorMessage}")
        End If
        sslDetail.AppendLine($"最終チェック : {_site.LastCheckedAtDisplay}")
        sslDetail.AppendLine("----------------------------------------")

        Dim ssl = _site.LastSslResult
        ' A Nothing result and NotChecked both read as unchecked, and NotApplicable marks an HTTP
        ' site. Any other status prints the detail rows, and each optional row is skipped when
        ' blank.
        If ssl Is Nothing OrElse ssl.Status = SslStatus.NotChecked Then
            sslDetail.AppendLine("SSL証明書    : 未チェック")
        ElseIf ssl.Status = SslStatus.NotApplicable Then
            sslDetail.AppendLine("SSL証明書    : 対象外（HTTPサイト）")
        Else
            sslDetail.AppendLine($"SSL状態      : {ssl.StatusLabel}（{ssl.DaysRemainingDisplay}）")
            ' The validity row needs both dates; the start shows only the date, the end adds hours
            ' and minutes.
            If ssl.NotBefore.HasValue AndAlso ssl.NotAfter.HasValue Then
                sslDetail.AppendLine($"有効期間     : {ssl.NotBefore.Value:yyyy-MM-dd} ～ {ssl.NotAfter.Value:yyyy-MM-dd HH:mm}")
            End If
            If Not String.IsNullOrWhiteSpace(ssl.Subject) Then
                sslDetail.AppendLine($"証明書の対象 : {ssl.Subject}")
            End If
            If Not String.IsNullOrWhiteSpace(ssl.Issuer) Then
                sslDetail.AppendLine($"発行元       : {ssl.Issuer}")
            End If
            If Not String.IsNullOrWhiteSpace(ssl.PolicyErrorSummary) Then
                sslDetail.AppendLine($"検証エラー   : {ssl.PolicyErrorSummary}")
            End If
            If Not String.IsNullOrWhiteSpace(ssl.ErrorMessage) Then
                sslDetail.AppendLine($"詳細メッセージ: {ssl.ErrorMessage}")
            End If
        End If

        ' The memo goes at the end of the SSL block, behind its own separator.
        If Not String.IsNullOrWhiteSpace(_site.Memo) Then
            sslDetail.AppendLine("----------------------------------------")
            sslDetail.AppendLine("管理メモ     : " & _site.Memo)
        End If

        txtSslDetail.Text = sslDetail.ToString()

        ' ---- 改ざん検知・外部スクリプト比較 ----
        Dim tamperDetail As New StringBuilder()
        Dim tamper = _site.LastTamperResult

        ' These two rows are written even when no tamper result exists.
        tamperDetail.AppendLine($"改ざん状態     : {_site.TamperStatusDisplay}")
        tamperDetail.AppendLine($"正常基準の承認 : {_site.BaselineApprovedAtDisplay}")

        If tamper IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(tamper.Summary) Then
            tamperDetail.AppendLine($"判定結果       : {tamper.Summary}")
        End If

        ' Comparison rows need a snapshot. Without one, the only extra line is the exclude-pattern
        ' note.
        If tamper IsNot Nothing AndAlso tamper.HasSnapshot Then
            tamperDetail.AppendLine("----------------------------------------")

            ' HTML構造の比較結果
            tamperDetail.AppendLine($"・ページ設定領域（head） : {If(tamper.HeadChanged, "【変更あり・要確認】", "変更なし（一致）")}")
            ' The script count falls back to 0 when the current list is Nothing.
            tamperDetail.AppendLine($"・ページ本文領域（body） : {If(tamper.BodyChanged, "【変更あり・要確認】", "変更なし（一致）")}")

            ' 外部スクリプトの比較結果
            tamperDetail.AppendLine($"・外部スクリプト一覧     : {If(tamper.ExternalScriptsChanged, "【変更あり・要確認】", "変更なし（一致）")}（{If(tamper.CurrentExternalScripts IsNot Nothing, tamper.CurrentExternalScripts.Count, 0)}件）")

            ' 追加された外部スクリプト（アラート対象）
            If tamper.AddedExternalScripts IsNot Nothing AndAlso tamper.AddedExternalScripts.Count > 0 Then
                ' Added scripts are listed first, with a "+" prefix, and each list is printed only
                ' when it is non-Nothing and non-empty.
                tamperDetail.AppendLine()
                tamperDetail.AppendLine("【！】追加された外部スクリプト（要確認）：")
                For Each s In tamper.AddedExternalScripts
                    tamperDetail.AppendLine("  + " & s)
                Next
            End If

            ' 削除された外部スクリプト
            If tamper.RemovedExternalScripts IsNot Nothing AndAlso tamper.RemovedExternalScripts.Count > 0 Then
                ' Removed scripts get a "-" prefix under a reference-only heading.
                tamperDetail.AppendLine()
                tamperDetail.AppendLine("【参考】削除された外部スクリプト：")
                For Each s In tamper.RemovedExternalScripts
                    tamperDetail.AppendLine("  - " & s)
                Next
            End If

            ' 現在の外部スクリプト一覧
            If tamper.CurrentExternalScripts IsNot Nothing AndAlso tamper.CurrentExternalScripts.Count > 0 Then
                ' The full current list follows, repeating any added entries.
                tamperDetail.AppendLine()
                tamperDetail.AppendLine($"現在読み込まれている外部スクリプト（{tamper.CurrentExternalScripts.Count}件）：")
                For Each s In tamper.CurrentExternalScripts
                    tamperDetail.AppendLine("  ・" & s)
                Next
            End If

        ElseIf Not String.IsNullOrWhiteSpace(_site.CustomExcludeRegex) Then
            ' Reached only when there is no snapshot, so this note never appears alongside
            ' comparison results.
            tamperDetail.AppendLine("除外パターン設定あり（チェック実行後に比較結果を表示）")
        End If

        txtTamperDetail.Text = tamperDetail.ToString()
    End Sub

    ''' <summary>
    ''' Because of Math.Max, the panel only grows. For example, a 30-pixel button with 6 of vertical
    ''' margin and 8 of panel padding needs 30+6+8+6 = 50, and a 60-pixel panel stays at 60.
    ''' </summary>
    Private Sub AdjustButtonSizesForDpi()
        FormLocationHelper.EnsureButtonsFitText(Me, btnApprove, btnClose)

        Dim minPanelHeight = btnApprove.Height + btnApprove.Margin.Vertical + pnlButtons.Padding.Vertical + 6
        pnlButtons.Height = Math.Max(pnlButtons.Height, minPanelHeight)
    End Sub

    ''' <summary>
    ''' The form is placed relative to its owner only after the buttons have been resized.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        AdjustButtonSizesForDpi()
        ' 場所を設定
        FormLocationHelper.ApplyChildFormLocation(Me, Me.Owner)
    End Sub

    ''' <summary>
    ''' Clearing the selection puts the caret at the start of each text box.
    ''' </summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        AdjustButtonSizesForDpi()
        txtSslDetail.SelectionStart = 0
        txtSslDetail.SelectionLength = 0
        txtTamperDetail.SelectionStart = 0
        txtTamperDetail.SelectionLength = 0
    End Sub

    ''' <summary>
    ''' The form's Icon is cleared before the icon is disposed, so the form never holds a disposed
    ''' icon.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' アイコンリソースを解放
        If _dialogIcon IsNot Nothing Then
            Me.Icon = Nothing
            _dialogIcon.Dispose()
            _dialogIcon = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The guard repeats the Enabled rule for the Nothing cases. Re-rendering uses the unchanged
    ''' _isChecking flag and the site's current CanApproveCurrentState to decide whether the button
    ''' stays enabled.
    ''' </summary>
    Private Sub btnApprove_Click(sender As Object, e As EventArgs) Handles btnApprove.Click
        If _site Is Nothing OrElse _approveCallback Is Nothing Then Return

        If _approveCallback.Invoke(_site) Then
            RenderSiteDetails()
        End If
    End Sub

    Private Sub lnkSiteUrl_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSiteUrl.LinkClicked
        ' The link text is the site URL, and it is empty when no site was given.
        If String.IsNullOrWhiteSpace(lnkSiteUrl.Text) Then Return

        Try
            ' UseShellExecute hands the URL to the system's default handler. The Using block
            ' disposes the returned Process object, and any failure is shown as a warning with the
            ' innermost exception message.
            Dim psi As New ProcessStartInfo(lnkSiteUrl.Text)
            psi.UseShellExecute = True
            Using Process.Start(psi)
            End Using
        Catch ex As Exception
            XtraMessageBox.Show(
                Me,
                $"ブラウザを起動できませんでした。{Environment.NewLine}{UserFriendlyErrorHelper.ExtractInnermostMessage(ex)}",
                "起動エラー",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
        End Try
    End Sub
End Class
