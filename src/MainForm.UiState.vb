Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports SiteHealthMonitor.Models
Imports SiteHealthMonitor.Services
Imports System.ComponentModel

Partial Public Class MainForm

    ''' <summary>
    ''' Returns the selected sites, or the focused site when no rows are selected, so commands still
    ''' act on the current row. The list is empty when neither exists.
    ''' </summary>
    Private Function GetSelectedSites() As List(Of MonitoredSite)
        ' Selected rows take priority over focus. The focused site is used only when
        ' GetSelectedRows reports nothing. With two rows selected and a third focused, the result
        ' holds just the two selected sites.
        Dim selectedSites As New List(Of MonitoredSite)()
        Dim selectedRows As Integer() = gvSites.GetSelectedRows()

        If selectedRows IsNot Nothing AndAlso selectedRows.Length > 0 Then
            For Each rowHandle As Integer In selectedRows
                ' Negative row handles are group rows, which have no MonitoredSite behind them.
                If rowHandle < 0 Then Continue For

                ' Handles that give no MonitoredSite are skipped, so the result can hold fewer
                ' sites than selectedRows has entries.
                Dim selectedSite As MonitoredSite = TryCast(gvSites.GetRow(rowHandle), MonitoredSite)
                If selectedSite IsNot Nothing Then
                    selectedSites.Add(selectedSite)
                End If
            Next
        Else
            Dim focusedSite As MonitoredSite = GetFocusedSite()
            If focusedSite IsNot Nothing Then
                selectedSites.Add(focusedSite)
            End If
        End If

        Return selectedSites
    End Function

    Private Sub FocusSiteById(siteId As String)
        ' A null or empty id leaves focus and selection unchanged, as does an id with no match.
        If String.IsNullOrEmpty(siteId) Then Return

        ' Data row handles run from 0 to DataRowCount - 1 in the grid's current sort and filter
        ' order, so i is also the handle focused below. A site hidden by the view's filter is not
        ' found.
        For i As Integer = 0 To gvSites.DataRowCount - 1
            Dim site As MonitoredSite = TryCast(gvSites.GetRow(i), MonitoredSite)
            ' Ids match only when they are exactly equal, case included.
            If site IsNot Nothing AndAlso String.Equals(site.Id, siteId, StringComparison.Ordinal) Then
                ' Clearing first leaves the matched site as the only selection.
                gvSites.ClearSelection()
                gvSites.FocusedRowHandle = i
                gvSites.SelectRow(i)
                ' Scrolls the grid so the newly focused row is on screen.
                gvSites.MakeRowVisible(i)
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Pass the edited site's id as excludeSiteId so it is not reported as a duplicate of itself. A
    ''' null or empty id checks every site.
    ''' </summary>
    Private Function IsDuplicateUrl(candidateUrl As String, excludeSiteId As String) As Boolean
        ' The candidate's key is built once, but each site's key is rebuilt on every call. The
        ' loop walks _sites and stops at the first match.
        Dim candidateKey As String = UrlNormalizer.BuildDuplicateKey(candidateUrl)

        For Each site As MonitoredSite In _sites
            ' Only the excluded site is skipped. Saving an edited site with its own current URL is
            ' not a duplicate, but another site whose key differs from it only in letter case is.
            If Not String.IsNullOrEmpty(excludeSiteId) AndAlso String.Equals(site.Id, excludeSiteId, StringComparison.Ordinal) Then Continue For
            ' Keys are compared ignoring case.
            If String.Equals(UrlNormalizer.BuildDuplicateKey(site.Url), candidateKey, StringComparison.OrdinalIgnoreCase) Then Return True
        Next

        Return False
    End Function

    Private Sub UpdateStatusIcons()
        If IsClosingOrDisposed() Then Return

        ' Only enabled sites count, and Critical takes precedence over Warning.
        Dim hasCritical As Boolean = _sites.Any(Function(s) s.IsEnabled AndAlso s.OverallStatus = OverallHealthStatus.Critical)
        Dim hasWarning As Boolean = _sites.Any(Function(s) s.IsEnabled AndAlso s.OverallStatus = OverallHealthStatus.Warning)

        Dim trayColor As System.Drawing.Color?
        Dim statusText As String

        ' Example: one enabled site at Critical and another at Warning gives the critical colour
        ' and text. A disabled Critical site on its own leaves the normal state.
        If hasCritical Then
            trayColor = ColorCriticalFg
            statusText = "異常・改ざん検知あり"
        ElseIf hasWarning Then
            trayColor = ColorWarningFg
            statusText = "警告あり：SSL期限・リダイレクト等"
        Else
            ' Nothing makes CreateTrayIcon fall back to its own normal colour.
            trayColor = Nothing
            statusText = "正常監視中"
        End If

        ' A new icon is built on every call, even when the state is unchanged. It is held in
        ' _currentTrayIcon until the next call disposes it.
        Dim newIcon As System.Drawing.Icon = AppIconLoader.CreateTrayIcon(trayColor)
        Dim oldIcon As System.Drawing.Icon = _currentTrayIcon
        ' The old icon is disposed only after the tray has switched to the new one.
        _currentTrayIcon = newIcon

        If newIcon IsNot Nothing Then
            notifyIconMain.Icon = newIcon
        End If

        ' On .NET Framework, NotifyIcon.Text throws ArgumentException above 63 characters, so this
        ' name plus status must stay under that limit.
        notifyIconMain.Text = String.Format("{0}（{1}）", AppShortName, statusText)

        If oldIcon IsNot Nothing Then
            oldIcon.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' gvSites のフォーカス行のサイト。行が無い、またはデータ行でない場合は Nothing。
    ''' </summary>
    Private Function GetFocusedSite() As MonitoredSite
        Return TryCast(gvSites.GetRow(gvSites.FocusedRowHandle), MonitoredSite)
    End Function

    Private Function GetFocusedHistoryEntry() As MonitorHistoryEntry
        Return TryCast(gvHistory.GetRow(gvHistory.FocusedRowHandle), MonitorHistoryEntry)
    End Function

    ''' <summary>
    ''' ダッシュボード帯（定期監視の稼働状態・次回自動巡回・件数ピル）を現在の状態で描き直す。
    ''' </summary>
    Private Sub UpdateDashboardStrip()
        If IsClosingOrDisposed() Then Return

        ' A running check takes precedence over the schedule. Even with the schedule enabled, the
        ' label reads as running until _isChecking is cleared.
        If _isChecking Then
            lblMonitorState.Text = "監視チェック実行中..."
            lblMonitorState.Appearance.ForeColor = ColorRunningBlue
            lblMonitorState.ImageOptions.SvgImage = SvgIconProvider.GetIcon(AppIcon.StatusDotRunning)
        ElseIf _settings.ScheduleEnabled Then
            lblMonitorState.Text = String.Format("定期監視：稼働中（{0}時間ごと）", _settings.ScheduleIntervalHours)
            lblMonitorState.Appearance.ForeColor = ColorHealthyFg
            lblMonitorState.ImageOptions.SvgImage = SvgIconProvider.GetIcon(AppIcon.StatusDotActive)
        Else
            lblMonitorState.Text = "定期監視：停止中"
            lblMonitorState.Appearance.ForeColor = ColorMutedFg
            lblMonitorState.ImageOptions.SvgImage = SvgIconProvider.GetIcon(AppIcon.StatusDotIdle)
        End If

        ' When the schedule is enabled but no next run time is set yet, the stopped text is shown.
        If _settings.ScheduleEnabled AndAlso _nextScheduledRunAt.HasValue Then
            ' Only hour and minute are shown, so a run due on a later day looks the same as one
            ' due today.
            lblNextRunDetail.Text = String.Format("次回自動巡回：{0:HH:mm}", _nextScheduledRunAt.Value)
        Else
            lblNextRunDetail.Text = "次回自動巡回：停止中（上部の［詳細設定］から有効化できます）"
        End If

        ' 異常・警告・正常は監視有効のサイトだけを数え、登録は全サイトを数える。
        Dim enabledSites As IEnumerable(Of MonitoredSite) = _sites.Where(Function(s) s.IsEnabled)
        ' enabledSites is a deferred query, so each Count walks _sites again and sees the list as
        ' it is at that moment.
        SetStatusPill(pnlPillCritical, lblPillCritical, "異常", enabledSites.Count(Function(s) s.OverallStatus = OverallHealthStatus.Critical),
                      ColorCriticalBg, ColorCriticalFg, ColorCriticalBorder, ColorMutedFg)
        SetStatusPill(pnlPillWarning, lblPillWarning, "警告", enabledSites.Count(Function(s) s.OverallStatus = OverallHealthStatus.Warning),
                      ColorWarningBg, ColorWarningFg, ColorWarningBorder, ColorMutedFg)
        ' The healthy pill passes its own colour for zero, so its number keeps the healthy colour
        ' even at zero. The critical and warning numbers turn muted at zero.
        SetStatusPill(pnlPillHealthy, lblPillHealthy, "正常", enabledSites.Count(Function(s) s.OverallStatus = OverallHealthStatus.Healthy),
                      ColorHealthyBg, ColorHealthyFg, ColorHealthyBorder, ColorHealthyFg)
        ' The total counts disabled sites too. With 5 sites of which 2 are disabled, the three
        ' pills add up to at most 3 while this shows 5.
        lblPillTotal.Text = String.Format("<color=#64748B>登録</color>  <b>{0}件</b>", _sites.Count)
    End Sub

    ''' <summary>
    ''' 件数が 1 件以上のピルだけを重要度の色で塗り、0 件のピルは既定の見た目に戻す。
    ''' </summary>
    Private Shared Sub SetStatusPill(panel As PanelControl, label As LabelControl, caption As String, count As Integer,
                                     backColor As Color, foreColor As Color, borderColor As Color, zeroCountColor As Color)
        ' Example: count 0 with the critical colours gives muted number text and a panel without
        ' its own background or border. Count 2 gives the critical colours on both.
        Dim hasCount As Boolean = count > 0
        label.Text = String.Format("<color=#64748B>{0}</color>  <b><color={1}>{2}件</color></b>",
                                   caption, ColorTranslator.ToHtml(If(hasCount, foreColor, zeroCountColor)), count)
        ' With the AppearanceObject shown, setting BackColor and BorderColor turns their Use
        ' options on. The Use flags must therefore be set after the colours, or a zero-count pill
        ' would stay coloured.
        panel.Appearance.BackColor = backColor
        panel.Appearance.BorderColor = borderColor
        panel.Appearance.Options.UseBackColor = hasCount
        panel.Appearance.Options.UseBorderColor = hasCount
    End Sub

    ''' <summary>
    ''' デザイナで無効にしてある操作を、チェック実行中かどうか・選択・履歴の有無から有効/無効にする。
    ''' サイトを変更する操作はチェック実行中は無効。
    ''' </summary>
    Private Sub UpdateButtonStates()
        If IsClosingOrDisposed() Then Return

        ' All inputs are read once up front. Because GetSelectedSites falls back to the focused
        ' row, a focused site counts as a selection even when no rows are selected.
        Dim isIdle As Boolean = Not _isChecking
        Dim selectedSites As List(Of MonitoredSite) = GetSelectedSites()
        Dim hasSelection As Boolean = selectedSites.Count > 0
        Dim hasFocusedSite As Boolean = GetFocusedSite() IsNot Nothing
        Dim hasEnabledSite As Boolean = _sites.Any(Function(s) s.IsEnabled)
        Dim hasFocusedHistory As Boolean = GetFocusedHistoryEntry() IsNot Nothing

        ' Check all needs at least one enabled site, so a list of only disabled sites leaves it
        ' off.
        bbiCheckAll.Enabled = isIdle AndAlso hasEnabledSite
        tsmiTrayCheckAll.Enabled = isIdle AndAlso hasEnabledSite
        bbiCheckSelected.Enabled = isIdle AndAlso hasSelection
        ' 停止を要求した後は、チェックが終わるまで無効のまま
        bbiCancelCheck.Enabled = _isChecking AndAlso _cts IsNot Nothing AndAlso Not _cts.IsCancellationRequested

        ' Edit works on the focused site only, while delete and toggle act on the whole selection
        ' list.
        bbiEditSite.Enabled = isIdle AndAlso hasFocusedSite
        bbiDeleteSite.Enabled = isIdle AndAlso hasSelection
        bbiToggleSiteEnabled.Enabled = isIdle AndAlso hasSelection
        ' Approve and reset turn on when at least one selected site qualifies, not only when all
        ' do.
        bbiApproveSelected.Enabled = isIdle AndAlso selectedSites.Any(Function(s) s.CanApproveCurrentState)
        bbiResetBaseline.Enabled = isIdle AndAlso selectedSites.Any(Function(s) s.HasBaseline)
        ' These only read the focused site, so they stay usable while a check is running.
        bbiShowSiteDetail.Enabled = hasFocusedSite
        bbiOpenInBrowser.Enabled = hasFocusedSite
        bbiCopyUrl.Enabled = hasFocusedSite
        ' Report export counts all sites, disabled ones included.
        bbiExportReportCsv.Enabled = _sites.Count > 0

        ' Export follows the filtered history while clear follows the full history. A filter that
        ' hides every entry turns export off but leaves clear on.
        bbiExportHistoryCsv.Enabled = _filteredHistory.Count > 0
        bbiClearHistory.Enabled = _allHistory.Count > 0
        bbiHistFocusSite.Enabled = hasFocusedHistory
        bbiHistOpenUrl.Enabled = hasFocusedHistory
        bbiHistCopyUrl.Enabled = hasFocusedHistory
        bbiHistCopyRow.Enabled = hasFocusedHistory
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure the base form is disposed even if disposing the components throws.
        Try
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
