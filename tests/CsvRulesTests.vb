Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic.FileIO
Imports SiteHealthMonitor.Models
Imports SiteHealthMonitor.Services

''' <summary>CsvService: what the import job takes and skips, and how the export jobs escape cells.</summary>
Public Class CsvServiceRulesTests
    Implements IDisposable

    ''' <summary>
    ''' A new GUID-named folder per test object; Dispose deletes it recursively.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "shm-csv-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _csv As New CsvService()

    Public Sub New()
        Directory.CreateDirectory(_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>
    ''' A fresh GUID name per call lets one test import several files.
    ''' </summary>
    Private Function WriteFile(bytes As Byte()) As String
        Dim filePath = Path.Combine(_dir, Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllBytes(filePath, bytes)
        Return filePath
    End Function

    ''' <summary>
    ''' Encoding.UTF8.GetBytes writes no BOM, so these files have none. Each existing URL becomes a
    ''' bare MonitoredSite for duplicate checks.
    ''' </summary>
    Private Function Import(text As String, ParamArray existingUrls As String()) As CsvImportResult
        Dim existing = existingUrls.Select(Function(u) New MonitoredSite With {.Url = u}).ToList()
        Return _csv.ImportSitesFromCsv(WriteFile(Encoding.UTF8.GetBytes(text)), existing)
    End Function

    ''' <summary>Reads an exported file back as rows of cells (quotes removed the RFC 4180 way).</summary>
    Private Shared Function ReadBack(filePath As String) As List(Of String())
        Dim rows As New List(Of String())
        ' TrimWhiteSpace is False so cells compare exactly. Quoted fields may hold commas, doubled
        ' quotes and line breaks.
        Using parser As New TextFieldParser(filePath, Encoding.UTF8) With {.TextFieldType = FieldType.Delimited, .HasFieldsEnclosedInQuotes = True, .TrimWhiteSpace = False}
            parser.SetDelimiters(",")
            While Not parser.EndOfData
                rows.Add(parser.ReadFields())
            End While
        End Using
        Return rows
    End Function

    <Fact>
    Public Sub Import_SkipsHeader_SwapsNameAndUrl_ReadsQuotedCells()
        ' Row 3 has a quoted URL, a name with a comma and doubled quotes, a memo with an LF inside
        ' quotes, and an unquoted regex. Rows "Site B,b.example/shop" and "localhost:8080,Local"
        ' show the expected swap and https completion.
        Dim text = "URL,サイト名,メモ,除外正規表現" & vbCrLf &
                   "https://a.example/,Site A,memo a," & vbCrLf &
                   "Site B,b.example/shop" & vbCrLf &
                   """https://c.example/"",""C, """"quoted"""""",""line1" & vbLf & "line2"",\d+" & vbCrLf &
                   "localhost:8080,Local" & vbCrLf
        Dim result = Import(text)
        Assert.Equal(0, result.SkippedInvalidCount)
        Assert.Equal(0, result.SkippedDuplicateCount)
        Assert.Equal({"https://a.example/", "https://b.example/shop", "https://c.example/", "https://localhost:8080/"}, result.ImportedSites.Select(Function(s) s.Url))
        Assert.Equal({"Site A", "Site B", "C, ""quoted""", "Local"}, result.ImportedSites.Select(Function(s) s.SiteName))
        Dim c = result.ImportedSites(2)
        Assert.Equal("line1" & vbLf & "line2", c.Memo)
        Assert.Equal("\d+", c.CustomExcludeRegex)
        Assert.Equal("memo a", result.ImportedSites(0).Memo)
        Assert.True(result.ImportedSites.All(Function(s) s.IsEnabled))

        ' A header in the name-then-URL order is skipped too, and a first row with data is kept.
        Assert.Equal({"https://d.example/"}, Import("サイト名,URL" & vbLf & "D,https://d.example/").ImportedSites.Select(Function(s) s.Url))
        ' "e.example,E" is not a header, so it is imported, giving two sites.
        Assert.Equal({"https://e.example/", "https://f.example/"}, Import("e.example,E" & vbLf & "f.example,F").ImportedSites.Select(Function(s) s.Url))
    End Sub

    <Fact>
    Public Sub Import_ReadsShiftJisAndUtf8BomFiles()
        ' Code page 932 bytes with no BOM; the import must still decode the Japanese name and
        ' memo.
        Dim sjis = Encoding.GetEncoding(932)
        Dim filePath = WriteFile(sjis.GetBytes("URL,サイト名,メモ" & vbCrLf & "https://sjis.example/,日本語のサイト,社内向け（本番）" & vbCrLf))
        ' Nothing is passed as the existing list; the import is expected to treat it as no
        ' existing sites.
        Dim result = _csv.ImportSitesFromCsv(filePath, Nothing)
        Dim site = Assert.Single(result.ImportedSites)
        Assert.Equal("日本語のサイト", site.SiteName)
        Assert.Equal("社内向け（本番）", site.Memo)
        ' With a BOM and no header, the first row is data.
        Dim bomFile = WriteFile(Encoding.UTF8.GetPreamble().Concat(Encoding.UTF8.GetBytes("https://bom.example/,ＢＯＭ付き")).ToArray())
        ' The BOM must not end up in the first cell, and the row is kept as data.
        Assert.Equal("ＢＯＭ付き", _csv.ImportSitesFromCsv(bomFile, Nothing).ImportedSites.Single().SiteName)
        ' A name left empty is made from the URL.
        Assert.Equal("sjis.example/docs", Import("https://sjis.example/docs/,").ImportedSites.Single().SiteName)
    End Sub

    <Fact>
    Public Sub Import_CountsDuplicatesAndInvalidRows()
        Dim text = "URL,サイト名" & vbLf &
                   "EXIST.example/,Already registered" & vbLf &
                   "https://new.example/page,New" & vbLf &
                   "" & vbLf &
                   "HTTPS://new.example:443/page/#top,Same again" & vbLf &
                   "not a url,no url here" & vbLf &
                   "ftp://files.example/,FTP" & vbLf &
                   "http://exist.example/,Other scheme" & vbLf
        Dim result = Import(text, "https://exist.example")
        Assert.Equal({"https://new.example/page", "http://exist.example/"}, result.ImportedSites.Select(Function(s) s.Url))
        Assert.Equal(2, result.SkippedDuplicateCount)
        Assert.Equal(2, result.SkippedInvalidCount)
    End Sub

    <Fact>
    Public Sub SitesReport_PrefixesFormulaCells_KeepsNegativeNumbers()
        ' Cells beginning with =, -, @ or + are expected to get an apostrophe prefix, so a
        ' spreadsheet reads them as text.
        Dim site As New MonitoredSite With {.SiteName = "=HYPERLINK(""http://x"")", .Url = "https://a.example/", .Memo = "-cmd|' /C calc'!A0", .LastCheckedAt = Date.Now}
        ' DaysRemaining -5 must stay "-5": numbers keep their minus sign without a prefix.
        site.LastSslResult = New SslInspectionResult With {.Status = SslStatus.Expired, .DaysRemaining = -5, .Issuer = "@evil"}
        site.LastTamperResult = New TamperCheckResult With {.Status = TamperStatus.Tampered, .Summary = "+added" & vbLf & "more", .AddedExternalScripts = New List(Of String) From {"https://x.example/a.js", "https://y.example/b.js"}}
        site.OverallStatus = OverallHealthStatus.Critical
        site.LastResponseTimeMs = 1234
        Dim filePath = Path.Combine(_dir, "sites.csv")
        _csv.ExportSitesReportCsv(filePath, {site})

        Dim rows = ReadBack(filePath)
        Assert.Equal(2, rows.Count)
        Assert.Equal("サイト名", rows(0)(2))
        Dim row = rows(1)
        ' There are 18 columns. The asserts use 1 status, 2 name, 6 response ms, 9 days left, 10
        ' issuer, 12 tamper summary, 13 added scripts joined by " | ", and 17 memo.
        Assert.Equal(18, row.Length)
        Assert.Equal("'=HYPERLINK(""http://x"")", row(2))
        Assert.Equal("1234", row(6))
        Assert.Equal("-5", row(9))
        Assert.Equal("'@evil", row(10))
        Assert.Equal("改ざん検知", row(1))
        Assert.Equal("'+added" & vbLf & "more", row(12))
        Assert.Equal("https://x.example/a.js | https://y.example/b.js", row(13))
        Assert.Equal("'-cmd|' /C calc'!A0", row(17))
    End Sub

    <Fact>
    Public Sub HistoryReport_QuotesCommasQuotesAndNewlines_WithBom()
        Dim entry As New MonitorHistoryEntry With {
            .CheckedAt = New Date(2024, 5, 6, 7, 8, 9), .SiteName = "A, Inc.", .Url = "https://a.example/",
            .HttpStatusDisplay = "-", .SslDaysRemainingDisplay = "-1,234.5", .SslNotAfterDisplay = "-",
            .TamperStatusDisplay = "正常", .DetailMessage = "=1+2, ""x""" & vbCrLf & "next line", .ResponseTimeMs = 87}
        Dim filePath = Path.Combine(_dir, "history.csv")
        _csv.ExportHistoryReportCsv(filePath, {entry})

        Dim bytes = File.ReadAllBytes(filePath)
        ' EF BB BF is the UTF-8 byte order mark.
        Assert.Equal(New Byte() {&HEF, &HBB, &HBF}, bytes.Take(3).ToArray())
        Dim text = Encoding.UTF8.GetString(bytes, 3, bytes.Length - 3)
        Assert.Contains(",""A, Inc."",", text)
        ' "-1,234.5" is quoted for its comma but gets no apostrophe, so display text shaped like a
        ' number keeps its sign.
        Assert.Contains(",-,87,""-1,234.5"",-,", text)
        ' In the raw text, the apostrophe sits inside the quotes, inner quotes are doubled, and
        ' the CRLF stays within the quoted cell.
        Assert.Contains(",""'=1+2, """"x""""" & vbCrLf & "next line""", text)

        Dim row = ReadBack(filePath)(1)
        ' CheckedAt is written as yyyy-MM-dd HH:mm:ss. The unset event type and status come out as
        ' the expected default labels.
        Assert.Equal({"2024-05-06 07:08:09", "手動チェック", "記録", "A, Inc.", "https://a.example/", "-", "87", "-1,234.5", "-", "正常", "'=1+2, ""x""" & vbCrLf & "next line"}, row)
    End Sub
End Class
