' Runs website health checks on the UI thread, started either by the schedule timer or by a direct
' caller that passes isScheduled False. The timer handler decides whether a run is due, moves the
' next run time forward, and hands all enabled sites to ExecuteCheckAsync. That routine refuses
' overlapping runs through _isChecking and creates _cts so the run can be stopped. It shows
' per-site progress in the grid while checks run, then stores the results as newest-first history,
' saves sites and history, and reports completion, a stop or an error. The Finally block clears
' _isChecking and disposes _cts so that a later run can start.
Imports DevExpress.XtraEditors
Imports SiteHealthMonitor.Models
Imports SiteHealthMonitor.Services

Partial Public Class MainForm

#Region "定期巡回（UIスレッドでタイマー発火・チェックは await）"

    Private Async Sub tmrSchedule_Tick(sender As Object, e As EventArgs) Handles tmrSchedule.Tick
        If Not _settings.ScheduleEnabled Then Return
        ' While a check is running, the tick returns without moving the next run time, so an
        ' overdue run starts on the first tick after the check ends.
        If Not _nextScheduledRunAt.HasValue OrElse _isChecking Then Return
        If DateTime.Now < _nextScheduledRunAt.Value Then Return

        ' 先に次回時刻を進める（例: 2時間なら 現在+2h）。再入防止は _isChecking。
        _nextScheduledRunAt = DateTime.Now.AddHours(_settings.ScheduleIntervalHours)
        UpdateDashboardStrip()

        Dim targets = _sites.Where(Function(s) s.IsEnabled).ToList()
        If targets.Count <= 0 Then Return
        ' Scheduled runs show no dialogs and do request alert notifications.
        Await ExecuteCheckAsync(targets, "定期巡回", True, True)
    End Sub

#End Region

