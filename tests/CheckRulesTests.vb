Imports System.Threading
Imports SiteHealthMonitor.Models
Imports SiteHealthMonitor.Services

''' <summary>Reports progress on the reporting thread, so a test can act at once.</summary>
Friend NotInheritable Class SyncProgress
    Implements IProgress(Of MonitorProgressInfo)
    ''' <summary>
    ''' The list is also the lock object, and reports are kept in arrival order, which the tests
    ''' index: the first three, then the final one.
    ''' </summary>
    Public ReadOnly Reports As New List(Of MonitorProgressInfo)
    Public OnReport As Action(Of MonitorProgressInfo)
    ''' <summary>
    ''' Unlike Progress(Of T), which posts its handler to the captured context, this records the
    ''' report and runs OnReport synchronously on the reporting thread. So a cancel made in OnReport
    ''' takes effect before the service goes on.
    ''' </summary>
    Public Sub Report(value As MonitorProgressInfo) Implements IProgress(Of MonitorProgressInfo).Report
        SyncLock Reports
            Reports.Add(value)
        End SyncLock
        ' OnReport is optional. When it is Nothing, reports are only recorded.
        OnReport?.Invoke(value)
    End Sub
End Class

''' <summary>SiteMonitorService against local HTTP servers: the check jobs' per-site results.</summary>
Public Class SiteMonitorServiceRulesTests
    Implements IDisposable

    ''' <summary>
    ''' The page has a title and a Welcome paragraph. Replacing Welcome changes the body but keeps
    ''' the title and the status.
    ''' </summary>
    Private Const PageHtml As String = "<html><head><title>Top</title></head><body><h1>Hello</h1><p>Welcome</p></body></html>"
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own local server, which
    ''' Dispose stops.
    ''' </summary>
    Private ReadOnly _server As LocalWebServer = LocalWebServer.StartHttp()
    Private ReadOnly _service As New SiteMonitorService()

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Dispose()
    End Sub

    ''' <summary>
    ''' Wraps CheckSingleAsync with default settings when none are given, and with no cancellation.
    ''' </summary>
    Private Function Check(site As MonitoredSite, Optional settings As MonitorSettings = Nothing) As Task(Of SiteCheckResult)
        Return _service.CheckSingleAsync(site, If(settings, New MonitorSettings()), CancellationToken.None)
    End Function

    <Fact>
    Public Async Function HtmlPage_FirstCheckIsHealthyAndMakesBaseline_ChangedPageIsTampered() As Task
        _server.SetPage("/", PageHtml)
        Dim site As New MonitoredSite With {.SiteName = "Top", .Url = _server.Url}
        Dim first = Await Check(site)
        Assert.Equal(HttpStatusCategory.Ok, first.HttpCategory)
        Assert.Equal(200, first.HttpStatusCode)
        Assert.Equal(OverallHealthStatus.Healthy, first.OverallStatus)
        Assert.True(first.IsBaselineAutoInitialized)
        Assert.Equal(TamperStatus.BaselineInitialized, first.TamperResult.Status)
        Assert.Equal(SslStatus.NotApplicable, first.SslResult.Status)
        Assert.Equal("Top", first.TamperResult.PageTitle)
        Assert.Contains("初回", first.SummaryMessage)
        ' CheckSingleAsync does not change the site. The baseline exists only after
        ' ApplyCheckResult stores the result, which is why the second check compares instead of
        ' initializing.
        Assert.False(site.HasBaseline)
        site.ApplyCheckResult(first)
        Assert.True(site.HasBaseline)

        Dim same = Await Check(site)
        Assert.Equal(TamperStatus.Normal, same.TamperResult.Status)
        Assert.False(same.IsBaselineAutoInitialized)
        Assert.Equal(OverallHealthStatus.Healthy, same.OverallStatus)

        ' Only the body text changes while the status stays 200, so the verdict comes from the
        ' body hash against the stored baseline.
        _server.SetPage("/", PageHtml.Replace("Welcome", "Hacked by X"))
        Dim changed = Await Check(site)
        Assert.Equal(HttpStatusCategory.Ok, changed.HttpCategory)
        Assert.Equal(TamperStatus.Tampered, changed.TamperResult.Status)
        Assert.True(changed.TamperResult.BodyChanged)
        Assert.Equal(OverallHealthStatus.Critical, changed.OverallStatus)
        Assert.StartsWith("改ざん", changed.SummaryMessage)
        site.ApplyCheckResult(changed)
        Assert.Equal("改ざん検知", site.OverallStatusLabel)
        ' Applying a tampered result leaves the baseline at the first check's hash. Tampering does
        ' not overwrite the baseline; only an approval could, and that is not exercised here.
        Assert.Equal(first.TamperResult.CurrentBodyHash, site.BaselineBodyHash)
    End Function

    <Fact>
    Public Async Function NonHtmlContent_IsHealthyWithoutTamperCheck() As Task
        ' A JSON content type skips the tamper check entirely. So no baseline is made, the result
        ' is still Healthy, and there is nothing to approve.
        _server.SetPage("/api", "{""ok"":true}", contentType:="application/json")
        Dim site As New MonitoredSite With {.Url = _server.Url & "api"}
        Dim result = Await Check(site)
        Assert.Equal(HttpStatusCategory.Ok, result.HttpCategory)
        Assert.Equal(TamperStatus.Skipped, result.TamperResult.Status)
        Assert.False(result.IsBaselineAutoInitialized)
        Assert.Equal(OverallHealthStatus.Healthy, result.OverallStatus)
        site.ApplyCheckResult(result)
        Assert.False(site.HasBaseline)
        Assert.False(site.CanApproveCurrentState)
    End Function

    <Fact>
    Public Async Function ServerError_IsCritical() As Task
        ' A 500 response is Critical, its error message contains the status code, the tamper check
        ' is skipped for a failed response, and the summary includes the HTTP error message.
        _server.SetPage("/", "<html><body>oops</body></html>", status:=500)
        Dim result = Await Check(New MonitoredSite With {.Url = _server.Url})
        Assert.Equal(HttpStatusCategory.ServerError, result.HttpCategory)
        Assert.Equal(500, result.HttpStatusCode)
        Assert.Equal(OverallHealthStatus.Critical, result.OverallStatus)
        Assert.Contains("500", result.HttpErrorMessage)
        Assert.Equal(TamperStatus.Skipped, result.TamperResult.Status)
        Assert.Contains(result.HttpErrorMessage, result.SummaryMessage)
    End Function

    <Fact>
    Public Async Function ClosedPort_IsCriticalNetworkError() As Task
        ' Nothing listens on this URL, so the connection fails and the result is a NetworkError
        ' with a non-empty message, not a Timeout.
        Dim result = Await Check(New MonitoredSite With {.Url = LocalWebServer.ClosedPortUrl()})
        Assert.Equal(HttpStatusCategory.NetworkError, result.HttpCategory)
        Assert.Equal(OverallHealthStatus.Critical, result.OverallStatus)
        Assert.False(String.IsNullOrWhiteSpace(result.HttpErrorMessage))
        Assert.Equal(TamperStatus.Skipped, result.TamperResult.Status)
    End Function

    <Fact>
    Public Async Function SlowServer_BeyondTimeout_IsTimeout() As Task
        ' The page takes 15 s and the timeout is 3 s, so the check must come back in under 12 s,
        ' reported as a Timeout with 3 seconds in its message. The response time of at least 2500
        ' ms shows that time is measured up to the timeout instead of being left at zero.
        _server.SetPage("/slow", PageHtml, delayMs:=15000)
        Dim watch = Stopwatch.StartNew()
        Dim result = Await Check(New MonitoredSite With {.Url = _server.Url & "slow"}, New MonitorSettings With {.TimeoutSeconds = 3})
        Assert.True(watch.Elapsed < TimeSpan.FromSeconds(12), watch.Elapsed.ToString())
        Assert.Equal(HttpStatusCategory.Timeout, result.HttpCategory)
        Assert.Equal(OverallHealthStatus.Critical, result.OverallStatus)
        Assert.Contains("3秒", result.HttpErrorMessage)
        Assert.True(result.ResponseTimeMs >= 2500, result.ResponseTimeMs.ToString())
    End Function

    <Fact>
    Public Async Function Redirect_IsFollowedToTheFinalUrl() As Task
        ' /old answers 301 to /new. The result keeps the requested URL and the final URL apart,
        ' and classifies the page that was reached.
        _server.SetPage("/old", "", status:=301, location:=_server.Url & "new")
        ' The script src "app.js" is relative, so the assertion below shows it resolved against
        ' the page reached (/new) into the server root.
        _server.SetPage("/new", PageHtml.Replace("<head>", "<head><script src=""app.js""></script>"))
        Dim result = Await Check(New MonitoredSite With {.Url = _server.Url & "old"})
        Assert.Equal(HttpStatusCategory.Ok, result.HttpCategory)
        Assert.Equal(_server.Url & "new", result.FinalUrl)
        Assert.Equal(_server.Url & "old", result.RequestedUrl)
        Assert.Equal(OverallHealthStatus.Healthy, result.OverallStatus)
        ' Relative scripts resolve against the page reached.
        Assert.Equal({_server.Url & "app.js"}, result.TamperResult.CurrentExternalScripts)
    End Function

    <Fact>
    Public Async Function CheckAll_ChecksEverySiteAndReportsProgress() As Task
        _server.SetPage("/", PageHtml)
        _server.SetPage("/down", "", status:=503)
        Dim sites = {New MonitoredSite With {.SiteName = "ok", .Url = _server.Url},
                     New MonitoredSite With {.SiteName = "down", .Url = _server.Url & "down"},
                     New MonitoredSite With {.SiteName = "closed", .Url = LocalWebServer.ClosedPortUrl()}}
        ' Zero concurrency and a zero timeout are out of range. The assertions below show they are
        ' replaced with 1 and 3 in this same object.
        Dim settings As New MonitorSettings With {.MaxConcurrency = 0, .TimeoutSeconds = 0}
        Dim progress As New SyncProgress()
        Dim results = Await _service.CheckAllAsync(sites, settings, progress, CancellationToken.None)

        Assert.Equal(3, results.Count)
        Dim byName = results.ToDictionary(Function(r) r.SiteName)
        Assert.Equal(OverallHealthStatus.Healthy, byName("ok").OverallStatus)
        Assert.Equal(HttpStatusCategory.ServerError, byName("down").HttpCategory)
        Assert.Equal(HttpStatusCategory.NetworkError, byName("closed").HttpCategory)
        Assert.Equal(sites(0).Id, byName("ok").SiteId)
        ' Settings are normalized in place before use.
        Assert.Equal(1, settings.MaxConcurrency)
        Assert.Equal(3, settings.TimeoutSeconds)

        ' With three sites there are 4 reports: one per finished site, with CompletedCount 1, 2
        ' and 3, each carrying its result and not yet completed, then a final completed report at
        ' 100 percent that is not cancelled.
        Assert.Equal(4, progress.Reports.Count)
        Assert.Equal({1, 2, 3}, progress.Reports.Take(3).Select(Function(p) p.CompletedCount))
        Assert.True(progress.Reports.Take(3).All(Function(p) p.LatestResult IsNot Nothing AndAlso Not p.IsCompleted))
        Dim last = progress.Reports(3)
        Assert.True(last.IsCompleted)
        Assert.False(last.IsCancelled)
        Assert.Equal(100, last.ProgressPercent)
    End Function

    <Fact>
    Public Async Function CheckAll_Cancelled_KeepsOnlyFinishedResults() As Task
        _server.SetPage("/", PageHtml)
        _server.SetPage("/slow", PageHtml, delayMs:=30000)
        Dim sites = {New MonitoredSite With {.SiteName = "slow", .Url = _server.Url & "slow"},
                     New MonitoredSite With {.SiteName = "fast", .Url = _server.Url},
                     New MonitoredSite With {.SiteName = "slow too", .Url = _server.Url & "slow?2"}}
        Using cts As New CancellationTokenSource()
            ' Stop is pressed as soon as the first site reports.
            Dim progress As New SyncProgress With {.OnReport = Sub(p) cts.Cancel()}
            Dim watch = Stopwatch.StartNew()
            ' MaxConcurrency 3 starts all three requests together. The fast site reports first,
            ' its report cancels the token, and both slow requests, delayed 30 s, must be
            ' abandoned within 20 s. Only the fast result is returned, and the final report is
            ' completed, cancelled and counts 1 of 3.
            Dim results = Await _service.CheckAllAsync(sites, New MonitorSettings With {.MaxConcurrency = 3, .TimeoutSeconds = 60}, progress, cts.Token)
            Assert.True(watch.Elapsed < TimeSpan.FromSeconds(20), watch.Elapsed.ToString())
            Dim only = Assert.Single(results)
            Assert.Equal("fast", only.SiteName)
            Assert.Equal(OverallHealthStatus.Healthy, only.OverallStatus)
            Dim last = progress.Reports.Last()
            Assert.True(last.IsCompleted)
            Assert.True(last.IsCancelled)
            Assert.Equal(1, last.CompletedCount)
            Assert.Equal(3, last.TotalCount)
        End Using
    End Function
