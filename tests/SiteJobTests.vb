Imports SiteHealthMonitor.Models

''' <summary>
''' Add, edit, delete, approve, reset and toggle, as a user does them from the ribbon and dialogs.
''' </summary>
Public Class SiteJobTests

    ''' <summary>
    ''' A site checked before: a baseline, the last HTTP/SSL results and, when tampered, a changed body.
    ''' </summary>
    Friend Shared Function CheckedSite(name As String, tampered As Boolean) As MonitoredSite
        ' The hashes set here are "head0", "body0" and "scripts0". A tampered site's current body
        ' hash is "body1", so approving it must make "body1" the baseline. An untampered site's
        ' current hashes equal its baseline.
        Dim site = StartJobTests.SavedSite(name, "https://" & name & ".example/", If(tampered, OverallHealthStatus.Critical, OverallHealthStatus.Healthy))
        site.LastCheckedAt = Date.Now
        site.LastHttpCategory = HttpStatusCategory.Ok
        site.LastHttpStatusCode = 200
        site.BaselineHeadHash = "head0"
        site.BaselineBodyHash = "body0"
        site.BaselineExternalScriptsHash = "scripts0"
        ' The issuer and the 40 days remaining are the values that the detail-dialog test looks
        ' for in the SSL text.
        site.LastSslResult = New SslInspectionResult() With {.Status = SslStatus.Valid, .DaysRemaining = 40, .Issuer = "Test Issuer CA",
            .NotBefore = Date.Today.AddDays(-10), .NotAfter = Date.Today.AddDays(40)}
        site.LastTamperResult = New TamperCheckResult() With {
            .Status = If(tampered, TamperStatus.Tampered, TamperStatus.Normal), .BodyChanged = tampered,
            .CurrentHeadHash = "head0", .CurrentBodyHash = If(tampered, "body1", "body0"), .CurrentExternalScriptsHash = "scripts0",
            .AddedExternalScripts = If(tampered, New List(Of String) From {"https://evil.example/x.js"}, New List(Of String)()),
            .Summary = If(tampered, "改ざん・変更を検知: <body>本文変更", "変更なし")}
        Return site
    End Function

    Friend Shared Function SiteAt(session As AppSession, row As Integer) As MonitoredSite
        ' The grid is read on the UI thread. row is a grid row handle, and in these tests it
        ' follows the order of the sites list.
        Return AppSession.OnUi(Function() DirectCast(session.Form.gvSites.GetRow(row), MonitoredSite))
    End Function

    ''' <summary>
    ''' Selection is cleared first, so only the given rows end up selected. The first row gets
    ''' focus, so rows must not be empty or rows(0) throws.
    ''' </summary>
    Friend Shared Sub SelectOnly(session As AppSession, ParamArray rows As Integer())
        AppSession.OnUi(Sub()
                            session.Form.gvSites.ClearSelection()
                            session.Form.gvSites.FocusedRowHandle = rows(0)
                            For Each row In rows
                                session.Form.gvSites.SelectRow(row)
                            Next
                        End Sub)
    End Sub

    <Fact>
    Public Sub AddSite_RefusesEmptyDuplicateAndBadRegex_ThenSavesTheNormalizedSite()
        Using session As New AppSession(sites:={StartJobTests.SavedSite("Existing", "https://dup.example/", OverallHealthStatus.Unchecked)})
            ' Clicking a cell first gives the grid focus, so the ctrl+n shortcut reaches the main
            ' form.
            AppSession.ClickAt(session.Form.gridSites, AppSession.CellCenter(session.Form.gridSites, 3, 0))
            AppSession.PressKey("ctrl+n")
            Dim dialog = AppSession.WaitForForm(Of SiteEditDialog)()
            ' The dialog title label spans the header panel's client width minus its horizontal
            ' padding.
            AppSession.OnUi(Sub() Assert.Equal(dialog.pnlHeader.ClientSize.Width - dialog.pnlHeader.Padding.Horizontal, dialog.lblDialogTitle.Width))

            ' With the URL still empty, OK is refused with a prompt and the dialog stays open for
            ' the next attempt.
            AppSession.Post(Sub() dialog.btnOk.PerformClick())
            Assert.Contains("URLを入力してください", AppSession.AnswerMessageBox(DialogResult.OK))

            AppSession.OnUi(Sub() dialog.txtUrl.Text = "DUP.example")
            AppSession.Post(Sub() dialog.btnOk.PerformClick())
            Assert.Contains("すでに監視一覧へ登録されています", AppSession.AnswerMessageBox(DialogResult.OK))

            AppSession.OnUi(Sub()
                                dialog.txtUrl.Text = "new.example/shop#top"
                                dialog.txtExcludeRegex.Text = "# memo" & vbCrLf & "(unclosed"
                            End Sub)
            AppSession.Post(Sub() dialog.btnOk.PerformClick())
            Assert.Contains("2 行目", AppSession.AnswerMessageBox(DialogResult.OK))

            AppSession.OnUi(Sub() dialog.txtExcludeRegex.Text = "\?v=\d+")
            ' This time the input is valid. No message box follows, so OnUi is enough instead of
            ' Post.
            AppSession.OnUi(Sub() dialog.btnOk.PerformClick())
            AppSession.WaitUntil(Function() session.Form.gvSites.DataRowCount = 2)
            Dim added = SiteAt(session, 1)
            ' The URL is normalized: https is added and the #top fragment is dropped. The name
            ' defaults to the host and path without the scheme.
            Assert.Equal("https://new.example/shop", added.Url)
            Assert.Equal("new.example/shop", added.SiteName)
            Assert.Equal("\?v=\d+", added.CustomExcludeRegex)
            Assert.Contains("https://new.example/shop", session.ReadFile("sites.json"))
            ' The new site is appended as row 1 and focused.
            Assert.Equal(1, AppSession.OnUi(Function() session.Form.gvSites.FocusedRowHandle))
        End Using
    End Sub

    <Fact>
    Public Sub EditSite_UrlChangeResetsTheBaseline_ExcludeChangeAsksFirst()
        Using session As New AppSession(sites:={CheckedSite("one", tampered:=False), CheckedSite("two", tampered:=False)})
            AppSession.ClickAt(session.Form.gridSites, AppSession.CellCenter(session.Form.gridSites, 3, 0))
            ' F2 edits the focused row, which the click on row 0 has just set.
            AppSession.PressKey("F2")
            Dim dialog = AppSession.WaitForForm(Of SiteEditDialog)()
            AppSession.OnUi(Sub()
                                dialog.txtUrl.Text = "https://one-renamed.example/"
                                dialog.btnOk.PerformClick()
                            End Sub)
            AppSession.WaitUntil(Function() DirectCast(session.Form.gvSites.GetRow(0), MonitoredSite).Url = "https://one-renamed.example/")
            Dim first = SiteAt(session, 0)
            ' A changed URL clears the baseline and sets the status back to Unchecked without
            ' asking, since no message box was answered.
            Assert.False(first.HasBaseline)
            Assert.Equal(OverallHealthStatus.Unchecked, first.OverallStatus)

            ' After a modal dialog closes, Mono with no window manager gives no form the keyboard again, so the ribbon is clicked.
            SelectOnly(session, 1)
            AppSession.Post(Sub() session.Form.bbiEditSite.PerformClick())
            dialog = AppSession.WaitForForm(Of SiteEditDialog)()
            AppSession.OnUi(Sub() dialog.txtExcludeRegex.Text = "session=\w+")
            ' Changing only the exclusion pattern asks before resetting the comparison baseline.
            ' Yes clears the baseline and keeps the new pattern.
            AppSession.Post(Sub() dialog.btnOk.PerformClick())
            Assert.Contains("比較基準をリセット", AppSession.AnswerMessageBox(DialogResult.Yes))
            AppSession.WaitUntil(Function() Not SiteAt(session, 1).HasBaseline)
            Assert.Equal("session=\w+", SiteAt(session, 1).CustomExcludeRegex)
            ' JSON escapes the backslash, so the file holds it doubled.
            Assert.Contains("session=\\w+", session.ReadFile("sites.json"))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteSites_AsksFirstAndRemovesOnlyOnYes()
        Using session As New AppSession(sites:={CheckedSite("a", False), CheckedSite("b", False), CheckedSite("c", False)})
            Dim f = session.Form
            ' Rows 0 and 2 (a and c) are selected, and b is left out.
            SelectOnly(session, 0, 2)
            ' A right click on one of the selected rows keeps both for the popup's 削除.
            AppSession.ClickAt(f.gridSites, AppSession.CellCenter(f.gridSites, 2, 2), MouseButtons.Right)
            AppSession.WaitUntil(Function() f.popupSitesMenu.ContextMenuStrip IsNot Nothing AndAlso f.popupSitesMenu.ContextMenuStrip.Visible)
            AppSession.Post(Sub() f.popupSitesMenu.ContextMenuStrip.Items.OfType(Of ToolStripMenuItem)().First(Function(i) i.Tag Is f.bbiDeleteSite).PerformClick())
            ' The confirmation counts the 2 selected sites. No leaves all three in the grid.
            Assert.Contains("2 件", AppSession.AnswerMessageBox(DialogResult.No))
            Assert.Equal(3, AppSession.OnUi(Function() session.Form.gvSites.DataRowCount))

            ' The ribbon delete acts on the same two rows. Yes leaves only b, and the file no
            ' longer holds a's URL.
            AppSession.Post(Sub() session.Form.bbiDeleteSite.PerformClick())
            AppSession.AnswerMessageBox(DialogResult.Yes)
            AppSession.WaitUntil(Function() session.Form.gvSites.DataRowCount = 1)
            Assert.Equal("b", SiteAt(session, 0).SiteName)
            Assert.DoesNotContain("a.example", session.ReadFile("sites.json"))
        End Using
    End Sub

    <Fact>
    Public Sub Approve_FromRibbon_MakesTheTamperedPageTheBaselineAndLogsIt()
        Using session As New AppSession(sites:={CheckedSite("tampered", tampered:=True)})
            SelectOnly(session, 0)
            ' Approve is enabled because the tampered site holds a current snapshot to approve.
            Assert.True(AppSession.OnUi(Function() session.Form.bbiApproveSelected.Enabled))
            AppSession.Post(Sub() session.Form.bbiApproveSelected.PerformClick())
            AppSession.AnswerMessageBox(DialogResult.Yes)
            AppSession.WaitUntil(Function() SiteAt(session, 0).OverallStatus = OverallHealthStatus.Healthy)
            Dim site = SiteAt(session, 0)
            Assert.Equal("body1", site.BaselineBodyHash)
            Assert.Equal(TamperStatus.Normal, site.LastTamperResult.Status)
            ' Approval adds a history entry of its own, found at grid row 0 here because the
            ' session started with no history.
            Assert.Equal("ベースライン承認", AppSession.OnUi(Function() DirectCast(session.Form.gvHistory.GetRow(0), MonitorHistoryEntry).EventType))
            Assert.Contains("body1", session.ReadFile("sites.json"))
            ' With the only site now Healthy, the critical pill count drops to 0.
            Assert.Contains(">0件<", AppSession.OnUi(Function() session.Form.lblPillCritical.Text))
        End Using
    End Sub

    <Fact>
    Public Sub DetailDialog_ShowsSslAndTamperDetails_AndApprovesThroughTheMainForm()
        Using session As New AppSession(sites:={CheckedSite("tampered", tampered:=True)})
            SelectOnly(session, 0)
            AppSession.Post(Sub() session.Form.bbiShowSiteDetail.PerformClick())
            Dim dialog = AppSession.WaitForForm(Of SiteDetailDialog)()
            AppSession.OnUi(Sub()
                                ' The SSL text shows CheckedSite's issuer and its 40 remaining
                                ' days. The tamper text lists the added script and a flag asking
                                ' for review.
                                Assert.Contains("発行元       : Test Issuer CA", dialog.txtSslDetail.Text)
                                Assert.Contains("残り 40 日", dialog.txtSslDetail.Text)
                                Assert.Contains("+ https://evil.example/x.js", dialog.txtTamperDetail.Text)
                                Assert.Contains("【変更あり・要確認】", dialog.txtTamperDetail.Text)
                                Assert.True(dialog.btnApprove.Enabled)
                            End Sub)
            ' Approving from the dialog goes through the main form. After Yes, the dialog that is
            ' still open refreshes to a normal tamper status, and the site row turns Healthy.
            AppSession.Post(Sub() dialog.btnApprove.PerformClick())
            AppSession.AnswerMessageBox(DialogResult.Yes)
            AppSession.WaitUntil(Function() dialog.txtTamperDetail.Text.Contains("改ざん状態     : 正常"))
            Assert.Equal(OverallHealthStatus.Healthy, SiteAt(session, 0).OverallStatus)
        End Using
    End Sub

    <Fact>
    Public Sub ResetBaseline_AsksAndClearsTheBaseline()
        Using session As New AppSession(sites:={CheckedSite("kept", False), CheckedSite("reset", False)})
            SelectOnly(session, 1)
            AppSession.Post(Sub() session.Form.bbiResetBaseline.PerformClick())
            AppSession.AnswerMessageBox(DialogResult.Yes)
            ' Only the selected row 1 is reset. Row 0 keeps its baseline, and the reset button
            ' turns off because the selected site no longer has one.
            AppSession.WaitUntil(Function() Not SiteAt(session, 1).HasBaseline)
            Assert.Equal(OverallHealthStatus.Unchecked, SiteAt(session, 1).OverallStatus)
            Assert.True(SiteAt(session, 0).HasBaseline)
            Assert.False(AppSession.OnUi(Function() session.Form.bbiResetBaseline.Enabled))
        End Using
    End Sub

    <Fact>
    Public Sub ToggleMonitoring_FromTheRightClickMenuAndTheCheckboxColumn()
        Using session As New AppSession(sites:={CheckedSite("on", False), StartJobTests.SavedSite("off", "https://off.example/", OverallHealthStatus.Unchecked, enabled:=False)})
            Dim f = session.Form
            ' A right click focuses the row under the cursor (row 1, "off"), so the popup's toggle
            ' acts on that row.
            AppSession.ClickAt(f.gridSites, AppSession.CellCenter(f.gridSites, 2, 1), MouseButtons.Right)
            AppSession.WaitUntil(Function() f.popupSitesMenu.ContextMenuStrip IsNot Nothing AndAlso f.popupSitesMenu.ContextMenuStrip.Visible)
            Assert.Equal(1, AppSession.OnUi(Function() f.gvSites.FocusedRowHandle))
            ' No confirmation follows a toggle, so OnUi is used. The toggle turns "off" on and
            ' leaves row 0 unchanged.
            AppSession.OnUi(Sub() f.popupSitesMenu.ContextMenuStrip.Items.OfType(Of ToolStripMenuItem)().First(Function(i) i.Tag Is f.bbiToggleSiteEnabled).PerformClick())
            Assert.True(SiteAt(session, 1).IsEnabled)
            Assert.True(SiteAt(session, 0).IsEnabled)

            ' One click in checkbox column 0 toggles row 0 off at once. The healthy pill then
            ' counts 0, because the one Healthy site is now disabled and "off" is still Unchecked.
            AppSession.ClickAt(f.gridSites, AppSession.CellCenter(f.gridSites, 0, 0))
            AppSession.WaitUntil(Function() Not DirectCast(f.gvSites.GetRow(0), MonitoredSite).IsEnabled)
            Assert.Contains(">0件<", AppSession.OnUi(Function() f.lblPillHealthy.Text))
            Dim saved = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of MonitoredSite))(session.ReadFile("sites.json"))
            ' The saved list keeps the grid order: row 0 disabled, row 1 enabled.
            Assert.Equal({False, True}, saved.Select(Function(s) s.IsEnabled).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickOnARow_OpensTheDetailDialog_ButNotOnTheCheckboxColumn()
        Using session As New AppSession(sites:={CheckedSite("one", False), CheckedSite("two", False)})
            Dim f = session.Form
            ' The double click on the checkbox column of row 0 should open no dialog. The
            ' following double click on a text cell of row 1 opens two's details.
            AppSession.ClickAt(f.gridSites, AppSession.CellCenter(f.gridSites, 0, 0), clicks:=2)
            AppSession.ClickAt(f.gridSites, AppSession.CellCenter(f.gridSites, 3, 1), clicks:=2)
            Dim dialog = AppSession.WaitForForm(Of SiteDetailDialog)()
            Assert.Equal("死活・SSL・改ざん詳細 - two", AppSession.OnUi(Function() dialog.Text))
            ' Exactly one detail dialog is open, which proves the first double click opened none.
            Assert.Equal(1, AppSession.OnUi(Function() Application.OpenForms.OfType(Of SiteDetailDialog)().Count()))
        End Using
    End Sub
End Class
