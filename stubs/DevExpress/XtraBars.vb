' Stand-in for the DevExpress WinForms suite, which no package registry serves: DevExpress.XtraBars and DevExpress.XtraBars.Ribbon, on plain WinForms.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraBars

    Public Enum BarCanDockStyle
        All
        Standalone
    End Enum

    Public Enum BarDockStyle
        None
        Standalone
    End Enum

    Public Enum BarItemLinkAlignment
        [Default]
        Left
        Right
    End Enum

    Public Enum BarItemPaintStyle
        Standard
        Caption
        CaptionGlyph
    End Enum

    Public Enum BarStaticItemSize
        None
        Content
        Spring
    End Enum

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
            Me.Item = item
            Me.Link = link
        End Sub
    End Class

    Public Class HighlightedLinkChangedEventArgs
        Inherits EventArgs
        ''' <summary>The link under the mouse, or Nothing when the mouse left it.</summary>
        Public ReadOnly Property Link As BarItemLink

        Public Sub New(link As BarItemLink)
            Me.Link = link
        End Sub
    End Class

    ''' <summary>One place where an item is shown (a ribbon group, the status bar, a bar or a popup menu).</summary>
    Public Class BarItemLink
        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property BeginGroup As Boolean

        Public Sub New(item As BarItem, Optional beginGroup As Boolean = False)
            Me.Item = item
            Me.BeginGroup = beginGroup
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
    ''' A command. Every control made to show one of its links is kept, so Caption, Enabled and the
    ''' tooltip follow the item; clicking such a control (or PerformClick) raises ItemClick.
    ''' </summary>
    Public MustInherit Class BarItem
        Inherits Component

        Private _caption As String = ""
        Private _enabled As Boolean = True
        Private _superTip As SuperToolTip
        Private _hint As String
        Friend ReadOnly Views As New List(Of Control)()

        Public Property Id As Integer
        Public Property Name As String
        Public Property ItemShortcut As BarShortcut
        Public Property PaintStyle As BarItemPaintStyle
        Public Property RibbonStyle As Ribbon.RibbonItemStyles
        Public Property Alignment As BarItemLinkAlignment
        Public ReadOnly Property ItemAppearance As New ItemAppearances()
        Public ReadOnly Property ImageOptions As New DevExpress.XtraEditors.ImageOptions()
        ''' <summary>The manager whose Items hold this item (a ribbon's items belong to its Manager).</summary>
        Public Property Manager As BarManager

        Public Event ItemClick As EventHandler(Of ItemClickEventArgs)

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "") : UpdateViews()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value : UpdateViews()
            End Set
        End Property

        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value : UpdateViews()
            End Set
        End Property

        Public Property Hint As String
            Get
                Return _hint
            End Get
            Set(value As String)
                _hint = value : UpdateViews()
            End Set
        End Property

        ''' <summary>Raises ItemClick (link Nothing) when the item is enabled.</summary>
        Public Sub PerformClick()
            If _enabled Then OnItemClick(Nothing)
        End Sub

        Friend Sub OnItemClick(link As BarItemLink)
            RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me, link))
        End Sub

        ''' <summary>Keeps a control showing a link of this item: clicks, highlight and updates.</summary>
        Friend Sub Attach(c As Control, link As BarItemLink, clickable As Boolean)
            Views.Add(c)
            If clickable Then AddHandler c.Click, Sub() If _enabled Then OnItemClick(link)
            AddHandler c.MouseEnter, Sub() Manager?.OnHighlightedLinkChanged(link)
            AddHandler c.MouseLeave, Sub() Manager?.OnHighlightedLinkChanged(Nothing)
            AddHandler c.Disposed, Sub() Views.Remove(c)
            UpdateView(c)
        End Sub

        Friend Sub UpdateViews()
            For Each c In Views.ToArray()
                UpdateView(c)
            Next
        End Sub

        Protected Friend Overridable Sub UpdateView(c As Control)
            c.Text = _caption
            c.Enabled = _enabled
            Manager?.ToolTipController?.SetText(c, If(_superTip IsNot Nothing, _superTip.ToString(), _hint))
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

    ''' <summary>An editor on a bar: a combo box (RepositoryItemComboBox) or a progress bar (RepositoryItemProgressBar).</summary>
    Public Class BarEditItem
        Inherits BarItem

        Private _editValue As Object
        Private _syncing As Boolean
        Public Property Edit As RepositoryItem
        Public Property EditWidth As Integer = 100

        Public Event EditValueChanged As EventHandler

        ''' <summary>Setting a different value updates the editors and raises EditValueChanged (not while the manager initializes).</summary>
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

        ''' <summary>Makes the editor control for a link of this item.</summary>
        Friend Function CreateEditor(link As BarItemLink) As Control
            Dim editor As Control
            If TypeOf Edit Is RepositoryItemComboBox Then
                Dim combo As New ComboBox With {.Width = EditWidth, .DropDownStyle = ComboBoxStyle.DropDownList}
                For Each entry In DirectCast(Edit, RepositoryItemComboBox).Items
                    combo.Items.Add(entry)
                Next
                AddHandler combo.SelectedIndexChanged, Sub() If Not _syncing AndAlso combo.SelectedIndex >= 0 Then EditValue = combo.SelectedItem
                editor = combo
            Else
                editor = New ProgressBar With {.Width = EditWidth, .Minimum = 0, .Maximum = 100}
            End If
            Attach(editor, link, False)
            Return editor
        End Function

        Protected Friend Overrides Sub UpdateView(c As Control)
            c.Enabled = Enabled
            _syncing = True
            Try
                If TypeOf c Is ComboBox Then
                    DirectCast(c, ComboBox).SelectedIndex = If(_editValue Is Nothing, -1, DirectCast(c, ComboBox).Items.IndexOf(_editValue))
                ElseIf TypeOf c Is ProgressBar Then
                    Dim percent As Integer = 0
                    If _editValue IsNot Nothing AndAlso IsNumeric(_editValue) Then percent = CInt(Math.Max(0, Math.Min(100, CDbl(_editValue))))
                    DirectCast(c, ProgressBar).Value = percent
                End If
            Finally
                _syncing = False
            End Try
        End Sub
    End Class

    ''' <summary>Owns bar items, bars and standalone dock controls; raises HighlightedLinkChanged.</summary>
    Public Class BarManager
        Inherits Component
        Implements ISupportInitialize

        Private _initCount As Integer
        Public ReadOnly Property Items As New DXCollection(Of BarItem)()
        Public ReadOnly Property Bars As New DXCollection(Of Bar)()
        Public ReadOnly Property DockControls As New DXCollection(Of StandaloneBarDockControl)()
        Public ReadOnly Property RepositoryItems As New DXCollection(Of RepositoryItem)()
        Public Property Form As Control
        Public Property MaxItemId As Integer
        Public Property AllowCustomization As Boolean
        Public Property AllowMoveBarOnToolbar As Boolean
        Public Property AllowQuickCustomization As Boolean
        Public Property ToolTipController As ToolTipController

        Public Event HighlightedLinkChanged As EventHandler(Of HighlightedLinkChangedEventArgs)

        Public Sub New()
            Items.Added = Sub(item) item.Manager = Me
            Bars.Added = Sub(bar) bar.Manager = Me
            DockControls.Added = Sub(dock) dock.Manager = Me
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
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
            If _initCount = 0 Then
                For Each item In Items
                    item.UpdateViews()
                Next
                For Each bar In Bars
                    bar.StandaloneBarDockControl?.Build()
                Next
            End If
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
        Public Property Manager As BarManager
        Public Property StandaloneBarDockControl As StandaloneBarDockControl
        Public ReadOnly Property LinksPersistInfo As New DXCollection(Of LinkPersistInfo)()
        Public ReadOnly Property OptionsBar As New BarOptions()
    End Class

    ''' <summary>A panel showing the links of the bars docked in it, left to right (Right-aligned links at the right end).</summary>
    Public Class StandaloneBarDockControl
        Inherits Panel

        Private ReadOnly _left As New List(Of Control)()
        Private ReadOnly _right As New List(Of Control)()
        Private _built As Boolean
        Public Property Manager As BarManager

        Friend Sub Build()
            If _built OrElse Manager Is Nothing Then Return
            _built = True
            AutoSize = False
            For Each bar In Manager.Bars
                If bar.StandaloneBarDockControl IsNot Me Then Continue For
                For Each link In bar.LinksPersistInfo
                    Dim side = If(link.Item.Alignment = BarItemLinkAlignment.Right, _right, _left)
                    If TypeOf link.Item Is BarEditItem Then
                        Dim edit = DirectCast(link.Item, BarEditItem)
                        If edit.Caption <> "" Then side.Add(New Label With {.Text = edit.Caption, .AutoSize = True})
                        side.Add(edit.CreateEditor(link))
                    Else
                        Dim button As New Button With {.AutoSize = True, .FlatStyle = FlatStyle.Flat}
                        button.FlatAppearance.BorderSize = 0
                        link.Item.Attach(button, link, True)
                        side.Add(button)
                    End If
                Next
            Next
            For Each c In _left.Concat(_right)
                Controls.Add(c)
            Next
            Height = Math.Max(28, _left.Concat(_right).Select(Function(c) c.PreferredSize.Height).DefaultIfEmpty(0).Max() + 6)
            PerformLayout()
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
            x = ClientSize.Width - 4
            For i As Integer = _right.Count - 1 To 0 Step -1
                x -= _right(i).Width
                _right(i).Location = New Point(x, (Height - _right(i).Height) \ 2)
                x -= 4
            Next
        End Sub
    End Class

    ''' <summary>A context menu of item links; ShowPopup builds a fresh ContextMenuStrip from the items each time.</summary>
    Public Class PopupMenu
        Inherits Component
        Implements ISupportInitialize

        Public Property Name As String
        Public Property Manager As BarManager
        Public Property Ribbon As Ribbon.RibbonControl
        Public ReadOnly Property LinksPersistInfo As New DXCollection(Of LinkPersistInfo)()
        ''' <summary>The menu shown by the last ShowPopup (Nothing before the first).</summary>
        Public ReadOnly Property ContextMenuStrip As ContextMenuStrip

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Sub ShowPopup(screenPoint As Point)
            _ContextMenuStrip?.Dispose()
            Dim menu As New ContextMenuStrip()
            For Each link In LinksPersistInfo
                Dim item = link.Item
                If link.BeginGroup AndAlso menu.Items.Count > 0 Then menu.Items.Add(New ToolStripSeparator())
                Dim entry As New ToolStripMenuItem(item.Caption) With {.Enabled = item.Enabled, .Tag = item}
                If item.ItemAppearance.Normal.FontStyleDelta <> FontStyle.Regular Then entry.Font = New Font(entry.Font, item.ItemAppearance.Normal.FontStyleDelta)
                AddHandler entry.Click, Sub() If item.Enabled Then item.OnItemClick(link)
                menu.Items.Add(entry)
            Next
            _ContextMenuStrip = menu
            menu.Show(screenPoint)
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

    Public Enum RibbonControlStyle
        [Default]
        Office365
    End Enum

    Public Enum RibbonItemStyles
        [Default]
        Large
        SmallWithText
    End Enum

    Public Enum RibbonQuickAccessToolbarLocation
        [Default]
        Hidden
    End Enum

    Public Class RibbonPage
        Public Property Name As String
        Public Property Text As String
        Public ReadOnly Property Groups As New DXCollection(Of RibbonPageGroup)()
    End Class

    Public Class RibbonPageGroup
        Public Property Name As String
        Public Property Text As String
        Public Property AllowTextClipping As Boolean = True
        Public Property ShowCaptionButton As Boolean = True
        Public ReadOnly Property ItemLinks As New BarItemLinkCollection()
    End Class

    ''' <summary>
    ''' A strip docked at the top: one group box per page group, holding a button per item link
    ''' (Large items full height, the others stacked three to a column).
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
        Public Property ShowApplicationButton As DefaultBoolean
        Public Property ShowDisplayOptionsMenuButton As DefaultBoolean
        Public Property ShowExpandCollapseButton As DefaultBoolean
        Public Property ShowToolbarCustomizeItem As Boolean = True

        Public Sub New()
            Dock = DockStyle.Top
        End Sub

        Public ReadOnly Property Items As DXCollection(Of BarItem)
            Get
                Return Manager.Items
            End Get
        End Property

        Public ReadOnly Property RepositoryItems As DXCollection(Of RepositoryItem)
            Get
                Return Manager.RepositoryItems
            End Get
        End Property

        Public Property MaxItemId As Integer
            Get
                Return Manager.MaxItemId
            End Get
            Set(value As Integer)
                Manager.MaxItemId = value
            End Set
        End Property

        Public Property ToolTipController As ToolTipController
            Get
                Return Manager.ToolTipController
            End Get
            Set(value As ToolTipController)
                Manager.ToolTipController = value
                For Each item In Items
                    item.UpdateViews()
                Next
            End Set
        End Property

        Private Sub Build()
            If _built Then Return
            _built = True
            Dim x As Integer = 2
            Dim buttonArea As Integer = Math.Max(72, Height - 30)
            For Each page In Pages
                For Each group In page.Groups
                    Dim box As New GroupBox With {.Text = group.Text, .Location = New Point(x, 2), .Height = Height - 4}
                    Dim col As Integer = 8, row As Integer = 0, colWidth As Integer = 0
                    For Each link In group.ItemLinks
                        Dim large As Boolean = link.Item.RibbonStyle <> RibbonItemStyles.SmallWithText
                        Dim button As New Button With {.TextAlign = ContentAlignment.MiddleCenter, .FlatStyle = FlatStyle.Flat}
                        button.FlatAppearance.BorderSize = 0
                        Dim textSize As Size = TextRenderer.MeasureText(link.Item.Caption, Font)
                        If large OrElse row = 3 OrElse (link.BeginGroup AndAlso row > 0) Then
                            col += colWidth : row = 0 : colWidth = 0
                        End If
                        Dim rowHeight As Integer = buttonArea \ 3
                        button.Size = If(large, New Size(Math.Max(64, textSize.Width + 16), buttonArea), New Size(textSize.Width + 16, rowHeight))
                        button.Location = New Point(col, 18 + row * rowHeight)
                        colWidth = Math.Max(colWidth, button.Width + 2)
                        row = If(large, 3, row + 1)
                        link.Item.Attach(button, link, True)
                        box.Controls.Add(button)
                    Next
                    box.Width = Math.Max(col + colWidth + 8, TextRenderer.MeasureText(If(group.Text, ""), Font).Width + 20)
                    Controls.Add(box)
                    x += box.Width + 4
                Next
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

    ''' <summary>A bar docked at the bottom showing its item links: progress bar, status text (spring), link-like labels.</summary>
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
            Dim views As New List(Of Control)()
            Dim spring As Control = Nothing
            For Each link In ItemLinks
                Dim item = link.Item
                Dim view As Control
                If TypeOf item Is BarEditItem Then
                    view = DirectCast(item, BarEditItem).CreateEditor(link)
                    view.Dock = DockStyle.Left
                Else
                    Dim label As New Label With {.AutoSize = Not TypeOf item Is BarStaticItem, .TextAlign = ContentAlignment.MiddleLeft, .AutoEllipsis = True}
                    Dim isButton As Boolean = TypeOf item Is BarButtonItem
                    item.Attach(label, link, isButton)
                    If isButton Then
                        item.ItemAppearance.Normal.ApplyTo(label)
                        AddHandler label.MouseEnter, Sub() item.ItemAppearance.Hovered.ApplyTo(label)
                        AddHandler label.MouseLeave, Sub() item.ItemAppearance.Normal.ApplyTo(label)
                        AddHandler label.MouseDown, Sub() item.ItemAppearance.Pressed.ApplyTo(label)
                    End If
                    view = label
                    view.Dock = If(item.Alignment = BarItemLinkAlignment.Right, DockStyle.Right, DockStyle.Left)
                    If TypeOf item Is BarStaticItem AndAlso DirectCast(item, BarStaticItem).AutoSize = BarStaticItemSize.Spring Then
                        view.Dock = DockStyle.Fill
                        spring = view
                    End If
                End If
                view.Margin = New Padding(4, 2, 4, 2)
                views.Add(view)
            Next
            ' Docking goes from the last control to the first: add in reverse so the first link is
            ' docked first (leftmost), and put the filling one first so it takes what is left.
            For i As Integer = views.Count - 1 To 0 Step -1
                Controls.Add(views(i))
            Next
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

        ''' <summary>Shortcut keys (BarItem.ItemShortcut) of the ribbon's enabled items raise their ItemClick.</summary>
        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
            If Ribbon IsNot Nothing Then
                For Each item In Ribbon.Items
                    If item.Enabled AndAlso item.ItemShortcut IsNot Nothing AndAlso item.ItemShortcut.Key = keyData Then
                        item.PerformClick()
                        Return True
                    End If
                Next
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function
    End Class

End Namespace
