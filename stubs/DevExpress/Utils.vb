' Stand-in for the DevExpress WinForms suite, which no package registry serves: DevExpress.Utils, .Utils.Svg and .Data, on plain WinForms.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [Default]
        [True]
        [False]
    End Enum

    Public Enum HorzAlignment
        [Default]
        Near
        Center
        Far
    End Enum

    Public Enum VertAlignment
        [Default]
        Top
        Center
        Bottom
    End Enum

    Public Enum WordWrap
        [Default]
        Wrap
        NoWrap
    End Enum

    Public Enum Trimming
        [Default]
        None
        EllipsisCharacter
    End Enum

    Public Enum ToolTipType
        [Default]
        Standard
        SuperTip
    End Enum

    Public Enum SvgImageColorizationMode
        [Default]
        CommonPalette
    End Enum

    ''' <summary>A list whose owner hears of every change (the designer fills these with AddRange).</summary>
    Public Class DXCollection(Of T)
        Inherits Collection(Of T)

        Friend Added As Action(Of T)
        Friend Changed As Action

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

        Protected Overrides Sub SetItem(index As Integer, item As T)
            MyBase.SetItem(index, item)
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
                _useFont = value : _owner.OnChanged()
            End Set
        End Property

        Public Property UseForeColor As Boolean
            Get
                Return _useForeColor
            End Get
            Set(value As Boolean)
                _useForeColor = value : _owner.OnChanged()
            End Set
        End Property

        Public Property UseBackColor As Boolean
            Get
                Return _useBackColor
            End Get
            Set(value As Boolean)
                _useBackColor = value : _owner.OnChanged()
            End Set
        End Property

        Public Property UseBorderColor As Boolean
            Get
                Return _useBorderColor
            End Get
            Set(value As Boolean)
                _useBorderColor = value : _owner.OnChanged()
            End Set
        End Property

        Public Property UseTextOptions As Boolean
            Get
                Return _useTextOptions
            End Get
            Set(value As Boolean)
                _useTextOptions = value : _owner.OnChanged()
            End Set
        End Property
    End Class

    Public Class TextOptions
        Private ReadOnly _owner As AppearanceObject
        Private _h As HorzAlignment, _v As VertAlignment, _wrap As WordWrap, _trim As Trimming

        Friend Sub New(owner As AppearanceObject)
            _owner = owner
        End Sub

        Public Property HAlignment As HorzAlignment
            Get
                Return _h
            End Get
            Set(value As HorzAlignment)
                _h = value : _owner.OnChanged()
            End Set
        End Property

        Public Property VAlignment As VertAlignment
            Get
                Return _v
            End Get
            Set(value As VertAlignment)
                _v = value : _owner.OnChanged()
            End Set
        End Property

        Public Property WordWrap As WordWrap
            Get
                Return _wrap
            End Get
            Set(value As WordWrap)
                _wrap = value : _owner.OnChanged()
            End Set
        End Property

        Public Property Trimming As Trimming
            Get
                Return _trim
            End Get
            Set(value As Trimming)
                _trim = value : _owner.OnChanged()
            End Set
        End Property

        ''' <summary>The WinForms alignment for these options (top-left where not set).</summary>
        Friend Function ToContentAlignment() As ContentAlignment
            Dim col As Integer = If(_h = HorzAlignment.Center, 1, If(_h = HorzAlignment.Far, 2, 0))
            Dim row As Integer = If(_v = VertAlignment.Center, 1, If(_v = VertAlignment.Bottom, 2, 0))
            Return CType(1 << (row * 4 + col), ContentAlignment)
        End Function
    End Class

    ''' <summary>Font and colours of a control or painted element. Setting a value also sets its Use option.</summary>
    Public Class AppearanceObject
        Private _font As Font
        Private _foreColor, _backColor, _borderColor As Color
        Private _fontStyleDelta As FontStyle

        Public Event Changed As EventHandler
        Public ReadOnly Property Options As AppearanceOptions
        Public ReadOnly Property TextOptions As TextOptions

        Public Sub New()
            Options = New AppearanceOptions(Me)
            TextOptions = New TextOptions(Me)
        End Sub

        Friend Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Property Font As Font
            Get
                Return If(_font, Control.DefaultFont)
            End Get
            Set(value As Font)
                _font = value : Options.UseFont = value IsNot Nothing
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return _foreColor
            End Get
            Set(value As Color)
                _foreColor = value : Options.UseForeColor = Not value.IsEmpty
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(value As Color)
                _backColor = value : Options.UseBackColor = Not value.IsEmpty
            End Set
        End Property

        Public Property BorderColor As Color
            Get
                Return _borderColor
            End Get
            Set(value As Color)
                _borderColor = value : Options.UseBorderColor = Not value.IsEmpty
            End Set
        End Property

        Public Property FontStyleDelta As FontStyle
            Get
                Return _fontStyleDelta
            End Get
            Set(value As FontStyle)
                _fontStyleDelta = value : OnChanged()
            End Set
        End Property

        ''' <summary>Applies the used font (plus FontStyleDelta) and colours to a control; unused ones go back to the control's defaults.</summary>
        Friend Sub ApplyTo(c As Control, Optional applyBackColor As Boolean = True)
            If Options.UseFont AndAlso _font IsNot Nothing Then c.Font = _font Else c.ResetFont()
            If _fontStyleDelta <> FontStyle.Regular Then c.Font = New Font(c.Font, c.Font.Style Or _fontStyleDelta)
            If Options.UseForeColor AndAlso Not _foreColor.IsEmpty Then c.ForeColor = _foreColor Else c.ResetForeColor()
            If Not applyBackColor Then Return
            If Options.UseBackColor AndAlso Not _backColor.IsEmpty Then c.BackColor = _backColor Else c.ResetBackColor()
        End Sub
    End Class

    Public Class SuperToolTip
        Public ReadOnly Property Items As New SuperToolTipItems()

        ''' <summary>The title and text lines as one plain tooltip text.</summary>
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

    ''' <summary>Shows the super tips of the controls that use it, as a plain WinForms ToolTip.</summary>
    Public Class ToolTipController
        Inherits Component

        Private ReadOnly _tip As New ToolTip()

        Public Sub New()
            _tip.ShowAlways = True
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            container.Add(Me)
        End Sub

        Public Property AutoPopDelay As Integer
            Get
                Return _tip.AutoPopDelay
            End Get
            Set(value As Integer)
                _tip.AutoPopDelay = value
            End Set
        End Property

        Public Property InitialDelay As Integer
            Get
                Return _tip.InitialDelay
            End Get
            Set(value As Integer)
                _tip.InitialDelay = value
            End Set
        End Property

        Public Property ReshowDelay As Integer
            Get
                Return _tip.ReshowDelay
            End Get
            Set(value As Integer)
                _tip.ReshowDelay = value
            End Set
        End Property

        Public Property ShowBeak As Boolean
        Public Property ToolTipType As ToolTipType

        ''' <summary>The tooltip text the controller shows for a control (Nothing when none).</summary>
        Public Function GetToolTipText(c As Control) As String
            Dim text As String = _tip.GetToolTip(c)
            Return If(String.IsNullOrEmpty(text), Nothing, text)
        End Function

        Friend Sub SetText(c As Control, text As String)
            _tip.SetToolTip(c, text)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

Namespace DevExpress.Utils.Svg

    ''' <summary>An SVG image, kept as its SVG text (this stand-in does not draw it).</summary>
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

    Public Class SelectionChangedEventArgs
        Inherits EventArgs
    End Class

End Namespace
