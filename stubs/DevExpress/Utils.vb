' Stand-in for the DevExpress WinForms suite, which no package registry serves: DevExpress.Utils, .Utils.Svg and .Data on plain WinForms.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace DevExpress.Utils
    Public Enum DefaultBoolean : [Default] : [True] : [False] : End Enum
    Public Enum HorzAlignment : [Default] : Near : Center : Far : End Enum
    Public Enum VertAlignment : [Default] : Top : Center : Bottom : End Enum
    Public Enum WordWrap : [Default] : Wrap : NoWrap : End Enum
    Public Enum Trimming : [Default] : None : EllipsisCharacter : End Enum
    Public Enum ToolTipType : [Default] : Standard : SuperTip : End Enum
    Public Enum SvgImageColorizationMode : [Default] : CommonPalette : End Enum

    ''' <summary>A list that tells its owner of each item added and of each change (designers fill it with AddRange).</summary>
    Public Class DXCollection(Of T)
        Inherits Collection(Of T)
        Friend Added As Action(Of T), Changed As Action

        Public Sub AddRange(values As IEnumerable(Of T))
            For Each value As T In values
                Add(value)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            Added?.Invoke(item)
            Changed?.Invoke()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            Changed?.Invoke()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Changed?.Invoke()
        End Sub
    End Class

    ''' <summary>Which of the appearance's values are used; each change raises the appearance's Changed event.</summary>
    Public Class AppearanceOptions
        Private ReadOnly _owner As AppearanceObject
        Private _useFont, _useForeColor, _useBackColor, _useBorderColor, _useTextOptions As Boolean

        Friend Sub New(owner As AppearanceObject)
            _owner = owner
        End Sub

        Public Property UseFont As Boolean
            Get
                Return _useFont
            End Get
            Set(value As Boolean)
                _useFont = value
                _owner.OnChanged()
            End Set
        End Property

        Public Property UseForeColor As Boolean
            Get
                Return _useForeColor
            End Get
            Set(value As Boolean)
                _useForeColor = value
                _owner.OnChanged()
            End Set
        End Property

        Public Property UseBackColor As Boolean
            Get
                Return _useBackColor
            End Get
            Set(value As Boolean)
                _useBackColor = value
                _owner.OnChanged()
            End Set
        End Property

        Public Property UseBorderColor As Boolean
            Get
                Return _useBorderColor
            End Get
            Set(value As Boolean)
                _useBorderColor = value
                _owner.OnChanged()
            End Set
        End Property

        Public Property UseTextOptions As Boolean
            Get
                Return _useTextOptions
            End Get
            Set(value As Boolean)
                _useTextOptions = value
                _owner.OnChanged()
            End Set
        End Property
    End Class

    ''' <summary>Text layout; LabelControl reads it when painting.</summary>
    Public Class TextOptions
        Public Property HAlignment As HorzAlignment
        Public Property VAlignment As VertAlignment
        Public Property WordWrap As WordWrap
        Public Property Trimming As Trimming
    End Class

    ''' <summary>Font and colours of a control or a painted element. Setting a value also sets its Use option.</summary>
    Public Class AppearanceObject
        Private _font As Font
        Private _foreColor, _backColor, _borderColor As Color
        Private _fontStyleDelta As FontStyle
        Public ReadOnly Property Options As AppearanceOptions
        Public ReadOnly Property TextOptions As New TextOptions()
        Public Event Changed As EventHandler

        Public Sub New()
            Options = New AppearanceOptions(Me)
        End Sub

        Friend Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Property Font As Font
            Get
                Return If(_font, Control.DefaultFont)
            End Get
            Set(value As Font)
                _font = value
                Options.UseFont = value IsNot Nothing
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return _foreColor
            End Get
            Set(value As Color)
                _foreColor = value
                Options.UseForeColor = Not value.IsEmpty
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(value As Color)
                _backColor = value
                Options.UseBackColor = Not value.IsEmpty
            End Set
        End Property

        Public Property BorderColor As Color
            Get
                Return _borderColor
            End Get
            Set(value As Color)
                _borderColor = value
                Options.UseBorderColor = Not value.IsEmpty
            End Set
        End Property

        Public Property FontStyleDelta As FontStyle
            Get
                Return _fontStyleDelta
            End Get
            Set(value As FontStyle)
                _fontStyleDelta = value
                OnChanged()
            End Set
        End Property

        ''' <summary>Puts the used font (plus FontStyleDelta) and colours on a control; unused ones go back to the control's defaults.</summary>
        Friend Sub ApplyTo(c As Control, Optional withBackColor As Boolean = True)
            If Options.UseFont AndAlso _font IsNot Nothing Then c.Font = _font Else c.ResetFont()
            If _fontStyleDelta <> FontStyle.Regular Then c.Font = New Font(c.Font, c.Font.Style Or _fontStyleDelta)
            If Options.UseForeColor AndAlso Not _foreColor.IsEmpty Then c.ForeColor = _foreColor Else c.ResetForeColor()
            If Not withBackColor Then Return
            If Options.UseBackColor AndAlso Not _backColor.IsEmpty Then c.BackColor = _backColor Else c.ResetBackColor()
        End Sub
    End Class

    Public Class SuperToolTip
        Public ReadOnly Property Items As New SuperToolTipItems()

        ''' <summary>The title and the text lines, one a line.</summary>
        Public Overrides Function ToString() As String
            Return String.Join(Environment.NewLine, Items.Lines)
        End Function
    End Class

    Public Class SuperToolTipItems
        Friend ReadOnly Lines As New List(Of String)()

        Public Sub AddTitle(text As String)
            Lines.Add(text)
        End Sub

        Public Sub Add(text As String)
            Lines.Add(text)
        End Sub
    End Class

    ''' <summary>Shows the super tips of the controls and bar items that use it, as a plain WinForms ToolTip.</summary>
    Public Class ToolTipController
        Inherits Component
        Private ReadOnly _tip As New ToolTip() With {.ShowAlways = True}
        Public Property AutoPopDelay As Integer = 5000
        Public Property InitialDelay As Integer = 500
        Public Property ReshowDelay As Integer = 100
        ''' <summary>
        ''' SetText never reads ShowBeak or ToolTipType, so tips always look like a plain WinForms
        ''' ToolTip. In DevExpress these settings change how the tooltip is shown.
        ''' </summary>
        Public Property ShowBeak As Boolean
        Public Property ToolTipType As ToolTipType

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Friend Sub SetText(c As Control, text As String)
            _tip.AutoPopDelay = AutoPopDelay
            _tip.InitialDelay = InitialDelay
            _tip.ReshowDelay = ReshowDelay
            _tip.SetToolTip(c, text)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace

Namespace DevExpress.Utils.Svg
    ''' <summary>An SVG image kept as its text (this stand-in does not draw it).</summary>
    Public Class SvgImage
        Public ReadOnly Property SvgText As String

        Public Sub New(svgText As String)
            Me.SvgText = svgText
        End Sub

        Public Shared Function FromStream(stream As IO.Stream) As SvgImage
            Using reader As New IO.StreamReader(stream, Text.Encoding.UTF8, True, 4096, True)
                Return New SvgImage(reader.ReadToEnd())
            End Using
        End Function
    End Class
End Namespace

Namespace DevExpress.Data
    ''' <summary>
    ''' This stub carries no data. The DevExpress class reports the kind of selection change and the
    ''' affected row.
    ''' </summary>
    Public Class SelectionChangedEventArgs
        Inherits EventArgs
    End Class
End Namespace
