Imports System.Reflection
Imports SiteHealthMonitor.Models

''' <summary>
''' Settings, history, tray, help and window layout, as a user drives them.
''' </summary>
Public Class SettingsHistoryTrayTests

    ''' <summary>
    ''' Three entries: site s1 has a Critical entry with tamper display text and a Warning entry,
    ''' and site s2 has one Healthy entry. The filter test's counts follow from this mix: 2 alerts,
    ''' 1 tamper entry and 3 entries in all.
    ''' </summary>
    Private Shared Function History() As MonitorHistoryEntry()
        Return {New MonitorHistoryEntry() With {.SiteId = "s1", .SiteName = "one", .Url = "https://one.example/", .OverallStatus = OverallHealthStatus.Critical, .TamperStatusDisplay = "改ざん検知！", .DetailMessage = "changed"},
                New MonitorHistoryEntry() With {.SiteId = "s1", .SiteName = "one", .Url = "https://one.example/", .OverallStatus = OverallHealthStatus.Warning},
                New MonitorHistoryEntry() With {.SiteId = "s2", .SiteName = "two", .Url = "https://two.example/", .OverallStatus = OverallHealthStatus.Healthy}}
    End Function

    ''' <summary>
    ''' The Ids are set by hand so they match the SiteId values s1 and s2 in History. Site two is
    ''' listed first, and the tests expect s1 ("one") at sites-grid row 1.
    ''' </summary>
    Private Shared Function TwoSites() As MonitoredSite()
        Dim one = StartJobTests.SavedSite("one", "https://one.example/", OverallHealthStatus.Critical)
        one.Id = "s1"
        Dim two = StartJobTests.SavedSite("two", "https://two.example/", OverallHealthStatus.Healthy)
        two.Id = "s2"
        Return {two, one}
    End Function

    <Fact>
    Public Sub Settings_SavedAndApplied_ResetToDefaultsRefillsTheDialog()
        Using session As New AppSession()
            ' Post is used before each dialog or message box in these tests, so the modal window
            ' that the click opens does not hold up the test. WaitForForm then finds that window.
            AppSession.Post(Sub() session.Form.bbiSettings.PerformClick())
            Dim dialog = AppSession.WaitForForm(Of SettingsDialog)()
            AppSession.OnUi(Sub()
                                dialog.chkScheduleEnabled.Checked = True
                                ' Interval index 1 is the 6-hour choice, as the label below and
                                ' the saved ScheduleIntervalHours of 6 both show.
                                dialog.cmbScheduleInterval.SelectedIndex = 1
                                dialog.spnTimeoutSec.Value = 30
                                dialog.chkCloseToTray.Checked = True
                                dialog.btnOk.PerformClick()
                            End Sub)
            ' The monitor-state label changes only after OK has applied the settings, so the test
            ' waits for it instead of reading it at once.
            AppSession.WaitUntil(Function() session.Form.lblMonitorState.Text = "定期監視：稼働中（6時間ごと）")
            ' Reading settings.json back proves that OK also wrote the values to disk, not only
            ' applied them to the form.
            Dim saved = Newtonsoft.Json.JsonConvert.DeserializeObject(Of MonitorSettings)(session.ReadFile("settings.json"))
            Assert.True(saved.ScheduleEnabled AndAlso saved.CloseToTray)
            Assert.Equal(6, saved.ScheduleIntervalHours)
            Assert.Equal(30, saved.TimeoutSeconds)
            Assert.StartsWith("次回自動巡回：", AppSession.OnUi(Function() session.Form.lblNextRunDetail.Text))

            ' Reopening the dialog shows it is filled from the saved settings: the timeout is 30,
            ' not the default.
            AppSession.Post(Sub() session.Form.bbiSettings.PerformClick())
            dialog = AppSession.WaitForForm(Of SettingsDialog)()
            AppSession.OnUi(Sub()
                                Assert.Equal(30D, dialog.spnTimeoutSec.Value)
                                ' Reset refills the controls with the defaults: schedule off, the
                                ' first interval and a 15-second timeout.
                                dialog.btnResetDefaults.PerformClick()
                                Assert.False(dialog.chkScheduleEnabled.Checked)
                                Assert.Equal(0, dialog.cmbScheduleInterval.SelectedIndex)
                                Assert.Equal(15D, dialog.spnTimeoutSec.Value)
                                dialog.btnOk.PerformClick()
                            End Sub)
            ' OK with the defaults turns the schedule off again, so the label returns to its
            ' stopped text.
            AppSession.WaitUntil(Function() session.Form.lblMonitorState.Text = "定期監視：停止中")
        End Using
    End Sub

    <Fact>
    Public Sub HistoryFilter_ShowsOnlyAlertsOrOnlyTampering()
        Using session As New AppSession(history:=History())
            Dim f = session.Form
            ' The filter is chosen by setting the bar item's edit value to the exact text of a
            ' choice. Each choice then refilters the grid at once.
            AppSession.OnUi(Sub() f.beiHistoryFilter.EditValue = "異常・警告のみ")
            ' Critical plus Warning gives 2 rows, and the Healthy entry is hidden.
            Assert.Equal(2, AppSession.OnUi(Function() f.gvHistory.DataRowCount))
            AppSession.OnUi(Sub() f.beiHistoryFilter.EditValue = "改ざん検知のみ")
            ' Only the first entry carries tamper text, and its status label reads as tampering
            ' instead of a plain critical label.
            Assert.Equal(1, AppSession.OnUi(Function() f.gvHistory.DataRowCount))
            Assert.Equal("改ざん検知", AppSession.OnUi(Function() DirectCast(f.gvHistory.GetRow(0), MonitorHistoryEntry).OverallStatusLabel))
            AppSession.OnUi(Sub() f.beiHistoryFilter.EditValue = "すべて表示")
            Assert.Equal(3, AppSession.OnUi(Function() f.gvHistory.DataRowCount))
        End Using
    End Sub

    <Fact>
    Public Sub ClearHistory_AsksThenEmptiesGridAndFile()
        Using session As New AppSession(history:=History())
            AppSession.Post(Sub() session.Form.bbiClearHistory.PerformClick())
            ' AnswerMessageBox answers the confirmation that the posted click raised. Yes lets the
            ' clear go ahead.
            AppSession.AnswerMessageBox(DialogResult.Yes)
            AppSession.WaitUntil(Function() session.Form.gvHistory.DataRowCount = 0)
            ' The history file is rewritten as an empty JSON array, not deleted.
            Assert.Equal("[]", session.ReadFile("history.json").Trim())
            ' With no rows left, both clearing and CSV export are disabled.
            Assert.False(AppSession.OnUi(Function() session.Form.bbiClearHistory.Enabled))
            Assert.False(AppSession.OnUi(Function() session.Form.bbiExportHistoryCsv.Enabled))
        End Using
    End Sub

    <Fact>
    Public Sub HistoryRow_DoubleClickShowsItsSite_RightClickMenuCopiesRowAndUrl()
        Using session As New AppSession(sites:=TwoSites(), history:=History())
            Dim f = session.Form
            AppSession.OnUi(Sub() f.tabMainViews.SelectedTabPage = f.tpHistory)
            ' CellCenter takes the grid, then a column, then a row. Two clicks on history row 0,
            ' an s1 entry, should jump to that site.
            AppSession.ClickAt(f.gridHistory, AppSession.CellCenter(f.gridHistory, 3, 0), clicks:=2)
            ' The tab switch happens only after the double click is handled, so the test waits for
            ' it.
            AppSession.WaitUntil(Function() f.tabMainViews.SelectedTabPage Is f.tpSites)
            AppSession.OnUi(Sub()
                                ' The site is both focused and the only selected row. It is row 1
                                ' because TwoSites puts two first.
                                Assert.Equal(1, f.gvSites.FocusedRowHandle)
                                Assert.Equal({1}, f.gvSites.GetSelectedRows())
                                f.tabMainViews.SelectedTabPage = f.tpHistory
                            End Sub)

            ' This right click lands on history row 2, the s2 entry. Popup items are found by
            ' their Tag, which holds the matching bar button item.
            AppSession.ClickAt(f.gridHistory, AppSession.CellCenter(f.gridHistory, 3, 2), MouseButtons.Right)
            AppSession.WaitUntil(Function() f.popupHistoryMenu.ContextMenuStrip IsNot Nothing AndAlso f.popupHistoryMenu.ContextMenuStrip.Visible)
            AppSession.OnUi(Sub() f.popupHistoryMenu.ContextMenuStrip.Items.OfType(Of ToolStripMenuItem)().First(Function(i) i.Tag Is f.bbiHistFocusSite).PerformClick())
            AppSession.OnUi(Sub()
                                Assert.Same(f.tpSites, f.tabMainViews.SelectedTabPage)
                                Assert.Equal(0, f.gvSites.FocusedRowHandle)
                                ' Copy URL acts on the right-clicked s2 history row, so two's URL
                                ' ends up on the clipboard.
                                f.bbiHistCopyUrl.PerformClick()
                            End Sub)
            Assert.Equal("https://two.example/", AppSession.OnUi(Function() Clipboard.GetText()))

            AppSession.OnUi(Sub()
                                ' Row 0 is focused first so that the whole-row copy takes the
                                ' tampered s1 entry.
                                f.gvHistory.FocusedRowHandle = 0
                                f.bbiHistCopyRow.PerformClick()
                            End Sub)
            Dim copied As String = AppSession.OnUi(Function() Clipboard.GetText())
            ' The row is copied as 11 tab-separated fields. The status label, site name and URL
            ' sit next to each other with a tab on both sides, so none of them is the first or
            ' last field.
            Assert.Equal(11, copied.Split(ControlChars.Tab).Length)
            Assert.Contains(ControlChars.Tab & "改ざん検知" & ControlChars.Tab & "one" & ControlChars.Tab & "https://one.example/" & ControlChars.Tab, copied)
        End Using
    End Sub

    <Fact>
    Public Sub Tray_HideShowCloseToTrayToggleScheduleAndExit()
        ' Both tray options are on, so minimizing and closing hide the window instead of ending
        ' the app.
        Using session As New AppSession(New MonitorSettings() With {.CloseToTray = True, .MinimizeToTray = True})
            Dim f = session.Form
            ' Minimized to the tray, then shown again: the window stays on screen.
            AppSession.MarkMinimized(f)
            ' Hiding to the tray makes the form invisible but keeps it alive, so the tray Show
            ' item can bring it back.
            AppSession.OnUi(Sub() f.bbiHideToTray.PerformClick())
            Assert.False(AppSession.OnUi(Function() f.Visible))
            AppSession.OnUi(Sub() f.tsmiTrayShow.PerformClick())
            Assert.True(AppSession.OnUi(Function() f.Visible))

            ' With CloseToTray set, Close must leave the form neither disposed nor visible, that
            ' is, hidden.
            AppSession.OnUi(Sub() f.Close())
            Assert.False(AppSession.OnUi(Function() f.IsDisposed OrElse f.Visible))

            ' The tray toggle turns the schedule on with the stored 1-hour interval and saves the
            ' change to the file at once.
            AppSession.OnUi(Sub() f.tsmiTrayToggleSchedule.PerformClick())
            Assert.StartsWith("定期巡回：ON（1時間ごと）", AppSession.OnUi(Function() f.tsmiTrayToggleSchedule.Text))
            ' The match depends on indented JSON output, which puts a space after the colon.
            Assert.Contains("""ScheduleEnabled"": true", session.ReadFile("settings.json"))

            ' Exit really ends the window: the form must be disposed or gone from OpenForms.
            AppSession.OnUi(Sub() f.tsmiTrayExit.PerformClick())
            Assert.True(AppSession.OnUi(Function() f.IsDisposed OrElse Not Application.OpenForms.Cast(Of Form)().Contains(f)))
        End Using
    End Sub

    <Fact>
    Public Sub AlertBalloonClick_ShowsTheWindowAndTheAlertedSite()
        Using session As New AppSession(sites:=TwoSites())
            Dim f = session.Form
            ' The alerted site's id is kept in a private field, so reflection sets it to s1 and
            ' the balloon handler has a site to jump to without a real alert.
            GetType(MainForm).GetField("_lastAlertSiteId", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(f, "s1")
            AppSession.OnUi(Sub()
                                f.Hide()
                                ' The form is hidden first. The private handler is then called
                                ' directly, with the tray icon as sender, the way a balloon click
                                ' calls it.
                                GetType(MainForm).GetMethod("notifyIconMain_BalloonTipClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, {f.notifyIconMain, EventArgs.Empty})
                            End Sub)
            Assert.True(AppSession.OnUi(Function() f.Visible))
            ' s1 sits at row 1 in the TwoSites order, so the handler must focus that row as well
            ' as showing the window.
            Assert.Equal(1, AppSession.OnUi(Function() f.gvSites.FocusedRowHandle))
        End Using
    End Sub

    <Fact>
    Public Sub Help_AboutShowsTheVersion_BrowserFailureIsReported()
        Using session As New AppSession(sites:=TwoSites())
            AppSession.Post(Sub() session.Form.bbiAbout.PerformClick())
            Dim about = AppSession.WaitForForm(Of AboutDialog)()
            Assert.StartsWith("バージョン ", AppSession.OnUi(Function() about.lblVersion.Text))
            AppSession.OnUi(Sub() about.btnClose.PerformClick())

            ' Mono 6 on Linux cannot hand a URL to the browser (see README), so the failure message shows.
            AppSession.Post(Sub() session.Form.bbiOpenManual.PerformClick())
            ' AnswerMessageBox returns the box's text, so one call both dismisses the failure
            ' message and checks it.
            Assert.Contains("ブラウザを起動できませんでした", AppSession.AnswerMessageBox(DialogResult.OK))
            ' Row 0 (two) is focused so that opening in the browser and copying the URL act on
            ' two's URL.
            AppSession.OnUi(Sub() session.Form.gvSites.FocusedRowHandle = 0)
            AppSession.Post(Sub() session.Form.bbiOpenInBrowser.PerformClick())
            Assert.Contains("ブラウザを起動できませんでした", AppSession.AnswerMessageBox(DialogResult.OK))
            ' Copying the URL needs no browser, so it still works after the browser failures.
            AppSession.OnUi(Sub() session.Form.bbiCopyUrl.PerformClick())
            Assert.Equal("https://two.example/", AppSession.OnUi(Function() Clipboard.GetText()))
        End Using
    End Sub

    <Fact>
    Public Sub WindowLayout_IsSavedOnExitAndRestoredAtTheNextStart()
        ' saved is declared outside the first Using, so the settings text stays available after
        ' that session is disposed.
        Dim saved As String
        Using session As New AppSession()
            AppSession.OnUi(Sub()
                                ' The bounds are set and the app exits through the tray in one UI
                                ' call. Exit is what writes the layout to settings.json.
                                session.Form.Bounds = New Rectangle(40, 30, 900, 700)
                                session.Form.tsmiTrayExit.PerformClick()
                            End Sub)
            saved = session.ReadFile("settings.json")
        End Using
        Dim settings = Newtonsoft.Json.JsonConvert.DeserializeObject(Of MonitorSettings)(saved)
        ' All four window values must have been saved, so each .Value is non-null.
        Assert.Equal({40, 30, 900, 700}, {settings.WindowX.Value, settings.WindowY.Value, settings.WindowWidth.Value, settings.WindowHeight.Value})
        ' 900 by 700 is above Normalize's 880 by 640 minimum, so a new session started with these
        ' settings must restore the exact same bounds.
        Using session As New AppSession(settings)
            Assert.Equal(New Rectangle(40, 30, 900, 700), AppSession.OnUi(Function() session.Form.Bounds))
        End Using
    End Sub
End Class
