' Stand-in for the DevExpress WinForms suite, which no package registry serves: DevExpress.XtraBars and DevExpress.XtraBars.Ribbon on plain WinForms.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraBars
    Public Enum BarCanDockStyle : All : Standalone : End Enum
    Public Enum BarDockStyle : None : Standalone : End Enum
    Public Enum BarItemLinkAlignment : [Default] : Left : Right : End Enum
    Public Enum BarItemPaintStyle : Standard : Caption : CaptionGlyph : End Enum
    Public Enum BarStaticItemSize : None : Content : Spring : End Enum

    Public Class BarShortcut
        Public ReadOnly Property Key As Keys

        Public Sub New(key As Keys)
            Me.Key = key
        End Sub
    End Class

    Public Class ItemClickEventArgs
        Inherits EventArgs
        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property Link As BarItemLink

        Public Sub New(item As BarItem, link As BarItemLink)
            Me.Item = item : Me.Link = link
        End Sub
    End Class

    Public Class HighlightedLinkChangedEventArgs
        Inherits EventArgs
        ''' <summary>The link under the mouse; Nothing when the mouse left it.</summary>
        Public ReadOnly Property Link As BarItemLink

        Public Sub New(link As BarItemLink)
            Me.Link = link
        End Sub
    End Class

    ''' <summary>One place where an item is shown (ribbon group, status bar, bar, popup menu).</summary>
    Public Class BarItemLink
        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property BeginGroup As Boolean

        Public Sub New(item As BarItem, Optional beginGroup As Boolean = False)
            Me.Item = item : Me.BeginGroup = beginGroup
        End Sub
    End Class

    Public Class LinkPersistInfo
        Inherits BarItemLink

        Public Sub New(item As BarItem, Optional beginGroup As Boolean = False)
            MyBase.New(item, beginGroup)
        End Sub
    End Class

    Public Class BarItemLinkCollection
        Inherits DXCollection(Of BarItemLink)

        Public Overloads Function Add(item As BarItem, Optional beginGroup As Boolean = False) As BarItemLink
            Dim link As New BarItemLink(item, beginGroup)
            Add(link)
            Return link
        End Function
    End Class

    Public Class ItemAppearances
        Public ReadOnly Property Normal As New AppearanceObject()
        Public ReadOnly Property Hovered As New AppearanceObject()
        Public ReadOnly Property Pressed As New AppearanceObject()
    End Class

    ''' <summary>
    ''' A command. The controls made to show its links are kept, so they follow Caption, Enabled and
    ''' the tooltip; clicking one of them (or PerformClick) raises ItemClick.
    ''' </summary>
    Public MustInherit Class BarItem
        Inherits Component
        Private _caption As String = "", _hint As String
        Private _enabled As Boolean = True
        Private _superTip As SuperToolTip
        Friend ReadOnly Views As New List(Of Control)()
        Public Property Id As Integer
        Public Property Name As String
        Public Property ItemShortcut As BarShortcut
        Public Property PaintStyle As BarItemPaintStyle
        Public Property RibbonStyle As Ribbon.RibbonItemStyles
        Public Property Alignment As BarItemLinkAlignment
        Public ReadOnly Property ItemAppearance As New ItemAppearances()
        ''' <summary>
        ''' No view here ever reads ImageOptions, PaintStyle or ItemAppearance.Pressed, so ribbon,
        ''' bar and menu entries show only their caption. In DevExpress, the item's image is drawn
        ''' beside it.
        ''' </summary>
        Public ReadOnly Property ImageOptions As New DevExpress.XtraEditors.ImageOptions()
        ''' <summary>The manager whose Items hold the item (a ribbon's items belong to its Manager).</summary>
        Public Property Manager As BarManager
        Public Event ItemClick As EventHandler(Of ItemClickEventArgs)

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "")
                UpdateViews()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                UpdateViews()
            End Set
        End Property

        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value
                UpdateViews()
            End Set
        End Property

        Public Property Hint As String
            Get
                Return _hint
            End Get
            Set(value As String)
                _hint = value
                UpdateViews()
            End Set
        End Property

        ''' <summary>Raises ItemClick (with no link) when the item is enabled.</summary>
        Public Sub PerformClick()
            If _enabled Then OnItemClick(Nothing)
        End Sub

        Friend Sub OnItemClick(link As BarItemLink)
            RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me, link))
        End Sub

        ''' <summary>Keeps a control that shows a link of the item: its clicks, highlighting and updates.</summary>
        Friend Sub Attach(c As Control, link As BarItemLink, clickable As Boolean)
            Views.Add(c)
            If clickable Then AddHandler c.Click, Sub() If _enabled Then OnItemClick(link)
            AddHandler c.MouseEnter, Sub() Manager?.OnHighlightedLinkChanged(link)
            AddHandler c.MouseLeave, Sub() Manager?.OnHighlightedLinkChanged(Nothing)
            AddHandler c.Disposed, Sub() Views.Remove(c)
            UpdateView(c)
        End Sub

        Friend Sub UpdateViews()
            For Each c In Views
                UpdateView(c)
            Next
        End Sub

        Protected Friend Overridable Sub UpdateView(c As Control)
            c.Text = _caption
            c.Enabled = _enabled
            Manager?.ToolTipController?.SetText(c, If(_superTip?.ToString(), _hint))
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    Public Class BarStaticItem
        Inherits BarItem
        Public Property AutoSize As BarStaticItemSize
        Public Property Border As BorderStyles
    End Class

    ''' <summary>An editor on a bar: a combo box (Edit is a RepositoryItemComboBox) or a progress bar (RepositoryItemProgressBar, 0-100).</summary>
    Public Class BarEditItem
        Inherits BarItem
        Private _editValue As Object
        Private _syncing As Boolean
        Public Property Edit As RepositoryItem
        Public Property EditWidth As Integer = 100
        Public Event EditValueChanged As EventHandler

        ''' <summary>A new value goes to the editors and raises EditValueChanged (not while the manager initializes).</summary>
        Public Property EditValue As Object
            Get
                Return _editValue
            End Get
            Set(value As Object)
                If Object.Equals(value, _editValue) Then Return
                _editValue = value
                UpdateViews()
                If Manager Is Nothing OrElse Not Manager.IsInitializing Then RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Friend Function CreateEditor(link As BarItemLink) As Control
            Dim editor As Control
            ' Any repository item that is not a combo box becomes a ProgressBar here, so a text or
            ' spin editor on a bar would show as a progress bar. DevExpress creates the editor
            ' that the repository item describes.
            If TypeOf Edit Is RepositoryItemComboBox Then
                Dim combo As New ComboBox With {.Width = EditWidth, .DropDownStyle = ComboBoxStyle.DropDownList}
                combo.Items.AddRange(DirectCast(Edit, RepositoryItemComboBox).Items.ToArray())
                AddHandler combo.SelectedIndexChanged, Sub() If Not _syncing AndAlso combo.SelectedIndex >= 0 Then EditValue = combo.SelectedItem
                editor = combo
            Else
                editor = New ProgressBar With {.Width = EditWidth}
            End If
            Attach(editor, link, False)
            Return editor
        End Function

        Protected Friend Overrides Sub UpdateView(c As Control)
            c.Enabled = Enabled
            _syncing = True
            If TypeOf c Is ComboBox Then DirectCast(c, ComboBox).SelectedIndex = DirectCast(c, ComboBox).Items.IndexOf(If(_editValue, New Object()))
            ' The range is fixed at 0 to 100 here, because this stub's RepositoryItemProgressBar
            ' has no Minimum or Maximum. In DevExpress, those properties set the range.
            If TypeOf c Is ProgressBar Then DirectCast(c, ProgressBar).Value = If(IsNumeric(_editValue), CInt(Math.Max(0, Math.Min(100, CDbl(_editValue)))), 0)
            _syncing = False
        End Sub
    End Class

    ''' <summary>Holds bar items, bars and standalone dock controls; raises HighlightedLinkChanged.</summary>
    Public Class BarManager
        Inherits Component
        Implements ISupportInitialize
        Private _initCount As Integer
        Public ReadOnly Property Items As New DXCollection(Of BarItem)() With {.Added = Sub(item) item.Manager = Me}
        Public ReadOnly Property Bars As New DXCollection(Of Bar)()
        Public ReadOnly Property DockControls As New DXCollection(Of StandaloneBarDockControl)() With {.Added = Sub(dock) dock.Manager = Me}
        Public ReadOnly Property RepositoryItems As New DXCollection(Of RepositoryItem)()
        Public Property Form As Control
        Public Property MaxItemId As Integer
        ''' <summary>
        ''' AllowCustomization and the other Allow options are stored but never read in this stub,
        ''' so it offers no customization menu or bar dragging, unlike DevExpress.
        ''' </summary>
        Public Property AllowCustomization As Boolean
        Public Property AllowMoveBarOnToolbar As Boolean
        Public Property AllowQuickCustomization As Boolean
        Public Property ToolTipController As ToolTipController
        Public Event HighlightedLinkChanged As EventHandler(Of HighlightedLinkChangedEventArgs)

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Friend ReadOnly Property IsInitializing As Boolean
            Get
                Return _initCount > 0
            End Get
        End Property

        Friend Sub OnHighlightedLinkChanged(link As BarItemLink)
            RaiseEvent HighlightedLinkChanged(Me, New HighlightedLinkChangedEventArgs(link))
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initCount += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _initCount = Math.Max(0, _initCount - 1)
            If _initCount > 0 Then Return
            For Each item In Items
                item.UpdateViews()
            Next
            For Each bar In Bars
                ' Only bars docked in a StandaloneBarDockControl ever get controls in this stub. A
                ' Bar docked anywhere else on the form stays invisible, whereas DevExpress shows
                ' it in its dock site.
                bar.StandaloneBarDockControl?.Build()
            Next
        End Sub
    End Class

    Public Class BarOptions
        Public Property AllowQuickCustomization As Boolean = True
        Public Property DrawDragBorder As Boolean = True
        Public Property UseWholeRow As Boolean
    End Class

    Public Class Bar
        Public Property BarName As String
        Public Property Text As String
        Public Property CanDockStyle As BarCanDockStyle
        Public Property DockStyle As BarDockStyle
        Public Property DockCol As Integer
        Public Property DockRow As Integer
        Public Property StandaloneBarDockControl As StandaloneBarDockControl
        Public ReadOnly Property LinksPersistInfo As New DXCollection(Of LinkPersistInfo)()
        Public ReadOnly Property OptionsBar As New BarOptions()
    End Class

    ''' <summary>A panel showing the links of the manager's bars docked in it, left to right; Right-aligned links sit at the right end.</summary>
    Public Class StandaloneBarDockControl
        Inherits Panel
        Private ReadOnly _left As New List(Of Control)(), _right As New List(Of Control)()
        Private _built As Boolean
        Public Property Manager As BarManager

        Friend Sub Build()
            ' The panel is built only once, so links added to its bars afterwards never appear in
            ' this stub. DevExpress keeps docked bars in step with their link collections.
            If _built OrElse Manager Is Nothing Then Return
            _built = True
            AutoSize = False
            For Each link In Manager.Bars.Where(Function(b) b.StandaloneBarDockControl Is Me).SelectMany(Function(b) b.LinksPersistInfo)
                Dim side = If(link.Item.Alignment = BarItemLinkAlignment.Right, _right, _left)
                If TypeOf link.Item Is BarEditItem Then
                    If link.Item.Caption <> "" Then side.Add(New Label With {.Text = link.Item.Caption, .AutoSize = True})
                    side.Add(DirectCast(link.Item, BarEditItem).CreateEditor(link))
                Else
                    Dim button As New Button With {.AutoSize = True}
                    link.Item.Attach(button, link, True)
                    side.Add(button)
                End If
            Next
            Controls.AddRange(_left.Concat(_right).ToArray())
            Height = _left.Concat(_right).Select(Function(c) c.PreferredSize.Height).DefaultIfEmpty(22).Max() + 6
        End Sub

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            Build()
        End Sub

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            Dim x As Integer = 4
            For Each c In _left
                c.Location = New Point(x, (Height - c.Height) \ 2)
                x += c.Width + 4
            Next
            x = ClientSize.Width
            For Each c In Enumerable.Reverse(_right)
                x -= c.Width + 4
                c.Location = New Point(x, (Height - c.Height) \ 2)
            Next
        End Sub
    End Class

    ''' <summary>A context menu of item links. ShowPopup builds a fresh ContextMenuStrip from the items (caption, Enabled) each time.</summary>
    Public Class PopupMenu
        Inherits Component
        Implements ISupportInitialize
        Public Property Name As String
        Public Property Manager As BarManager
        Public Property Ribbon As Ribbon.RibbonControl
        Public ReadOnly Property LinksPersistInfo As New DXCollection(Of LinkPersistInfo)()
        ''' <summary>The menu the last ShowPopup showed (Nothing before).</summary>
        Public ReadOnly Property ContextMenuStrip As ContextMenuStrip

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Sub ShowPopup(screenPoint As Point)
            _ContextMenuStrip?.Dispose()
            _ContextMenuStrip = New ContextMenuStrip()
            For Each link In LinksPersistInfo
                Dim item As BarItem = link.Item, entry As New ToolStripMenuItem(link.Item.Caption) With {.Enabled = link.Item.Enabled, .Tag = link.Item}
                If item.ItemAppearance.Normal.FontStyleDelta <> FontStyle.Regular Then entry.Font = New Font(entry.Font, item.ItemAppearance.Normal.FontStyleDelta)
                AddHandler entry.Click, Sub() If item.Enabled Then item.OnItemClick(link)
                If link.BeginGroup AndAlso _ContextMenuStrip.Items.Count > 0 Then _ContextMenuStrip.Items.Add(New ToolStripSeparator())
                _ContextMenuStrip.Items.Add(entry)
            Next
            _ContextMenuStrip.Show(screenPoint)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _ContextMenuStrip?.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraBars.Ribbon
    Public Enum RibbonControlStyle : [Default] : Office365 : End Enum
    Public Enum RibbonItemStyles : [Default] : Large : SmallWithText : End Enum
    Public Enum RibbonQuickAccessToolbarLocation : [Default] : Hidden : End Enum

    Public Class RibbonPage
        Public Property Name As String
        Public Property Text As String
        Public ReadOnly Property Groups As New DXCollection(Of RibbonPageGroup)()
    End Class

    Public Class RibbonPageGroup
        Public Property Name As String
        Public Property Text As String
        ''' <summary>
        ''' AllowTextClipping and ShowCaptionButton are stored but never read here, so captions are
        ''' not clipped and no caption button appears, unlike DevExpress.
        ''' </summary>
        Public Property AllowTextClipping As Boolean = True
        Public Property ShowCaptionButton As Boolean = True
        Public ReadOnly Property ItemLinks As New BarItemLinkCollection()
    End Class

    ''' <summary>
    ''' A strip docked at the top: a group box per page group, with a button per item link (Large
    ''' items full height, the others three to a column). Its items belong to Manager.
    ''' </summary>
    Public Class RibbonControl
        Inherits Control
        Implements ISupportInitialize
        Private _built As Boolean
        Public ReadOnly Property Manager As New BarManager()
        Public ReadOnly Property ExpandCollapseItem As New BarButtonItem()
        Public ReadOnly Property Pages As New DXCollection(Of RibbonPage)()
        Public Property StatusBar As RibbonStatusBar
        Public Property RibbonStyle As RibbonControlStyle
        Public Property ToolbarLocation As RibbonQuickAccessToolbarLocation
        Public Property AllowMinimizeRibbon As Boolean = True
        ''' <summary>
        ''' These Show options, together with RibbonStyle, ToolbarLocation and AllowMinimizeRibbon,
        ''' are stored but not read in this stub. DevExpress uses them to show, hide or restyle
        ''' parts of the ribbon.
        ''' </summary>
        Public Property ShowApplicationButton As DefaultBoolean
        Public Property ShowDisplayOptionsMenuButton As DefaultBoolean
        Public Property ShowExpandCollapseButton As DefaultBoolean
        Public Property ShowToolbarCustomizeItem As Boolean = True
        Public ReadOnly Property Items As DXCollection(Of BarItem)
        Public ReadOnly Property RepositoryItems As DXCollection(Of RepositoryItem)
        Public Property MaxItemId As Integer

        Public Sub New()
            Dock = DockStyle.Top
            Items = Manager.Items
            RepositoryItems = Manager.RepositoryItems
        End Sub

        Public Property ToolTipController As ToolTipController
            Get
                Return Manager.ToolTipController
            End Get
            Set(value As ToolTipController)
                Manager.ToolTipController = value
            End Set
        End Property

        Private Sub Build()
            If _built Then Return
            _built = True
            Dim x As Integer = 2, area As Integer = Math.Max(72, Height - 30)
            ' The groups of every page are laid side by side in one strip with no page tabs. A
            ' DevExpress ribbon instead shows one page at a time under its tab headers. Because
            ' Build runs once, pages, groups or links added later never appear here.
            For Each group In Pages.SelectMany(Function(p) p.Groups)
                Dim box As New GroupBox With {.Text = group.Text, .Location = New Point(x, 2), .Height = Height - 4}
                Dim left As Integer = 8, row As Integer = 3, colWidth As Integer = 0
                For Each link In group.ItemLinks
                    Dim large As Boolean = link.Item.RibbonStyle <> RibbonItemStyles.SmallWithText
                    If large OrElse row = 3 OrElse link.BeginGroup Then
                        left += colWidth
                        row = 0
                        colWidth = 0
                    End If
                    Dim width As Integer = TextRenderer.MeasureText(link.Item.Caption, Font).Width + 16
                    Dim button As New Button With {.Location = New Point(left, 18 + row * (area \ 3)), .Size = If(large, New Size(Math.Max(64, width), area), New Size(width, area \ 3))}
                    colWidth = Math.Max(colWidth, button.Width + 2)
                    row = If(large, 3, row + 1)
                    link.Item.Attach(button, link, True)
                    box.Controls.Add(button)
                Next
                box.Width = Math.Max(left + colWidth + 8, TextRenderer.MeasureText(If(group.Text, ""), Font).Width + 20)
                Controls.Add(box)
                x += box.Width + 4
            Next
            StatusBar?.Build()
        End Sub

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            Build()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            Manager.BeginInit()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Manager.EndInit()
            Build()
        End Sub
    End Class

    ''' <summary>A bar docked at the bottom showing its item links: a progress bar, the status text (spring), link-like labels.</summary>
    Public Class RibbonStatusBar
        Inherits Panel
        Private _built As Boolean
        Public Property Ribbon As RibbonControl
        Public ReadOnly Property ItemLinks As New BarItemLinkCollection()

        Public Sub New()
            Dock = DockStyle.Bottom
            Height = 27
        End Sub

        Friend Sub Build()
            If _built Then Return
            _built = True
            Dim views As New List(Of Control)(), spring As Control = Nothing
            For Each link In ItemLinks
                Dim item As BarItem = link.Item, view As Control
                If TypeOf item Is BarEditItem Then
                    view = DirectCast(item, BarEditItem).CreateEditor(link)
                Else
                    Dim label As New Label With {.AutoSize = TypeOf item Is BarButtonItem, .TextAlign = ContentAlignment.MiddleLeft, .AutoEllipsis = True}
                    item.Attach(label, link, TypeOf item Is BarButtonItem)
                    If TypeOf item Is BarButtonItem Then
                        item.ItemAppearance.Normal.ApplyTo(label)
                        AddHandler label.MouseEnter, Sub() item.ItemAppearance.Hovered.ApplyTo(label)
                        AddHandler label.MouseLeave, Sub() item.ItemAppearance.Normal.ApplyTo(label)
                    End If
                    If TypeOf item Is BarStaticItem AndAlso DirectCast(item, BarStaticItem).AutoSize = BarStaticItemSize.Spring Then spring = label
                    view = label
                End If
                view.Dock = If(view Is spring, DockStyle.Fill, If(item.Alignment = BarItemLinkAlignment.Right, DockStyle.Right, DockStyle.Left))
                views.Add(view)
            Next
            ' Docking takes the controls from last to first: the first link must come last, the filling one first.
            views.Reverse()
            Controls.AddRange(views.ToArray())
            spring?.BringToFront()
        End Sub

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            Build()
        End Sub
    End Class

    Public Class RibbonForm
        Inherits XtraForm
        Public Property Ribbon As RibbonControl
        Public Property StatusBar As RibbonStatusBar

        ''' <summary>The shortcut keys (ItemShortcut) of the ribbon's enabled items raise their ItemClick.</summary>
        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
            Dim item As BarItem = Ribbon?.Items.FirstOrDefault(Function(i) i.Enabled AndAlso i.ItemShortcut IsNot Nothing AndAlso i.ItemShortcut.Key = keyData)
            If item Is Nothing Then Return MyBase.ProcessCmdKey(msg, keyData)
            item.PerformClick()
            Return True
        End Function
    End Class
End Namespace
