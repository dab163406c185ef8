' Stand-in for the DevExpress WinForms suite, which no package registry serves: DevExpress.XtraEditors with its Controls and Repository namespaces, on plain WinForms.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.Controls
    Public Enum BorderStyles : [Default] : NoBorder : End Enum
    Public Enum ButtonPredefines : Combo : End Enum
    Public Enum TextEditStyles : Standard : DisableTextEditor : HideTextEditor : End Enum

    Public Class EditorButton
        Public ReadOnly Property Kind As ButtonPredefines

        Public Sub New(kind As ButtonPredefines)
            Me.Kind = kind
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraEditors.Repository
    ''' <summary>Editor settings; the editor showing them applies them at EndInit, when it is created and when its Items change.</summary>
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize
        Friend Changed As Action
        Public Property Name As String
        ''' <summary>
        ''' Only TextEdit and MemoEdit apply ReadOnly in this stub. CheckEdit, SpinEdit and
        ''' ComboBoxEdit stay editable, whereas every DevExpress editor honours it.
        ''' </summary>
        Public Property [ReadOnly] As Boolean
        Public Property AutoHeight As Boolean = True
        Public ReadOnly Property Appearance As New AppearanceObject()

        Protected Friend Sub OnChanged()
            Changed?.Invoke()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            OnChanged()
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem
        Public Property NullValuePrompt As String
        Public Property NullValuePromptShowForEmptyValue As Boolean
    End Class

    Public Class RepositoryItemMemoEdit
        Inherits RepositoryItemTextEdit
        Public Property ScrollBars As ScrollBars
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemTextEdit
        Public ReadOnly Property Items As New DXCollection(Of Object)() With {.Changed = AddressOf OnChanged}
        ''' <summary>
        ''' Buttons are stored but never drawn or read. The native drop-down arrow is the only
        ''' button a ComboBoxEdit shows here.
        ''' </summary>
        Public ReadOnly Property Buttons As New DXCollection(Of EditorButton)()
        Public Property TextEditStyle As TextEditStyles
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem
        Public Property Caption As String = ""
    End Class

    Public Class RepositoryItemSpinEdit
        Inherits RepositoryItemTextEdit
        Public Property MinValue As Decimal
        Public Property MaxValue As Decimal
        Public Property IsFloatValue As Boolean = True
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem
        ''' <summary>
        ''' StartColor, EndColor, PercentView and ShowTitle are never read. Both bar editors draw a
        ''' plain WinForms ProgressBar with no colours or percentage text, unlike DevExpress.
        ''' </summary>
        Public Property StartColor As Color
        Public Property EndColor As Color
        Public Property PercentView As Boolean
        Public Property ShowTitle As Boolean
    End Class
End Namespace

Namespace DevExpress.XtraEditors
    Public Enum LabelAutoSizeMode : [Default] : None : Horizontal : Vertical : End Enum
    Public Enum ImageAlignToText : None : LeftCenter : End Enum

    ''' <summary>Mono lacks Form.OnDpiChanged and its event args, so XtraForm offers its own (nothing raises it on Mono).</summary>
    Public Class DpiChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class XtraForm
        Inherits Form

        Protected Overridable Overloads Sub OnDpiChanged(e As DpiChangedEventArgs)
        End Sub
    End Class

    Friend Module ToolTips
        ''' <summary>Shows a control's super tip through its controller, taking it off the previous one.</summary>
        Sub Assign(c As Control, previous As ToolTipController, controller As ToolTipController, tip As SuperToolTip)
            If previous IsNot Nothing AndAlso previous IsNot controller Then previous.SetText(c, Nothing)
            controller?.SetText(c, tip?.ToString())
        End Sub
    End Module

    Public Class ImageOptions
        Public Property SvgImage As SvgImage
        Public Property SvgImageSize As Size
        Public Property SvgImageColorizationMode As SvgImageColorizationMode
        Public Property ImageToTextAlignment As ImageAlignToText
        Public Property ImageToTextIndent As Integer
    End Class

    ''' <summary>A label drawn with its Appearance (font, colour, text options); with AllowHtmlString its tags are not shown (Text keeps them).</summary>
    Public Class LabelControl
        Inherits Label
        Private _superTip As SuperToolTip, _controller As ToolTipController
        Private _sizeMode As LabelAutoSizeMode
        ''' <summary>
        ''' With AllowHtmlString, tags are stripped rather than rendered, so bold, colour and other
        ''' HTML formatting is lost in this stub, unlike DevExpress.
        ''' </summary>
        Public Property AllowHtmlString As Boolean
        Public Property ImageAlignToText As ImageAlignToText
        Public ReadOnly Property Appearance As New AppearanceObject()
        ''' <summary>
        ''' ImageOptions and ImageAlignToText are never drawn by this label. A DevExpress
        ''' LabelControl paints its image next to the text.
        ''' </summary>
        Public ReadOnly Property ImageOptions As New ImageOptions()

        Public Sub New()
            FitSize()
            AddHandler Appearance.Changed, Sub()
                                                Appearance.ApplyTo(Me, False)
                                                Invalidate()
                                            End Sub
        End Sub

        Public Property AutoSizeMode As LabelAutoSizeMode
            Get
                Return _sizeMode
            End Get
            Set(value As LabelAutoSizeMode)
                _sizeMode = value
                FitSize()
            End Set
        End Property

        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value
                ToolTips.Assign(Me, _controller, _controller, value)
            End Set
        End Property

        Public Property ToolTipController As ToolTipController
            Get
                Return _controller
            End Get
            Set(value As ToolTipController)
                ToolTips.Assign(Me, _controller, value, _superTip)
                _controller = value
            End Set
        End Property

        Private ReadOnly Property ShownText As String
            Get
                Return If(AllowHtmlString, Regex.Replace(If(Text, ""), "<[^>]*>", ""), Text)
            End Get
        End Property

        Private Function TextHeight(width As Integer) As Integer
            Dim wrap As TextFormatFlags = If(Appearance.TextOptions.WordWrap = WordWrap.NoWrap, TextFormatFlags.SingleLine, TextFormatFlags.WordBreak)
            Return TextRenderer.MeasureText(ShownText, Font, New Size(Math.Max(1, width - Padding.Horizontal), 0), wrap).Height + Padding.Vertical
        End Function

        ' Vertical auto-size: width from the layout, height from the wrapped text. Docked at the top
        ' or bottom the label sets its height itself, and filling a container other than a table cell
        ' it takes both from the container; elsewhere layouts ask GetPreferredSize, which Mono's do
        ' only for AutoSize controls.
        Private Sub FitSize()
            Dim topOrBottom As Boolean = Dock = DockStyle.Top OrElse Dock = DockStyle.Bottom
            Dim filling As Boolean = Dock = DockStyle.Fill AndAlso Not TypeOf Parent Is TableLayoutPanel
            AutoSize = _sizeMode = LabelAutoSizeMode.Default OrElse _sizeMode = LabelAutoSizeMode.Horizontal OrElse (_sizeMode = LabelAutoSizeMode.Vertical AndAlso Not topOrBottom AndAlso Not filling)
            If _sizeMode = LabelAutoSizeMode.Vertical AndAlso topOrBottom AndAlso Width > 0 Then Height = TextHeight(Width)
        End Sub

        Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
            If _sizeMode <> LabelAutoSizeMode.Vertical Then Return MyBase.GetPreferredSize(proposedSize)
            Dim w As Integer = If(proposedSize.Width > 0 AndAlso proposedSize.Width < 100000, proposedSize.Width, Width)
            Return New Size(w, TextHeight(w))
        End Function

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            FitSize()
            Invalidate()
        End Sub

        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            MyBase.OnSizeChanged(e)
            FitSize()
        End Sub

        Protected Overrides Sub OnDockChanged(e As EventArgs)
            MyBase.OnDockChanged(e)
            FitSize()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim t As TextOptions = Appearance.TextOptions
            Dim flags As TextFormatFlags = TextFormatFlags.EndEllipsis Or If(t.WordWrap = WordWrap.NoWrap, TextFormatFlags.SingleLine, TextFormatFlags.WordBreak)
            If t.HAlignment = HorzAlignment.Center Then flags = flags Or TextFormatFlags.HorizontalCenter
            If t.HAlignment = HorzAlignment.Far Then flags = flags Or TextFormatFlags.Right
            If t.VAlignment = VertAlignment.Center Then flags = flags Or TextFormatFlags.VerticalCenter
            If t.VAlignment = VertAlignment.Bottom Then flags = flags Or TextFormatFlags.Bottom
            Dim area As New Rectangle(Padding.Left, Padding.Top, ClientSize.Width - Padding.Horizontal, ClientSize.Height - Padding.Vertical)
            TextRenderer.DrawText(e.Graphics, ShownText, Font, area, If(Enabled, ForeColor, SystemColors.GrayText), flags)
        End Sub
    End Class

    ''' <summary>A panel coloured by Appearance.BackColor, with a border in Appearance.BorderColor unless BorderStyle is NoBorder.</summary>
    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize
        Private _border As BorderStyles
        Public ReadOnly Property Appearance As New AppearanceObject()

        Public Sub New()
            ResizeRedraw = True
            AddHandler Appearance.Changed, Sub()
                                                Appearance.ApplyTo(Me)
                                                Invalidate()
                                            End Sub
        End Sub

        Public Shadows Property BorderStyle As BorderStyles
            Get
                Return _border
            End Get
            Set(value As BorderStyles)
                _border = value
                PerformLayout()
                Invalidate()
            End Set
        End Property

        ''' <summary>Children are laid out inside the border.</summary>
        Public Overrides ReadOnly Property DisplayRectangle As Rectangle
            Get
                Dim r As Rectangle = MyBase.DisplayRectangle
                If _border <> BorderStyles.NoBorder Then r.Inflate(-1, -1)
                Return r
            End Get
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If _border = BorderStyles.NoBorder Then Return
            Using pen As New Pen(If(Appearance.Options.UseBorderColor AndAlso Not Appearance.BorderColor.IsEmpty, Appearance.BorderColor, SystemColors.ControlDark))
                e.Graphics.DrawRectangle(pen, 0, 0, ClientSize.Width - 1, ClientSize.Height - 1)
            End Using
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class GroupControl
        Inherits GroupBox
        Implements ISupportInitialize
        ''' <summary>
        ''' AppearanceCaption is never applied here, so the caption keeps the GroupBox's own font
        ''' and colour. In DevExpress, it styles the group caption.
        ''' </summary>
        Public ReadOnly Property AppearanceCaption As New AppearanceObject()

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class SimpleButton
        Inherits Button
        Private _superTip As SuperToolTip, _controller As ToolTipController
        Public ReadOnly Property Appearance As New AppearanceObject()
        ''' <summary>
        ''' The SVG image is never painted. ImageOptions only widens the result of CalcBestSize
        ''' here, whereas DevExpress draws the image beside the caption.
        ''' </summary>
        Public ReadOnly Property ImageOptions As New ImageOptions()

        Public Sub New()
            AddHandler Appearance.Changed, Sub() Appearance.ApplyTo(Me, False)
        End Sub

        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value
                ToolTips.Assign(Me, _controller, _controller, value)
            End Set
        End Property

        Public Property ToolTipController As ToolTipController
            Get
                Return _controller
            End Get
            Set(value As ToolTipController)
                ToolTips.Assign(Me, _controller, value, _superTip)
                _controller = value
            End Set
        End Property

        ''' <summary>The size that fits the caption, and the image when there is one.</summary>
        Public Function CalcBestSize() As Size
            Dim text As Size = TextRenderer.MeasureText(If(Me.Text, ""), Font)
            Dim image As Size = If(ImageOptions.SvgImage Is Nothing, Size.Empty, If(ImageOptions.SvgImageSize.IsEmpty, New Size(16, 16), ImageOptions.SvgImageSize))
            Dim indent As Integer = If(image.IsEmpty, 0, ImageOptions.ImageToTextIndent)
            Return New Size(text.Width + image.Width + indent + 16, Math.Max(text.Height, image.Height) + 10)
        End Function
    End Class

    Public Class TextEdit
        Inherits TextBox
        Public ReadOnly Property Properties As RepositoryItemTextEdit

        Public Sub New()
            Properties = CreateProperties()
            Properties.Changed = AddressOf ApplyProperties
        End Sub

        Friend Overridable Function CreateProperties() As RepositoryItemTextEdit
            Return New RepositoryItemTextEdit()
        End Function

        Protected Overridable Sub ApplyProperties()
            [ReadOnly] = Properties.ReadOnly
            Properties.Appearance.ApplyTo(Me, False)
        End Sub

        Protected Overrides Sub OnCreateControl()
            ApplyProperties()
            MyBase.OnCreateControl()
        End Sub
    End Class

    Public Class MemoEdit
        Inherits TextEdit

        Public Sub New()
            Multiline = True
            AcceptsReturn = True
        End Sub

        Friend Overrides Function CreateProperties() As RepositoryItemTextEdit
            Return New RepositoryItemMemoEdit()
        End Function

        Public Shadows ReadOnly Property Properties As RepositoryItemMemoEdit
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemMemoEdit)
            End Get
        End Property

        Protected Overrides Sub ApplyProperties()
            MyBase.ApplyProperties()
            ScrollBars = Properties.ScrollBars
        End Sub
    End Class

    Public Class CheckEdit
        Inherits CheckBox
        Public ReadOnly Property Properties As New RepositoryItemCheckEdit() With {.Changed = Sub() Text = Properties.Caption}

        Public Sub New()
            AutoSize = True
        End Sub

        Public Property EditValue As Object
            Get
                Return Checked
            End Get
            Set(value As Object)
                Checked = TypeOf value Is Boolean AndAlso CBool(value)
            End Set
        End Property

        Protected Overrides Sub OnCreateControl()
            Text = Properties.Caption
            MyBase.OnCreateControl()
        End Sub
    End Class

    Public Class SpinEdit
        Inherits NumericUpDown
        Public ReadOnly Property Properties As New RepositoryItemSpinEdit()

        Public Sub New()
            Properties.Changed = AddressOf ApplyProperties
            ApplyProperties()
        End Sub

        ' MinValue = MaxValue = 0 means no limits.
        Private Sub ApplyProperties()
            Dim unlimited As Boolean = Properties.MinValue = 0D AndAlso Properties.MaxValue = 0D
            Maximum = Decimal.MaxValue
            Minimum = If(unlimited, Decimal.MinValue, Properties.MinValue)
            Maximum = If(unlimited, Decimal.MaxValue, Math.Max(Properties.MinValue, Properties.MaxValue))
            DecimalPlaces = If(Properties.IsFloatValue, 2, 0)
        End Sub

        Public Property EditValue As Object
            Get
                Return Value
            End Get
            Set(value As Object)
                Me.Value = Math.Min(Maximum, Math.Max(Minimum, If(value Is Nothing, 0D, CDec(value))))
            End Set
        End Property
    End Class

    Public Class ComboBoxEdit
        Inherits ComboBox
        Private _editValue As Object
        Public ReadOnly Property Properties As New RepositoryItemComboBox()

        Public Sub New()
            Properties.Changed = AddressOf ApplyProperties
        End Sub

        Private Sub ApplyProperties()
            DropDownStyle = If(Properties.TextEditStyle = TextEditStyles.Standard, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)
            Dim keep As Object = EditValue
            Items.Clear()
            Items.AddRange(Properties.Items.ToArray())
            EditValue = keep
        End Sub

        ''' <summary>The chosen entry (or the typed text, or the value set before the entries were there).</summary>
        Public Property EditValue As Object
            Get
                If SelectedIndex >= 0 Then Return SelectedItem
                If DropDownStyle = ComboBoxStyle.DropDown AndAlso Text <> "" Then Return Text
                Return _editValue
            End Get
            Set(value As Object)
                _editValue = value
                Dim index As Integer = If(value Is Nothing, -1, Items.IndexOf(value))
                If index >= 0 OrElse DropDownStyle = ComboBoxStyle.DropDownList Then SelectedIndex = index Else Text = value.ToString()
            End Set
        End Property
    End Class

    ''' <summary>The dialog of XtraMessageBox: the text in a LabelControl, one SimpleButton per answer (with its DialogResult); the icon is not shown.</summary>
    Public Class XtraMessageBoxForm
        Inherits XtraForm
        Private ReadOnly _buttons As New List(Of SimpleButton)()

        Public ReadOnly Property Buttons As IReadOnlyList(Of SimpleButton)
            Get
                Return _buttons
            End Get
        End Property

        Public Sub New(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon, defaultButton As MessageBoxDefaultButton)
            Me.Text = caption
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            Dim label As New LabelControl With {.Text = text, .AutoSizeMode = LabelAutoSizeMode.None, .Location = New Point(16, 18)}
            label.Size = TextRenderer.MeasureText(If(text, ""), Font, New Size(460, 0), TextFormatFlags.WordBreak) + New Size(8, 4)
            Controls.Add(label)
            Dim answers As DialogResult() = {DialogResult.OK}
            Select Case buttons
                Case MessageBoxButtons.OKCancel : answers = {DialogResult.OK, DialogResult.Cancel}
                Case MessageBoxButtons.AbortRetryIgnore : answers = {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
                Case MessageBoxButtons.YesNoCancel : answers = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
                Case MessageBoxButtons.YesNo : answers = {DialogResult.Yes, DialogResult.No}
                Case MessageBoxButtons.RetryCancel : answers = {DialogResult.Retry, DialogResult.Cancel}
            End Select
            Dim top As Integer = label.Bottom + 16
            Dim width As Integer = Math.Max(label.Right + 16, answers.Length * 96 + 24)
            ' The button captions are fixed strings in this stub, whereas DevExpress takes them
            ' from its localizer for the current culture.
            Dim names As String() = {"OK", "キャンセル", "中止(&A)", "再試行(&R)", "無視(&I)", "はい(&Y)", "いいえ(&N)"}
            For i As Integer = 0 To answers.Length - 1
                _buttons.Add(New SimpleButton With {.Text = names(answers(i) - 1), .DialogResult = answers(i), .Size = New Size(88, 28), .Location = New Point(width - 16 - (answers.Length - i) * 96 + 8, top)})
            Next
            Controls.AddRange(_buttons.ToArray())
            ClientSize = New Size(width, top + 42)
            Dim first As SimpleButton = _buttons(Math.Min(CInt(defaultButton) \ 256, _buttons.Count - 1))
            AcceptButton = first
            ActiveControl = first
            CancelButton = If(_buttons.Find(Function(b) b.DialogResult = DialogResult.Cancel), If(_buttons.Count = 1, _buttons(0), Nothing))
        End Sub
    End Class

    Public NotInheritable Class XtraMessageBox
        Private Sub New()
        End Sub

        Public Shared Function Show(owner As IWin32Window, text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Return Show(owner, text, caption, buttons, icon, MessageBoxDefaultButton.Button1)
        End Function

        ''' <summary>Shows an XtraMessageBoxForm modally and returns the answer.</summary>
        Public Shared Function Show(owner As IWin32Window, text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon, defaultButton As MessageBoxDefaultButton) As DialogResult
            Using form As New XtraMessageBoxForm(text, caption, buttons, icon, defaultButton)
                If TypeOf owner Is Form AndAlso DirectCast(owner, Form).Visible Then Return form.ShowDialog(owner)
                form.StartPosition = FormStartPosition.CenterScreen
                Return form.ShowDialog()
            End Using
        End Function
    End Class
End Namespace
