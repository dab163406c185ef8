Imports SiteHealthMonitor.Services

''' <summary>URL rules behind adding, editing and importing sites (duplicates are refused by key).</summary>
Public Class UrlNormalizerRulesTests

    ''' <summary>
    ''' The helper fails the test on any refusal or non-empty message and returns the absolute URI
    ''' text.
    ''' </summary>
    Private Shared Function Normalize(raw As String) As String
        Dim uri As Uri = Nothing
        Dim message As String = Nothing
        Assert.True(UrlNormalizer.TryNormalizeUrl(raw, uri, message), raw & ": " & message)
        Assert.Equal(String.Empty, message)
        Return uri.AbsoluteUri
    End Function

    <Fact>
    Public Sub Normalizing_AddsHttps_DropsFragmentAndDefaultPort_KeepsOtherPorts()
        ' Surrounding spaces are trimmed and a missing scheme becomes https.
        Assert.Equal("https://example.com/", Normalize("  example.com  "))
        Assert.Equal("https://example.com/shop/?q=1", Normalize("example.com/shop/?q=1#top"))
        ' The host is lower-cased, and the default port 80 and the fragment are dropped.
        Assert.Equal("http://example.com/a", Normalize("http://Example.com:80/a#x"))
        Assert.Equal("https://example.com/", Normalize("https://example.com:443"))
        Assert.Equal("https://example.com:8443/", Normalize("https://example.com:8443/"))
        ' Port 443 is not the default for http, so it is kept.
        Assert.Equal("http://example.com:443/", Normalize("http://example.com:443/"))
    End Sub

    <Fact>
    Public Sub Normalizing_RefusesEmptyAndNonHttpInput()
        For Each raw In {Nothing, "", "   ", "ftp://example.com/", "file:///etc/passwd", "https://"}
            ' The uri is preset to a value so that a refusal is shown to reset it to Nothing.
            Dim uri As New Uri("http://left.over/")
            Dim message As String = Nothing
            Assert.False(UrlNormalizer.TryNormalizeUrl(raw, uri, message), If(raw, "(Nothing)"))
            Assert.Null(uri)
            Assert.False(String.IsNullOrWhiteSpace(message), If(raw, "(Nothing)"))
        Next
        Dim ftpMessage As String = Nothing
        UrlNormalizer.TryNormalizeUrl("ftp://example.com/", Nothing, ftpMessage)
        Assert.Contains("http", ftpMessage)
    End Sub

    <Fact>
    Public Sub DuplicateKey_IgnoresCaseTrailingSlashAndDefaultPort_ButNotScheme()
        ' Path case, a trailing slash, a missing scheme, the default port, a fragment and
        ' surrounding spaces must all give the same key.
        Dim key = UrlNormalizer.BuildDuplicateKey("https://example.com/shop")
        For Each same In {"HTTPS://EXAMPLE.COM/Shop/", "example.com/shop", "https://example.com:443/shop#frag", " https://example.com/shop/ "}
            Assert.Equal(key, UrlNormalizer.BuildDuplicateKey(same))
        Next
        Assert.Equal(UrlNormalizer.BuildDuplicateKey("http://example.com"), UrlNormalizer.BuildDuplicateKey("http://example.com:80/"))
        ' A different scheme, port, path or host must each give a different key.
        For Each other In {"http://example.com/shop", "https://example.com:8443/shop", "https://example.com/shop/a", "https://www.example.com/shop"}
            Assert.NotEqual(key, UrlNormalizer.BuildDuplicateKey(other))
        Next
        ' Text that is no URL still gets a key, compared the same loose way.
        Assert.Equal(UrlNormalizer.BuildDuplicateKey("ftp://X/"), UrlNormalizer.BuildDuplicateKey("FTP://x"))
    End Sub
End Class
