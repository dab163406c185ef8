Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports SiteHealthMonitor.Models

Partial Public Class MainForm

#Region "ヘルプ・ブラウザ連携"

    Private Sub bbiAbout_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiAbout.ItemClick
        Using dialog As New AboutDialog()
            dialog.ShowDialog(Me)
        End Using
    End Sub

    Private Sub bbiOpenManual_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiOpenManual.ItemClick
        OpenUrlInBrowser(OnlineManualUrl)
    End Sub

    Private Sub bbiCheckLatest_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCheckLatest.ItemClick
        OpenUrlInBrowser(LatestVersionUrl)
    End Sub

    ''' <summary>
    ''' One handler serves both the official-site menu item and the credit item, so both open the
    ''' same page.
    ''' </summary>
    Private Sub bbiOpenDalrilinOfficial_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiOpenDalrilinOfficial.ItemClick, bbiDalrilinCredit.ItemClick
        OpenUrlInBrowser(DalrilinUrl)
    End Sub

    Private Sub bbiOpenInBrowser_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiOpenInBrowser.ItemClick
        ' With no focused row GetFocusedSite gives Nothing and the click does nothing.
        Dim site As MonitoredSite = GetFocusedSite()
        If site IsNot Nothing Then OpenUrlInBrowser(site.Url)
    End Sub

    Private Sub bbiCopyUrl_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCopyUrl.ItemClick
        Dim site As MonitoredSite = GetFocusedSite()
        If site IsNot Nothing Then CopyTextToClipboard(site.Url, "URLをクリップボードへコピーしました。")
    End Sub

    '既定ブラウザでURLを開く（失敗時はメッセージで案内）
    Private Sub OpenUrlInBrowser(url As String)
        Try
            ' UseShellExecute lets the shell open the URL with the default browser. The Using
            ' disposes the returned process handle at once, and a Nothing result is simply
            ' skipped.
            Using Process.Start(New ProcessStartInfo(url) With {.UseShellExecute = True})
            End Using
        Catch ex As Exception
            ' Any failure, such as a malformed URL or a missing browser, ends here as a dialog, so
            ' the caller never sees the exception.
            XtraMessageBox.Show(Me, $"ブラウザを起動できませんでした。{Environment.NewLine}{ex.Message}", "起動エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub CopyTextToClipboard(text As String, doneMessage As String)
        ' If SetText throws, the status message below is not shown, so the message appears only
        ' after a successful copy.
        Clipboard.SetText(text)
        SetStatusMessage(doneMessage)
    End Sub

#End Region

#Region "監視履歴ログの操作"

    Private Sub bbiHistFocusSite_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiHistFocusSite.ItemClick
        ShowHistorySiteInList()
    End Sub

    Private Sub gvHistory_DoubleClick(sender As Object, e As EventArgs) Handles gvHistory.DoubleClick
        ' MousePosition is in screen coordinates and must be converted to grid client coordinates,
        ' so double-clicks on headers or empty space are ignored.
        Dim hitInfo As GridHitInfo = gvHistory.CalcHitInfo(gridHistory.PointToClient(Control.MousePosition))
        If hitInfo.InRow Then ShowHistorySiteInList()
    End Sub

    '履歴行のサイトを監視サイト一覧タブで選択状態にする
    Private Sub ShowHistorySiteInList()
        Dim entry As MonitorHistoryEntry = GetFocusedHistoryEntry()
        If entry Is Nothing Then Return
        ' 削除済みサイトやシステム行（オフラインによるスキップ等）は一覧に無い
        If Not _sites.Any(Function(s) String.Equals(s.Id, entry.SiteId, StringComparison.Ordinal)) Then
            SetStatusMessage("この履歴のサイトは監視サイト一覧に登録されていません（削除済みの可能性があります）。")
            Return
        End If
        tabMainViews.SelectedTabPage = tpSites
        FocusSiteById(entry.SiteId)
    End Sub

    Private Sub bbiHistOpenUrl_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiHistOpenUrl.ItemClick
        Dim entry As MonitorHistoryEntry = GetFocusedHistoryEntry()
        If entry IsNot Nothing Then OpenUrlInBrowser(entry.Url)
    End Sub

    Private Sub bbiHistCopyUrl_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiHistCopyUrl.ItemClick
        Dim entry As MonitorHistoryEntry = GetFocusedHistoryEntry()
        If entry IsNot Nothing Then CopyTextToClipboard(entry.Url, "URLをクリップボードへコピーしました。")
    End Sub

    '履歴グリッドの表示列と同じ順でタブ区切りの1行にしてコピーする
    Private Sub bbiHistCopyRow_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiHistCopyRow.ItemClick
        Dim entry As MonitorHistoryEntry = GetFocusedHistoryEntry()
        If entry Is Nothing Then Return
        ' The order is eleven fields matching the history grid columns, so a column change there
        ' must be repeated here.
        Dim rowText As String = String.Join(vbTab, {entry.CheckedAtDisplay, entry.EventType, entry.OverallStatusLabel, entry.SiteName, entry.Url,
            entry.HttpStatusDisplay, entry.ResponseTimeDisplay, entry.SslDaysRemainingDisplay, entry.SslNotAfterDisplay, entry.TamperStatusDisplay, entry.DetailMessage})
        CopyTextToClipboard(rowText, "選択行の履歴情報をクリップボードへコピーしました。")
    End Sub

#End Region

#Region "右クリックメニュー"

    Private Sub gridSites_MouseUp(sender As Object, e As MouseEventArgs) Handles gridSites.MouseUp
        If e.Button <> MouseButtons.Right Then Return
        ' e.Location is already relative to the grid, so unlike the double-click handler no
        ' conversion is needed.
        Dim hitInfo As GridHitInfo = gvSites.CalcHitInfo(e.Location)
        If Not hitInfo.InRow Then Return
        ' 選択外の行を右クリックした場合は、その行だけを選択し直す
        If Not gvSites.GetSelectedRows().Contains(hitInfo.RowHandle) Then
            gvSites.ClearSelection()
            gvSites.FocusedRowHandle = hitInfo.RowHandle
            gvSites.SelectRow(hitInfo.RowHandle)
        End If
        ' Button states are refreshed before the popup opens, so the menu items are enabled for
        ' the selection just set.
        UpdateButtonStates()
        popupSitesMenu.ShowPopup(gridSites.PointToScreen(e.Location))
    End Sub

    Private Sub gridHistory_MouseUp(sender As Object, e As MouseEventArgs) Handles gridHistory.MouseUp
        If e.Button <> MouseButtons.Right Then Return
        Dim hitInfo As GridHitInfo = gvHistory.CalcHitInfo(e.Location)
        If Not hitInfo.InRow Then Return
        ' Only the focused row moves here, because the history commands work from the focused
        ' entry rather than from a selection.
        gvHistory.FocusedRowHandle = hitInfo.RowHandle
        UpdateButtonStates()
        popupHistoryMenu.ShowPopup(gridHistory.PointToScreen(e.Location))
    End Sub

#End Region

#Region "タスクトレイ常駐・終了"

    Private Sub bbiHideToTray_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiHideToTray.ItemClick
        HideToTray()
    End Sub

    Private Sub HideToTray()
        Hide()
        ' 格納先の案内は初回だけ表示する
        If Not _hasShownTrayHint Then
            _hasShownTrayHint = True
            ' The balloon stays for 5000 ms.
            notifyIconMain.ShowBalloonTip(5000, AppShortName, "タスクトレイに格納しました。アイコンのダブルクリックで画面を再表示できます。", ToolTipIcon.Info)
        End If
    End Sub

    Private Sub ShowFromTray()
        ' 最小化のまま再表示する間の Resize で、再びトレイへ格納しないようにする
        Dim oldLoading As Boolean = _isLoadingUi
        _isLoadingUi = True
        Try
            Show()
            ' Show alone does not restore a minimized window, so the state is set back to Normal
            ' explicitly.
            If WindowState = FormWindowState.Minimized Then
                WindowState = FormWindowState.Normal
            End If
        Finally
            _isLoadingUi = oldLoading
        End Try
        ' Activate runs after the guard is restored and brings the shown window to the front.
        Activate()
    End Sub

    ''' <summary>
    ''' Double-clicking the icon and choosing the tray menu's show item lead to the same restore.
    ''' </summary>
    Private Sub notifyIconMain_DoubleClick(sender As Object, e As EventArgs) Handles notifyIconMain.DoubleClick, tsmiTrayShow.Click
        ShowFromTray()
    End Sub

    'アラート通知のクリックで、通知したサイトを一覧で表示する
    Private Sub notifyIconMain_BalloonTipClicked(sender As Object, e As EventArgs) Handles notifyIconMain.BalloonTipClicked
        ShowFromTray()
        ' When no alert site was recorded, the window is only shown and the selected tab is left
        ' unchanged.
        If String.IsNullOrEmpty(_lastAlertSiteId) Then Return
        tabMainViews.SelectedTabPage = tpSites
        FocusSiteById(_lastAlertSiteId)
    End Sub

    Private Sub tsmiTrayToggleSchedule_Click(sender As Object, e As EventArgs) Handles tsmiTrayToggleSchedule.Click
        ' The toggle is saved with error dialogs turned off, so a failed save does not block the
        ' tray action with a dialog.
        _settings.ScheduleEnabled = Not _settings.ScheduleEnabled
        TrySaveSettings(showErrorDialog:=False)
        ' メニューの文言とダッシュボードも ResetScheduleTimer が書き換える
        ResetScheduleTimer()
        SetStatusMessage(If(_settings.ScheduleEnabled, "定期巡回を有効にしました。", "定期巡回を停止しました。"))
    End Sub

    Private Sub tsmiTrayExit_Click(sender As Object, e As EventArgs) Handles tsmiTrayExit.Click
        ' The flag is set before Close, so FormClosing skips the close-to-tray branch and the form
        ' really exits.
        _isExiting = True
        Close()
    End Sub

    Private Sub MainForm_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' While _isLoadingUi is set, for example during ShowFromTray, a minimize or restore does
        ' not hide the window to the tray.
        If _isLoadingUi Then Return
        If WindowState = FormWindowState.Minimized AndAlso _settings.MinimizeToTray Then
            HideToTray()
        End If
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' ×ボタンはトレイ格納の設定ならトレイへ（トレイメニューの［終了］を除く）
        If Not _isExiting AndAlso _settings.CloseToTray AndAlso e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            HideToTray()
            Return
        End If

        ' ウィンドウ配置を保存してから終了処理に入る（次回起動時に同じ位置・サイズで開く）
        CaptureWindowLayoutToSettings()
        TrySaveSettings(showErrorDialog:=False)
        ' Setting the flag here marks the form as exiting for other close reasons too, such as
        ' shutdown, once the close-to-tray branch has been passed.
        _isExiting = True
        ' Cancelling stops a running check. ExecuteCheckAsync then sees the form closing, skips
        ' saving, and its Finally block disposes _cts and sets it to Nothing.
        If _cts IsNot Nothing Then _cts.Cancel()
        ' Hiding the icon removes it from the tray as the form closes, so no dead icon stays
        ' behind.
        notifyIconMain.Visible = False
    End Sub

#End Region

End Class
