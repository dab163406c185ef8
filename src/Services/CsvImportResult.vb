Imports SiteHealthMonitor.Models

Namespace Services
    ''' <summary>
    ''' CSV 取込の結果。追加するサイトと、重複・形式不正でスキップした行数を保持する。
    ''' </summary>
    Public Class CsvImportResult
        ''' <summary>
        ''' The property cannot be reassigned, but the importer fills the list itself through Add.
        ''' </summary>
        Public ReadOnly Property ImportedSites As New List(Of MonitoredSite)()
        Public Property SkippedDuplicateCount As Integer
        Public Property SkippedInvalidCount As Integer
    End Class
End Namespace
