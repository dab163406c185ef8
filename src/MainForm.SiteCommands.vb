' Implements the main form's site and history commands: approving or resetting baselines, enabling
' or disabling sites, adding, editing and deleting sites, CSV import and export, filtering and
' clearing history, the schedule timer, and grid painting. The commands share _sites, _allHistory,
' _filteredHistory and _settings. Each one that changes data first updates the model objects, then
' saves through TrySaveSites or TrySaveHistory, then refreshes the grid, dashboard strip, status
' icons and button states, and ends with a status-bar message. The toggle, add, edit, delete,
' import and baseline-reset commands return immediately while _isChecking is set.
Imports System.ComponentModel
Imports DevExpress.Data
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports SiteHealthMonitor.Models
Imports SiteHealthMonitor.Services

Partial Public Class MainForm

    ''' <summary>
    ''' Returns True only when at least one site was actually approved. The targets are first
    ''' narrowed to sites whose CanApproveCurrentState is true, so the confirmation counts only
    ''' those. For example, with three selected sites of which two are approvable, the prompt asks
    ''' about 2 sites.
    ''' </summary>
    Private Function ApproveSites(targets As List(Of MonitoredSite)) As Boolean
        Dim approvable As List(Of MonitoredSite) = targets.Where(Function(s) s.CanApproveCurrentState).ToList()
        If approvable.Count = 0 Then
            ' Refreshes button states even though nothing is done, so the commands reflect the
            ' current selection.
            UpdateButtonStates()
            Return False
        End If

        Dim message As String = If(approvable.Count = 1,
            String.Format("「{0}」の現在のページ状態を正常な比較基準として承認しますか？", approvable(0).SiteName),
            String.Format("選択された {0} 件のサイトの現在のページ状態を正常な比較基準として一括承認しますか？", approvable.Count))
        If XtraMessageBox.Show(Me, message, "現在の状態を正常として承認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return False
        End If

        Dim approvedCount As Integer = 0
        For Each site As MonitoredSite In approvable
            ' ApproveCurrentAsBaseline can return False. Only sites it accepts are counted and get
            ' a history entry.
            If site.ApproveCurrentAsBaseline() Then
                approvedCount += 1
                ' Inserting at index 0 keeps _allHistory newest-first. TrimHistoryInMemory depends
                ' on this because it cuts entries from the tail.
                _allHistory.Insert(0, MonitorHistoryEntry.CreateApprovalEntry(site))
            End If
        Next

        If approvedCount > 0 Then
            ' Trimming happens before the filter is rebuilt, so entries dropped here never reach
            ' the filtered history grid.
            TrimHistoryInMemory()
            ApplyHistoryFilter()
            TrySaveSites(True)
            TrySaveHistory(False)
            gvSites.RefreshData()
            UpdateDashboardStrip()
            UpdateStatusIcons()
            UpdateButtonStates()
            SetStatusMessage(String.Format("{0} 件のサイトの現在状態を正常な比較基準として承認しました。", approvedCount))
            Return True
        End If
        Return False
    End Function

    Private Sub ResetSelectedBaselines()
        If _isChecking Then Return

        ' Only sites that already have a baseline are reset, so the count in the prompt and the
        ' final message excludes sites without one.
        Dim targets As List(Of MonitoredSite) = GetSelectedSites().Where(Function(s) s.HasBaseline).ToList()
        If targets.Count = 0 Then
            UpdateButtonStates()
            Return
        End If

        Dim message As String = If(targets.Count = 1,
            String.Format("「{0}」の改ざん検知の比較基準をリセットしますか？{1}次回の監視チェック結果が新しい基準として登録されます。", targets(0).SiteName, Environment.NewLine),
            String.Format("選択された {0} 件のサイトの改ざん検知の比較基準をリセットしますか？{1}次回の監視チェック結果が新しい基準として登録されます。", targets.Count, Environment.NewLine))
        If XtraMessageBox.Show(Me, message, "比較基準のリセット確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return
        End If

        For Each site As MonitoredSite In targets
            ' After the reset, the status is set to Unchecked and the summary text is replaced, so
            ' the grid stops showing a result that was judged against the discarded baseline.
            ' History entries are left as they are.
            site.ResetBaseline()
            site.OverallStatus = OverallHealthStatus.Unchecked
            site.LastSummaryMessage = "比較基準をリセットしました。再チェックを実行してください。"
        Next

        TrySaveSites(True)
        gvSites.RefreshData()
        UpdateDashboardStrip()
        UpdateStatusIcons()
        UpdateButtonStates()
        SetStatusMessage(String.Format("{0} 件のサイトの改ざん検知の比較基準をリセットしました。", targets.Count))
    End Sub

    Private Sub ToggleSelectedSitesEnabled()
        If _isChecking Then Return

        Dim targets As List(Of MonitoredSite) = GetSelectedSites()
        If targets.Count = 0 Then Return

        ' If any selected site is disabled, all of them are enabled; only when every one is
        ' already enabled are they all disabled. For example, two enabled and one disabled site
        ' all become enabled. No confirmation is asked.
        Dim newEnabled As Boolean = targets.Any(Function(s) Not s.IsEnabled)
        For Each site As MonitoredSite In targets
            site.IsEnabled = newEnabled
        Next

        TrySaveSites(True)
        gvSites.RefreshData()
        UpdateDashboardStrip()
        UpdateStatusIcons()
        UpdateButtonStates()
        SetStatusMessage(String.Format("{0} 件のサイトを「監視{1}」へ切り替えました。", targets.Count, If(newEnabled, "有効", "無効")))
    End Sub

    Private Sub bbiAddSite_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiAddSite.ItemClick
        AddNewSite()
    End Sub

    Private Sub AddNewSite()
        If _isChecking Then Return

        ' Passing Nothing as the excluded id makes every URL already in the list count as a
        ' duplicate for a new site.
        Using dialog As New SiteEditDialog(Nothing, Function(url As String) IsDuplicateUrl(url, Nothing))
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return

            Dim site As New MonitoredSite() With {
                .SiteName = dialog.ResultSiteName,
                .Url = dialog.ResultUrl,
                .IsEnabled = dialog.ResultEnabled,
                .Memo = dialog.ResultMemo,
                .CustomExcludeRegex = dialog.ResultCustomExcludeRegex,
                .CreatedAt = DateTime.Now
            }
            ' The new site is added to _sites before saving. FocusSiteById then uses its Id to
            ' move the grid focus to the new row.
            _sites.Add(site)
            TrySaveSites(True)
            UpdateDashboardStrip()
            UpdateButtonStates()
            FocusSiteById(site.Id)
            SetStatusMessage(String.Format("監視サイト「{0}」を追加しました。上部の［チェック開始］で診断を実行できます。", site.SiteName))
        End Using
    End Sub

    Private Sub bbiEditSite_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiEditSite.ItemClick
        EditFocusedSite()
    End Sub

    Private Sub gvSites_DoubleClick(sender As Object, e As EventArgs) Handles gvSites.DoubleClick
        ' The hit test uses the current mouse position converted to grid coordinates.
        ' Double-clicks outside a row, or on the enable checkbox column, do not open the detail
        ' dialog, so clicking the checkbox does not also open it.
        Dim hitInfo As GridHitInfo = gvSites.CalcHitInfo(gridSites.PointToClient(Control.MousePosition))
        If hitInfo.InRow AndAlso hitInfo.Column IsNot colSiteEnabled Then
            ShowFocusedSiteDetailDialog()
        End If
    End Sub

    Private Sub EditFocusedSite()
        If _isChecking Then Return

        Dim site As MonitoredSite = GetFocusedSite()
        If site Is Nothing Then
            UpdateButtonStates()
            Return
        End If

        ' The duplicate check excludes this site's own Id, so saving with an unchanged URL is not
        ' treated as a duplicate.
        Using dialog As New SiteEditDialog(site, Function(url As String) IsDuplicateUrl(url, site.Id))
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return

            ' This comparison must run before site.CustomExcludeRegex is overwritten below,
            ' because it compares the old text with the dialog result. It is ordinal and
            ' order-sensitive: reordering lines counts as a change, but editing only comments or
            ' blank lines does not.
            Dim patternsChanged As Boolean = Not GetEffectiveExcludePatterns(site.CustomExcludeRegex).SequenceEqual(GetEffectiveExcludePatterns(dialog.ResultCustomExcludeRegex), StringComparer.Ordinal)
            Dim shouldResetBaseline As Boolean = False
            ' The prompt appears only when the effective patterns changed, the URL did not, and a
            ' baseline exists. A URL change resets the baseline anyway, without asking, and a site
            ' without a baseline has nothing to reset.
            If patternsChanged AndAlso Not dialog.IsUrlChanged AndAlso site.HasBaseline Then
                shouldResetBaseline = XtraMessageBox.Show(Me,
                    "除外パターンを変更すると、これまでの比較基準とは正しく比較できなくなります。" & Environment.NewLine &
                    "比較基準をリセットし、次回チェック時点のページを新しい基準として登録してよろしいですか？" & Environment.NewLine & Environment.NewLine &
                    "※次回チェックの時点で改ざんされていないか、ページの内容も確認してください。" & Environment.NewLine &
                    "※［いいえ］を選ぶと基準を残します。次回チェックで変更ありと表示された場合は、内容を確認して「正常として承認」してください。",
                    "改ざん検知の比較基準リセット確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
            End If

            site.SiteName = dialog.ResultSiteName
            site.Url = dialog.ResultUrl
            site.IsEnabled = dialog.ResultEnabled
            site.Memo = dialog.ResultMemo
            site.CustomExcludeRegex = dialog.ResultCustomExcludeRegex

            ' The URL check takes priority, so a URL change always resets the baseline with its
            ' own message, whatever was answered about the patterns.
            If dialog.IsUrlChanged Then
                site.ResetBaseline()
                site.OverallStatus = OverallHealthStatus.Unchecked
                site.LastSummaryMessage = "URL変更のため比較基準をリセットしました。再チェックを実行してください。"
            ElseIf shouldResetBaseline Then
                site.ResetBaseline()
                site.OverallStatus = OverallHealthStatus.Unchecked
                site.LastSummaryMessage = "除外パターンの変更に合わせて比較基準をリセットしました。再チェックで新しい基準を登録します。"
            End If

            TrySaveSites(True)
            gvSites.RefreshData()
            UpdateDashboardStrip()
            UpdateStatusIcons()
            UpdateButtonStates()
            SetStatusMessage(String.Format("監視サイト「{0}」を更新しました。", site.SiteName))
        End Using
    End Sub

    ''' <summary>
    ''' Normalizes CRLF to LF, splits on LF, trims each line, and drops empty lines and lines
    ''' starting with "#". A null input gives an empty list. Because lines are trimmed before the
    ''' "#" test, "  # note" is also dropped. For example, "a \r\n# x\r\n\r\nb" yields ["a", "b"].
    ''' </summary>
    Private Shared Function GetEffectiveExcludePatterns(patternText As String) As List(Of String)
        Dim lines As String() = If(patternText, String.Empty).Replace(vbCrLf, vbLf).Split(vbLf(0))
        Return lines.Select(Function(line) line.Trim()) _
                    .Where(Function(line) line.Length > 0 AndAlso Not line.StartsWith("#", StringComparison.Ordinal)) _
                    .ToList()
    End Function

    Private Sub bbiDeleteSite_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiDeleteSite.ItemClick
        DeleteSelectedSites()
    End Sub

    Private Sub DeleteSelectedSites()
        If _isChecking Then Return

        Dim targets As List(Of MonitoredSite) = GetSelectedSites()
        If targets.Count = 0 Then
            UpdateButtonStates()
            Return
        End If

        Dim message As String = If(targets.Count = 1,
            String.Format("監視サイト「{0}」を削除してもよろしいですか？", targets(0).SiteName),
            String.Format("選択された {0} 件の監視サイトを削除してもよろしいですか？", targets.Count))
        If XtraMessageBox.Show(Me, message, "削除の確認", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
            Return
        End If

        For Each site As MonitoredSite In targets
            ' Sites are removed from _sites by reference. History entries for deleted sites stay
            ' in _allHistory.
            _sites.Remove(site)
        Next

        TrySaveSites(True)
        UpdateDashboardStrip()
        UpdateStatusIcons()
        UpdateButtonStates()
        SetStatusMessage(String.Format("{0} 件の監視サイトを削除しました。", targets.Count))
    End Sub

    Private Sub bbiImportCsv_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiImportCsv.ItemClick
        ImportSitesCsv()
    End Sub

    Private Sub ImportSitesCsv()
        If _isChecking Then Return

        Using dialog As New OpenFileDialog()
            dialog.Title = "監視URL一覧のCSVファイルを選択"
            dialog.Filter = "CSVファイル (*.csv)|*.csv|テキストファイル (*.txt)|*.txt|すべてのファイル (*.*)|*.*"
            ' Both import and export start in a remembered directory, but they store separate
            ' settings (LastCsvImportDirectory and LastCsvExportDirectory).
            dialog.InitialDirectory = ResolveInitialDirectory(_settings.LastCsvImportDirectory)
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return

            ' The directory is remembered before the import is tried, so it is kept even when the
            ' file later fails to import.
            RememberCsvImportDirectory(dialog.FileName)

            Try
                ' The service receives the current _sites so it can count duplicates as skipped.
                ' It returns only the new sites, which this loop appends.
                Dim result As CsvImportResult = _csvService.ImportSitesFromCsv(dialog.FileName, _sites)
                For Each site As MonitoredSite In result.ImportedSites
                    _sites.Add(site)
                Next

                ' Saving and the UI refresh are skipped when nothing was imported. The result
                ' dialog is still shown, so the duplicate and invalid counts are reported even
                ' when zero sites were added.
                If result.ImportedSites.Count > 0 Then
                    TrySaveSites(True)
                    UpdateDashboardStrip()
                    UpdateButtonStates()
                End If

                Dim message As String = String.Format("CSV取込が完了しました。{0}{0}・新規追加：{1} 件{0}・重複スキップ：{2} 件{0}・形式不正スキップ：{3} 件",
                    Environment.NewLine, result.ImportedSites.Count, result.SkippedDuplicateCount, result.SkippedInvalidCount)
                XtraMessageBox.Show(Me, message, "CSV取込結果", MessageBoxButtons.OK, MessageBoxIcon.Information)
                SetStatusMessage(String.Format("CSVから {0} 件の監視サイトを取り込みました。", result.ImportedSites.Count))
            Catch ex As Exception
                Dim errorMessage As String = UserFriendlyErrorHelper.FormatFileError("CSVファイルの読み込み", dialog.FileName, ex)
                XtraMessageBox.Show(Me, errorMessage, "CSV取込エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    Private Sub bbiExportReportCsv_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiExportReportCsv.ItemClick
        ExportSitesReportCsv()
    End Sub

    Private Sub ExportSitesReportCsv()
        ' With no sites there is nothing to report, so only the button states are refreshed.
        If _sites.Count = 0 Then
            UpdateButtonStates()
            Return
        End If

        Using dialog As New SaveFileDialog()
            dialog.Title = "監視状況レポート（CSV）の保存先を選択"
            dialog.Filter = "CSVファイル (*.csv)|*.csv"
            dialog.InitialDirectory = ResolveInitialDirectory(_settings.LastCsvExportDirectory)
            ' The default file name carries a timestamp in the form yyyyMMdd_HHmmss, so repeated
            ' exports do not suggest the same name.
            dialog.FileName = String.Format("SiteHealthReport_{0:yyyyMMdd_HHmmss}.csv", DateTime.Now)
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return

            RememberCsvExportDirectory(dialog.FileName)

            Try
                _csvService.ExportSitesReportCsv(dialog.FileName, _sites)
                XtraMessageBox.Show(Me, "Excelで開けるCSVレポートを出力しました。" & Environment.NewLine & dialog.FileName, "出力完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                Dim errorMessage As String = UserFriendlyErrorHelper.FormatFileError("CSVレポートの出力", dialog.FileName, ex)
                XtraMessageBox.Show(Me, errorMessage, "CSV出力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    Private Sub bbiExportHistoryCsv_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiExportHistoryCsv.ItemClick
        ExportHistoryReportCsv()
    End Sub

    Private Sub ExportHistoryReportCsv()
        ' The export uses _filteredHistory, so the file contains only the rows the current history
        ' filter shows, not all of _allHistory.
        If _filteredHistory.Count = 0 Then
            UpdateButtonStates()
            Return
        End If

        Using dialog As New SaveFileDialog()
            dialog.Title = "監視履歴ログ（CSV）の保存先を選択"
            dialog.Filter = "CSVファイル (*.csv)|*.csv"
            dialog.InitialDirectory = ResolveInitialDirectory(_settings.LastCsvExportDirectory)
            dialog.FileName = String.Format("SiteMonitorHistory_{0:yyyyMMdd_HHmmss}.csv", DateTime.Now)
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return

            RememberCsvExportDirectory(dialog.FileName)

            Try
                _csvService.ExportHistoryReportCsv(dialog.FileName, _filteredHistory)
                XtraMessageBox.Show(Me, "監視履歴ログをCSVファイルで出力しました。" & Environment.NewLine & dialog.FileName, "出力完了", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                Dim errorMessage As String = UserFriendlyErrorHelper.FormatFileError("監視履歴CSVの出力", dialog.FileName, ex)
                XtraMessageBox.Show(Me, errorMessage, "履歴CSV出力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    Private Sub bbiClearHistory_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiClearHistory.ItemClick
        ClearHistory()
    End Sub

    Private Sub ClearHistory()
        If _allHistory.Count = 0 Then
            UpdateButtonStates()
            Return
        End If

        If XtraMessageBox.Show(Me, "保存されている監視履歴ログをすべて削除してもよろしいですか？", "履歴クリアの確認", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
            Return
        End If

        ' After clearing, the filter is reapplied so the bound history grid empties at once, and
        ' then the empty history is saved.
        _allHistory.Clear()
        ApplyHistoryFilter()
        TrySaveHistory(True)
        UpdateButtonStates()
        SetStatusMessage("監視履歴ログをすべてクリアしました。")
    End Sub

    Private Sub beiHistoryFilter_EditValueChanged(sender As Object, e As EventArgs) Handles beiHistoryFilter.EditValueChanged
        ApplyHistoryFilter()
        UpdateButtonStates()
    End Sub

    Private Sub ApplyHistoryFilter()
        ' A null or non-string EditValue falls back to "show all". Any filter text other than the
        ' two recognized values leaves include True, so every entry is shown.
        Dim filter As String = If(TryCast(beiHistoryFilter.EditValue, String), "すべて表示")

        ' With change events off, Clear and each Add do not notify the bound grid one by one. The
        ' Finally block turns events back on and raises a single reset, even if the loop throws.
        _filteredHistory.RaiseListChangedEvents = False
        Try
            _filteredHistory.Clear()
            For Each entry As MonitorHistoryEntry In _allHistory
                Dim include As Boolean = True
                If String.Equals(filter, "異常・警告のみ", StringComparison.Ordinal) Then
                    include = entry.OverallStatus = OverallHealthStatus.Critical OrElse entry.OverallStatus = OverallHealthStatus.Warning
                ElseIf String.Equals(filter, "改ざん検知のみ", StringComparison.Ordinal) Then
                    ' Tamper filtering compares the entry's display text exactly (ordinal), so it
                    ' matches only entries whose TamperStatusDisplay is exactly that string.
                    include = String.Equals(entry.TamperStatusDisplay, "改ざん検知！", StringComparison.Ordinal)
                End If

                If include Then
                    _filteredHistory.Add(entry)
                End If
            Next
        Finally
            _filteredHistory.RaiseListChangedEvents = True
            _filteredHistory.ResetBindings()
        End Try
    End Sub

    Private Sub TrimHistoryInMemory()
        ' A floor of 100 applies whatever the setting says: a setting of 50 still keeps 100
        ' entries. With 120 entries and a limit of 100, RemoveRange(100, 20) drops the 20 oldest
        ' at the tail.
        Dim maxEntries As Integer = Math.Max(100, _settings.MaxHistoryEntries)
        If _allHistory.Count > maxEntries Then
            _allHistory.RemoveRange(maxEntries, _allHistory.Count - maxEntries)
        End If
    End Sub

    Private Sub ResetScheduleTimer()
        If _settings.ScheduleEnabled Then
            ' The next run time is counted from now, so calling this method again restarts the
            ' interval. The tray menu text shows the current state and the action that clicking
            ' would take.
            _nextScheduledRunAt = DateTime.Now.AddHours(_settings.ScheduleIntervalHours)
            tmrSchedule.Start()
            tsmiTrayToggleSchedule.Text = String.Format("定期巡回：ON（{0}時間ごと）→ 停止する", _settings.ScheduleIntervalHours)
        Else
            _nextScheduledRunAt = Nothing
            tmrSchedule.Stop()
            tsmiTrayToggleSchedule.Text = "定期巡回：停止中 → 有効にする"
        End If

        UpdateDashboardStrip()
    End Sub

    Private Sub MainForm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        ' Skipped while _isLoadingUi is set, so resizes made while the UI is being loaded are not
        ' captured into settings and saved.
        If _isLoadingUi Then Return
        CaptureWindowLayoutToSettings()
        TrySaveSettings(False)
    End Sub

    Private Sub gvSites_CustomDrawEmptyForeground(sender As Object, e As CustomDrawEventArgs) Handles gvSites.CustomDrawEmptyForeground
        ' Draws the guidance text only when the site grid has no data rows, and only if the area
        ' is at least 100 by 60 pixels.
        If gvSites.DataRowCount > 0 Then Return

        Dim bounds As Rectangle = e.Bounds
        If bounds.Width < 100 OrElse bounds.Height < 60 Then Return

        Using titleFont As New Font("Yu Gothic UI", 11.5F, FontStyle.Bold)
            Using bodyFont As New Font("Yu Gothic UI", 9.5F, FontStyle.Regular)
                Using titleBrush As New SolidBrush(Color.FromArgb(30, 41, 59))
                    Using bodyBrush As New SolidBrush(ColorMutedFg)
                        Using format As New StringFormat()
                            format.Alignment = StringAlignment.Center
                            format.LineAlignment = StringAlignment.Center

                            ' The title sits just above the vertical midpoint, with the body text
                            ' below it. For a height of 300, centerY is Top+128, so the title
                            ' rectangle starts at Top+102 and the body at Top+134. For a height of
                            ' 80, the 40-pixel minimum gives centerY = Top+40.
                            Dim centerY As Integer = bounds.Top + Math.Max(40, bounds.Height \ 2 - 22)
                            Dim titleRect As New Rectangle(bounds.Left + 24, centerY - 26, bounds.Width - 48, 30)
                            Dim bodyRect As New Rectangle(bounds.Left + 24, centerY + 6, bounds.Width - 48, 46)

                            e.Graphics.DrawString("監視対象のWebサイトがまだ登録されていません", titleFont, titleBrush, titleRect, format)
                            e.Graphics.DrawString("上部の［サイト追加］または［CSV取込］からURLを登録すると、［チェック開始］を実行できるようになります。" & Environment.NewLine &
                                                  "チェック後は行のダブルクリックまたは右クリックから、死活・SSL・改ざんの詳細を確認できます。",
                                                  bodyFont, bodyBrush, bodyRect, format)
                        End Using
                    End Using
                End Using
            End Using
        End Using
    End Sub

    Private Sub gvSites_RowStyle(sender As Object, e As RowStyleEventArgs) Handles gvSites.RowStyle
        ' Negative row handles are not data rows, so they keep the default appearance.
        If e.RowHandle < 0 Then Return

        Dim site As MonitoredSite = TryCast(gvSites.GetRow(e.RowHandle), MonitoredSite)
        If site Is Nothing Then Return

        ' A disabled site only gets muted text, whatever its last status. Statuses other than the
        ' three handled below, such as Unchecked, keep the default colors.
        If Not site.IsEnabled Then
            e.Appearance.ForeColor = ColorMutedFg
            Return
        End If

        Select Case site.OverallStatus
            Case OverallHealthStatus.Critical
                e.Appearance.BackColor = ColorCriticalBg
                e.Appearance.ForeColor = ColorCriticalFg
            Case OverallHealthStatus.Warning
                e.Appearance.BackColor = ColorWarningBg
                e.Appearance.ForeColor = ColorWarningFg
            Case OverallHealthStatus.Healthy
                e.Appearance.BackColor = ColorHealthyBg
                e.Appearance.ForeColor = ColorHealthyFg
        End Select
    End Sub

    Private Sub gvHistory_RowStyle(sender As Object, e As RowStyleEventArgs) Handles gvHistory.RowStyle
        If e.RowHandle < 0 Then Return

        Dim entry As MonitorHistoryEntry = TryCast(gvHistory.GetRow(e.RowHandle), MonitorHistoryEntry)
        If entry Is Nothing Then Return

        ' History rows use the same status palette as the site grid. There is no enabled check
        ' here, because an entry records the status from its own time.
        Select Case entry.OverallStatus
            Case OverallHealthStatus.Critical
                e.Appearance.BackColor = ColorCriticalBg
                e.Appearance.ForeColor = ColorCriticalFg
            Case OverallHealthStatus.Warning
                e.Appearance.BackColor = ColorWarningBg
                e.Appearance.ForeColor = ColorWarningFg
            Case OverallHealthStatus.Healthy
                e.Appearance.BackColor = ColorHealthyBg
                e.Appearance.ForeColor = ColorHealthyFg
        End Select
    End Sub

    ''' <summary>
    ''' One handler serves both grids, so a focus change in either one refreshes the command
    ''' buttons.
    ''' </summary>
    Private Sub gvSites_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles gvSites.FocusedRowChanged, gvHistory.FocusedRowChanged
        UpdateButtonStates()
    End Sub

    Private Sub gvSites_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles gvSites.SelectionChanged
        UpdateButtonStates()
    End Sub

    Private Sub gvSites_CellValueChanging(sender As Object, e As CellValueChangedEventArgs) Handles gvSites.CellValueChanging
        ' CellValueChanging fires while the checkbox is being edited, before the value is
        ' committed. Writing IsEnabled here makes the toggle take effect and be saved at once.
        If e.Column Is colSiteEnabled AndAlso e.RowHandle >= 0 Then
            Dim site As MonitoredSite = TryCast(gvSites.GetRow(e.RowHandle), MonitoredSite)
            ' The Boolean type test guards against a null or non-Boolean editor value before CBool
            ' is called.
            If site IsNot Nothing AndAlso TypeOf e.Value Is Boolean Then
                site.IsEnabled = CBool(e.Value)
                TrySaveSites(False)
                UpdateDashboardStrip()
                UpdateStatusIcons()
                UpdateButtonStates()
                ' Repainting the row applies the muted or status styling from gvSites_RowStyle for
                ' the new enabled state.
                gvSites.RefreshRow(e.RowHandle)
            End If
        End If
    End Sub
End Class
