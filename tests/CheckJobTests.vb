Imports System.Reflection
Imports SiteHealthMonitor.Models

''' <summary>
''' Check all, check selected, stop, the schedule timer and HTTPS, through the ribbon against
''' servers on 127.0.0.1.
''' </summary>
Public Class CheckJobTests

    Private Const Page As String = "<html><head><title>Shop</title></head><body><h1>Welcome</h1><script src=""/app.js""></script></body></html>"

    ''' <summary>
    ''' Clicks a ribbon item on the UI thread, then waits up to 60 seconds until the history grid
    ''' holds exactly historyRows rows and the stop button is disabled again, which together mark
    ''' the job as finished. The count is the total history for the session, not the rows this click
    ''' adds, so a second check-all of three sites after a first one waits for 6.
    ''' </summary>
    Private Shared Sub ClickAndWaitForHistory(session As AppSession, item As DevExpress.XtraBars.BarItem, historyRows As Integer)
        AppSession.OnUi(Sub() item.PerformClick())
        AppSession.WaitUntil(Function() session.Form.gvHistory.DataRowCount = historyRows AndAlso Not session.Form.bbiCancelCheck.Enabled, 60)
    End Sub

    ''' <summary>
    ''' The three sites cover three outcomes: a 200 HTML page, a page that answers 500 and a port
    ''' with nothing listening. All three start Unchecked, so this first check-all sets every
    ''' status.
    ''' </summary>
    <Fact>
    Public Sub CheckAll_HealthyWithBaselineThenTampered_ErrorsAreCritical()
        Using server = LocalWebServer.StartHttp()
            server.SetPage("/", Page)
            server.SetPage("/broken", "oops", status:=500)
            Dim sites = {StartJobTests.SavedSite("shop", server.Url, OverallHealthStatus.Unchecked),
                         StartJobTests.SavedSite("broken", server.Url & "broken", OverallHealthStatus.Unchecked),
                         StartJobTests.SavedSite("closed", LocalWebServer.ClosedPortUrl(), OverallHealthStatus.Unchecked)}
            ' Only the site list is written before start-up, so settings and history are those of
            ' a first start.
            Using session As New AppSession(sites:=sites)
                ClickAndWaitForHistory(session, session.Form.bbiCheckAll, 3)
                Dim shop = SiteJobTests.SiteAt(session, 0)
                Assert.Equal(OverallHealthStatus.Healthy, shop.OverallStatus)
                Assert.True(shop.HasBaseline)
                ' The first check of an HTML page that has no baseline creates one, and the tamper
                ' column shows this label instead of a tamper verdict.
                Assert.Equal("初回基準作成", shop.TamperStatusDisplay)
                Assert.Equal(HttpStatusCategory.ServerError, SiteJobTests.SiteAt(session, 1).LastHttpCategory)
                Assert.Equal(OverallHealthStatus.Critical, SiteJobTests.SiteAt(session, 1).OverallStatus)
                Assert.Equal("接続エラー", SiteJobTests.SiteAt(session, 2).HttpDisplay)
                Assert.Equal(OverallHealthStatus.Critical, SiteJobTests.SiteAt(session, 2).OverallStatus)
                ' The 500 site and the closed-port site are both Critical, so the critical pill's
                ' text must contain the count 2. The angle brackets around the number are part of
                ' what is matched.
                Assert.Contains(">2件<", AppSession.OnUi(Function() session.Form.lblPillCritical.Text))
                ' The job has already saved the history and the new baseline hash to the session's
                ' temporary data folder, so the files on disk are checked and not just the grid.
                Assert.Contains("手動チェック", session.ReadFile("history.json"))
                Assert.Contains(shop.BaselineBodyHash, session.ReadFile("sites.json"))

                ' Only the h1 changes, so the status stays 200 but the body differs from the saved
                ' baseline, and the second run must report tampering.
                server.SetPage("/", Page.Replace("<h1>Welcome</h1>", "<h1>Hacked</h1>"))
                ' 6 is the 3 earlier history rows plus 3 from this run.
                ClickAndWaitForHistory(session, session.Form.bbiCheckAll, 6)
                shop = SiteJobTests.SiteAt(session, 0)
                Assert.Equal(OverallHealthStatus.Critical, shop.OverallStatus)
                Assert.Equal("改ざん検知", shop.OverallStatusLabel)
                Assert.True(shop.LastTamperResult.BodyChanged)
                ' Once tampering is detected, approving the current state becomes possible.
                Assert.True(AppSession.OnUi(Function() session.Form.bbiApproveSelected.Enabled))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Only the second row (site b) is selected, so a single history row is expected, site a must
    ''' have no LastCheckedAt, and the history entry carries the event label for a check of the
    ''' selected sites.
    ''' </summary>
    <Fact>
    Public Sub CheckSelected_ChecksOnlyTheSelectedSite()
        Using server = LocalWebServer.StartHttp()
            server.SetPage("/", Page)
            server.SetPage("/b", Page)
            Dim sites = {StartJobTests.SavedSite("a", server.Url, OverallHealthStatus.Unchecked),
                         StartJobTests.SavedSite("b", server.Url & "b", OverallHealthStatus.Unchecked)}
            Using session As New AppSession(sites:=sites)
                SiteJobTests.SelectOnly(session, 1)
                ClickAndWaitForHistory(session, session.Form.bbiCheckSelected, 1)
                Assert.False(SiteJobTests.SiteAt(session, 0).LastCheckedAt.HasValue)
                Assert.Equal(OverallHealthStatus.Healthy, SiteJobTests.SiteAt(session, 1).OverallStatus)
                Assert.Equal("手動チェック(選択)", AppSession.OnUi(Function() DirectCast(session.Form.gvHistory.GetRow(0), MonitorHistoryEntry).EventType))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub StopCheck_KeepsTheFinishedResultsOnly()
        Using server = LocalWebServer.StartHttp()
            server.SetPage("/", Page)
            server.SetPage("/slow", Page, delayMs:=15000)
            Dim sites = {StartJobTests.SavedSite("fast", server.Url, OverallHealthStatus.Unchecked),
                         StartJobTests.SavedSite("slow", server.Url & "slow", OverallHealthStatus.Unchecked)}
            ' MaxConcurrency 2 starts both requests together, and the 60 second timeout is longer
            ' than the slow page's 15 second delay. That way the slow request is still in flight,
            ' and not timed out, when stop is pressed.
            Using session As New AppSession(New MonitorSettings() With {.MaxConcurrency = 2, .TimeoutSeconds = 60}, sites)
                Dim f = session.Form
                AppSession.OnUi(Sub() f.bbiCheckAll.PerformClick())
                ' Waits until the fast site (row 0) has a result while the job is still running,
                ' which the enabled stop button shows.
                AppSession.WaitUntil(Function() DirectCast(f.gvSites.GetRow(0), MonitoredSite).LastCheckedAt.HasValue AndAlso f.bbiCancelCheck.Enabled)
                ' While a job runs, delete, edit and check-all are all disabled.
                Assert.False(AppSession.OnUi(Function() f.bbiDeleteSite.Enabled OrElse f.bbiEditSite.Enabled OrElse f.bbiCheckAll.Enabled))
                AppSession.OnUi(Sub() f.bbiCancelCheck.PerformClick())
                ' Check-all must come back within 10 seconds, well before the slow page's 15
                ' second delay, so the slow request is abandoned and not awaited.
                AppSession.WaitUntil(Function() f.bbiCheckAll.Enabled, 10)
                ' Only the finished site adds history, and the status bar reports 1 of 2
                ' completed.
                Assert.Equal(1, AppSession.OnUi(Function() f.gvHistory.DataRowCount))
                Assert.False(SiteJobTests.SiteAt(session, 1).LastCheckedAt.HasValue)
                Assert.Contains("停止しました（完了 1/2 件）", AppSession.OnUi(Function() f.bsiStatusMessage.Caption))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ScheduleTimer_RunsACheckWhenDue()
        Using server = LocalWebServer.StartHttp()
            server.SetPage("/", Page)
            ' With scheduling enabled, the private next-run field is set through reflection to one
            ' minute in the past, and the timer interval is cut to 100 ms. The next tick then
            ' finds a run due at once instead of after the normal schedule.
            Using session As New AppSession(New MonitorSettings() With {.ScheduleEnabled = True}, {StartJobTests.SavedSite("a", server.Url, OverallHealthStatus.Unchecked)})
                Dim f = session.Form
                AppSession.OnUi(Sub()
                                    GetType(MainForm).GetField("_nextScheduledRunAt", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(f, New Date?(Date.Now.AddMinutes(-1)))
                                    f.tmrSchedule.Interval = 100
                                End Sub)
                AppSession.WaitUntil(Function() f.gvHistory.DataRowCount = 1, 30)
                Assert.Equal("定期巡回", AppSession.OnUi(Function() DirectCast(f.gvHistory.GetRow(0), MonitorHistoryEntry).EventType))
                Assert.Equal(OverallHealthStatus.Healthy, SiteJobTests.SiteAt(session, 0).OverallStatus)
                Dim nextRun = DirectCast(GetType(MainForm).GetField("_nextScheduledRunAt", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f), Date?)
                ' After the scheduled run, the next run time is pushed more than 50 minutes ahead.
                ' Without that step the past-due value would start a new run on every 100 ms tick.
                Assert.True(nextRun.Value > Date.Now.AddMinutes(50))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CheckAll_OverHttps_ReportsExpiredAndExpiringCertificates()
        ' One certificate expired two days ago and the other expires in ten days. With
        ' SslWarningDays 30, the second one falls inside the warning window.
        Using expired = LocalWebServer.StartHttps(LocalWebServer.MakeCertificate(Date.UtcNow.AddDays(-60), Date.UtcNow.AddDays(-2)))
            Using expiring = LocalWebServer.StartHttps(LocalWebServer.MakeCertificate(Date.UtcNow.AddDays(-60), Date.UtcNow.AddDays(10)))
                ' The test CA is trusted, so only the dates decide.
                Assert.True(LocalWebServer.TrustTestCa())
                expired.SetPage("/", Page)
                expiring.SetPage("/", Page)
                Dim sites = {StartJobTests.SavedSite("expired", expired.Url, OverallHealthStatus.Unchecked),
                             StartJobTests.SavedSite("expiring", expiring.Url, OverallHealthStatus.Unchecked)}
                Using session As New AppSession(New MonitorSettings() With {.SslWarningDays = 30}, sites)
                    ClickAndWaitForHistory(session, session.Form.bbiCheckAll, 2)
                    ' An expired certificate makes the site Critical, while one within the warning
                    ' window only makes it a Warning, and its remaining-days text starts with the
                    ' prefix shown.
                    Assert.Equal(SslStatus.Expired, SiteJobTests.SiteAt(session, 0).LastSslResult.Status)
                    Assert.Equal(OverallHealthStatus.Critical, SiteJobTests.SiteAt(session, 0).OverallStatus)
                    Assert.Equal(SslStatus.ExpiringSoon, SiteJobTests.SiteAt(session, 1).LastSslResult.Status)
                    Assert.Equal(OverallHealthStatus.Warning, SiteJobTests.SiteAt(session, 1).OverallStatus)
                    Assert.StartsWith("残り ", SiteJobTests.SiteAt(session, 1).SslDaysRemainingDisplay)
                End Using
            End Using
        End Using
    End Sub
End Class
