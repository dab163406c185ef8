Imports System.IO
Imports System.Text
Imports Newtonsoft.Json
Imports SiteHealthMonitor.Models

Namespace Services
    ''' <summary>
    ''' アプリ設定・監視サイト一覧・監視履歴を、ユーザーのアプリケーションデータフォルダに JSON で保存・読込する。
    ''' </summary>
    Public Class ConfigRepository
        Private Const SettingsFileName As String = "settings.json"
        Private Const SitesFileName As String = "sites.json"
        Private Const HistoryFileName As String = "history.json"

        ''' <summary>
        ''' settings.json / sites.json / history.json を置くフォルダ。
        ''' </summary>
        Public ReadOnly Property DataDirectory As String

        ''' <summary>
        ''' 読み込めずに退避したファイルごとの案内文。起動後に画面で表示する。
        ''' </summary>
        Public ReadOnly Property LoadWarnings As New List(Of String)()

        Public Sub New()
            ' The folder sits under the user's roaming application data. CreateDirectory does
            ' nothing if it already exists.
            DataDirectory = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "SiteHealthMonitor")
            Directory.CreateDirectory(DataDirectory)
        End Sub

        Public Function LoadSettings() As MonitorSettings
            ' A missing or unreadable file yields Nothing, and defaults are used instead.
            ' Normalize runs on load as well as on save.
            Dim settings As MonitorSettings = If(LoadJson(Of MonitorSettings)(SettingsFileName, "アプリ設定"), New MonitorSettings())
            settings.Normalize()
            Return settings
        End Function

        Public Sub SaveSettings(settings As MonitorSettings)
            ' Normalize works on the caller's own instance, so the caller sees the normalized
            ' values after saving.
            settings.Normalize()
            SaveJson(SettingsFileName, settings)
        End Sub

        Public Function LoadSites() As List(Of MonitoredSite)
            ' A file holding only JSON null also deserializes to Nothing and gives an empty list.
            Return If(LoadJson(Of List(Of MonitoredSite))(SitesFileName, "監視サイト一覧"), New List(Of MonitoredSite)())
        End Function

        Public Sub SaveSites(sites As IEnumerable(Of MonitoredSite))
            ' ToList takes a snapshot of the sequence before it is serialized.
            SaveJson(SitesFileName, sites.ToList())
        End Sub

        Public Function LoadHistory() As List(Of MonitorHistoryEntry)
            Return If(LoadJson(Of List(Of MonitorHistoryEntry))(HistoryFileName, "監視履歴ログ"), New List(Of MonitorHistoryEntry)())
        End Function

        ''' <summary>
        ''' 履歴は新しい順に保持されている前提で、先頭から maxEntries 件だけを書き込む。
        ''' </summary>
        Public Sub SaveHistory(history As IEnumerable(Of MonitorHistoryEntry), maxEntries As Integer)
            ' Example: 1200 entries with maxEntries 1000 writes the first 1000. Zero or a negative
            ' maxEntries writes an empty list.
            SaveJson(HistoryFileName, history.Take(maxEntries).ToList())
        End Sub

        ''' <summary>
        ''' ファイルが無ければ Nothing。読み込めないファイルは上書きされないよう別名へ退避し、案内文を残して Nothing を返す。
        ''' </summary>
        Private Function LoadJson(Of T As Class)(fileName As String, description As String) As T
            Dim filePath As String = Path.Combine(DataDirectory, fileName)
            ' A missing file, as on first start, returns Nothing without adding a warning.
            If Not File.Exists(filePath) Then Return Nothing
            Try
                Return JsonConvert.DeserializeObject(Of T)(File.ReadAllText(filePath, Encoding.UTF8))
            Catch ex As Exception
                ' sites.json, for example, becomes sites.unreadable_ followed by a millisecond
                ' timestamp and .json. The milliseconds keep repeated failures from reusing a
                ' name.
                Dim backupPath As String = Path.Combine(DataDirectory, String.Format("{0}.unreadable_{1:yyyyMMdd_HHmmssfff}{2}", Path.GetFileNameWithoutExtension(fileName), DateTime.Now, Path.GetExtension(fileName)))
                Try
                    ' Any read or parse failure ends up here. Moving the file away keeps the next
                    ' save from overwriting it.
                    File.Move(filePath, backupPath)
                    LoadWarnings.Add(String.Format("{0}（{1}）を読み込めなかったため、初期状態で起動しました。{2}元のファイルは次の場所へ退避しました：{2}{3}", description, fileName, Environment.NewLine, backupPath))
                Catch moveEx As Exception
                    ' If the move fails, the unreadable file stays in place, and the next save to
                    ' that name replaces it.
                    LoadWarnings.Add(UserFriendlyErrorHelper.FormatFileError(description & "の読み込みと退避", filePath, moveEx))
                End Try
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' 一時ファイルへ書き切ってから置き換えるので、途中で失敗しても書きかけのファイルは残らない。
        ''' </summary>
        Private Sub SaveJson(fileName As String, value As Object)
            ' Recreated in case the folder was removed after the constructor ran.
            Directory.CreateDirectory(DataDirectory)
            Dim filePath As String = Path.Combine(DataDirectory, fileName)
            Dim tempPath As String = filePath & ".tmp"
            ' Written without a byte order mark. The fixed .tmp name means a leftover file from an
            ' earlier failure is simply overwritten.
            File.WriteAllText(tempPath, JsonConvert.SerializeObject(value, Formatting.Indented), New UTF8Encoding(False))
            If File.Exists(filePath) Then
                ' File.Replace needs an existing destination, so the first save of a file uses
                ' File.Move instead.
                File.Replace(tempPath, filePath, Nothing)
            Else
                File.Move(tempPath, filePath)
            End If
        End Sub
    End Class
End Namespace
