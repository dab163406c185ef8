' Stand-in for the DevExpress WinForms suite, which no package registry serves: DevExpress.XtraGrid with its Columns and Views namespaces, on a plain WinForms DataGridView.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Namespace DevExpress.XtraGrid
    ''' <summary>
    ''' A DataGridView in virtual mode showing the bound list through its MainView's visible
    ''' columns: a row handle is the item's index in the list (no sorting), and the values are read
    ''' from the items whenever rows are painted.
    ''' </summary>
    Public Class GridControl
        Inherits DataGridView
        Public Const InvalidRowHandle As Integer = Integer.MinValue
        Private _dataSource As Object, _list As IList, _props As PropertyDescriptorCollection
        Private _mainView As BaseView
        Private _lastFocused As Integer = InvalidRowHandle
        Private _changingRows As Boolean
        Private ReadOnly _rowStyles As New Dictionary(Of Integer, AppearanceObject)()
        Public ReadOnly Property ViewCollection As New DXCollection(Of BaseView)() With {.Added = Sub(v) v.GridControl = Me}
        Public Property MenuManager As Component

        Public Sub New()
            VirtualMode = True
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToResizeRows = False
            ' Text cells cannot be edited here even when the view's Editable and the column's
            ' AllowEdit are true. Only check box cells change, through OnCellMouseClick.
            ' DevExpress's grid, by contrast, opens an in-place editor in any editable cell.
            [ReadOnly] = True
            SelectionMode = DataGridViewSelectionMode.FullRowSelect
            BackgroundColor = SystemColors.Window
            ResizeRedraw = True
        End Sub

        Public Property MainView As BaseView
            Get
                Return _mainView
            End Get
            Set(value As BaseView)
                _mainView = value
                If value IsNot Nothing Then value.GridControl = Me
                SyncColumns()
            End Set
        End Property

        Private ReadOnly Property View As GridView
            Get
                Return TryCast(_mainView, GridView)
            End Get
        End Property

        Public Shadows Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                If TypeOf _list Is IBindingList Then RemoveHandler DirectCast(_list, IBindingList).ListChanged, AddressOf OnListChanged
                _dataSource = value
                _list = If(TypeOf value Is IListSource, DirectCast(value, IListSource).GetList(), TryCast(value, IList))
                _props = If(value Is Nothing, Nothing, ListBindingHelper.GetListItemProperties(value))
                If TypeOf _list Is IBindingList Then AddHandler DirectCast(_list, IBindingList).ListChanged, AddressOf OnListChanged
                SyncColumns()
            End Set
        End Property

        Friend Function GetRow(handle As Integer) As Object
            If _list Is Nothing OrElse handle < 0 OrElse handle >= RowCount OrElse handle >= _list.Count Then Return Nothing
            Return _list(handle)
        End Function

        Private Function Field(item As Object, column As GridColumn) As PropertyDescriptor
            Return If(item Is Nothing OrElse column Is Nothing, Nothing, TypeDescriptor.GetProperties(item).Find(If(column.FieldName, ""), False))
        End Function

        ''' <summary>Makes the DataGridView columns from the view's visible columns (a Boolean field gets check boxes).</summary>
        Friend Sub SyncColumns()
            Dim v = View
            If v Is Nothing OrElse v.IsInitializing Then Return
            MultiSelect = v.OptionsSelection.MultiSelect
            RowHeadersVisible = v.OptionsView.ShowIndicator
            AutoSizeColumnsMode = If(v.OptionsView.ColumnAutoWidth, DataGridViewAutoSizeColumnsMode.Fill, DataGridViewAutoSizeColumnsMode.None)
            Columns.Clear()
            For Each gc In v.Columns.Where(Function(c) c.Visible).OrderBy(Function(c) If(c.VisibleIndex < 0, Integer.MaxValue, c.VisibleIndex))
                Dim pd As PropertyDescriptor = _props?.Find(If(gc.FieldName, ""), False)
                Dim col As DataGridViewColumn = If(pd?.PropertyType Is GetType(Boolean), New DataGridViewCheckBoxColumn(), New DataGridViewTextBoxColumn())
                col.Name = gc.Name
                col.HeaderText = gc.Caption
                col.Width = Math.Max(gc.Width, 20)
                ' Columns cannot be sorted here, and row handles stay list indexes. In
                ' DevExpress's grid, clicking a column header sorts the rows by default.
                col.SortMode = DataGridViewColumnSortMode.NotSortable
                col.Tag = gc
                Columns.Add(col)
            Next
            SyncRows()
        End Sub

        Friend Sub SyncRows()
            ChangeRows(Nothing, 0)
        End Sub

        Private Sub OnListChanged(sender As Object, e As ListChangedEventArgs)
            Select Case e.ListChangedType
                Case ListChangedType.ItemChanged
                    If e.NewIndex >= 0 AndAlso e.NewIndex < RowCount Then InvalidateRow(e.NewIndex)
                Case ListChangedType.ItemAdded, ListChangedType.ItemDeleted
                    ChangeRows(e.ListChangedType, e.NewIndex)
                Case ListChangedType.Reset, ListChangedType.ItemMoved
                    SyncRows()
                Case Else
                    SyncColumns()
            End Select
        End Sub

        ' Makes the rows match the list (an added or deleted item moves the rows after it).
        Private Sub ChangeRows(kind As ListChangedType?, index As Integer)
            Dim shift As Func(Of Integer, Integer) = Function(i) i
            If kind = ListChangedType.ItemAdded Then shift = Function(i) If(i >= index, i + 1, i)
            If kind = ListChangedType.ItemDeleted Then shift = Function(i) If(i > index, i - 1, If(i = index, -1, i))
            KeepFocus(shift, Sub()
                                 Dim count As Integer = If(_list Is Nothing OrElse ColumnCount = 0, 0, _list.Count)
                                 If kind = ListChangedType.ItemAdded AndAlso index >= 0 AndAlso index < RowCount AndAlso RowCount < count Then Rows.Insert(index, 1)
                                 If kind = ListChangedType.ItemDeleted AndAlso index >= 0 AndAlso index < RowCount AndAlso RowCount > count Then Rows.RemoveAt(index)
                                 If RowCount <> count Then RowCount = count
                             End Sub)
            Invalidate()
        End Sub

        ' Runs a change after which the focused and selected rows stay on their items (moved by
        ' shift; a lone focused row is selected). The DataGridView may drop them meanwhile (Mono
        ' does when rows change and when the handle or binding context changes), so they are put
        ' back, and FocusedRowChanged and SelectionChanged are raised once afterwards.
        Private Sub KeepFocus(shift As Func(Of Integer, Integer), change As Action)
            If _changingRows Then
                change()
                Return
            End If
            Dim before As Integer() = SelectedRowIndexes()
            Dim focused As Integer = If(CurrentCell Is Nothing, -1, shift(CurrentCell.RowIndex))
            If focused < 0 AndAlso CurrentCell IsNot Nothing Then focused = CurrentCell.RowIndex
            _changingRows = True
            Try
                change()
                Dim target As Integer = Math.Min(Math.Max(focused, 0), RowCount - 1)
                If target >= 0 AndAlso (CurrentCell Is Nothing OrElse CurrentCell.RowIndex <> target) Then FocusRow(target)
                Dim want As Integer() = before.Select(shift).Where(Function(i) i >= 0 AndAlso i < RowCount).ToArray()
                If want.Length = 0 AndAlso target >= 0 Then want = {target}
                If Not SelectedRowIndexes().SequenceEqual(want) Then
                    ClearSelection()
                    For Each i In want
                        Rows(i).Selected = True
                    Next
                End If
            Finally
                _changingRows = False
            End Try
            If Not SelectedRowIndexes().SequenceEqual(before) Then View?.RaiseSelectionChanged()
            CheckFocusedRow()
        End Sub

        Friend Function SelectedRowIndexes() As Integer()
            Return SelectedRows.Cast(Of DataGridViewRow)().Select(Function(r) r.Index).OrderBy(Function(i) i).ToArray()
        End Function

        Friend Sub FocusRow(handle As Integer)
            Dim first As DataGridViewColumn = Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).FirstOrDefault()
            If handle < 0 OrElse handle >= RowCount OrElse first Is Nothing Then CurrentCell = Nothing Else CurrentCell = Rows(handle).Cells(first.Index)
        End Sub

        Private Sub CheckFocusedRow()
            Dim now As Integer = If(CurrentCell Is Nothing, InvalidRowHandle, CurrentCell.RowIndex)
            If now = _lastFocused Then Return
            Dim prev As Integer = _lastFocused
            _lastFocused = now
            View?.RaiseFocusedRowChanged(New FocusedRowChangedEventArgs(prev, now))
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            KeepFocus(Function(i) i, Sub() MyBase.OnHandleCreated(e))
        End Sub

        Protected Overrides Sub OnBindingContextChanged(e As EventArgs)
            KeepFocus(Function(i) i, Sub() MyBase.OnBindingContextChanged(e))
        End Sub

        Protected Overrides Sub OnCurrentCellChanged(e As EventArgs)
            MyBase.OnCurrentCellChanged(e)
            If Not _changingRows Then CheckFocusedRow()
        End Sub

        Protected Overrides Sub OnSelectionChanged(e As EventArgs)
            MyBase.OnSelectionChanged(e)
            If Not _changingRows Then View?.RaiseSelectionChanged()
        End Sub

        Protected Overrides Sub OnCellValueNeeded(e As DataGridViewCellValueEventArgs)
            MyBase.OnCellValueNeeded(e)
            Dim item As Object = GetRow(e.RowIndex)
            e.Value = Field(item, TryCast(Columns(e.ColumnIndex).Tag, GridColumn))?.GetValue(item)
        End Sub

        ' RowStyle is raised once per row and paint; its colours go to the row's cells.
        Protected Overrides Sub OnCellFormatting(e As DataGridViewCellFormattingEventArgs)
            MyBase.OnCellFormatting(e)
            If e.RowIndex < 0 OrElse View Is Nothing Then Return
            Dim style As AppearanceObject = Nothing
            If Not _rowStyles.TryGetValue(e.RowIndex, style) Then
                style = New AppearanceObject()
                View.RaiseRowStyle(New RowStyleEventArgs(e.RowIndex, style))
                _rowStyles(e.RowIndex) = style
            End If
            If Not style.BackColor.IsEmpty Then e.CellStyle.BackColor = style.BackColor
            If Not style.ForeColor.IsEmpty Then e.CellStyle.ForeColor = style.ForeColor
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            _rowStyles.Clear()
            MyBase.OnPaint(e)
            If RowCount > 0 OrElse View Is Nothing Then Return
            Dim top As Integer = If(ColumnHeadersVisible, ColumnHeadersHeight, 0)
            View.RaiseCustomDrawEmptyForeground(New CustomDrawEventArgs(e.Graphics, New Rectangle(0, top, ClientSize.Width, ClientSize.Height - top)))
        End Sub

        ' A left click on a check box cell of an editable column: CellValueChanging with the new value, commit, CellValueChanged.
        Protected Overrides Sub OnCellMouseClick(e As DataGridViewCellMouseEventArgs)
            MyBase.OnCellMouseClick(e)
            If e.Button <> MouseButtons.Left OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse View Is Nothing Then Return
            Dim gc = TryCast(Columns(e.ColumnIndex).Tag, GridColumn), item As Object = GetRow(e.RowIndex)
            Dim pd As PropertyDescriptor = Field(item, gc)
            If Not TypeOf Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn OrElse pd Is Nothing OrElse pd.IsReadOnly Then Return
            If Not View.OptionsBehavior.Editable OrElse Not gc.OptionsColumn.AllowEdit Then Return
            Dim newValue As Boolean = Not Object.Equals(pd.GetValue(item), True)
            View.RaiseCellValueChanging(New CellValueChangedEventArgs(e.RowIndex, gc, newValue))
            pd.SetValue(item, newValue)
            View.RaiseCellValueChanged(New CellValueChangedEventArgs(e.RowIndex, gc, newValue))
            InvalidateRow(e.RowIndex)
        End Sub

        ' A right press on a selected row keeps the selection, as DevExpress's grid does (the
        ' DataGridView would select that row alone); the program's MouseUp then shows its menu.
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Dim rowIndex As Integer = HitTest(e.X, e.Y).RowIndex
            If e.Button = MouseButtons.Right AndAlso rowIndex >= 0 AndAlso Rows(rowIndex).Selected Then Return
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnDoubleClick(e As EventArgs)
            MyBase.OnDoubleClick(e)
            View?.RaiseDoubleClick(e)
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Columns
    Public Class OptionsColumn
        Public Property AllowEdit As Boolean = True
    End Class

    ''' <summary>A column of a GridView: FieldName is a property of the items; shown when Visible, in VisibleIndex order.</summary>
    Public Class GridColumn
        Public Property Name As String
        Public Property Caption As String = ""
        Public Property FieldName As String = ""
        ''' <summary>
        ''' Visible and VisibleIndex are independent in this stub: a visible column whose
        ''' VisibleIndex is -1 is shown last. In DevExpress, setting VisibleIndex to -1 hides the
        ''' column, and setting Visible to true gives it an index.
        ''' </summary>
        Public Property Visible As Boolean
        Public Property VisibleIndex As Integer = -1
        Public Property Width As Integer = 75
        Public ReadOnly Property OptionsColumn As New OptionsColumn()
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Base
    Public Class BaseView
        Inherits Component
        Implements ISupportInitialize
        Private _initCount As Integer
        Public Property Name As String
        Public Property GridControl As DevExpress.XtraGrid.GridControl

        Friend ReadOnly Property IsInitializing As Boolean
            Get
                Return _initCount > 0
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initCount += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _initCount = Math.Max(0, _initCount - 1)
            If _initCount = 0 AndAlso GridControl?.MainView Is Me Then GridControl.SyncColumns()
        End Sub
    End Class

    Public Class CustomDrawEventArgs
        Inherits EventArgs
        Public ReadOnly Property Graphics As Graphics
        Public ReadOnly Property Bounds As Rectangle
        Public Property Handled As Boolean

        Public Sub New(graphics As Graphics, bounds As Rectangle)
            Me.Graphics = graphics : Me.Bounds = bounds
        End Sub
    End Class

    Public Class FocusedRowChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property PrevFocusedRowHandle As Integer
        Public ReadOnly Property FocusedRowHandle As Integer

        Public Sub New(prevFocusedRowHandle As Integer, focusedRowHandle As Integer)
            Me.PrevFocusedRowHandle = prevFocusedRowHandle : Me.FocusedRowHandle = focusedRowHandle
        End Sub
    End Class

    Public Class CellValueChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property Value As Object

        Public Sub New(rowHandle As Integer, column As GridColumn, value As Object)
            Me.RowHandle = rowHandle : Me.Column = column : Me.Value = value
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Grid
    Public Enum GridMultiSelectMode : RowSelect : CellSelect : End Enum

    Public Class RowStyleEventArgs
        Inherits EventArgs
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Appearance As AppearanceObject

        Public Sub New(rowHandle As Integer, appearance As AppearanceObject)
            Me.RowHandle = rowHandle : Me.Appearance = appearance
        End Sub
    End Class

    Public Class GridOptionsBehavior
        ''' <summary>
        ''' This option is never read here, so only the view's own Columns are shown. DevExpress's
        ''' grid creates columns from the data source's fields when the view has none and this
        ''' option is true.
        ''' </summary>
        Public Property AutoPopulateColumns As Boolean = True
        Public Property Editable As Boolean = True
    End Class

    Public Class GridOptionsDetail
        Public Property EnableMasterViewMode As Boolean = True
    End Class

    Public Class GridOptionsSelection
        Public Property MultiSelect As Boolean
        ''' <summary>
        ''' This setting is never read here: selection is always by whole rows, even with
        ''' CellSelect. DevExpress's grid selects individual cells in CellSelect mode.
        ''' </summary>
        Public Property MultiSelectMode As GridMultiSelectMode
    End Class

    Public Class GridOptionsView
        Public Property ColumnAutoWidth As Boolean = True
        Public Property ColumnHeaderAutoHeight As DefaultBoolean
        Public Property EnableAppearanceEvenRow As Boolean
        ''' <summary>
        ''' No group panel is drawn here, whatever this option's value. DevExpress's grid shows a
        ''' panel above the column headers for grouping by dragged columns when this option is true.
        ''' </summary>
        Public Property ShowGroupPanel As Boolean = True
        Public Property ShowIndicator As Boolean = True
    End Class

    ''' <summary>The rows and columns of its GridControl; row handles are list indexes.</summary>
    Public Class GridView
        Inherits BaseView
        Private Const NoRow As Integer = Integer.MinValue
        Public ReadOnly Property Columns As New DXCollection(Of GridColumn)() With {.Changed = Sub() If GridControl?.MainView Is Me Then GridControl.SyncColumns()}
        Public ReadOnly Property OptionsBehavior As New GridOptionsBehavior()
        Public ReadOnly Property OptionsDetail As New GridOptionsDetail()
        Public ReadOnly Property OptionsSelection As New GridOptionsSelection()
        Public ReadOnly Property OptionsView As New GridOptionsView()
        ''' <summary>-1 = automatic.</summary>
        Public Property RowHeight As Integer = -1
        Public Event RowStyle As EventHandler(Of RowStyleEventArgs)
        Public Event CustomDrawEmptyForeground As EventHandler(Of CustomDrawEventArgs)
        Public Event FocusedRowChanged As EventHandler(Of FocusedRowChangedEventArgs)
        Public Event SelectionChanged As EventHandler(Of DevExpress.Data.SelectionChangedEventArgs)
        Public Event CellValueChanging As EventHandler(Of CellValueChangedEventArgs)
        Public Event CellValueChanged As EventHandler(Of CellValueChangedEventArgs)
        Public Event DoubleClick As EventHandler

        ''' <summary>The focused row; Integer.MinValue (GridControl.InvalidRowHandle) when none.</summary>
        Public Property FocusedRowHandle As Integer
            Get
                Return If(GridControl?.CurrentCell Is Nothing, NoRow, GridControl.CurrentCell.RowIndex)
            End Get
            Set(value As Integer)
                GridControl?.FocusRow(value)
            End Set
        End Property

        Public ReadOnly Property DataRowCount As Integer
            Get
                Return If(GridControl Is Nothing, 0, GridControl.RowCount)
            End Get
        End Property

        Public Function GetRow(rowHandle As Integer) As Object
            Return GridControl?.GetRow(rowHandle)
        End Function

        Public Function GetSelectedRows() As Integer()
            Return If(GridControl?.SelectedRowIndexes(), New Integer() {})
        End Function

        Public Sub SelectRow(rowHandle As Integer)
            If IsRow(rowHandle) Then GridControl.Rows(rowHandle).Selected = True
        End Sub

        Public Sub ClearSelection()
            GridControl?.ClearSelection()
        End Sub

        Public Sub MakeRowVisible(rowHandle As Integer)
            If IsRow(rowHandle) AndAlso Not GridControl.Rows(rowHandle).Displayed AndAlso GridControl.IsHandleCreated Then GridControl.FirstDisplayedScrollingRowIndex = rowHandle
        End Sub

        ''' <summary>Reads the rows again from the list.</summary>
        Public Sub RefreshData()
            GridControl?.SyncRows()
        End Sub

        Public Sub RefreshRow(rowHandle As Integer)
            If IsRow(rowHandle) Then GridControl.InvalidateRow(rowHandle)
        End Sub

        Private Function IsRow(rowHandle As Integer) As Boolean
            Return GridControl IsNot Nothing AndAlso rowHandle >= 0 AndAlso rowHandle < GridControl.RowCount
        End Function

        ''' <summary>What lies at a point given in GridControl client coordinates.</summary>
        Public Function CalcHitInfo(pt As Point) As GridHitInfo
            If GridControl Is Nothing Then Return New GridHitInfo(False, NoRow, Nothing)
            Dim hit = GridControl.HitTest(pt.X, pt.Y)
            Dim inRow As Boolean = hit.RowIndex >= 0 AndAlso (hit.Type = DataGridViewHitTestType.Cell OrElse hit.Type = DataGridViewHitTestType.RowHeader)
            Return New GridHitInfo(inRow, If(inRow, hit.RowIndex, NoRow), If(hit.ColumnIndex >= 0, TryCast(GridControl.Columns(hit.ColumnIndex).Tag, GridColumn), Nothing))
        End Function

        Friend Sub RaiseRowStyle(e As RowStyleEventArgs)
            RaiseEvent RowStyle(Me, e)
        End Sub

        Friend Sub RaiseCustomDrawEmptyForeground(e As CustomDrawEventArgs)
            RaiseEvent CustomDrawEmptyForeground(Me, e)
        End Sub

        Friend Sub RaiseFocusedRowChanged(e As FocusedRowChangedEventArgs)
            RaiseEvent FocusedRowChanged(Me, e)
        End Sub

        Friend Sub RaiseSelectionChanged()
            RaiseEvent SelectionChanged(Me, New DevExpress.Data.SelectionChangedEventArgs())
        End Sub

        Friend Sub RaiseCellValueChanging(e As CellValueChangedEventArgs)
            RaiseEvent CellValueChanging(Me, e)
        End Sub

        Friend Sub RaiseCellValueChanged(e As CellValueChangedEventArgs)
            RaiseEvent CellValueChanged(Me, e)
        End Sub

        Friend Sub RaiseDoubleClick(e As EventArgs)
            RaiseEvent DoubleClick(Me, e)
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
    Public Class GridHitInfo
        Public ReadOnly Property InRow As Boolean
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As GridColumn

        Public Sub New(inRow As Boolean, rowHandle As Integer, column As GridColumn)
            Me.InRow = inRow : Me.RowHandle = rowHandle : Me.Column = column
        End Sub
    End Class
End Namespace
