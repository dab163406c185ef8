Imports System.IO
Imports System.Text
Imports SiteHealthMonitor.Models

''' <summary>
''' CSV import and the two CSV exports, through the ribbon and the file dialogs.
''' </summary>
Public Class CsvJobTests

    <Fact>
    Public Sub ImportCsv_AddsNewSitesAndCountsDuplicatesAndInvalidRows()
        Using session As New AppSession(sites:={StartJobTests.SavedSite("Existing", "https://dup.example/", OverallHealthStatus.Unchecked)})
            Dim csvPath As String = Path.Combine(session.ConfigHome, "import.csv")
            ' Trace: the header is skipped; new1 is added; dup.example is a duplicate; "New
            ' Two,new2.example/top" has the name first and is added with https; "not a url" is
            ' invalid; the last row repeats new1 without its slash. That gives 2 new, 2 duplicates
            ' and 1 invalid. UTF8Encoding(True) writes a BOM.
            File.WriteAllText(csvPath, "URL,サイト名,メモ" & vbCrLf &
                                       "https://new1.example/,New One,memo" & vbCrLf &
                                       "dup.example,Dup," & vbCrLf &
                                       "New Two,new2.example/top" & vbCrLf &
                                       "not a url,x" & vbCrLf &
                                       "https://new1.example,Again,", New UTF8Encoding(True))
            ' The click is posted rather than run inline because it opens a file dialog, which the
            ' next line answers by its title.
            AppSession.Post(Sub() session.Form.bbiImportCsv.PerformClick())
            AppSession.AnswerFileDialog("監視URL一覧のCSVファイルを選択", csvPath)
            Dim summary As String = AppSession.AnswerMessageBox(DialogResult.OK)
            Assert.Contains("新規追加：2 件", summary)
            Assert.Contains("重複スキップ：2 件", summary)
            Assert.Contains("形式不正スキップ：1 件", summary)
            AppSession.OnUi(Sub()
                                ' The grid holds the existing site, then new1, then new2, so row
                                ' index 2 is the site whose cells were swapped.
                                Assert.Equal(3, session.Form.gvSites.DataRowCount)
                                Dim second = DirectCast(session.Form.gvSites.GetRow(2), MonitoredSite)
                                Assert.Equal("https://new2.example/top", second.Url)
                                Assert.Equal("New Two", second.SiteName)
                            End Sub)
            ' The import must also be saved to sites.json.
            Assert.Contains("https://new2.example/top", session.ReadFile("sites.json"))
        End Using
    End Sub

    <Fact>
    Public Sub ExportReportAndHistoryCsv_WriteWhatTheGridsShow()
        ' The first detail starts with "=" and holds a comma and quotes, to test cell escaping.
        ' Only this Critical entry passes the filter set later.
        Dim history = {New MonitorHistoryEntry() With {.SiteName = "one", .Url = "https://one.example/", .OverallStatus = OverallHealthStatus.Critical, .DetailMessage = "=cmd, ""quoted"""},
                       New MonitorHistoryEntry() With {.SiteName = "two", .Url = "https://two.example/", .OverallStatus = OverallHealthStatus.Healthy}}
        Using session As New AppSession(sites:={SiteJobTests.CheckedSite("tampered", tampered:=True)}, history:=history)
            Dim reportPath As String = Path.Combine(session.ConfigHome, "report.csv")
            AppSession.Post(Sub() session.Form.bbiExportReportCsv.PerformClick())
            AppSession.AnswerFileDialog("監視状況レポート（CSV）の保存先を選択", reportPath)
            Assert.Contains(reportPath, AppSession.AnswerMessageBox(DialogResult.OK))
            Dim report As String() = File.ReadAllLines(reportPath, Encoding.UTF8)
            Assert.Equal(2, report.Length)
            Assert.StartsWith("監視有効,総合状態,サイト名,監視URL", report(0))
            Assert.StartsWith("有効,改ざん検知,tampered,https://tampered.example/", report(1))
            ' These expected cells come from the checked site's last check: 40 days remaining, the
            ' issuer, and the tamper summary.
            Assert.Contains(",40,Test Issuer CA,改ざん検知！,", report(1))

            ' With this filter the grid shows only entry "one", and the export writes what the
            ' grid shows: a header plus one line.
            AppSession.OnUi(Sub() session.Form.beiHistoryFilter.EditValue = "異常・警告のみ")
            Dim historyPath As String = Path.Combine(session.ConfigHome, "history.csv")
            AppSession.Post(Sub() session.Form.bbiExportHistoryCsv.PerformClick())
            AppSession.AnswerFileDialog("監視履歴ログ（CSV）の保存先を選択", historyPath)
            AppSession.AnswerMessageBox(DialogResult.OK)
            Dim lines As String() = File.ReadAllLines(historyPath, Encoding.UTF8)
            Assert.Equal(2, lines.Length)
            ' The detail cell gets an apostrophe prefix, is wrapped in quotes, and has its inner
            ' quotes doubled.
            Assert.EndsWith(",https://one.example/,-,0,-,-,-,""'=cmd, """"quoted""""""", lines(1))
        End Using
    End Sub
End Class
