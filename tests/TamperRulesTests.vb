Imports SiteHealthMonitor.Models
Imports SiteHealthMonitor.Services

''' <summary>HtmlTamperDetector: baseline creation and what counts as a change.</summary>
Public Class HtmlTamperDetectorRulesTests

    Private Shared ReadOnly PageUri As New Uri("https://site.example/")
    ''' <summary>
    ''' Head holds one relative external script and Body one absolute one, so both kinds reach the
    ''' external-script list.
    ''' </summary>
    Private Const Head As String = "<title>Shop</title><meta name=""description"" content=""Our shop""><script src=""/js/app.js""></script>"
    Private Const Body As String = "<h1>Welcome</h1><p>Open 9-17</p><script src=""https://cdn.example/lib.js""></script>"
    Private ReadOnly _detector As New HtmlTamperDetector()

    ''' <summary>
    ''' The fragments are wrapped in a full document so that head and body can each be flagged
    ''' separately.
    ''' </summary>
    Private Shared Function Page(headHtml As String, bodyHtml As String) As String
        Return "<!DOCTYPE html><html><head>" & headHtml & "</head><body>" & bodyHtml & "</body></html>"
    End Function

    ''' <summary>
    ''' Analysis and baseline comparison run together on every call, and the out flag must be True
    ''' exactly when the status is BaselineInitialized.
    ''' </summary>
    Private Function Compare(site As MonitoredSite, html As String, Optional ignoreDynamic As Boolean = True) As TamperCheckResult
        Dim auto As Boolean
        ' The ignoreDynamic setting and the site's exclude patterns are applied during analysis,
        ' before anything is compared.
        Dim result = _detector.CompareWithBaseline(site, _detector.AnalyzeHtml(html, PageUri, ignoreDynamic, site.CustomExcludeRegex), auto)
        Assert.Equal(result.Status = TamperStatus.BaselineInitialized, auto)
        Return result
    End Function

    ''' <summary>A site whose baseline was made from html by a first check.</summary>
    Private Function SiteWithBaseline(html As String, Optional ignoreDynamic As Boolean = True, Optional exclude As String = "") As MonitoredSite
        ' The new site has no baseline, so the Compare call on the next line yields
        ' BaselineInitialized, and ApplyCheckResult stores it as the baseline.
        Dim site As New MonitoredSite With {.Url = PageUri.AbsoluteUri, .CustomExcludeRegex = exclude}
        site.ApplyCheckResult(New SiteCheckResult With {.TamperResult = Compare(site, html, ignoreDynamic), .IsBaselineAutoInitialized = True})
        Assert.True(site.HasBaseline)
        Return site
    End Function

    ''' <summary>
    ''' All three flags are checked for exact values, so a part that is flagged unexpectedly also
    ''' fails the test.
    ''' </summary>
    Private Shared Sub AssertTampered(result As TamperCheckResult, head As Boolean, body As Boolean, scripts As Boolean)
        Assert.Equal(TamperStatus.Tampered, result.Status)
        Assert.True(result.IsTampered)
        Assert.Equal(head, result.HeadChanged)
        Assert.Equal(body, result.BodyChanged)
        Assert.Equal(scripts, result.ExternalScriptsChanged)
    End Sub

    <Fact>
    Public Sub FirstCompareInitializesBaseline_ThenTheSamePageIsNormal()
        Dim site As New MonitoredSite With {.Url = PageUri.AbsoluteUri}
        Dim first = Compare(site, Page(Head, Body))
        Assert.Equal(TamperStatus.BaselineInitialized, first.Status)
        Assert.False(first.HeadChanged OrElse first.BodyChanged OrElse first.ExternalScriptsChanged)
        Assert.True(first.HasSnapshot)
        ' Both script URLs are absolute here, the relative one resolved against PageUri, and they
        ' are expected in this order.
        Assert.Equal({"https://cdn.example/lib.js", "https://site.example/js/app.js"}, first.CurrentExternalScripts)
        Assert.Equal("Shop", first.PageTitle)

        site.ApplyCheckResult(New SiteCheckResult With {.TamperResult = first, .IsBaselineAutoInitialized = True})
        Assert.True(site.HasBaseline)
        Dim again = Compare(site, Page(Head, Body))
        Assert.Equal(TamperStatus.Normal, again.Status)
        Assert.False(again.HeadChanged OrElse again.BodyChanged OrElse again.ExternalScriptsChanged)
        Assert.Empty(again.AddedExternalScripts)
        Assert.Empty(again.RemovedExternalScripts)
        ' Runs of white space inside text, and HTML comments, are no change.
        Assert.Equal(TamperStatus.Normal, Compare(site, Page(Head, "<h1>Welcome</h1><p>Open " & vbLf & "   9-17<!-- build 42 --></p><script src=""https://cdn.example/lib.js""></script>")).Status)
    End Sub

    <Fact>
    Public Sub BodyTextChange_IsTamperedWithBodyFlagOnly()
        Dim site = SiteWithBaseline(Page(Head, Body))
        ' Only paragraph text changes, so the head and script flags stay False.
        Dim result = Compare(site, Page(Head, Body.Replace("Open 9-17", "Hacked by X")))
        AssertTampered(result, head:=False, body:=True, scripts:=False)
        Assert.Contains("<body>本文変更", result.Summary)
    End Sub

    <Fact>
    Public Sub HeadChange_IsTamperedWithHeadFlagOnly()
        Dim site = SiteWithBaseline(Page(Head, Body))
        ' Only the meta description content changes, which is enough to flag the head.
        Dim result = Compare(site, Page(Head.Replace("Our shop", "Cheap pills"), Body))
        AssertTampered(result, head:=True, body:=False, scripts:=False)
        Assert.Contains("<head>構成変更", result.Summary)
    End Sub

    <Fact>
    Public Sub ExternalScriptAddedOrRemoved_IsTamperedAndListed()
        Dim site = SiteWithBaseline(Page(Head, Body))
        Dim added = Compare(site, Page(Head, Body & "<script src=""https://evil.example/x.js""></script>"))
        AssertTampered(added, head:=False, body:=False, scripts:=True)
        Assert.Equal({"https://evil.example/x.js"}, added.AddedExternalScripts)
        Assert.Empty(added.RemovedExternalScripts)
        Assert.Contains("+1", added.Summary)

        ' Dropping the script tag changes the body markup, yet only the scripts flag is expected,
        ' so external script tags do not count in the body comparison.
        Dim removed = Compare(site, Page(Head, "<h1>Welcome</h1><p>Open 9-17</p>"))
        AssertTampered(removed, head:=False, body:=False, scripts:=True)
        Assert.Empty(removed.AddedExternalScripts)
        Assert.Equal({"https://cdn.example/lib.js"}, removed.RemovedExternalScripts)
        Assert.Contains("-1", removed.Summary)
    End Sub

    <Fact>
    Public Sub DynamicTokens_AreIgnoredOnlyWhenTheSettingIsOn()
        ' The token appears both in a head meta tag and in an inline body script that has no src.
        Dim tokenPage = Function(token As String) Page(
            Head & "<meta name=""csrf-token"" content=""" & token & """>",
            Body & "<script>window.csrf = """ & token & """; var x = 1;</script>")
        ' The baseline and the later comparison use the same ignore setting in each pass.
        For Each ignore In {True, False}
            Dim site = SiteWithBaseline(tokenPage("AAAA1111BBBB2222"), ignore)
            Dim result = Compare(site, tokenPage("ZZZZ9999YYYY8888"), ignore)
            If ignore Then
                Assert.Equal(TamperStatus.Normal, result.Status)
                ' The rest of the inline script still counts.
                AssertTampered(Compare(site, tokenPage("ZZZZ9999YYYY8888").Replace("var x = 1", "var x = 2"), ignore), head:=False, body:=True, scripts:=False)
            Else
                ' With the setting off, the token change flags head (meta) and body (inline
                ' script), but not scripts, since no src changed.
                AssertTampered(result, head:=True, body:=True, scripts:=False)
            End If
        Next
    End Sub

    <Fact>
    Public Sub SiteExcludePatterns_RemoveMatchingTextFromHeadBodyAndScripts()
        ' Each version varies the app.js query string and a time shown in the body.
        Dim versioned = Function(v As String, time As String) Page(
            Head.Replace("/js/app.js", "/js/app.js?v=" & v),
            Body & "<p>更新: " & time & "</p>")
        ' The patterns are separated by both CRLF and LF, and include a line starting with # and a
        ' line "[" that is no valid regex; the comparison must still be Normal, so the two real
        ' patterns have to take effect.
        Const patterns As String = "# timestamps and cache busters" & vbCrLf & "更新: \d{2}:\d{2}" & vbLf & "[" & vbLf & "\?v=\d+"
        Dim site = SiteWithBaseline(versioned("1", "10:00"), exclude:=patterns)
        Assert.Equal(TamperStatus.Normal, Compare(site, versioned("2", "11:30")).Status)
        ' The stored baseline script URL has no "?v=1", so the exclude patterns also apply to
        ' script URLs; index 1 follows the cdn script.
        Assert.Equal("https://site.example/js/app.js", site.BaselineExternalScripts(1))

        ' The same pages without patterns flag all three parts.
        Dim plain = SiteWithBaseline(versioned("1", "10:00"))
        AssertTampered(Compare(plain, versioned("2", "11:30")), head:=True, body:=True, scripts:=True)
    End Sub
End Class
