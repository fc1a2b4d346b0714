' Stand-in for DevExpress WinForms, written from the program's calls: GridControl on the
' Windows Forms DataGridView, with a GridView that holds its columns, options and events.

Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Namespace DevExpress.XtraGrid

    Public Class GridSummaryItem
        Public Property SummaryType As Data.SummaryItemType
        Public Property FieldName As String
        Public Property DisplayFormat As String
    End Class

    Public Class GridColumnSummaryItem
        Inherits GridSummaryItem

        Public Sub New(summaryType As Data.SummaryItemType, fieldName As String, displayFormat As String)
            Me.SummaryType = summaryType
            Me.FieldName = fieldName
            Me.DisplayFormat = displayFormat
        End Sub
    End Class

    Public Class NavigatorButton
        Public Property Visible As Boolean = True
    End Class

    Public Class NavigatorButtons
        Public ReadOnly Property Append As New NavigatorButton
        Public ReadOnly Property CancelEdit As New NavigatorButton
        Public ReadOnly Property Edit As New NavigatorButton
        Public ReadOnly Property EndEdit As New NavigatorButton
        Public ReadOnly Property Remove As New NavigatorButton
    End Class

    Public Class GridControlNavigator
        Public ReadOnly Property Buttons As New NavigatorButtons
        Public Property TextStringFormat As String
    End Class

    ''' <summary>
    ''' DataGridView showing the visible columns of its MainView (a GridView), bound to DataSource.
    ''' Row handles are the grid's row indexes.
    ''' </summary>
    Public Class GridControl
        Inherits DataGridView
        Implements ISupportInitialize

        Friend Const InvalidRowHandle As Integer = Integer.MinValue
        Private _mainView As BaseView
        Private _menu As ContextMenuStrip
        Private ReadOnly _rowColors As New Dictionary(Of Integer, Color)

        Public ReadOnly Property RepositoryItems As New List(Of RepositoryItem)
        Public ReadOnly Property ViewCollection As New List(Of BaseView)
        Public ReadOnly Property EmbeddedNavigator As New GridControlNavigator
        ''' <summary>
        ''' The flag and EmbeddedNavigator are only stored in this stub, and no navigator is drawn.
        ''' DevExpress shows the navigator bar under the grid when UseEmbeddedNavigator is True.
        ''' </summary>
        Public Property UseEmbeddedNavigator As Boolean

        Public Sub New()
            AutoGenerateColumns = False
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            BackgroundColor = SystemColors.Window
            RowHeadersWidth = 24
        End Sub

        Public Property MainView As BaseView
            Get
                Return _mainView
            End Get
            Set(value As BaseView)
                _mainView = value
                If value IsNot Nothing AndAlso value.GridControl IsNot Me Then value.GridControl = Me
                View?.Rebuild()
            End Set
        End Property

        Private ReadOnly Property View As GridView
            Get
                Return TryCast(_mainView, GridView)
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            View?.Rebuild()
        End Sub

        Protected Overrides Sub OnDataSourceChanged(e As EventArgs)
            MyBase.OnDataSourceChanged(e)
            View?.Rebuild()
        End Sub

        ' RowStyle is asked for each painted row; its BackColor is then used for that row's cells.
        Protected Overrides Sub OnRowPrePaint(e As DataGridViewRowPrePaintEventArgs)
            MyBase.OnRowPrePaint(e)
            If View IsNot Nothing AndAlso e.RowIndex >= 0 Then _rowColors(e.RowIndex) = View.RaiseRowStyle(e.RowIndex)
        End Sub

        Protected Overrides Sub OnCellFormatting(e As DataGridViewCellFormattingEventArgs)
            MyBase.OnCellFormatting(e)
            Dim c As Color
            If e.RowIndex >= 0 AndAlso _rowColors.TryGetValue(e.RowIndex, c) AndAlso Not c.IsEmpty Then e.CellStyle.BackColor = c
        End Sub

        ' A value the cell cannot take leaves the cell in edit instead of showing a dialog.
        Protected Overrides Sub OnDataError(displayErrorDialogIfNoHandler As Boolean, e As DataGridViewDataErrorEventArgs)
            MyBase.OnDataError(False, e)
            e.ThrowException = False
        End Sub

        Protected Overrides Sub OnDoubleClick(e As EventArgs)
            MyBase.OnDoubleClick(e)
            View?.RaiseDoubleClick(e)
        End Sub

        ' A right click in a row focuses it and shows what PopupMenuShowing put in the menu.
        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button <> MouseButtons.Right OrElse View Is Nothing Then Return
            Dim hi = View.CalcHitInfo(e.Location)
            If hi.RowHandle < 0 Then Return
            If Not Rows(hi.RowHandle).Selected Then View.FocusedRowHandle = hi.RowHandle
            ' The event is raised only for a right click on a data row, so MenuType is always Row.
            ' DevExpress also raises PopupMenuShowing for column headers, the footer and other
            ' areas, and sets MenuType to match.
            Dim popup = View.RaisePopupMenuShowing(hi)
            If popup.Items.Count = 0 Then Return
            _menu?.Dispose()
            _menu = New ContextMenuStrip()
            For Each entry As DXMenuItem In popup.Items
                Dim dx = entry
                _menu.Items.Add(entry.Caption, Nothing, Sub(s, a) dx.PerformClick())
            Next
            _menu.Show(Me, e.Location)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _menu?.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Columns

    ''' <summary>A column: FieldName is the bound field; shown when Visible, in VisibleIndex order.</summary>
    Public Class GridColumn
        Public Property Name As String
        Public Property Caption As String
        Public Property FieldName As String = ""
        ''' <summary>
        ''' Visible and VisibleIndex are separate here, so a column appears only when Visible is set
        ''' to True. In DevExpress the two are linked: giving a column a VisibleIndex of zero or
        ''' more shows it, and -1 hides it.
        ''' </summary>
        Public Property Visible As Boolean
        Public Property VisibleIndex As Integer = -1
        Public Property Width As Integer = 75
        Public Property ColumnEdit As RepositoryItem
        Public ReadOnly Property DisplayFormat As New FormatInfo
        Public ReadOnly Property Summary As New List(Of GridSummaryItem)
    End Class

    Public Class GridColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridColumn)
        Private ReadOnly _view As GridView

        Friend Sub New(view As GridView)
            _view = view
        End Sub

        ''' <summary>The column bound to fieldName, Nothing if none.</summary>
        Default Public Overloads ReadOnly Property Item(fieldName As String) As GridColumn
            Get
                Return Me.FirstOrDefault(Function(c) String.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Public Sub AddRange(columns As GridColumn())
            For Each c In columns
                Items.Add(c)
            Next
            _view.Rebuild()
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As GridColumn)
            MyBase.InsertItem(index, item)
            _view.Rebuild()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Base

    Public Class BaseView
        Inherits Component
        Implements ISupportInitialize

        Private _grid As GridControl
        Public Property Name As String

        Public Property GridControl As GridControl
            Get
                Return _grid
            End Get
            Set(value As GridControl)
                _grid = value
                If value IsNot Nothing AndAlso value.MainView Is Nothing Then value.MainView = Me
            End Set
        End Property

        Public Function Focus() As Boolean
            Return _grid IsNot Nothing AndAlso _grid.Focus()
        End Function

        Public Overridable Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Overridable Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid.ViewInfo

    Public Class GridHitInfo
        Public Property InRowCell As Boolean
        Public Property RowHandle As Integer = GridControl.InvalidRowHandle
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    Public Enum GridMenuType
        Row
    End Enum

    Public Class PopupMenuShowingEventArgs
        Inherits EventArgs
        Public ReadOnly Property MenuType As GridMenuType = GridMenuType.Row
        Public ReadOnly Property Menu As New DXPopupMenu
        Public Property HitInfo As GridHitInfo
    End Class

    Public Class RowStyleEventArgs
        Inherits EventArgs
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Appearance As New AppearanceObject

        Public Sub New(rowHandle As Integer)
            Me.RowHandle = rowHandle
        End Sub
    End Class

    Public Delegate Sub PopupMenuShowingEventHandler(sender As Object, e As PopupMenuShowingEventArgs)
    Public Delegate Sub RowStyleEventHandler(sender As Object, e As RowStyleEventArgs)

    Public Class GridOptionsBehavior
        Private ReadOnly _view As GridView
        Private _editable As Boolean = True
        Private _readOnly As Boolean

        Friend Sub New(view As GridView)
            _view = view
        End Sub

        ''' <summary>
        ''' Rebuild never reads this flag, so a view with no columns shows an empty grid in this
        ''' stub. DevExpress creates columns from the data source's fields when AutoPopulateColumns
        ''' is True and the view has none.
        ''' </summary>
        Public Property AutoPopulateColumns As Boolean = True
        Public Property AllowAddRows As DefaultBoolean = DefaultBoolean.Default
        Public Property AllowDeleteRows As DefaultBoolean = DefaultBoolean.Default
        Public Property EditorShowMode As EditorShowMode

        Public Property Editable As Boolean
            Get
                Return _editable
            End Get
            Set(value As Boolean)
                _editable = value
                _view.ApplyOptions()
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return _readOnly
            End Get
            Set(value As Boolean)
                _readOnly = value
                _view.ApplyOptions()
            End Set
        End Property
    End Class

    Public Class GridOptionsSelection
        Private ReadOnly _view As GridView
        Private _multiSelect As Boolean

        Friend Sub New(view As GridView)
            _view = view
        End Sub

        Public Property MultiSelect As Boolean
            Get
                Return _multiSelect
            End Get
            Set(value As Boolean)
                _multiSelect = value
                _view.ApplyOptions()
            End Set
        End Property
    End Class

    Public Class GridOptionsCustomization
        Public Property AllowRowSizing As Boolean
    End Class

    Public Class GridOptionsDetail
        Public Property AllowZoomDetail As Boolean = True
        Public Property EnableMasterViewMode As Boolean = True
        Public Property ShowDetailTabs As Boolean = True
    End Class

    Public Class GridOptionsFilter
        Public Property ShowAllTableValuesInFilterPopup As Boolean
    End Class

    Public Class GridOptionsView
        Public Property ColumnAutoWidth As Boolean = True
        Public Property ShowAutoFilterRow As Boolean
        Public Property ShowDetailButtons As Boolean = True
        ''' <summary>
        ''' ShowFooter, ShowGroupPanel, ShowAutoFilterRow and the column Summary items are stored
        ''' but never drawn in this stub. In DevExpress, ShowGroupPanel (True by default) shows the
        ''' grouping panel, and ShowFooter shows the column summaries.
        ''' </summary>
        Public Property ShowFooter As Boolean
        Public Property ShowGroupPanel As Boolean = True
    End Class

    ''' <summary>
    ''' Columns, options and row access of a GridControl. Editable, ReadOnly, MultiSelect,
    ''' AllowAddRows/AllowDeleteRows, AllowRowSizing and ColumnAutoWidth are applied to the grid.
    ''' </summary>
    Public Class GridView
        Inherits BaseView

        Private _init As Boolean

        Public ReadOnly Property Columns As GridColumnCollection
        Public ReadOnly Property OptionsBehavior As GridOptionsBehavior
        Public ReadOnly Property OptionsSelection As GridOptionsSelection
        Public ReadOnly Property OptionsCustomization As New GridOptionsCustomization
        Public ReadOnly Property OptionsDetail As New GridOptionsDetail
        Public ReadOnly Property OptionsFilter As New GridOptionsFilter
        Public ReadOnly Property OptionsView As New GridOptionsView

        Public Event DoubleClick As EventHandler
        Public Event RowStyle As RowStyleEventHandler
        Public Event PopupMenuShowing As PopupMenuShowingEventHandler

        Public Sub New()
            Columns = New GridColumnCollection(Me)
            OptionsBehavior = New GridOptionsBehavior(Me)
            OptionsSelection = New GridOptionsSelection(Me)
        End Sub

        Public Overrides Sub BeginInit()
            _init = True
        End Sub

        Public Overrides Sub EndInit()
            _init = False
            Rebuild()
        End Sub

        ' Recreates the grid's columns from the visible GridColumns.
        Friend Sub Rebuild()
            Dim g = GridControl
            If g Is Nothing OrElse _init Then Return
            Dim props = DataSourceHelper.GetItemProperties(DataSourceHelper.GetList(g.DataSource))
            g.Columns.Clear()
            For Each c In Columns.Where(Function(x) x.Visible).OrderBy(Function(x) If(x.VisibleIndex < 0, Integer.MaxValue, x.VisibleIndex))
                Dim combo = TryCast(c.ColumnEdit, RepositoryItemComboBox)
                Dim prop = props?.Find(c.FieldName, True)
                Dim dc As DataGridViewColumn
                If combo IsNot Nothing Then
                    Dim cc As New DataGridViewComboBoxColumn With {.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing, .FlatStyle = FlatStyle.Flat}
                    cc.Items.AddRange(combo.Items.ToArray())
                    dc = cc
                ElseIf prop IsNot Nothing AndAlso prop.PropertyType Is GetType(Boolean) Then
                    dc = New DataGridViewCheckBoxColumn()
                Else
                    dc = New DataGridViewTextBoxColumn()
                End If
                dc.Name = If(c.Name, c.FieldName)
                dc.DataPropertyName = c.FieldName
                dc.HeaderText = If(String.IsNullOrEmpty(c.Caption), c.FieldName, c.Caption)
                dc.Width = Math.Max(c.Width, 5)
                dc.FillWeight = Math.Max(c.Width, 1)
                dc.Tag = c
                If c.DisplayFormat.FormatType <> FormatType.None Then dc.DefaultCellStyle.Format = c.DisplayFormat.FormatString
                g.Columns.Add(dc)
            Next
            ApplyOptions()
        End Sub

        Friend Sub ApplyOptions()
            Dim g = GridControl
            If g Is Nothing OrElse _init Then Return
            Dim ro = Not OptionsBehavior.Editable OrElse OptionsBehavior.ReadOnly
            If g.ReadOnly <> ro Then g.ReadOnly = ro
            Dim mode = If(ro, DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.RowHeaderSelect)
            If g.SelectionMode <> mode Then g.SelectionMode = mode
            If g.MultiSelect <> OptionsSelection.MultiSelect Then g.MultiSelect = OptionsSelection.MultiSelect
            g.AllowUserToAddRows = OptionsBehavior.AllowAddRows = DefaultBoolean.True
            g.AllowUserToDeleteRows = OptionsBehavior.AllowDeleteRows = DefaultBoolean.True
            g.AllowUserToResizeRows = OptionsCustomization.AllowRowSizing
            g.AutoSizeColumnsMode = If(OptionsView.ColumnAutoWidth, DataGridViewAutoSizeColumnsMode.Fill, DataGridViewAutoSizeColumnsMode.None)
        End Sub

        Private Function ValidRow(handle As Integer) As Boolean
            Return GridControl IsNot Nothing AndAlso handle >= 0 AndAlso handle < GridControl.Rows.Count
        End Function

        ' The value of a field of the row's data item (the field needs no visible column).
        Private Function RowValue(handle As Integer, fieldName As String) As Object
            If Not ValidRow(handle) Then Return Nothing
            Dim item = GridControl.Rows(handle).DataBoundItem
            If item Is Nothing Then Return Nothing
            Dim drv = TryCast(item, DataRowView)
            If drv IsNot Nothing Then Return If(drv.Row.Table.Columns.Contains(fieldName), drv(fieldName), Nothing)
            Return TypeDescriptor.GetProperties(item).Find(fieldName, True)?.GetValue(item)
        End Function

        ''' <summary>The focused row's index, or a negative number when there is none.</summary>
        Public Property FocusedRowHandle As Integer
            Get
                If GridControl Is Nothing OrElse GridControl.CurrentCellAddress.Y < 0 Then Return GridControl.InvalidRowHandle
                Return GridControl.CurrentCellAddress.Y
            End Get
            Set(value As Integer)
                If Not ValidRow(value) OrElse GridControl.Columns.Count = 0 Then Return
                Dim col = Math.Max(0, GridControl.CurrentCellAddress.X)
                GridControl.CurrentCell = GridControl.Rows(value).Cells(col)
            End Set
        End Property

        Public Property FocusedColumn As GridColumn
            Get
                Return TryCast(GridControl?.CurrentCell?.OwningColumn.Tag, GridColumn)
            End Get
            Set(value As GridColumn)
                Dim row = FocusedRowHandle
                If Not ValidRow(row) Then Return
                Dim dc = GridControl.Columns.Cast(Of DataGridViewColumn).FirstOrDefault(Function(c) c.Tag Is value)
                If dc IsNot Nothing Then GridControl.CurrentCell = GridControl.Rows(row).Cells(dc.Index)
            End Set
        End Property

        ''' <summary>column: a GridColumn or a field name.</summary>
        Public Function GetFocusedRowCellValue(column As Object) As Object
            Dim field = If(TypeOf column Is GridColumn, DirectCast(column, GridColumn).FieldName, Convert.ToString(column))
            Return RowValue(FocusedRowHandle, field)
        End Function

        Public Function GetFocusedDisplayText() As String
            Dim cell = GridControl?.CurrentCell
            Return If(cell Is Nothing, "", Convert.ToString(cell.FormattedValue))
        End Function

        ''' <summary>The DataRow shown in the row, Nothing when the row is not from a DataTable.</summary>
        Public Function GetDataRow(rowHandle As Integer) As DataRow
            If Not ValidRow(rowHandle) Then Return Nothing
            Return TryCast(GridControl.Rows(rowHandle).DataBoundItem, DataRowView)?.Row
        End Function

        Public Function GetSelectedRows() As Integer()
            Dim g = GridControl
            If g Is Nothing Then Return New Integer() {}
            Dim rows = g.SelectedCells.Cast(Of DataGridViewCell).Select(Function(c) c.RowIndex) _
                .Concat(g.SelectedRows.Cast(Of DataGridViewRow).Select(Function(r) r.Index)) _
                .Where(Function(i) i >= 0 AndAlso Not g.Rows(i).IsNewRow).Distinct().OrderBy(Function(i) i).ToArray()
            If rows.Length = 0 AndAlso FocusedRowHandle >= 0 Then Return {FocusedRowHandle}
            Return rows
        End Function

        Public Sub SelectRow(rowHandle As Integer)
            If ValidRow(rowHandle) Then GridControl.Rows(rowHandle).Selected = True
        End Sub

        ''' <summary>The first row whose field equals value, or a negative number.</summary>
        Public Function LocateByValue(fieldName As String, value As Object) As Integer
            If GridControl Is Nothing Then Return GridControl.InvalidRowHandle
            For i = 0 To GridControl.Rows.Count - 1
                Dim v = RowValue(i, fieldName)
                If Object.Equals(v, value) OrElse (v IsNot Nothing AndAlso value IsNot Nothing AndAlso
                    Not TypeOf v Is DBNull AndAlso Convert.ToString(v) = Convert.ToString(value)) Then Return i
            Next
            Return GridControl.InvalidRowHandle
        End Function

        ''' <summary>Commits the value of the cell in edit; False when the grid refuses it.</summary>
        Public Function PostEditor() As Boolean
            If GridControl Is Nothing OrElse Not GridControl.IsCurrentCellInEditMode Then Return True
            Return GridControl.EndEdit()
        End Function

        ''' <summary>Ends the edit of the current row, so its values are in the data row.</summary>
        Public Function UpdateCurrentRow() As Boolean
            If Not PostEditor() Then Return False
            Dim g = GridControl
            If g Is Nothing OrElse g.DataSource Is Nothing OrElse g.BindingContext Is Nothing Then Return True
            Try
                g.BindingContext(g.DataSource, g.DataMember).EndCurrentEdit()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub ShowEditor()
            If GridControl IsNot Nothing AndAlso Not GridControl.ReadOnly Then GridControl.BeginEdit(True)
        End Sub

        Public Sub ClearColumnsFilter()
            ActiveFilterString = ""
        End Sub

        ''' <summary>Row filter of the bound list (BindingSource.Filter or a DataView's RowFilter).</summary>
        Public Property ActiveFilterString As String
            Get
                Dim ds = GridControl?.DataSource
                If TypeOf ds Is BindingSource Then Return If(DirectCast(ds, BindingSource).Filter, "")
                If TypeOf ds Is DataView Then Return DirectCast(ds, DataView).RowFilter
                If TypeOf ds Is DataTable Then Return DirectCast(ds, DataTable).DefaultView.RowFilter
                Return ""
            End Get
            Set(value As String)
                ' In this stub the filter is written into the bound BindingSource, DataView or
                ' DataTable default view, so it uses their filter syntax and changes the data
                ' source itself. DevExpress filters within the view, uses its own criteria syntax
                ' and leaves the data source unchanged.
                Dim ds = GridControl?.DataSource
                If TypeOf ds Is BindingSource Then
                    DirectCast(ds, BindingSource).Filter = If(String.IsNullOrEmpty(value), Nothing, value)
                ElseIf TypeOf ds Is DataView Then
                    DirectCast(ds, DataView).RowFilter = value
                ElseIf TypeOf ds Is DataTable Then
                    DirectCast(ds, DataTable).DefaultView.RowFilter = value
                End If
            End Set
        End Property

        Public Function CalcHitInfo(pt As Point) As GridHitInfo
            Dim hi As New GridHitInfo
            If GridControl Is Nothing Then Return hi
            Dim ht = GridControl.HitTest(pt.X, pt.Y)
            If ht.RowIndex >= 0 Then hi.RowHandle = ht.RowIndex
            hi.InRowCell = ht.Type = DataGridViewHitTestType.Cell AndAlso ht.RowIndex >= 0
            Return hi
        End Function

        Public Function IsFilterRow(rowHandle As Integer) As Boolean
            ' This stub always gives False because it has no auto filter row, unlike DevExpress,
            ' which gives True for the auto filter row's handle when that row is shown.
            Return False
        End Function

        Friend Sub RaiseDoubleClick(e As EventArgs)
            RaiseEvent DoubleClick(Me, e)
        End Sub

        Friend Function RaiseRowStyle(rowHandle As Integer) As Color
            Dim e As New RowStyleEventArgs(rowHandle)
            RaiseEvent RowStyle(Me, e)
            ' Only BackColor is taken from the handler's Appearance. ForeColor, font and other
            ' settings a RowStyle handler makes are dropped, unlike DevExpress, which applies the
            ' whole appearance to the row.
            Return e.Appearance.BackColor
        End Function

        Friend Function RaisePopupMenuShowing(hi As GridHitInfo) As DXPopupMenu
            Dim e As New PopupMenuShowingEventArgs With {.HitInfo = hi}
            RaiseEvent PopupMenuShowing(Me, e)
            Return e.Menu
        End Function
    End Class

End Namespace
