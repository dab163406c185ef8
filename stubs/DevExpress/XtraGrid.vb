' Stand-in for the DevExpress WinForms suite, which no package registry serves: DevExpress.XtraGrid and its Columns and Views namespaces, on a plain WinForms DataGridView.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Namespace DevExpress.XtraGrid

    ''' <summary>
    ''' A DataGridView in virtual mode showing the bound list through its MainView's columns: row
    ''' handle = index in the list (no sorting), values read from the items at each paint.
    ''' </summary>
    Public Class GridControl
        Inherits DataGridView

        Private _dataSource As Object
        Private _list As IList
        Private _props As PropertyDescriptorCollection
        Private _mainView As BaseView
        Private _lastFocused As Integer = GridControl.InvalidRowHandle
        Private ReadOnly _rowStyles As New Dictionary(Of Integer, AppearanceObject)()
        Public Const InvalidRowHandle As Integer = Integer.MinValue
        Public ReadOnly Property ViewCollection As New DXCollection(Of BaseView)()
        Public Property MenuManager As Component

        Public Sub New()
            VirtualMode = True
            AutoGenerateColumns = False
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToResizeRows = False
            [ReadOnly] = True
            SelectionMode = DataGridViewSelectionMode.FullRowSelect
            RowHeadersVisible = False
            BackgroundColor = SystemColors.Window
            ResizeRedraw = True
            ViewCollection.Added = Sub(v) v.GridControl = Me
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

        ''' <summary>The list item of a row handle, or Nothing.</summary>
        Friend Function GetRow(handle As Integer) As Object
            If _list Is Nothing OrElse handle < 0 OrElse handle >= RowCount OrElse handle >= _list.Count Then Return Nothing
            Return _list(handle)
        End Function

        ''' <summary>Rebuilds the DataGridView columns from the view's visible columns (a Boolean field gets a check box).</summary>
        Friend Sub SyncColumns()
            Dim v = View
            If v Is Nothing OrElse v.IsInitializing Then Return
            MultiSelect = v.OptionsSelection.MultiSelect
            RowHeadersVisible = v.OptionsView.ShowIndicator
            AutoSizeColumnsMode = If(v.OptionsView.ColumnAutoWidth, DataGridViewAutoSizeColumnsMode.Fill, DataGridViewAutoSizeColumnsMode.None)
            Columns.Clear()
            For Each gc In v.Columns.Where(Function(c) c.Visible).OrderBy(Function(c) If(c.VisibleIndex < 0, Integer.MaxValue, c.VisibleIndex))
                Dim pd As PropertyDescriptor = _props?.Find(If(gc.FieldName, ""), False)
                Dim col As DataGridViewColumn = If(pd IsNot Nothing AndAlso pd.PropertyType Is GetType(Boolean), New DataGridViewCheckBoxColumn(), New DataGridViewTextBoxColumn())
                col.Name = gc.Name
                col.HeaderText = gc.Caption
                col.Width = Math.Max(gc.Width, 20)
                col.SortMode = DataGridViewColumnSortMode.NotSortable
                col.Tag = gc
                gc.GridColumnView = col
                Columns.Add(col)
            Next
            SyncRows()
        End Sub

        ''' <summary>Matches the row count to the list and repaints (values are read again).</summary>
        Friend Sub SyncRows()
            Dim count As Integer = If(_list Is Nothing OrElse ColumnCount = 0, 0, _list.Count)
            If RowCount <> count Then RowCount = count
            If count > 0 AndAlso CurrentCell Is Nothing Then FocusRow(0)
            Invalidate()
            CheckFocusedRow()
        End Sub

        Friend Sub FocusRow(handle As Integer)
            If handle < 0 OrElse handle >= RowCount Then
                CurrentCell = Nothing
            ElseIf ColumnCount > 0 Then
                CurrentCell = Rows(handle).Cells(Columns.GetFirstColumn(DataGridViewElementStates.Visible).Index)
            End If
        End Sub

        Private Sub OnListChanged(sender As Object, e As ListChangedEventArgs)
            Select Case e.ListChangedType
                Case ListChangedType.ItemChanged
                    If e.NewIndex >= 0 AndAlso e.NewIndex < RowCount Then InvalidateRow(e.NewIndex)
                Case ListChangedType.ItemDeleted
                    If e.NewIndex >= 0 AndAlso e.NewIndex < RowCount AndAlso RowCount > _list.Count Then Rows.RemoveAt(e.NewIndex)
                    SyncRows()
                Case ListChangedType.PropertyDescriptorAdded, ListChangedType.PropertyDescriptorDeleted, ListChangedType.PropertyDescriptorChanged
                    SyncColumns()
                Case Else
                    SyncRows()
            End Select
        End Sub

        Private Sub CheckFocusedRow()
            Dim now As Integer = If(CurrentCell Is Nothing, InvalidRowHandle, CurrentCell.RowIndex)
            If now = _lastFocused Then Return
            Dim prev As Integer = _lastFocused
            _lastFocused = now
            View?.RaiseFocusedRowChanged(New FocusedRowChangedEventArgs(prev, now))
        End Sub

        Protected Overrides Sub OnCellValueNeeded(e As DataGridViewCellValueEventArgs)
            MyBase.OnCellValueNeeded(e)
            Dim item As Object = GetRow(e.RowIndex)
            Dim gc = TryCast(Columns(e.ColumnIndex).Tag, GridColumn)
            If item Is Nothing OrElse gc Is Nothing Then Return
            Dim pd As PropertyDescriptor = TypeDescriptor.GetProperties(item).Find(If(gc.FieldName, ""), False)
            If pd IsNot Nothing Then e.Value = pd.GetValue(item)
        End Sub

        ' RowStyle is raised once per row and paint; its colours go to the row's cells.
        Protected Overrides Sub OnCellFormatting(e As DataGridViewCellFormattingEventArgs)
            MyBase.OnCellFormatting(e)
            If e.RowIndex < 0 OrElse View Is Nothing Then Return
            Dim appearance As AppearanceObject = Nothing
            If Not _rowStyles.TryGetValue(e.RowIndex, appearance) Then
                appearance = New AppearanceObject()
                View.RaiseRowStyle(New RowStyleEventArgs(e.RowIndex, appearance))
                _rowStyles(e.RowIndex) = appearance
            End If
            If Not appearance.BackColor.IsEmpty Then e.CellStyle.BackColor = appearance.BackColor
            If Not appearance.ForeColor.IsEmpty Then e.CellStyle.ForeColor = appearance.ForeColor
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            _rowStyles.Clear()
            MyBase.OnPaint(e)
            If RowCount = 0 AndAlso View IsNot Nothing Then
                Dim top As Integer = If(ColumnHeadersVisible, ColumnHeadersHeight, 0)
                View.RaiseCustomDrawEmptyForeground(New CustomDrawEventArgs(e.Graphics, New Rectangle(0, top, ClientSize.Width, ClientSize.Height - top)))
            End If
        End Sub

        ' A left click on an editable check box cell toggles it: CellValueChanging, commit, CellValueChanged.
        Protected Overrides Sub OnCellMouseClick(e As DataGridViewCellMouseEventArgs)
            MyBase.OnCellMouseClick(e)
            If e.Button <> MouseButtons.Left OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse View Is Nothing Then Return
            Dim gc = TryCast(Columns(e.ColumnIndex).Tag, GridColumn)
            If gc Is Nothing OrElse Not TypeOf Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then Return
            If Not View.OptionsBehavior.Editable OrElse Not gc.OptionsColumn.AllowEdit Then Return
            Dim item As Object = GetRow(e.RowIndex)
            Dim pd As PropertyDescriptor = If(item Is Nothing, Nothing, TypeDescriptor.GetProperties(item).Find(gc.FieldName, False))
            If pd Is Nothing OrElse pd.IsReadOnly Then Return
            Dim newValue As Boolean = Not (TypeOf pd.GetValue(item) Is Boolean AndAlso CBool(pd.GetValue(item)))
            View.RaiseCellValueChanging(New CellValueChangedEventArgs(e.RowIndex, gc, newValue))
            pd.SetValue(item, newValue)
            View.RaiseCellValueChanged(New CellValueChangedEventArgs(e.RowIndex, gc, newValue))
            InvalidateRow(e.RowIndex)
        End Sub

        Protected Overrides Sub OnCurrentCellChanged(e As EventArgs)
            MyBase.OnCurrentCellChanged(e)
            CheckFocusedRow()
        End Sub

        Protected Overrides Sub OnSelectionChanged(e As EventArgs)
            MyBase.OnSelectionChanged(e)
            View?.RaiseSelectionChanged(New DevExpress.Data.SelectionChangedEventArgs())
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

    Public Class GridColumn
        Private _caption As String = ""
        Private _fieldName As String = ""
        Private _visible As Boolean
        Private _visibleIndex As Integer = -1
        Private _width As Integer = 75
        Friend View As GridView
        Friend GridColumnView As DataGridViewColumn
        Public Property Name As String
        Public ReadOnly Property OptionsColumn As New OptionsColumn()

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
                If GridColumnView IsNot Nothing Then GridColumnView.HeaderText = value
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                _width = value
                If GridColumnView IsNot Nothing Then GridColumnView.Width = Math.Max(value, 20)
            End Set
        End Property

        Public Property FieldName As String
            Get
                Return _fieldName
            End Get
            Set(value As String)
                _fieldName = value : View?.OnColumnsChanged()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value : View?.OnColumnsChanged()
            End Set
        End Property

        ''' <summary>Display position; -1 hides the column, another value shows it.</summary>
        Public Property VisibleIndex As Integer
            Get
                Return _visibleIndex
            End Get
            Set(value As Integer)
                _visibleIndex = value
                _visible = value >= 0
                View?.OnColumnsChanged()
            End Set
        End Property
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
            If _initCount = 0 AndAlso GridControl IsNot Nothing AndAlso GridControl.MainView Is Me Then GridControl.SyncColumns()
        End Sub
    End Class

    Public Class CustomDrawEventArgs
        Inherits EventArgs
        Public ReadOnly Property Graphics As Graphics
        Public ReadOnly Property Bounds As Rectangle
        Public Property Handled As Boolean

        Public Sub New(graphics As Graphics, bounds As Rectangle)
            Me.Graphics = graphics
            Me.Bounds = bounds
        End Sub
    End Class

    Public Class FocusedRowChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property PrevFocusedRowHandle As Integer
        Public ReadOnly Property FocusedRowHandle As Integer

        Public Sub New(prevFocusedRowHandle As Integer, focusedRowHandle As Integer)
            Me.PrevFocusedRowHandle = prevFocusedRowHandle
            Me.FocusedRowHandle = focusedRowHandle
        End Sub
    End Class

    Public Class CellValueChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property Value As Object

        Public Sub New(rowHandle As Integer, column As GridColumn, value As Object)
            Me.RowHandle = rowHandle
            Me.Column = column
            Me.Value = value
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    Public Enum GridMultiSelectMode
        RowSelect
        CellSelect
    End Enum

    Public Class RowStyleEventArgs
        Inherits EventArgs
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Appearance As AppearanceObject

        Public Sub New(rowHandle As Integer, appearance As AppearanceObject)
            Me.RowHandle = rowHandle
            Me.Appearance = appearance
        End Sub
    End Class

    Public Class GridOptionsBehavior
        Public Property AutoPopulateColumns As Boolean = True
        Public Property Editable As Boolean = True
    End Class

    Public Class GridOptionsDetail
        Public Property EnableMasterViewMode As Boolean = True
    End Class

    Public Class GridOptionsSelection
        Public Property MultiSelect As Boolean
        Public Property MultiSelectMode As GridMultiSelectMode
    End Class

    Public Class GridOptionsView
        Public Property ColumnAutoWidth As Boolean = True
        Public Property ColumnHeaderAutoHeight As DefaultBoolean
        Public Property EnableAppearanceEvenRow As Boolean
        Public Property ShowGroupPanel As Boolean = True
        Public Property ShowIndicator As Boolean = True
    End Class

    ''' <summary>The rows and columns of a GridControl; row handles are list indexes.</summary>
    Public Class GridView
        Inherits BaseView

        Private Const NoRow As Integer = Integer.MinValue
        Public ReadOnly Property Columns As New DXCollection(Of GridColumn)()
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

        Public Sub New()
            Columns.Added = Sub(c) c.View = Me
            Columns.Changed = AddressOf OnColumnsChanged
        End Sub

        Friend Sub OnColumnsChanged()
            If GridControl IsNot Nothing AndAlso GridControl.MainView Is Me Then GridControl.SyncColumns()
        End Sub

        ''' <summary>The focused row's handle; NoRow (Integer.MinValue) when none.</summary>
        Public Property FocusedRowHandle As Integer
            Get
                If GridControl Is Nothing OrElse GridControl.CurrentCell Is Nothing Then Return NoRow
                Return GridControl.CurrentCell.RowIndex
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
            If GridControl Is Nothing Then Return New Integer() {}
            Return GridControl.SelectedRows.Cast(Of DataGridViewRow)().Select(Function(r) r.Index).OrderBy(Function(i) i).ToArray()
        End Function

        Public Sub SelectRow(rowHandle As Integer)
            If GridControl IsNot Nothing AndAlso rowHandle >= 0 AndAlso rowHandle < GridControl.RowCount Then GridControl.Rows(rowHandle).Selected = True
        End Sub

        Public Sub ClearSelection()
            GridControl?.ClearSelection()
        End Sub

        Public Sub MakeRowVisible(rowHandle As Integer)
            If GridControl Is Nothing OrElse rowHandle < 0 OrElse rowHandle >= GridControl.RowCount Then Return
            If Not GridControl.Rows(rowHandle).Displayed AndAlso GridControl.IsHandleCreated Then GridControl.FirstDisplayedScrollingRowIndex = rowHandle
        End Sub

        ''' <summary>Reads the rows again from the list.</summary>
        Public Sub RefreshData()
            GridControl?.SyncRows()
        End Sub

        Public Sub RefreshRow(rowHandle As Integer)
            If GridControl IsNot Nothing AndAlso rowHandle >= 0 AndAlso rowHandle < GridControl.RowCount Then GridControl.InvalidateRow(rowHandle)
        End Sub

        ''' <summary>What is at a point given in GridControl client coordinates.</summary>
        Public Function CalcHitInfo(pt As Point) As GridHitInfo
            If GridControl Is Nothing Then Return New GridHitInfo(False, NoRow, Nothing)
            Dim hit = GridControl.HitTest(pt.X, pt.Y)
            Dim inRow As Boolean = hit.RowIndex >= 0 AndAlso (hit.Type = DataGridViewHitTestType.Cell OrElse hit.Type = DataGridViewHitTestType.RowHeader)
            Dim column As GridColumn = If(hit.ColumnIndex >= 0, TryCast(GridControl.Columns(hit.ColumnIndex).Tag, GridColumn), Nothing)
            Return New GridHitInfo(inRow, If(inRow, hit.RowIndex, NoRow), column)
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

        Friend Sub RaiseSelectionChanged(e As DevExpress.Data.SelectionChangedEventArgs)
            RaiseEvent SelectionChanged(Me, e)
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
            Me.InRow = inRow
            Me.RowHandle = rowHandle
            Me.Column = column
        End Sub
    End Class

End Namespace
