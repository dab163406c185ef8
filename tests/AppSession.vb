Imports System.IO
Imports System.Threading
Imports DevExpress.XtraEditors
Imports Newtonsoft.Json

''' <summary>
''' Starts the real MainForm the way the program does, on one shared UI thread, with its data
''' folder (XDG_CONFIG_HOME) pointed at a fresh temporary folder, and lets a test drive it.
''' </summary>
Public NotInheritable Class AppSession
    Implements IDisposable

    Private Shared _uiThread As Thread
    Private Shared _marshal As Control
    Private Shared ReadOnly StartLock As New Object()

    Public ReadOnly Property ConfigHome As String
    Public ReadOnly Property DataDirectory As String
    Public Property Form As MainForm

    ''' <summary>
    ''' The saved files are written before the form starts; pass Nothing for a first start.
    ''' </summary>
    Public Sub New(Optional settings As Object = Nothing, Optional sites As Object = Nothing, Optional history As Object = Nothing)
        ConfigHome = Path.Combine(Path.GetTempPath(), "shm-test-" & Guid.NewGuid().ToString("N"))
        DataDirectory = Path.Combine(ConfigHome, "SiteHealthMonitor")
        Directory.CreateDirectory(DataDirectory)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", ConfigHome)
        If settings IsNot Nothing Then WriteJson("settings.json", settings)
        If sites IsNot Nothing Then WriteJson("sites.json", sites)
        If history IsNot Nothing Then WriteJson("history.json", history)
        EnsureUiThread()
        Form = OnUi(Function() New MainForm())
        ' Posted, because a start-up warning opens a modal message box from OnShown.
        Post(Sub() Form.Show())
        WaitUntil(Function() Form.Visible)
    End Sub

    Public Sub WriteJson(fileName As String, value As Object)
        File.WriteAllText(Path.Combine(DataDirectory, fileName), If(TypeOf value Is String, CStr(value), JsonConvert.SerializeObject(value)))
    End Sub

    Public Function ReadFile(fileName As String) As String
        Return File.ReadAllText(Path.Combine(DataDirectory, fileName))
    End Function

    Private Shared Sub EnsureUiThread()
        SyncLock StartLock
            If _uiThread IsNot Nothing Then Return
            Dim ready As New ManualResetEventSlim()
            _uiThread = New Thread(Sub()
                                       _marshal = New Control()
                                       _marshal.CreateControl()
                                       Dim unused = _marshal.Handle
                                       ready.Set()
                                       Application.Run()
                                   End Sub)
            _uiThread.IsBackground = True
            _uiThread.SetApartmentState(ApartmentState.STA)
            _uiThread.Start()
            ready.Wait()
        End SyncLock
    End Sub

    Public Shared Function OnUi(Of T)(work As Func(Of T)) As T
        Return DirectCast(_marshal.Invoke(work), T)
    End Function

    Public Shared Sub OnUi(work As Action)
        _marshal.Invoke(work)
    End Sub

    ''' <summary>
    ''' Starts work on the UI thread without waiting, for clicks that open a modal dialog.
    ''' </summary>
    Public Shared Sub Post(work As Action)
        _marshal.BeginInvoke(work)
    End Sub

    Public Shared Sub WaitUntil(condition As Func(Of Boolean), Optional timeoutSeconds As Integer = 20)
        Dim deadline As DateTime = DateTime.UtcNow.AddSeconds(timeoutSeconds)
        While Not OnUi(condition)
            If DateTime.UtcNow > deadline Then Throw New TimeoutException("condition not met in time")
            Thread.Sleep(50)
        End While
    End Sub

    ''' <summary>
    ''' Waits for an open form of the given type (a dialog or message box) and returns it.
    ''' </summary>
    Public Shared Function WaitForForm(Of TForm As Form)(Optional timeoutSeconds As Integer = 20) As TForm
        Dim found As TForm = Nothing
        WaitUntil(Function()
                      found = Application.OpenForms.OfType(Of TForm)().LastOrDefault(Function(f) f.Visible)
                      Return found IsNot Nothing
                  End Function, timeoutSeconds)
        ' Mono's ShowDialog makes the form visible a moment before its modal loop runs; a click
        ' in that moment is lost.
        Thread.Sleep(300)
        Return found
    End Function

    ''' <summary>
    ''' Answers the open message box and returns its text.
    ''' </summary>
    Public Shared Function AnswerMessageBox(answer As DialogResult) As String
        Dim box As XtraMessageBoxForm = WaitForForm(Of XtraMessageBoxForm)()
        Return OnUi(Function()
                        Dim text As String = String.Join(Environment.NewLine, AllControls(box).OfType(Of LabelControl)().Select(Function(l) l.Text))
                        AllControls(box).OfType(Of SimpleButton)().First(Function(b) b.DialogResult = answer).PerformClick()
                        Return text
                    End Function)
    End Function

    ''' <summary>
    ''' Fills Mono's open/save file dialog (found by its title) with a full path and accepts it.
    ''' </summary>
    Public Shared Sub AnswerFileDialog(title As String, filePath As String)
        Dim dialog As Form = Nothing
        WaitUntil(Function()
                      dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.Text = title)
                      Return dialog IsNot Nothing
                  End Function)
        OnUi(Sub()
                 AllControls(dialog).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = filePath
                 AllControls(dialog).OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
             End Sub)
    End Sub

    ''' <summary>
    ''' Clicks with the real X pointer (xdotool) at a point of a control, as a user does.
    ''' </summary>
    Public Shared Sub ClickAt(target As Control, point As Point, Optional button As MouseButtons = MouseButtons.Left, Optional clicks As Integer = 1)
        Dim screen As Point = OnUi(Function() target.PointToScreen(point))
        Dim buttonNumber As Integer = If(button = MouseButtons.Right, 3, 1)
        RunTool("xdotool", $"mousemove --sync {screen.X} {screen.Y} click --repeat {clicks} --delay 80 {buttonNumber}")
    End Sub

    ''' <summary>
    ''' Presses keys on the real X keyboard (xdotool), e.g. "F2" or "ctrl+n".
    ''' </summary>
    Public Shared Sub PressKey(keys As String)
        RunTool("xdotool", "key " & keys)
    End Sub

    ''' <summary>
    ''' Marks a form's window minimized as a window manager does (_NET_WM_STATE_HIDDEN on its frame
    ''' window, set with xprop), since a bare Xvfb has no window manager to minimize it.
    ''' </summary>
    Public Shared Sub MarkMinimized(target As Form)
        Dim handle As Long = OnUi(Function() target.Handle.ToInt64())
        Dim tree As String = RunTool("xwininfo", $"-tree -id {handle}")
        Dim frame As String = Text.RegularExpressions.Regex.Match(tree, "Parent window id: (0x[0-9a-f]+)").Groups(1).Value
        RunTool("xprop", $"-id {frame} -f _NET_WM_STATE 32a -set _NET_WM_STATE _NET_WM_STATE_HIDDEN")
        WaitUntil(Function() target.WindowState = FormWindowState.Minimized)
    End Sub

    ''' <summary>
    ''' Runs an X tool (xdotool, xwininfo, xprop) to its end and returns what it printed.
    ''' </summary>
    Private Shared Function RunTool(program As String, arguments As String) As String
        Using tool As Process = Process.Start(New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim output As String = tool.StandardOutput.ReadToEnd()
            tool.WaitForExit()
            Return output
        End Using
    End Function

    ''' <summary>
    ''' The centre of a grid cell, in the grid control's client coordinates.
    ''' </summary>
    Public Shared Function CellCenter(grid As DataGridView, column As Integer, row As Integer) As Point
        Dim bounds As Rectangle = OnUi(Function() grid.GetCellDisplayRectangle(column, row, False))
        Return New Point(bounds.Left + bounds.Width \ 2, bounds.Top + bounds.Height \ 2)
    End Function

    Public Shared Function AllControls(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        OnUi(Sub()
                 For Each openForm In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot Form).ToList()
                     openForm.Close()
                 Next
                 If Not Form.IsDisposed Then
                     Form.tsmiTrayExit.PerformClick()
                     Form.Dispose()
                 End If
             End Sub)
        Try
            Directory.Delete(ConfigHome, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
