' Stand-in for the DevExpress WinForms suite, which no package registry serves: DevExpress.XtraEditors and its Controls and Repository namespaces, on plain WinForms.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.Controls

    Public Enum BorderStyles
        [Default]
        NoBorder
    End Enum

    Public Enum ButtonPredefines
        Combo
    End Enum

    Public Enum TextEditStyles
        Standard
        DisableTextEditor
        HideTextEditor
    End Enum

    Public Class EditorButton
        Public ReadOnly Property Kind As ButtonPredefines

        Public Sub New(kind As ButtonPredefines)
            Me.Kind = kind
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>Editor settings; the editor (or bar item) showing them hears of each change.</summary>
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Private _readOnly As Boolean
        Friend Changed As Action
        Public Property Name As String
        Public Property AutoHeight As Boolean = True
        Public ReadOnly Property Appearance As New AppearanceObject()

        Public Sub New()
            AddHandler Appearance.Changed, Sub() OnChanged()
        End Sub

        Public Property [ReadOnly] As Boolean
            Get
                Return _readOnly
            End Get
            Set(value As Boolean)
                _readOnly = value : OnChanged()
            End Set
        End Property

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
        Private _scrollBars As ScrollBars

        Public Property ScrollBars As ScrollBars
            Get
                Return _scrollBars
            End Get
            Set(value As ScrollBars)
                _scrollBars = value : OnChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemTextEdit
        Private _style As TextEditStyles
        Public ReadOnly Property Items As New DXCollection(Of Object)()
        Public ReadOnly Property Buttons As New DXCollection(Of EditorButton)()

        Public Sub New()
            Items.Changed = AddressOf OnChanged
        End Sub

        Public Property TextEditStyle As TextEditStyles
            Get
                Return _style
            End Get
            Set(value As TextEditStyles)
                _style = value : OnChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem
        Private _caption As String = ""

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value : OnChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemSpinEdit
        Inherits RepositoryItemTextEdit
        Private _min, _max As Decimal
        Private _isFloat As Boolean = True

        Public Property MinValue As Decimal
            Get
                Return _min
            End Get
            Set(value As Decimal)
                _min = value : OnChanged()
            End Set
        End Property

        Public Property MaxValue As Decimal
            Get
                Return _max
            End Get
            Set(value As Decimal)
                _max = value : OnChanged()
            End Set
        End Property

        Public Property IsFloatValue As Boolean
            Get
                Return _isFloat
            End Get
            Set(value As Boolean)
                _isFloat = value : OnChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem
        Public Property StartColor As Color
        Public Property EndColor As Color
        Public Property PercentView As Boolean
        Public Property ShowTitle As Boolean
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    Public Enum LabelAutoSizeMode
        [Default]
        None
        Horizontal
        Vertical
    End Enum

    Public Enum ImageAlignToText
        None
        LeftCenter
    End Enum

    ''' <summary>Form.OnDpiChanged and its event args are missing on Mono, so XtraForm offers its own.</summary>
    Public Class DpiChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class XtraForm
        Inherits Form

        ''' <summary>Called when the form's DPI changes (nothing raises it on Mono).</summary>
        Protected Overridable Overloads Sub OnDpiChanged(e As DpiChangedEventArgs)
        End Sub
    End Class

    ''' <summary>Controls with a super tip shown through a ToolTipController (SimpleButton, LabelControl).</summary>
    Public Interface BaseControl
        Property SuperTip As SuperToolTip
        Property ToolTipController As ToolTipController
    End Interface

    ''' <summary>Puts a control's super tip on its controller, and takes it off the one it had before.</summary>
    Friend Module ToolTipHelper
        Sub Assign(c As Control, oldController As ToolTipController, newController As ToolTipController, tip As SuperToolTip)
            If oldController IsNot Nothing AndAlso oldController IsNot newController Then oldController.SetText(c, Nothing)
            If newController IsNot Nothing Then newController.SetText(c, tip?.ToString())
        End Sub
    End Module

    Public Class ImageOptions
        Public Property SvgImage As SvgImage
        Public Property SvgImageSize As Size
        Public Property SvgImageColorizationMode As SvgImageColorizationMode
        Public Property ImageToTextAlignment As ImageAlignToText
        Public Property ImageToTextIndent As Integer
    End Class

    Public Class LabelControl
        Inherits Label
        Implements BaseControl

        Private _superTip As SuperToolTip
        Private _controller As ToolTipController
        Private _allowHtml As Boolean
        Private _sizeMode As LabelAutoSizeMode
        Public ReadOnly Property Appearance As New AppearanceObject()
        Public ReadOnly Property ImageOptions As New ImageOptions()
        Public Property ImageAlignToText As ImageAlignToText

        Public Sub New()
            AutoSize = True
            AddHandler Appearance.Changed, Sub()
                                                Appearance.ApplyTo(Me)
                                                If Appearance.Options.UseTextOptions Then TextAlign = Appearance.TextOptions.ToContentAlignment()
                                                Invalidate()
                                            End Sub
        End Sub

        ''' <summary>When True, the text is shown without its HTML-like tags (Text keeps them).</summary>
        Public Property AllowHtmlString As Boolean
            Get
                Return _allowHtml
            End Get
            Set(value As Boolean)
                _allowHtml = value : Invalidate()
            End Set
        End Property

        Public Property AutoSizeMode As LabelAutoSizeMode
            Get
                Return _sizeMode
            End Get
            Set(value As LabelAutoSizeMode)
                _sizeMode = value
                AutoSize = value = LabelAutoSizeMode.Default OrElse value = LabelAutoSizeMode.Horizontal
                FitHeight()
            End Set
        End Property

        ''' <summary>The text as shown: without tags when AllowHtmlString is True.</summary>
        Public ReadOnly Property DisplayText As String
            Get
                Return If(_allowHtml, Regex.Replace(If(Text, ""), "<[^>]*>", ""), Text)
            End Get
        End Property

        Public Property SuperTip As SuperToolTip Implements BaseControl.SuperTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value : ToolTipHelper.Assign(Me, _controller, _controller, value)
            End Set
        End Property

        Public Property ToolTipController As ToolTipController Implements BaseControl.ToolTipController
            Get
                Return _controller
            End Get
            Set(value As ToolTipController)
                ToolTipHelper.Assign(Me, _controller, value, _superTip)
                _controller = value
            End Set
        End Property

        Private Function MeasureHeight(width As Integer) As Integer
            Return TextRenderer.MeasureText(DisplayText, Font, New Size(Math.Max(1, width - Padding.Horizontal), 0), TextFormatFlags.WordBreak).Height + Padding.Vertical
        End Function

        ' Vertical auto-size: the width comes from the layout, the height from the wrapped text.
        Private Sub FitHeight()
            If _sizeMode = LabelAutoSizeMode.Vertical AndAlso Dock <> DockStyle.Fill AndAlso Width > 0 Then Height = MeasureHeight(Width)
        End Sub

        Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
            If _sizeMode <> LabelAutoSizeMode.Vertical Then Return MyBase.GetPreferredSize(proposedSize)
            Dim w As Integer = If(proposedSize.Width > 0 AndAlso proposedSize.Width < 100000, proposedSize.Width, Width)
            Return New Size(w, MeasureHeight(w))
        End Function

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            FitHeight()
            Invalidate()
        End Sub

        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            MyBase.OnSizeChanged(e)
            FitHeight()
        End Sub

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            FitHeight()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            If Not _allowHtml Then
                MyBase.OnPaint(e)
                Return
            End If
            Dim flags As TextFormatFlags = TextFormatFlags.WordBreak Or TextFormatFlags.EndEllipsis
            Select Case TextAlign
                Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                    flags = flags Or TextFormatFlags.HorizontalCenter
                Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                    flags = flags Or TextFormatFlags.Right
            End Select
            Select Case TextAlign
                Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                    flags = flags Or TextFormatFlags.VerticalCenter
                Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                    flags = flags Or TextFormatFlags.Bottom
            End Select
            Dim area As Rectangle = New Rectangle(Padding.Left, Padding.Top, ClientSize.Width - Padding.Horizontal, ClientSize.Height - Padding.Vertical)
            TextRenderer.DrawText(e.Graphics, DisplayText, Font, area, If(Enabled, ForeColor, SystemColors.GrayText), flags)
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
            DoubleBuffered = True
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
                _border = value : Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If _border = BorderStyles.NoBorder Then Return
            Dim color As Color = If(Appearance.Options.UseBorderColor AndAlso Not Appearance.BorderColor.IsEmpty, Appearance.BorderColor, SystemColors.ControlDark)
            Using pen As New Pen(color)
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

        Public ReadOnly Property AppearanceCaption As New AppearanceObject()

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class SimpleButton
        Inherits Button
        Implements BaseControl

        Private _superTip As SuperToolTip
        Private _controller As ToolTipController
        Public ReadOnly Property Appearance As New AppearanceObject()
        Public ReadOnly Property ImageOptions As New ImageOptions()

        Public Sub New()
            AddHandler Appearance.Changed, Sub() Appearance.ApplyTo(Me)
        End Sub

        Public Property SuperTip As SuperToolTip Implements BaseControl.SuperTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value : ToolTipHelper.Assign(Me, _controller, _controller, value)
            End Set
        End Property

        Public Property ToolTipController As ToolTipController Implements BaseControl.ToolTipController
            Get
                Return _controller
            End Get
            Set(value As ToolTipController)
                ToolTipHelper.Assign(Me, _controller, value, _superTip)
                _controller = value
            End Set
        End Property

        ''' <summary>The size that fits the caption (and the image, when there is one).</summary>
        Public Function CalcBestSize() As Size
            Dim text As Size = TextRenderer.MeasureText(If(Me.Text, ""), Font)
            Dim image As Size = If(ImageOptions.SvgImage Is Nothing, Size.Empty, If(ImageOptions.SvgImageSize.IsEmpty, New Size(16, 16), ImageOptions.SvgImageSize))
            Dim indent As Integer = If(image.IsEmpty, 0, ImageOptions.ImageToTextIndent)
            Return New Size(text.Width + image.Width + indent + 16, Math.Max(text.Height, image.Height) + 10)
        End Function
    End Class

    Public Class TextEdit
        Inherits TextBox

        Private ReadOnly _properties As RepositoryItemTextEdit

        Public Sub New()
            _properties = CreateProperties()
            _properties.Changed = AddressOf ApplyProperties
        End Sub

        Friend Overridable Function CreateProperties() As RepositoryItemTextEdit
            Return New RepositoryItemTextEdit()
        End Function

        Public ReadOnly Property Properties As RepositoryItemTextEdit
            Get
                Return _properties
            End Get
        End Property

        Public Property EditValue As Object
            Get
                Return Text
            End Get
            Set(value As Object)
                Text = If(value Is Nothing, "", value.ToString())
            End Set
        End Property

        Protected Overridable Sub ApplyProperties()
            [ReadOnly] = _properties.ReadOnly
            _properties.Appearance.ApplyTo(Me, False)
        End Sub
    End Class

    Public Class MemoEdit
        Inherits TextEdit

        Public Sub New()
            Multiline = True
            AcceptsReturn = True
            WordWrap = True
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

        Public ReadOnly Property Properties As New RepositoryItemCheckEdit()

        Public Sub New()
            Properties.Changed = Sub() Text = Properties.Caption
            AutoSize = True
        End Sub

        Public Property EditValue As Object
            Get
                Return Checked
            End Get
            Set(value As Object)
                Checked = value IsNot Nothing AndAlso Not TypeOf value Is DBNull AndAlso CBool(value)
            End Set
        End Property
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
            Dim p = Properties
            Dim unlimited As Boolean = p.MinValue = 0D AndAlso p.MaxValue = 0D
            Dim lo As Decimal = If(unlimited, Decimal.MinValue, p.MinValue)
            Dim hi As Decimal = If(unlimited, Decimal.MaxValue, Math.Max(p.MinValue, p.MaxValue))
            Maximum = Decimal.MaxValue
            Minimum = lo
            Maximum = hi
            DecimalPlaces = If(p.IsFloatValue, 2, 0)
            [ReadOnly] = p.ReadOnly
        End Sub

        Public Property EditValue As Object
            Get
                Return Value
            End Get
            Set(value As Object)
                Dim d As Decimal = If(value Is Nothing, 0D, CDec(value))
                Me.Value = Math.Min(Maximum, Math.Max(Minimum, d))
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
            For Each item In Properties.Items
                Items.Add(item)
            Next
            EditValue = keep
        End Sub

        ''' <summary>The chosen entry (or the typed text, or the value set before the entries existed).</summary>
        Public Property EditValue As Object
            Get
                If SelectedIndex >= 0 Then Return SelectedItem
                If DropDownStyle = ComboBoxStyle.DropDown AndAlso Text <> "" Then Return Text
                Return _editValue
            End Get
            Set(value As Object)
                _editValue = value
                Dim index As Integer = If(value Is Nothing, -1, Items.IndexOf(value))
                If index >= 0 OrElse DropDownStyle = ComboBoxStyle.DropDownList Then
                    SelectedIndex = index
                Else
                    Text = value.ToString()
                End If
            End Set
        End Property
    End Class

    ''' <summary>The dialog XtraMessageBox shows: the text in a label, one SimpleButton per answer.</summary>
    Public Class XtraMessageBoxForm
        Inherits XtraForm

        Private ReadOnly _buttons As New List(Of SimpleButton)()

        Public ReadOnly Property Buttons As IReadOnlyList(Of SimpleButton)
            Get
                Return _buttons
            End Get
        End Property

        Public ReadOnly Property MessageLabel As LabelControl

        Public Sub New(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon, defaultButton As MessageBoxDefaultButton)
            Me.Text = If(caption, "")
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent

            Dim left As Integer = 16
            Dim sysIcon As Icon = Nothing
            Select Case icon
                Case MessageBoxIcon.Error : sysIcon = SystemIcons.Error
                Case MessageBoxIcon.Warning : sysIcon = SystemIcons.Warning
                Case MessageBoxIcon.Information : sysIcon = SystemIcons.Information
                Case MessageBoxIcon.Question : sysIcon = SystemIcons.Question
            End Select
            If sysIcon IsNot Nothing Then
                Controls.Add(New PictureBox With {.Image = sysIcon.ToBitmap(), .SizeMode = PictureBoxSizeMode.AutoSize, .Location = New Point(16, 16)})
                left = 16 + 32 + 12
            End If

            Dim textSize As Size = TextRenderer.MeasureText(If(text, ""), Font, New Size(460, 0), TextFormatFlags.WordBreak)
            MessageLabel = New LabelControl With {.Name = "lblMessage", .Text = If(text, ""), .AutoSizeMode = LabelAutoSizeMode.None, .Location = New Point(left, 18),
                                           .Size = New Size(textSize.Width + 8, textSize.Height + 4)}
            Controls.Add(MessageLabel)

            Dim answers As DialogResult()
            Select Case buttons
                Case MessageBoxButtons.OKCancel : answers = {DialogResult.OK, DialogResult.Cancel}
                Case MessageBoxButtons.AbortRetryIgnore : answers = {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
                Case MessageBoxButtons.YesNoCancel : answers = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
                Case MessageBoxButtons.YesNo : answers = {DialogResult.Yes, DialogResult.No}
                Case MessageBoxButtons.RetryCancel : answers = {DialogResult.Retry, DialogResult.Cancel}
                Case Else : answers = {DialogResult.OK}
            End Select

            Dim top As Integer = Math.Max(MessageLabel.Bottom, If(sysIcon IsNot Nothing, 48, 0)) + 16
            Dim buttonsWidth As Integer = answers.Length * 96 - 8
            Dim width As Integer = Math.Max(MessageLabel.Right + 16, buttonsWidth + 32)
            Dim x As Integer = width - 16 - buttonsWidth
            For Each answer In answers
                Dim button As New SimpleButton With {.Text = AnswerText(answer), .DialogResult = answer, .Size = New Size(88, 28), .Location = New Point(x, top)}
                _buttons.Add(button)
                Controls.Add(button)
                x += 96
            Next
            ClientSize = New Size(width, top + 28 + 14)

            Dim defaultIndex As Integer = If(defaultButton = MessageBoxDefaultButton.Button3, 2, If(defaultButton = MessageBoxDefaultButton.Button2, 1, 0))
            AcceptButton = _buttons(Math.Min(defaultIndex, _buttons.Count - 1))
            ActiveControl = _buttons(Math.Min(defaultIndex, _buttons.Count - 1))
            Dim cancel = _buttons.Find(Function(b) b.DialogResult = DialogResult.Cancel)
            If cancel Is Nothing AndAlso _buttons.Count = 1 Then cancel = _buttons(0)
            CancelButton = cancel
        End Sub

        Private Shared Function AnswerText(answer As DialogResult) As String
            Select Case answer
                Case DialogResult.Cancel : Return "キャンセル"
                Case DialogResult.Yes : Return "はい(&Y)"
                Case DialogResult.No : Return "いいえ(&N)"
                Case DialogResult.Abort : Return "中止(&A)"
                Case DialogResult.Retry : Return "再試行(&R)"
                Case DialogResult.Ignore : Return "無視(&I)"
                Case Else : Return "OK"
            End Select
        End Function
    End Class

    Public NotInheritable Class XtraMessageBox
        Private Sub New()
        End Sub

        Public Shared Function Show(owner As IWin32Window, text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Return Show(owner, text, caption, buttons, icon, MessageBoxDefaultButton.Button1)
        End Function

        Public Shared Function Show(owner As IWin32Window, text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon, defaultButton As MessageBoxDefaultButton) As DialogResult
            Using form As New XtraMessageBoxForm(text, caption, buttons, icon, defaultButton)
                Dim ownerForm As Form = TryCast(owner, Form)
                If ownerForm Is Nothing OrElse Not ownerForm.Visible Then
                    form.StartPosition = FormStartPosition.CenterScreen
                    Return form.ShowDialog()
                End If
                Return form.ShowDialog(owner)
            End Using
        End Function
    End Class

End Namespace
