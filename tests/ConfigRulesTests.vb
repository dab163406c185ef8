Imports System.IO
Imports SiteHealthMonitor.Models
Imports SiteHealthMonitor.Services

''' <summary>ConfigRepository: what the start job loads back, in a temp data folder.</summary>
Public Class ConfigRepositoryRulesTests
    Implements IDisposable

    ''' <summary>
    ''' Each test object gets its own GUID-named home folder, so runs never share files, and the
    ''' repository is expected to keep its data in a SiteHealthMonitor subfolder of it.
    ''' </summary>
    Private ReadOnly _home As String = Path.Combine(Path.GetTempPath(), "shm-config-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _dataDir As String = Path.Combine(_home, "SiteHealthMonitor")
    ''' <summary>
    ''' This is read while the field is set up, before the constructor overwrites the variable, so
    ''' Dispose can put it back. Setting Nothing back removes a variable that was unset.
    ''' </summary>
    Private ReadOnly _oldConfigHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    ''' <summary>
    ''' XDG_CONFIG_HOME has to point at the temp home before any ConfigRepository is built. The
    ''' variable belongs to the whole process, so code running at the same time sees this folder
    ''' too.
    ''' </summary>
    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _home)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _oldConfigHome)
        ' A test that saves nothing (the first-start case) never creates the folder, hence the
        ' existence check. The recursive delete also removes any moved-aside files.
        If Directory.Exists(_home) Then Directory.Delete(_home, True)
    End Sub

    ''' <summary>
    ''' Every repository is made here, so each test also checks that DataDirectory comes from
    ''' XDG_CONFIG_HOME, that is _home plus SiteHealthMonitor.
    ''' </summary>
    Private Function NewRepository() As ConfigRepository
        Dim repo As New ConfigRepository()
        Assert.Equal(_dataDir, repo.DataDirectory)
        Return repo
    End Function

    ''' <summary>
    ''' Entry i is checked i minutes before 2024-01-01 00:00 and has ResponseTimeMs = i, so the list
    ''' runs newest first. For example, History(3) gives site1 at 23:59, site2 at 23:58 and site3 at
    ''' 23:57 on 2023-12-31.
    ''' </summary>
    Private Shared Function History(count As Integer) As List(Of MonitorHistoryEntry)
        Return Enumerable.Range(1, count).Select(Function(i) New MonitorHistoryEntry With {
            .CheckedAt = New Date(2024, 1, 1).AddMinutes(-i), .SiteName = "site" & i, .EventType = "定期チェック",
            .OverallStatus = OverallHealthStatus.Warning, .HttpStatusDisplay = "200 OK", .ResponseTimeMs = i}).ToList()
    End Function

    <Fact>
    Public Sub SaveThenLoad_GivesBackSettingsSitesAndHistory()
        Dim repo = NewRepository()
        ' Saved twice, so the second save replaces existing files.
        repo.SaveSettings(New MonitorSettings())
        ' This single-site list is later replaced by a two-site save, and the load must return
        ' only the later two URLs.
        repo.SaveSites({New MonitoredSite With {.Url = "https://old.example/"}})
        ' The values differ from the defaults (the default interval is 1, per the first-start
        ' test), so a field that fails the round trip is caught. The negative WindowX checks that
        ' an off-screen position keeps its sign.
        Dim settings As New MonitorSettings With {
            .ScheduleEnabled = True, .ScheduleIntervalHours = 6, .SslWarningDays = 14, .TimeoutSeconds = 30, .MaxConcurrency = 2,
            .IgnoreDynamicTokens = False, .CloseToTray = True, .MaxHistoryEntries = 300, .WindowX = -50, .WindowY = 20,
            .WindowWidth = 1000, .WindowHeight = 700, .WindowMaximized = True, .LastCsvImportDirectory = "/tmp/in"}
        repo.SaveSettings(settings)
        Dim site As New MonitoredSite With {
            .Id = "site-1", .SiteName = "ショップ", .Url = "https://shop.example/", .IsEnabled = False, .CustomExcludeRegex = "\d+", .Memo = "memo",
            .BaselineHeadHash = "h", .BaselineBodyHash = "b", .BaselineExternalScriptsHash = "s",
            .BaselineExternalScripts = New List(Of String) From {"https://cdn.example/a.js"}, .BaselineApprovedAt = New Date(2024, 2, 3, 4, 5, 6)}
        ' ApplyCheckResult fills the site's Last* state from this result. The asserts then expect
        ' that state, including the tampered result that makes CanApproveCurrentState true, to
        ' survive a save and load.
        site.ApplyCheckResult(New SiteCheckResult With {
            .CheckedAt = New Date(2024, 3, 4, 5, 6, 7), .HttpCategory = HttpStatusCategory.Ok, .HttpStatusCode = 200, .ResponseTimeMs = 321,
            .OverallStatus = OverallHealthStatus.Warning, .SummaryMessage = "SSL期限警告",
            .SslResult = New SslInspectionResult With {.Status = SslStatus.ExpiringSoon, .DaysRemaining = 9, .NotAfter = New Date(2024, 3, 13), .Issuer = "Test CA"},
            .TamperResult = New TamperCheckResult With {.Status = TamperStatus.Tampered, .BodyChanged = True, .CurrentHeadHash = "h2", .CurrentBodyHash = "b2", .CurrentExternalScriptsHash = "s2",
                                                        .AddedExternalScripts = New List(Of String) From {"https://evil.example/x.js"}}})
        ' The second site is given no Id, yet after loading its Id must differ from "site-1".
        repo.SaveSites({site, New MonitoredSite With {.Url = "https://second.example/"}})
        ' The limit of 5000 is far above 3, so no trimming happens here.
        repo.SaveHistory(History(3), 5000)

        ' A fresh repository can only read what is on disk, not anything held by the first
        ' instance.
        Dim loaded = NewRepository()
        Dim s = loaded.LoadSettings()
        ' The window fields are read through .Value, so these asserts throw if they load as
        ' Nothing.
        Assert.Equal({6, 14, 30, 2, 300, -50, 20, 1000, 700},
                     {s.ScheduleIntervalHours, s.SslWarningDays, s.TimeoutSeconds, s.MaxConcurrency, s.MaxHistoryEntries, s.WindowX.Value, s.WindowY.Value, s.WindowWidth.Value, s.WindowHeight.Value})
        Assert.Equal({True, False, True, True}, {s.ScheduleEnabled, s.IgnoreDynamicTokens, s.CloseToTray, s.WindowMaximized})
        Assert.Equal("/tmp/in", s.LastCsvImportDirectory)

        Dim sites = loaded.LoadSites()
        Assert.Equal({"https://shop.example/", "https://second.example/"}, sites.Select(Function(x) x.Url))
        Dim back = sites(0)
        Assert.Equal({"site-1", "ショップ", "\d+", "memo"}, {back.Id, back.SiteName, back.CustomExcludeRegex, back.Memo})
        Assert.False(back.IsEnabled)
        Assert.True(back.HasBaseline)
        Assert.Equal({"https://cdn.example/a.js"}, back.BaselineExternalScripts)
        ' The dates are compared exactly, so any loss of precision in storage fails here.
        Assert.Equal(site.BaselineApprovedAt, back.BaselineApprovedAt)
        Assert.Equal(site.LastCheckedAt, back.LastCheckedAt)
        Assert.Equal(OverallHealthStatus.Warning, back.OverallStatus)
        Assert.Equal(321, back.LastResponseTimeMs)
        Assert.Equal(SslStatus.ExpiringSoon, back.LastSslResult.Status)
        Assert.Equal(9, back.LastSslResult.DaysRemaining)
        Assert.Equal("Test CA", back.LastSslResult.Issuer)
        Assert.True(back.LastTamperResult.IsTampered)
        Assert.True(back.LastTamperResult.BodyChanged)
        Assert.True(back.CanApproveCurrentState)
        Assert.Equal({"https://evil.example/x.js"}, back.LastTamperResult.AddedExternalScripts)
        Assert.True(sites(1).IsEnabled)
        Assert.NotEqual(sites(0).Id, sites(1).Id)

        Dim historyBack = loaded.LoadHistory()
        ' History must come back in saved order, newest first.
        Assert.Equal({"site1", "site2", "site3"}, historyBack.Select(Function(h) h.SiteName))
        Assert.Equal(History(1)(0).CheckedAt, historyBack(0).CheckedAt)
        Assert.Equal(OverallHealthStatus.Warning, historyBack(0).OverallStatus)
        ' No file needed moving aside during the three loads above, so no warning may exist.
        Assert.Empty(loaded.LoadWarnings)
        ' No sites.json.tmp file may remain in the data folder after the saves.
        Assert.False(File.Exists(Path.Combine(_dataDir, "sites.json.tmp")))
    End Sub

    <Fact>
    Public Sub FirstStart_LoadsDefaultsWithoutWarnings()
        Dim repo = NewRepository()
        Assert.Equal(1, repo.LoadSettings().ScheduleIntervalHours)
        Assert.Empty(repo.LoadSites())
        Assert.Empty(repo.LoadHistory())
        Assert.Empty(repo.LoadWarnings)
    End Sub

    <Fact>
    Public Sub SaveHistory_KeepsOnlyTheNewestMaxEntries()
        Dim repo = NewRepository()
        ' History(250) runs newest first and the limit is 100, so the newest 100 entries are kept
        ' (site1 to site100) and site101 to site250 are dropped.
        repo.SaveHistory(History(250), 100)
        Dim back = NewRepository().LoadHistory()
        Assert.Equal(100, back.Count)
        Assert.Equal("site1", back(0).SiteName)
        Assert.Equal("site100", back(99).SiteName)
    End Sub

    <Fact>
    Public Sub UnreadableSitesFile_IsMovedAsideWithAWarning_OthersStillLoad()
        Dim repo = NewRepository()
        repo.SaveSettings(New MonitorSettings With {.SslWarningDays = 21})
        repo.SaveHistory(History(2), 100)
        Dim sitesPath = Path.Combine(_dataDir, "sites.json")
        ' Overwrites the saved sites file with cut-off JSON, an array that never closes.
        File.WriteAllText(sitesPath, "[{""Url"": ""https://a.example/"", ")

        Dim loaded = NewRepository()
        Assert.Empty(loaded.LoadSites())
        ' Exactly one warning is expected. It must name both the moved file's path and sites.json.
        Dim warning = Assert.Single(loaded.LoadWarnings)
        Assert.False(File.Exists(sitesPath))
        ' The original path is gone and exactly one sites* file remains, which is the renamed
        ' copy.
        Dim moved = Assert.Single(Directory.GetFiles(_dataDir, "sites*"))
        Assert.Contains(moved, warning)
        Assert.Contains("sites.json", warning)
        ' The moved copy keeps the broken content unchanged.
        Assert.Equal("[{""Url"": ""https://a.example/"", ", File.ReadAllText(moved))
        Assert.Equal(21, loaded.LoadSettings().SslWarningDays)
        Assert.Equal(2, loaded.LoadHistory().Count)
        ' Loading settings and history adds no warning, and those files still load: the count
        ' stays at one.
        Assert.Single(loaded.LoadWarnings)
    End Sub
End Class
