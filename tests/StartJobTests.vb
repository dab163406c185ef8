Imports System.IO
Imports SiteHealthMonitor.Models

Public Class StartJobTests

    Friend Shared Function SavedSite(name As String, url As String, status As OverallHealthStatus, Optional enabled As Boolean = True) As MonitoredSite
        Return New MonitoredSite() With {.SiteName = name, .Url = url, .OverallStatus = status, .IsEnabled = enabled}
    End Function

    <Fact>
    Public Sub Start_LoadsSavedSitesHistoryAndSettingsIntoGridsAndDashboard()
        ' Four saved sites, one each Critical, Warning and Healthy plus a disabled Critical one,
        ' so the pill counts below say whether disabled sites are counted.
        Dim sites = {SavedSite("A", "https://a.example/", OverallHealthStatus.Critical),
                     SavedSite("B", "https://b.example/", OverallHealthStatus.Warning),
                     SavedSite("C", "https://c.example/", OverallHealthStatus.Healthy),
                     SavedSite("D", "https://d.example/", OverallHealthStatus.Critical, enabled:=False)}
        Dim history = {New MonitorHistoryEntry() With {.SiteName = "A", .Url = "https://a.example/", .OverallStatus = OverallHealthStatus.Critical}}
        ' The schedule settings (on, every 6 hours) are what the monitor-state label assertion
        ' depends on.
        Using session As New AppSession(New MonitorSettings() With {.ScheduleEnabled = True, .ScheduleIntervalHours = 6}, sites, history)
            ' Every check on form controls goes through AppSession.OnUi rather than touching the
            ' form directly.
            AppSession.OnUi(Sub()
                                Dim f = session.Form
                                Assert.Equal(4, f.gvSites.DataRowCount)
                                ' Row 1 is B, which matches the saved order A, B, C, D.
                                Assert.Equal("B", DirectCast(f.gvSites.GetRow(1), MonitoredSite).SiteName)
                                Assert.Equal(1, f.gvHistory.DataRowCount)
                                Assert.Equal("定期監視：稼働中（6時間ごと）", f.lblMonitorState.Text)
                                ' Only one Critical is expected although A and D are both
                                ' Critical, so disabled site D is left out of the critical count,
                                ' while the total pill still shows all 4.
                                Assert.Contains(">1件<", f.lblPillCritical.Text)
                                Assert.Contains(">1件<", f.lblPillWarning.Text)
                                Assert.Contains(">1件<", f.lblPillHealthy.Text)
                                Assert.Contains("4件", f.lblPillTotal.Text)
                                Assert.True(f.pnlPillCritical.Appearance.Options.UseBackColor)
                                Assert.True(f.bbiCheckAll.Enabled)
                                Assert.True(f.tabMainViews.TabPages.Contains(f.tpHistory))
                            End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Start_MovesAnUnreadableFileAsideAndSaysWhere()
        ' The sites file is given as text that is not JSON, while the history data is valid.
        Using session As New AppSession(sites:="{ this is not json", history:={New MonitorHistoryEntry() With {.SiteName = "kept"}})
            ' The error message box is answered with OK, and its text must name the path the bad
            ' file was moved to.
            Dim text As String = AppSession.AnswerMessageBox(DialogResult.OK)
            ' Single() makes the test fail unless exactly one moved-aside sites file exists.
            Dim movedTo As String = Directory.GetFiles(session.DataDirectory, "sites.unreadable_*.json").Single()
            Assert.Contains(movedTo, text)
            Assert.Equal("{ this is not json", File.ReadAllText(movedTo))
            ' History still loads one row while the sites grid is empty, so an unreadable sites
            ' file does not block loading the other data.
            Assert.Equal(1, AppSession.OnUi(Function() session.Form.gvHistory.DataRowCount))
            Assert.Equal(0, AppSession.OnUi(Function() session.Form.gvSites.DataRowCount))
        End Using
    End Sub
End Class