#Region "共通チェック実行（手動・定期）"

    Private Async Function ExecuteCheckAsync(targets As List(Of MonitoredSite), eventType As String, isScheduled As Boolean, showAlertNotification As Boolean) As Task
        ' This guard also covers direct calls: a second request while a run is active is dropped
        ' without any message.
        If _isChecking Then Return
        If targets Is Nothing OrElse targets.Count <= 0 Then Return

        ' オフライン事前検出：IsNetworkAvailable で即判定。
        If Not UserFriendlyErrorHelper.IsNetworkAvailable() Then
            ' A scheduled run is skipped when offline and leaves a Warning system entry at the top
            ' of history, so the gap is visible later; _isChecking is never set on this path.
            If isScheduled Then
                SetStatusMessage($"オフラインのため定期巡回をスキップしました（{DateTime.Now:HH:mm:ss} / ネットワーク接続を確認してください）")
                _allHistory.Insert(0, New MonitorHistoryEntry() With {
                            .CheckedAt = DateTime.Now,
                            .SiteName = "（システム）",
                            .Url = "-",
                            .EventType = "定期巡回(スキップ)",
                            .OverallStatus = OverallHealthStatus.Warning,
                            .HttpStatusDisplay = "オフライン",
                            .SslDaysRemainingDisplay = "-",
                            .SslNotAfterDisplay = "-",
                            .TamperStatusDisplay = "-",
                            .DetailMessage = "PCがオフライン（ネットワーク未接続）のため定期巡回をスキップしました。Wi-Fi・LAN接続を確認してください。"
                        })
                TrimHistoryInMemory()
                ApplyHistoryFilter()
                TrySaveHistory(False)
                UpdateButtonStates()
                Return
            Else
                ' The default button is No, so only an explicit Yes continues, which lets the user
                ' try networks that the offline check reports as unavailable.
                If XtraMessageBox.Show(Me,
                                       "現在、パソコンがオフライン（ネットワーク未接続）の状態です。" & Environment.NewLine &
                                       "Wi-FiやLANケーブルの接続を確認してから、もう一度実行してください。" & Environment.NewLine & Environment.NewLine &
                                       "※社内ネットワーク等へこのまま試行する場合は［はい］を選択してください。",
                                       "オフラインのため接続できません",
                                       MessageBoxButtons.YesNo,
                                       MessageBoxIcon.Warning,
                                       MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
                    SetStatusMessage("オフラインのためチェックを中止しました。ネットワーク接続を確認してください。")
                    Return
                End If
            End If
        End If

        ' Created before the await so a stop request can cancel the run; the Finally block
        ' disposes it and sets it to Nothing.
        _cts = New Threading.CancellationTokenSource()
        _isChecking = True
        UpdateDashboardStrip()
        UpdateButtonStates()
        SetProgressPercent(0)
        SetStatusMessage($"{eventType}を開始しています（対象 {targets.Count} 件）...")

        ' Maps each result's SiteId back to its site; ToDictionary throws if two targets share an
        ' Id.
        Dim lookup = targets.ToDictionary(Function(s) s.Id, StringComparer.Ordinal)

        ' Progress(Of T) captures the UI context here, so this callback runs on the UI thread and
        ' may touch the grid; each LatestResult is applied as soon as its site finishes.
        Dim progress As IProgress(Of MonitorProgressInfo) =
            New Progress(Of MonitorProgressInfo)(
                Sub(info)
                    If IsClosingOrDisposed() Then Return
                    SetProgressPercent(info.ProgressPercent)
                    SetStatusMessage(info.StatusMessage)

                    If info.LatestResult IsNot Nothing Then
                        Dim site As MonitoredSite = Nothing
                        If lookup.TryGetValue(info.LatestResult.SiteId, site) Then
                            site.ApplyCheckResult(info.LatestResult)
                            gvSites.RefreshData()
                            UpdateDashboardStrip()
                        End If
                    End If
                End Sub)

        Dim results As New List(Of SiteCheckResult)()
        Try
            results = Await _monitorService.CheckAllAsync(targets, _settings, progress, _cts.Token)
            ' If the form closed during the await, nothing is recorded or saved.
            If IsClosingOrDisposed() Then Return

            Dim historyEntries As New List(Of MonitorHistoryEntry)()
            For Each result In results
                Dim site As MonitoredSite = Nothing
                If lookup.TryGetValue(result.SiteId, site) Then
                    ' Results are applied again because Progress callbacks are posted
                    ' asynchronously and may not all have run when the await resumes.
                    site.ApplyCheckResult(result)
                End If

                historyEntries.Add(MonitorHistoryEntry.FromCheckResult(result, eventType))
            Next

            If historyEntries.Count > 0 Then
                ' Sorted newest first before insertion at index 0, so results at 10:02 and 10:01
                ' land at positions 0 and 1, ahead of all older entries.
                _allHistory.InsertRange(0, historyEntries.OrderByDescending(Function(x) x.CheckedAt))
                TrimHistoryInMemory()
                ApplyHistoryFilter()
                TrySaveSites(Not isScheduled)
                TrySaveHistory(False)
            End If

            gvSites.RefreshData()
            UpdateStatusIcons()

            ' A stop is detected from the token state rather than from an exception, so a stopped
            ' run still records the results it returned.
            If _cts.IsCancellationRequested Then
                SetStatusMessage($"{eventType}を停止しました（完了 {results.Count}/{targets.Count} 件）")
            Else
                SetProgressPercent(100)

                ' 全件が接続エラー（オフライン等）の場合は警告表示
                Dim allNetworkError = results.Count > 0 AndAlso results.All(Function(r) r.HttpCategory = HttpStatusCategory.NetworkError)
                If allNetworkError Then
                    SetStatusMessage($"{eventType}完了：全 {results.Count} 件で接続エラー（オフラインまたはネットワーク障害の可能性があります）")
                    If Not isScheduled Then
                        XtraMessageBox.Show(Me,
                                            "チェック対象の全サイトに接続できませんでした。" & Environment.NewLine &
                                            "パソコンがオフライン状態か、セキュリティソフト等により通信が遮断されている可能性があります。" & Environment.NewLine &
                                            "ネットワーク接続を確認してから再度お試しください。",
                                            "ネットワーク接続エラー（オフラインの可能性）",
                                            MessageBoxButtons.OK,
                                            MessageBoxIcon.Warning)
                    End If
                Else
                    SetStatusMessage($"{eventType}完了：{DateTime.Now:HH:mm:ss}（全 {results.Count} 件 / 行ダブルクリックで詳細を表示）")
                End If

                If showAlertNotification Then
                    ' The second argument is the inverse of NotifyOnAlertOnly.
                    NotifyAlertsIfNeeded(results, Not _settings.NotifyOnAlertOnly)
                End If
            End If
        Catch ex As Exception
            ' While closing, the exception is swallowed without touching the UI.
            If IsClosingOrDisposed() Then Return
            Dim errorMessage = If(UserFriendlyErrorHelper.IsOfflineLikeException(ex),
                                  UserFriendlyErrorHelper.FormatNetworkError(ex, False),
                                  $"監視チェック中に予期しないエラーが発生しました。{Environment.NewLine}{UserFriendlyErrorHelper.ExtractInnermostMessage(ex)}")
            SetStatusMessage("チェック中にエラーが発生しました。")
            If Not isScheduled Then
                XtraMessageBox.Show(Me, errorMessage, "チェックエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Finally
            ' This also runs after the early returns inside Try, so the flag and the token are
            ' released on every exit path.
            _isChecking = False
            If _cts IsNot Nothing Then
                _cts.Dispose()
                _cts = Nothing
            End If

            If Not IsClosingOrDisposed() Then
                UpdateDashboardStrip()
                UpdateButtonStates()
            End If
        End Try
    End Function

#End Region

End Class
