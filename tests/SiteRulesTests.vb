Imports SiteHealthMonitor.Models

''' <summary>MonitoredSite rules behind the approve and reset-baseline jobs.</summary>
Public Class MonitoredSiteRulesTests

    ''' <summary>A site whose last check found tampering, with the given HTTP and SSL outcome.</summary>
    Private Shared Function TamperedSite(http As HttpStatusCategory, ssl As SslStatus) As MonitoredSite
        ' The baseline holds the "old" values. The applied check result carries "new" current
        ' hashes, scripts and previews. The status code is 200 for Ok, 302 for Redirect and 500
        ' for any other category.
        Dim site As New MonitoredSite With {
            .Url = "https://a.example/",
            .BaselineHeadHash = "oldhead", .BaselineBodyHash = "oldbody", .BaselineExternalScriptsHash = "oldjs",
            .BaselineExternalScripts = New List(Of String) From {"https://a.example/old.js"}}
        ' OverallStatus is passed as Critical whatever the HTTP and SSL outcome, so the approve
        ' tests can see the status being recomputed. IsBaselineAutoInitialized stays false, so the
        ' old baseline is kept.
        site.ApplyCheckResult(New SiteCheckResult With {
            .HttpCategory = http, .HttpStatusCode = If(http = HttpStatusCategory.Ok, 200, If(http = HttpStatusCategory.Redirect, 302, 500)),
            .SslResult = New SslInspectionResult With {.Status = ssl, .DaysRemaining = 10},
            .OverallStatus = OverallHealthStatus.Critical,
            .TamperResult = New TamperCheckResult With {
                .Status = TamperStatus.Tampered, .BodyChanged = True, .ExternalScriptsChanged = True,
                .CurrentHeadHash = "newhead", .CurrentBodyHash = "newbody", .CurrentExternalScriptsHash = "newjs",
                .CurrentExternalScripts = New List(Of String) From {"https://a.example/new.js"},
                .AddedExternalScripts = New List(Of String) From {"https://a.example/new.js"},
                .RemovedExternalScripts = New List(Of String) From {"https://a.example/old.js"},
                .CurrentHeadPreview = "head preview", .CurrentBodyPreview = "body preview"}})
        Return site
    End Function

    <Fact>
    Public Sub Approve_CopiesCurrentSnapshotAndClearsTamperFlags()
        Dim site = TamperedSite(HttpStatusCategory.Ok, SslStatus.Valid)
        ' Before approval the site is approvable, and its label shows tampering instead of a plain
        ' status.
        Assert.True(site.CanApproveCurrentState)
        Assert.Equal("改ざん検知", site.OverallStatusLabel)
        Dim before = Date.Now
        ' ApproveCurrentAsBaseline returns True only when it copied a snapshot. The
        ' approve-without-snapshot test shows the False case.
        Assert.True(site.ApproveCurrentAsBaseline())

        Assert.Equal({"newhead", "newbody", "newjs"}, {site.BaselineHeadHash, site.BaselineBodyHash, site.BaselineExternalScriptsHash})
        Assert.Equal({"https://a.example/new.js"}, site.BaselineExternalScripts)
        ' NotSame shows that the baseline script list is a separate list from the tamper result's
        ' own list.
        Assert.NotSame(site.LastTamperResult.CurrentExternalScripts, site.BaselineExternalScripts)
        Assert.Equal("head preview", site.BaselineHeadPreview)
        Assert.Equal("body preview", site.BaselineBodyPreview)
        ' before is taken just ahead of the call, so the approval stamp must be the time of
        ' approval.
        Assert.True(site.BaselineApprovedAt.Value >= before)
        Dim tamper = site.LastTamperResult
        Assert.Equal(TamperStatus.Normal, tamper.Status)
        Assert.False(tamper.HeadChanged OrElse tamper.BodyChanged OrElse tamper.ExternalScriptsChanged)
        Assert.Empty(tamper.AddedExternalScripts)
        Assert.Empty(tamper.RemovedExternalScripts)
        Assert.Equal(OverallHealthStatus.Healthy, site.OverallStatus)
        Assert.Equal("正常", site.OverallStatusLabel)
        ' The snapshot stays in place after approval, so the site can still be approved again.
        Assert.True(site.CanApproveCurrentState)
    End Sub

    <Fact>
    Public Sub Approve_RecomputesStatusWithHttpThenSslPrecedence()
        ' Each tuple holds HTTP category, SSL status and expected result. For example, Ok with
        ' ExpiringSoon gives Warning, a Redirect with valid SSL also gives Warning, a certificate
        ' error or a server error gives Critical, and an unchecked HTTP result gives Unchecked,
        ' even though every check passed Critical.
        Dim cases = {
            (HttpStatusCategory.Ok, SslStatus.NotApplicable, OverallHealthStatus.Healthy),
            (HttpStatusCategory.Ok, SslStatus.ExpiringSoon, OverallHealthStatus.Warning),
            (HttpStatusCategory.Redirect, SslStatus.Valid, OverallHealthStatus.Warning),
            (HttpStatusCategory.Ok, SslStatus.CertificateError, OverallHealthStatus.Critical),
            (HttpStatusCategory.ServerError, SslStatus.ExpiringSoon, OverallHealthStatus.Critical),
            (HttpStatusCategory.Timeout, SslStatus.Valid, OverallHealthStatus.Critical),
            (HttpStatusCategory.NotChecked, SslStatus.NotChecked, OverallHealthStatus.Unchecked)}
        For Each c In cases
            Dim site = TamperedSite(c.Item1, c.Item2)
            Assert.True(site.ApproveCurrentAsBaseline())
            ' The failure message names the HTTP and SSL pair, so a failing case can be told apart
            ' inside the loop.
            Assert.True(c.Item3 = site.OverallStatus, $"{c.Item1}/{c.Item2}: expected {c.Item3}, got {site.OverallStatus}")
        Next
        ' With both a server error and expired SSL, the summary puts the HTTP error message first,
        ' then " / " and the SSL part, and no tamper wording remains after approval.
        Dim both = TamperedSite(HttpStatusCategory.ServerError, SslStatus.Expired)
        both.LastHttpErrorMessage = "HTTPエラー応答（500）"
        both.ApproveCurrentAsBaseline()
        Assert.StartsWith("HTTPエラー応答（500） / SSL異常: ", both.LastSummaryMessage)
        Assert.DoesNotContain("改ざん", both.LastSummaryMessage)
    End Sub

    <Fact>
    Public Sub Approve_WithoutSnapshot_ChangesNothing()
        ' Baseline hashes exist but no check result does, so there is nothing to approve. The call
        ' returns False and leaves the hashes and the approval time as they were.
        Dim site As New MonitoredSite With {.Url = "https://a.example/", .BaselineHeadHash = "h", .BaselineBodyHash = "b", .BaselineExternalScriptsHash = "s"}
        Assert.False(site.CanApproveCurrentState)
        Assert.False(site.ApproveCurrentAsBaseline())
        Assert.Equal("h", site.BaselineHeadHash)
        Assert.Null(site.BaselineApprovedAt)
        ' A check that could not read the page (tamper Skipped, no hashes) gives nothing to approve.
        site.ApplyCheckResult(New SiteCheckResult With {.HttpCategory = HttpStatusCategory.ServerError, .OverallStatus = OverallHealthStatus.Critical,
                                                        .TamperResult = New TamperCheckResult With {.Status = TamperStatus.Skipped, .CurrentHeadHash = "x"}})
        ' A Skipped tamper result is still not approvable, even with a head hash set, and the
        ' Critical status stays.
        Assert.False(site.CanApproveCurrentState)
        Assert.False(site.ApproveCurrentAsBaseline())
        Assert.Equal(OverallHealthStatus.Critical, site.OverallStatus)
    End Sub

    <Fact>
    Public Sub ResetBaseline_ClearsBaselineAndTheApprovableSnapshot()
        ' The baseline is approved first, so the reset has real values to clear.
        Dim site = TamperedSite(HttpStatusCategory.Ok, SslStatus.Valid)
        site.ApproveCurrentAsBaseline()
        Assert.True(site.HasBaseline)
        site.ResetBaseline()
        Assert.False(site.HasBaseline)
        Assert.False(site.CanApproveCurrentState)
        Assert.Null(site.BaselineApprovedAt)
        ' After the reset the script list is empty rather than Nothing, and the preview is an
        ' empty string.
        Assert.Empty(site.BaselineExternalScripts)
        Assert.Equal(String.Empty, site.BaselineBodyPreview)
        Assert.Equal("未登録", site.BaselineApprovedAtDisplay)
        ' One missing hash is no baseline either.
        site.BaselineHeadHash = "h" : site.BaselineBodyHash = "b"
        ' After the reset the scripts hash is still unset, so head "h" plus body "b" is not a
        ' baseline.
        Assert.False(site.HasBaseline)
    End Sub

    <Fact>
    Public Sub ApplyCheckResult_StoresBaselineOnlyWhenAutoInitialized()
        Dim site = TamperedSite(HttpStatusCategory.Ok, SslStatus.Valid)
        ' The earlier check without auto-init left the old baseline and no approval time.
        Assert.Equal("oldbody", site.BaselineBodyHash)
        Assert.Null(site.BaselineApprovedAt)
        Dim checkedAt = New Date(2024, 1, 2, 3, 4, 5)
        site.ResetBaseline()
        ' After a reset, an auto-initialized result copies the current hashes into the baseline.
        ' It stamps both the approval time and the last-check time with CheckedAt.
        site.ApplyCheckResult(New SiteCheckResult With {.CheckedAt = checkedAt, .HttpCategory = HttpStatusCategory.Ok, .IsBaselineAutoInitialized = True,
                                                        .TamperResult = New TamperCheckResult With {.Status = TamperStatus.BaselineInitialized, .CurrentHeadHash = "h", .CurrentBodyHash = "b", .CurrentExternalScriptsHash = "s"}})
        Assert.Equal({"h", "b", "s"}, {site.BaselineHeadHash, site.BaselineBodyHash, site.BaselineExternalScriptsHash})
        Assert.Equal(checkedAt, site.BaselineApprovedAt.Value)
        Assert.Equal(checkedAt, site.LastCheckedAt.Value)
    End Sub