End Class

''' <summary>HTTPS checks (SslInspectorService through CheckSingleAsync) with certificates made for the test.</summary>
Public Class SslCheckRulesTests

    Private ReadOnly _service As New SiteMonitorService()

    ''' <summary>
    ''' Starts a fresh HTTPS server for each call with the given certificate and checks its root
    ''' page. It also asserts that the SSL result names the host and port taken from the server's
    ''' URL.
    ''' </summary>
    Private Async Function CheckHttps(certificate As Security.Cryptography.X509Certificates.X509Certificate2, Optional warningDays As Integer = 30) As Task(Of SiteCheckResult)
        Using server = LocalWebServer.StartHttps(certificate)
            server.SetPage("/", "<html><head><title>TLS</title></head><body>secure</body></html>")
            Dim settings As New MonitorSettings With {.SslWarningDays = warningDays, .TimeoutSeconds = 10}
            Dim result = Await _service.CheckSingleAsync(New MonitoredSite With {.Url = server.Url}, settings, CancellationToken.None)
            Assert.Equal("127.0.0.1", result.SslResult.HostName)
            Assert.Equal(server.Port, result.SslResult.Port)
            Return result
        End Using
    End Function

    <Fact>
    Public Async Function ExpiredCertificate_IsExpiredAndCritical() As Task
        ' The certificate ran from 400 days ago to 3 days ago, so its days remaining are negative
        ' and the status is Expired and Critical. The issuer shows it was issued by the test CA,
        ' so expiry alone decides.
        Dim result = Await CheckHttps(LocalWebServer.MakeCertificate(Date.UtcNow.AddDays(-400), Date.UtcNow.AddDays(-3)))
        Assert.Equal(SslStatus.Expired, result.SslResult.Status)
        Assert.True(result.SslResult.DaysRemaining.Value < 0)
        Assert.Equal(OverallHealthStatus.Critical, result.OverallStatus)
        Assert.Contains("SSL異常", result.SummaryMessage)
        Assert.Equal("SiteHealthMonitor Test CA", result.SslResult.Issuer)
    End Function

    <Fact>
    Public Async Function SelfSignedCertificate_IsCertificateErrorAndCritical() As Task
        ' The dates are valid for 200 more days, but a self-signed certificate fails the policy
        ' check. So it is a CertificateError whose error message equals the policy error summary.
        Dim result = Await CheckHttps(LocalWebServer.MakeCertificate(Date.UtcNow.AddDays(-1), Date.UtcNow.AddDays(200), selfSigned:=True))
        Assert.Equal(SslStatus.CertificateError, result.SslResult.Status)
        Assert.False(String.IsNullOrWhiteSpace(result.SslResult.PolicyErrorSummary))
        Assert.Equal(result.SslResult.PolicyErrorSummary, result.SslResult.ErrorMessage)
        Assert.Equal(OverallHealthStatus.Critical, result.OverallStatus)
        Assert.Equal("127.0.0.1", result.SslResult.Subject)
    End Function

    <Fact>
    Public Async Function TrustedCertificate_ExpiringWithinWarningDaysIsWarning_OtherwiseValid() As Task
        Assert.True(LocalWebServer.TrustTestCa(), "Mono's trust store folder is not in the temp folder")
        ' The certificate expires in 10 days and one hour, so DaysRemaining is 10. A warning
        ' window of 10 gives ExpiringSoon, which shows the boundary is inclusive, while a window
        ' of 9 gives Valid.
        Dim expiring = LocalWebServer.MakeCertificate(Date.UtcNow.AddDays(-1), Date.UtcNow.AddDays(10).AddHours(1))
        Dim soon = Await CheckHttps(expiring, warningDays:=10)
        Assert.Equal(SslStatus.ExpiringSoon, soon.SslResult.Status)
        Assert.Equal(10, soon.SslResult.DaysRemaining)
        Assert.Equal(HttpStatusCategory.Ok, soon.HttpCategory)
        Assert.Equal(OverallHealthStatus.Warning, soon.OverallStatus)
        Assert.Contains("SSL期限警告", soon.SummaryMessage)

        Dim notYet = Await CheckHttps(expiring, warningDays:=9)
        Assert.Equal(SslStatus.Valid, notYet.SslResult.Status)
        Assert.Equal(OverallHealthStatus.Healthy, notYet.OverallStatus)
        ' Each CheckHttps call checks a new MonitoredSite with no baseline, so this second check
        ' also creates one.
        Assert.True(notYet.IsBaselineAutoInitialized)
    End Function
End Class
