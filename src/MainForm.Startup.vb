' Holds the main form's startup and shared plumbing. It attaches title-and-text tooltips to ribbon
' buttons and dashboard labels, and it sizes the dashboard strip and grid rows for the current
' DPI. It loads settings, sites and history from the repository and saves them back, reporting
' failures without throwing. While OnLoad and LoadInitialData run, the _isLoadingUi flag is raised
' so that bounds capture ignores the window moves and resizes they cause. Loading replaces
' settings first, then sites, then history, and only afterwards rebuilds the schedule timer from
' the settings just loaded. Ribbon clicks are routed to the settings, detail, cancel and approval
' actions, and check results are summarized as a tray balloon.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports SiteHealthMonitor.Models
Imports SiteHealthMonitor.Services

Partial Public Class MainForm

    ''' <summary>
    ''' Takes the icon from the provider and sets the colorization mode to Default for each bar item
    ''' it is given.
    ''' </summary>
    Private Shared Sub SetBarItemSvgIcon(item As BarItem, iconType As AppIcon)
        item.ImageOptions.SvgImage = SvgIconProvider.GetIcon(iconType)
        item.ImageOptions.SvgImageColorizationMode = SvgImageColorizationMode.Default
    End Sub

    ''' <summary>
    ''' Gives each ribbon button and dashboard pill a tooltip with a bold title and a longer
    ''' description. Each call dereferences the designer-created item, so this must run after those
    ''' items exist.
    ''' </summary>
    Private Sub ConfigureAllButtonToolTips()
        SetBarItemSuperTip(bbiCheckAll,
            "チェック開始（全件 / F5）",
            "監視が有効なすべての登録サイトについて、稼働状況・応答速度・SSL有効期限・ページ改ざんを一括チェックします。")

        SetBarItemSuperTip(bbiCheckSelected,
            "選択のみチェック",
            "監視サイト一覧で選択されているサイト（複数選択可）のみを対象にチェックを実行します。")

        SetBarItemSuperTip(bbiCancelCheck,
            "チェック停止",
            "実行中の監視チェックを安全に中断します。中断時点で完了済みの結果はそのまま保持されます。")

        SetBarItemSuperTip(bbiAddSite,
            "サイト追加 (Ctrl+N)",
            "新しい監視対象サイトのURL・サイト名・管理メモ・改ざん検知の除外設定を登録します（登録数無制限・自動保存）。")

        SetBarItemSuperTip(bbiEditSite,
            "選択中サイトを編集 (F2)",
            "一覧で選択しているサイトのURL・サイト名・有効/無効・管理メモ・除外設定を編集します。")

        SetBarItemSuperTip(bbiDeleteSite,
            "選択中サイトを削除",
            "一覧で選択しているサイト（複数選択可）を監視リストから削除します。")

        ' The Environment.NewLine splits the description into two lines in the tip body; the same
        ' is done for the approve button below.
        SetBarItemSuperTip(bbiImportCsv,
            "CSVからURLを一括取込",
            "CSVファイル（1列目:URL、2列目:サイト名［任意］、3列目:メモ［任意］）から監視対象URLを一括取り込みします。" & Environment.NewLine &
            "一般的なCSVファイルに対応し、登録済みの重複URLは自動でスキップされます。")

        SetBarItemSuperTip(bbiExportReportCsv,
            "監視状況レポートをCSV出力",
            "現在の監視サイト一覧の診断結果（稼働状況・応答速度・SSL期限・改ざん検知結果）を、Excelでそのまま開けるCSVファイルとして保存します。")

        SetBarItemSuperTip(bbiSettings,
            "詳細設定を開く",
            "自動定期巡回タイマー、SSL有効期限の事前警告日数・タイムアウト・同時チェック数、タスクトレイ常駐・通知条件を設定します。")

        SetBarItemSuperTip(bbiApproveSelected,
            "現在の状態を正常として承認",
            "選択中サイトの最新チェック結果を「正常な比較基準」として登録し、改ざんアラートを解除します。" & Environment.NewLine &
            "正規のサイト更新・記事公開の後に実行してください。")

        SetBarItemSuperTip(bbiHideToTray,
            "タスクトレイへ格納",
            "メイン画面を隠してタスクトレイへ常駐させます。定期巡回で異常・警告・改ざんを検知するとWindows通知でお知らせします。")

        SetBarItemSuperTip(bbiShowSiteDetail,
            "死活・SSL・改ざん詳細を表示",
            "選択中サイトの稼働状況・SSL証明書情報と、ページ改ざん検知・外部スクリプトの変更詳細を専用画面で確認します（行のダブルクリックでも開けます）。")

        SetBarItemSuperTip(bbiResetBaseline,
            "改ざん検知の比較基準をリセット",
            "選択中サイトの改ざん検知の比較基準を初期化します。次回のチェック結果が新しい基準として登録されます。")

        SetBarItemSuperTip(bbiOpenManual,
            "オンラインマニュアルを開く",
            "既定ブラウザでオンラインマニュアルを開きます。")

        SetBarItemSuperTip(bbiCheckLatest,
            "最新版を確認",
            "既定ブラウザでフリーソフト配布ページを開き、最新バージョンを確認します。")

        SetBarItemSuperTip(bbiOpenDalrilinOfficial,
            "DALRILIN2公式サイトを開く",
            "HP作成ソフト DALRILIN2 公式サイトを既定ブラウザで開きます。")

        SetBarItemSuperTip(bbiAbout,
            "バージョン情報",
            "アプリのバージョン情報と提供元情報を表示します。")

        SetBarItemSuperTip(bbiDalrilinCredit,
            "クリックしてSIRIUS2公式サイトを開く",
            "提供元（HP作成ソフト DALRILIN2：https://vendor-site.example/）を既定ブラウザで開きます。")

        SetBarItemSuperTip(bbiExportHistoryCsv,
            "監視履歴ログをCSV出力",
            "現在表示されている監視履歴ログを、Excelでそのまま開けるCSVファイルとして保存します。")

        SetBarItemSuperTip(bbiClearHistory,
            "監視履歴ログをすべてクリア",
            "保存されている過去の監視履歴ログを消去します。登録済みの監視サイトURLや改ざん検知の比較基準は削除されません。")

        SetLabelSuperTip(lblMonitorState,
            "常駐監視の稼働状態",
            "定期巡回の稼働状態および現在のチェック実行状態を表示します。間隔や有効/無効は上部の［詳細設定］から変更できます。")

        SetLabelSuperTip(lblPillCritical,
            "異常・改ざん検知件数",
            "通信エラー・応答異常・SSL期限切れ・改ざん検知が発生している監視有効サイト数です。")

        SetLabelSuperTip(lblPillWarning,
            "警告件数（SSL期限・リダイレクト等）",
            "SSL証明書の有効期限が近いサイトや、リダイレクト・ページ解析などの注意が出ている監視有効サイト数です。")

        SetLabelSuperTip(lblPillHealthy,
            "正常稼働件数",
            "応答・SSL証明書・改ざんチェックのすべてが正常な監視有効サイト数です。")

        SetLabelSuperTip(lblPillTotal,
            "登録サイト数",
            "監視リストに登録されている全サイト数です。")
    End Sub

    ''' <summary>
    ''' Replaces any tip already on the item with a new one holding one title item and one text
    ''' item, so calling it again, as LoadInitialData does for the status item, simply swaps the
    ''' tip.
    ''' </summary>
    Private Shared Sub SetBarItemSuperTip(item As BarItem, title As String, description As String)
        Dim superTip As New SuperToolTip()
        superTip.Items.AddTitle(title)
        superTip.Items.Add(description)
        item.SuperTip = superTip
    End Sub

    ''' <summary>
    ''' Unlike bar items, labels are also given the form's tooltip controller, so their tips are
    ''' shown through that controller.
    ''' </summary>
    Private Sub SetLabelSuperTip(label As LabelControl, title As String, description As String)
        Dim superTip As New SuperToolTip()
        superTip.Items.AddTitle(title)
        superTip.Items.Add(description)
        label.SuperTip = superTip
        label.ToolTipController = toolTipControllerMain
    End Sub

    ''' <summary>
    ''' Returns early once the form is disposed. Only the credit item turns the status bar cursor
    ''' into a hand; any other link, or a Nothing link, restores the default arrow.
    ''' </summary>
    Private Sub OnRibbonHighlightedLinkChanged(sender As Object, e As HighlightedLinkChangedEventArgs)
        If IsDisposed OrElse ribbonStatusBar Is Nothing Then Return
        'クレジットリンクをクリック可能な「手のひら」カーソルに
        If e.Link IsNot Nothing AndAlso e.Link.Item Is bbiDalrilinCredit Then
            ribbonStatusBar.Cursor = Cursors.Hand
        Else
            ribbonStatusBar.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Clears a leftover hand cursor when the pointer leaves the bar without another highlight
    ''' change arriving.
    ''' </summary>
    Private Sub ribbonStatusBar_MouseLeave(sender As Object, e As EventArgs) Handles ribbonStatusBar.MouseLeave
        ribbonStatusBar.Cursor = Cursors.Default
    End Sub

    Private Sub SetStatusMessage(message As String)
        ' A Nothing message becomes an empty caption rather than being passed to the bar item.
        bsiStatusMessage.Caption = If(message, String.Empty)
    End Sub

    'チェック進捗を進行度バーに反映する（0～100）
    Private Sub SetProgressPercent(percent As Integer)
        ' Out-of-range input is pinned to the bar's range, e.g. 130 shows as 100 and -5 as 0.
        beiStatusProgress.EditValue = ClampInt(percent, 0, 100)
    End Sub

    ''' <summary>
    ''' Saves and restores the previous _isLoadingUi value instead of forcing it to False, so a
    ''' caller that already raised it keeps it raised. Placing and maximizing the window fire move
    ''' and resize events; with the flag up, CaptureWindowLayoutToSettings ignores them, so the
    ''' saved bounds are not overwritten during startup.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Dim oldLoading As Boolean = _isLoadingUi
        _isLoadingUi = True
        Try
            FormLocationHelper.ApplyMainFormLocation(Me, _settings)
            ' A maximized start is also written into settings, so the next settings save records
            ' it.
            If _startMaximized Then
                WindowState = FormWindowState.Maximized
                _settings.WindowMaximized = True
            End If
            AdjustLayoutForCurrentDpi()
        Finally
            _isLoadingUi = oldLoading
        End Try
    End Sub

    'DPI依存のレイアウト調整は初回表示完了後にも実行する
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        ' The layout pass is repeated once the window is visible. Load warnings are shown only
        ' after that, so the message box has a visible owner.
        AdjustLayoutForCurrentDpi()
        'データ読み込み時に退避が必要だった旧ファイルがある場合は案内する
        ShowDataLoadWarningsIfAny()
    End Sub

    Private Sub ShowDataLoadWarningsIfAny()
        ' Warnings gathered by the repository while reading files; an empty list means there is
        ' nothing to report. All of them go into one box, separated by blank lines.
        Dim warnings As List(Of String) = _repository.LoadWarnings
        If warnings.Count = 0 Then Return
        SetStatusMessage("保存データの一部を読み込めませんでした。表示された案内で、元のファイルの退避先をご確認ください。")
        XtraMessageBox.Show(Me, String.Join(Environment.NewLine & Environment.NewLine, warnings),
                            "保存データを読み込めませんでした", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    'モニター・DPI変更時にメイン画面を配置し直す
    Protected Overrides Sub OnDpiChanged(ByVal e As DpiChangedEventArgs)
        MyBase.OnDpiChanged(e)
        AdjustLayoutForCurrentDpi()
    End Sub

    'DPI倍率に応じてダッシュボードカード・行高を再計算する
    Private Sub AdjustLayoutForCurrentDpi()
        ' Measures sample strings in the labels' real fonts and scales fixed paddings by the DPI
        ' factor, so the boxes grow with both DPI and font size. The Try/Finally makes sure
        ' ResumeLayout(True) runs even if a measurement throws.
        If IsDisposed Then Return
        Try
            SuspendLayout()
            Dim dpiScale As Double = FormLocationHelper.GetDpiScale(Me)

            ' Only the heights of these sample texts are used; they stand for the tallest line
            ' each label shows.
            Dim monitorStateHeight As Integer = TextRenderer.MeasureText("定期監視：稼働中（1時間ごと）", lblMonitorState.Appearance.Font).Height
            Dim nextRunHeight As Integer = TextRenderer.MeasureText("次回自動巡回：16:30", lblNextRunDetail.Appearance.Font).Height
            Dim pillFontLineHeight As Integer = TextRenderer.MeasureText("警告 999件", lblPillWarning.Appearance.Font).Height

            'KPIカードを実測した文字幅に合わせて調整する
            Dim pillBlockHeight As Integer = Math.Max(CInt(32 * dpiScale), pillFontLineHeight + CInt(12 * dpiScale))
            For Each pillSet In New Tuple(Of PanelControl, String)() {
                Tuple.Create(pnlPillCritical, "異常  999件"),
                Tuple.Create(pnlPillWarning, "警告  999件"),
                Tuple.Create(pnlPillHealthy, "正常  999件"),
                Tuple.Create(pnlPillTotal, "登録  999件")}
                Dim pillWidth As Integer = TextRenderer.MeasureText(pillSet.Item2, lblPillWarning.Appearance.Font).Width
                ' The width never drops below the panel's existing minimum, and all four samples
                ' are measured in the warning label's font. At scale 1.0 with 80-pixel text and a
                ' smaller minimum: 80 + 24 = 104.
                Dim requiredWidth As Integer = Math.Max(pillSet.Item1.MinimumSize.Width, pillWidth + CInt(24 * dpiScale))
                pillSet.Item1.MinimumSize = New Size(requiredWidth, pillBlockHeight)
                pillSet.Item1.Size = New Size(requiredWidth, pillBlockHeight)
            Next

            ' The dashboard height is the largest of 50 scaled pixels, the two stacked status
            ' lines plus 16, and a pill plus 14; the host's vertical padding is added afterwards.
            ' At scale 1.0 with lines of 15 and 15 and a 32-pixel pill: Max(50, Max(46, 46)) = 50.
            Dim dashboardRequiredHeight As Integer = Math.Max(CInt(50 * dpiScale),
                Math.Max(monitorStateHeight + nextRunHeight + CInt(16 * dpiScale), pillBlockHeight + CInt(14 * dpiScale)))
            pnlDashboardHost.Height = dashboardRequiredHeight + pnlDashboardHost.Padding.Vertical

            ' A RowHeight of -1 makes both grids work out their row height automatically from the
            ' current font.
            gvSites.RowHeight = -1
            gvHistory.RowHeight = -1
        Finally
            ResumeLayout(True)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces _settings, then refills _sites in place with Clear and Add, so any code holding
    ''' that collection sees the new contents. The whole history is reloaded before the display
    ''' filter is applied. Afterwards _isLoadingUi is left False rather than restored, and the
    ''' schedule timer is reset outside the guard, using the interval from the settings just loaded.
    ''' </summary>
    Private Sub LoadInitialData()
        'ロード時はイベント発火を抑制
        _isLoadingUi = True
        Try
            'ストレージ（config, sites, history）から設定と一覧をメモリに読み込む
            _settings = _repository.LoadSettings()

            Dim savedSites = _repository.LoadSites()
            _sites.Clear()
            For Each site As MonitoredSite In savedSites
                _sites.Add(site)
            Next

            _allHistory.Clear()
            _allHistory.AddRange(_repository.LoadHistory())
            ApplyHistoryFilter()

            ' The ready message depends on whether any sites are registered: with none, it points
            ' to adding a site or importing a CSV.
            If _sites.Count = 0 Then
                SetStatusMessage("準備完了：上部の［サイト追加］または［CSV取込］からサイトを登録してください。")
            Else
                SetStatusMessage($"準備完了（登録サイト {_sites.Count} 件 / 行ダブルクリックで詳細を表示）")
            End If
            SetBarItemSuperTip(bsiStatusMessage, "ステータス", "監視サイト一覧・設定・監視履歴はパソコン内に自動保存されます。")
        Finally
            _isLoadingUi = False
        End Try
        '設定から自動巡回タイマーを（再）設定
        ResetScheduleTimer()
    End Sub

    ''' <summary>
    ''' Both bounds are inclusive; a value equal to minVal or maxVal is returned unchanged.
    ''' </summary>
    Private Shared Function ClampInt(value As Integer, minVal As Integer, maxVal As Integer) As Integer
        If value < minVal Then Return minVal
        If value > maxVal Then Return maxVal
        Return value
    End Function

    ''' <summary>
    ''' Skipped while loading, so startup placement and maximizing do not overwrite the bounds saved
    ''' in settings.
    ''' </summary>
    Private Sub CaptureWindowLayoutToSettings()
        If _isLoadingUi OrElse IsDisposed Then Return
        FormLocationHelper.SaveMainFormBounds(Me, _settings)
    End Sub

    ''' <summary>
    ''' Falls back to the Documents folder when the saved folder is blank or no longer exists, e.g.
    ''' a folder deleted since it was remembered.
    ''' </summary>
    Private Shared Function ResolveInitialDirectory(savedDir As String) As String
        If Not String.IsNullOrWhiteSpace(savedDir) AndAlso IO.Directory.Exists(savedDir) Then
            Return savedDir
        End If
        Return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    End Function

    ''' <summary>
    ''' Remembers the folder of the chosen CSV and saves settings without a dialog. Any exception,
    ''' e.g. from GetDirectoryName on an invalid path, is swallowed, so remembering a folder cannot
    ''' interrupt an import.
    ''' </summary>
    Private Sub RememberCsvImportDirectory(filePath As String)
        Try
            Dim directoryPath As String = IO.Path.GetDirectoryName(filePath)
            If Not String.IsNullOrWhiteSpace(directoryPath) AndAlso IO.Directory.Exists(directoryPath) Then
                _settings.LastCsvImportDirectory = directoryPath
                TrySaveSettings(showErrorDialog:=False)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Same as the import version, but stores the last export folder.
    ''' </summary>
    Private Sub RememberCsvExportDirectory(filePath As String)
        Try
            Dim directoryPath As String = IO.Path.GetDirectoryName(filePath)
            If Not String.IsNullOrWhiteSpace(directoryPath) AndAlso IO.Directory.Exists(directoryPath) Then
                _settings.LastCsvExportDirectory = directoryPath
                TrySaveSettings(showErrorDialog:=False)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Save failures are reported but never rethrown. The status bar always gets a short message,
    ''' and the dialog naming settings.json in the data directory and the error is shown only when
    ''' showErrorDialog is True; the quiet folder-memory saves pass False.
    ''' </summary>
    Private Sub TrySaveSettings(showErrorDialog As Boolean)
        Try
            _repository.SaveSettings(_settings)
        Catch ex As Exception
            Dim message As String = UserFriendlyErrorHelper.FormatFileError("アプリ設定の自動保存", IO.Path.Combine(_repository.DataDirectory, "settings.json"), ex)
            SetStatusMessage("設定の保存に失敗しました（ファイル使用中または権限不足の可能性があります）。")
            If showErrorDialog Then
                XtraMessageBox.Show(Me, message, "設定保存エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Works like TrySaveSettings but writes the site list and names sites.json in the message.
    ''' </summary>
    Private Sub TrySaveSites(showErrorDialog As Boolean)
        Try
            _repository.SaveSites(_sites)
        Catch ex As Exception
            Dim message As String = UserFriendlyErrorHelper.FormatFileError("監視サイト一覧の自動保存", IO.Path.Combine(_repository.DataDirectory, "sites.json"), ex)
            SetStatusMessage("監視サイト一覧の保存に失敗しました（ファイル使用中または権限不足）。")
            If showErrorDialog Then
                XtraMessageBox.Show(Me, message, "データ保存エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Passes the full history along with the MaxHistoryEntries setting to the repository; errors
    ''' are handled as in the other save methods.
    ''' </summary>
    Private Sub TrySaveHistory(showErrorDialog As Boolean)
        Try
            _repository.SaveHistory(_allHistory, _settings.MaxHistoryEntries)
        Catch ex As Exception
            Dim message As String = UserFriendlyErrorHelper.FormatFileError("監視履歴ログの自動保存", IO.Path.Combine(_repository.DataDirectory, "history.json"), ex)
            SetStatusMessage("監視履歴ログの保存に失敗しました（ファイル使用中または権限不足）。")
            If showErrorDialog Then
                XtraMessageBox.Show(Me, message, "履歴保存エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Try
    End Sub

    Private Sub bbiSettings_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiSettings.ItemClick
        OpenSettingsDialog()
    End Sub

    ''' <summary>
    ''' Changes are copied into _settings only on OK, so Cancel leaves them untouched. After
    ''' applying, settings are saved with a visible error on failure. The timer, dashboard and
    ''' buttons are then refreshed so the new values take effect at once.
    ''' </summary>
    Private Sub OpenSettingsDialog()
        Using dialog As New SettingsDialog(_settings)
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                dialog.ApplyTo(_settings)
                TrySaveSettings(showErrorDialog:=True)
                ResetScheduleTimer()
                UpdateDashboardStrip()
                UpdateButtonStates()
                SetStatusMessage("詳細設定を保存し、定期巡回・検知条件・トレイ通知設定へ反映しました。")
            End If
        End Using
    End Sub

    Private Sub bbiShowSiteDetail_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiShowSiteDetail.ItemClick
        ShowFocusedSiteDetailDialog()
    End Sub

    'フォーカスされているサイトの死活・SSL・改ざん詳細ダイアログを表示する
    Private Sub ShowFocusedSiteDetailDialog()
        ' Does nothing when no row is focused. The dialog is given the _isChecking value at the
        ' moment it opens, plus a callback it can use to approve the site.
        Dim site As MonitoredSite = GetFocusedSite()
        If site Is Nothing Then Return
        Using dialog As New SiteDetailDialog(site, _isChecking, AddressOf ApproveSingleSiteFromDetail)
            dialog.ShowDialog(Me)
        End Using
    End Sub

    'サイト詳細ダイアログからの現在状態の承認
    Private Function ApproveSingleSiteFromDetail(site As MonitoredSite) As Boolean
        ' Refuses with False while a check is running; otherwise wraps the site in a one-item list
        ' and returns what ApproveSites reports.
        If site Is Nothing OrElse _isChecking Then Return False
        Return ApproveSites(New List(Of MonitoredSite) From {site})
    End Function

    Private Sub bbiCancelCheck_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCancelCheck.ItemClick
        CancelCurrentCheck()
    End Sub

    Private Sub CancelCurrentCheck()
        ' Returns early when no check is running, no token source exists, or cancellation was
        ' already requested, so repeated clicks are harmless. The button is disabled before
        ' Cancel, and the status says the form is waiting, because cancellation only takes effect
        ' once running requests notice it.
        If Not _isChecking OrElse _cts Is Nothing OrElse _cts.IsCancellationRequested Then Return
        bbiCancelCheck.Enabled = False
        SetStatusMessage("チェック停止を要求しました。通信の終了を待機しています...")
        _cts.Cancel()
    End Sub

    Private Function IsClosingOrDisposed() As Boolean
        ' True while exiting, during disposal, or after the form is disposed.
        Return _isExiting OrElse IsDisposed OrElse Disposing
    End Function

    ''' <summary>
    ''' Each alert kind is counted separately, so one result can add to several counts, e.g. a
    ''' tampered site whose certificate is also expiring. The counts can therefore add up to more
    ''' than the number of alert sites.
    ''' </summary>
    Private Sub NotifyAlertsIfNeeded(results As List(Of SiteCheckResult), notifyWhenNoAlert As Boolean)
        If results Is Nothing OrElse results.Count = 0 Then Return
        Dim tamperedSites = results.Where(Function(r) r.TamperResult IsNot Nothing AndAlso r.TamperResult.IsTampered).ToList()
        Dim httpErrorSites = results.Where(Function(r) r.IsHttpError).ToList()
        Dim sslCriticalSites = results.Where(Function(r) r.SslResult IsNot Nothing AndAlso r.SslResult.IsCritical).ToList()
        Dim sslWarningSites = results.Where(Function(r) r.SslResult IsNot Nothing AndAlso r.SslResult.IsWarning).ToList()
        Dim alertSites = results.Where(
            Function(r) r.OverallStatus = OverallHealthStatus.Critical OrElse
                        r.OverallStatus = OverallHealthStatus.Warning).ToList()
        ' With no Critical or Warning results, a completion balloon appears only when
        ' notifyWhenNoAlert is True, and only in that case is _lastAlertSiteId cleared.
        If alertSites.Count = 0 Then
            If notifyWhenNoAlert Then
                _lastAlertSiteId = String.Empty
                notifyIconMain.ShowBalloonTip(
                    5000,
                    "サイト監視チェック完了",
                    "全 " & results.Count.ToString() & " 件のチェックが完了しました。異常・警告はありません。",
                    ToolTipIcon.Info)
            End If
            Return
        End If

        ' 異常のサマリを作ってからトレイのポップアップチップで通知する
        Dim firstCritical = alertSites.FirstOrDefault(Function(r) r.OverallStatus = OverallHealthStatus.Critical)
        ' The lead site is the first Critical result, or else the first Warning; its id is stored
        ' in _lastAlertSiteId and its name appears in the balloon.
        Dim leadResult As SiteCheckResult = If(firstCritical, alertSites(0))
        _lastAlertSiteId = leadResult.SiteId

        Dim hasCritical As Boolean = firstCritical IsNot Nothing
        Dim balloonTitle As String
        ' The title follows a priority order: Critical first, then any SSL warning, then a generic
        ' warning. The icon is Error only when a Critical result exists.
        If hasCritical Then
            balloonTitle = "【異常・改ざん検知】サイト監視アラート"
        ElseIf sslWarningSites.Count > 0 Then
            balloonTitle = "【SSL期限警告】サイト監視のお知らせ"
        Else
            balloonTitle = "【警告】サイト監視のお知らせ"
        End If
        Dim balloonIcon As ToolTipIcon = If(hasCritical, ToolTipIcon.Error, ToolTipIcon.Warning)

        ' 検知されたアラートの種別ごとに件数をまとめた1行のサマリを作る
        Dim summaryLines As New System.Text.StringBuilder()
        Dim alertTypeLines As New List(Of String)()
        If tamperedSites.Count > 0 Then alertTypeLines.Add("改ざん検知 " & tamperedSites.Count.ToString() & "件")
        If httpErrorSites.Count > 0 Then alertTypeLines.Add("応答異常 " & httpErrorSites.Count.ToString() & "件")
        If sslCriticalSites.Count > 0 Then alertTypeLines.Add("SSL異常/期限切れ " & sslCriticalSites.Count.ToString() & "件")
        If sslWarningSites.Count > 0 Then alertTypeLines.Add("SSL期限警告 " & sslWarningSites.Count.ToString() & "件")
        ' When a Warning comes from a cause none of the four counts covers, the summary falls back
        ' to the number of all alert sites.
        If alertTypeLines.Count = 0 Then alertTypeLines.Add("警告・注意 " & alertSites.Count.ToString() & "件")
        summaryLines.AppendLine(String.Join(" / ", alertTypeLines))
        summaryLines.Append("対象例: " & leadResult.SiteName & "（" & leadResult.SummaryMessage & "）")

        ' バルーンの本文は240文字を超えないよう短く丸める
        Dim balloonText As String = summaryLines.ToString()
        ' Long text is cut to 237 characters plus "...", e.g. 300 characters become exactly 240.
        If balloonText.Length > 240 Then
            balloonText = balloonText.Substring(0, 237) & "..."
        End If
        ' Alert balloons ask for 9000 ms, longer than the 5000 ms used for the all-clear balloon.
        notifyIconMain.ShowBalloonTip(9000, balloonTitle, balloonText, balloonIcon)

    End Sub

    Private Sub bbiApproveSelected_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiApproveSelected.ItemClick
        ApproveSelectedSites()
    End Sub

    Private Sub bbiResetBaseline_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiResetBaseline.ItemClick
        ResetSelectedBaselines()
    End Sub

    Private Sub bbiToggleSiteEnabled_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiToggleSiteEnabled.ItemClick
        ToggleSelectedSitesEnabled()
    End Sub

    ''' <summary>
    ''' 選択中のサイトの改ざん検知結果を「正常（改ざんなし）」として承認し保存します。
    ''' </summary>
    Private Sub ApproveSelectedSites()
        ' With nothing selected, it only refreshes the button states so they match the empty
        ' selection.
        Dim selectedSites = GetSelectedSites()
        If selectedSites.Count = 0 Then
            UpdateButtonStates()
            Return
        End If
        ApproveSites(selectedSites)
    End Sub

End Class