End Class

''' <summary>MonitorSettings.Normalize, run on every load and save of the settings.</summary>
Public Class MonitorSettingsRulesTests

    <Fact>
    Public Sub Normalize_AllowsOnlyIntervalsOf1_6_24Hours()
        ' Each pair is an input interval and the expected result. Only 1, 6 and 24 survive; any
        ' other value falls back to 1, not to the nearest one, so 12 gives 1 and not 6 or 24.
        For Each pair In {(1, 1), (6, 6), (24, 24), (0, 1), (2, 1), (12, 1), (48, 1), (-6, 1)}
            Dim s As New MonitorSettings With {.ScheduleIntervalHours = pair.Item1}
            s.Normalize()
            Assert.True(pair.Item2 = s.ScheduleIntervalHours, $"{pair.Item1} gave {s.ScheduleIntervalHours}")
        Next
    End Sub

    <Fact>
    Public Sub Normalize_ClampsNumbersAndWindowSize()
        ' Values below range are raised to the minimum. SSL warning days go from 0 to 1, the
        ' timeout from 1 to 3, concurrency from 0 to 1, history from 5 to 100 and the window from
        ' 100x100 to 880x640. Nothing directories become empty strings.
        Dim low As New MonitorSettings With {.SslWarningDays = 0, .TimeoutSeconds = 1, .MaxConcurrency = 0, .MaxHistoryEntries = 5, .WindowWidth = 100, .WindowHeight = 100, .LastCsvImportDirectory = Nothing, .LastCsvExportDirectory = Nothing}
        low.Normalize()
        Assert.Equal({1, 3, 1, 100, 880, 640}, {low.SslWarningDays, low.TimeoutSeconds, low.MaxConcurrency, low.MaxHistoryEntries, low.WindowWidth.Value, low.WindowHeight.Value})
        Assert.Equal(String.Empty, low.LastCsvImportDirectory)
        Assert.Equal(String.Empty, low.LastCsvExportDirectory)

        ' Values above range are lowered to 365 days, 120 seconds, 16 workers, 50000 entries and
        ' 16384 pixels per side.
        Dim high As New MonitorSettings With {.SslWarningDays = 999, .TimeoutSeconds = 999, .MaxConcurrency = 99, .MaxHistoryEntries = 999999, .WindowWidth = 99999, .WindowHeight = 99999}
        high.Normalize()
        Assert.Equal({365, 120, 16, 50000, 16384, 16384}, {high.SslWarningDays, high.TimeoutSeconds, high.MaxConcurrency, high.MaxHistoryEntries, high.WindowWidth.Value, high.WindowHeight.Value})

        ' Values inside every range pass through unchanged.
        Dim fine As New MonitorSettings With {.SslWarningDays = 45, .TimeoutSeconds = 20, .MaxConcurrency = 8, .MaxHistoryEntries = 2000, .WindowWidth = 1200, .WindowHeight = 800}
        fine.Normalize()
        Assert.Equal({45, 20, 8, 2000, 1200, 800}, {fine.SslWarningDays, fine.TimeoutSeconds, fine.MaxConcurrency, fine.MaxHistoryEntries, fine.WindowWidth.Value, fine.WindowHeight.Value})
        ' A fresh settings object has no window width at all.
        Assert.Null(New MonitorSettings().WindowWidth)
    End Sub

    <Fact>
    Public Sub Normalize_ClearsWindowCoordinatesAsAPair()
        ' If either coordinate is out of range, both are cleared, including Integer.MinValue on
        ' either side.
        For Each bad In {(200000, 10), (10, -200000), (Integer.MinValue, 10), (10, Integer.MinValue)}
            Dim s As New MonitorSettings With {.WindowX = bad.Item1, .WindowY = bad.Item2}
            s.Normalize()
            Assert.Null(s.WindowX)
            Assert.Null(s.WindowY)
        Next
        ' -1920 and 100000 are kept, so the allowed range reaches at least this far from zero.
        Dim ok As New MonitorSettings With {.WindowX = -1920, .WindowY = 100000}
        ok.Normalize()
        Assert.Equal(-1920, ok.WindowX)
        Assert.Equal(100000, ok.WindowY)
    End Sub
End Class
