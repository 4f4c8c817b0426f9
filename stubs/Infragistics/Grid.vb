' Stand-in for the Infragistics WinForms grid (Infragistics.Win.UltraWinGrid): UltraGrid with its rows,
' cells, active row, selected rows and AfterSelectChange, built on a read-only DataGridView filled from the
' data source's rows. The designer's layout settings are kept; only the band's hidden columns are used.

Namespace Infragistics.Win.UltraWinGrid
    Public Enum AutoFitStyle
        ExtendLastColumn
    End Enum

    Public Enum AllowAddNew
        Yes
    End Enum

    Public Enum CellClickAction
        CellSelect
        EditAndSelectText
    End Enum

    Public Enum HeaderClickAction
        SortMulti
    End Enum

    Public Enum RowSelectorHeaderStyle
        SeparateElement
    End Enum

    Public Enum SelectType
        None
        [Single]
    End Enum

    Public Enum ScrollBounds
        ScrollToFill
    End Enum

    Public Enum ScrollStyle
        Immediate
    End Enum

    Public Enum SortIndicator
        Ascending
    End Enum

    Public Class UltraGridColumnHeader
        Public Property VisiblePosition As Integer
    End Class

    Public Class UltraGridColumn
        Inherits Global.Infragistics.Shared.KeyedItem

        Public Sub New(key As String)
            MyBase.New(key)
        End Sub

        ''' <summary>
        ''' Only key and hidden are used in this stub. Index, valueList, sortIndex and sortIndicator
        ''' are ignored, whereas Infragistics uses them for the column's position, value list and
        ''' sorting.
        ''' </summary>
        Public Sub New(key As String, index As Integer, valueList As Object, sortIndex As Integer, sortIndicator As SortIndicator, hidden As Boolean)
            MyBase.New(key)
            Me.Hidden = hidden
        End Sub

        Public ReadOnly Property Header As New UltraGridColumnHeader
        Public Property Hidden As Boolean
        Public Property CellClickAction As CellClickAction
    End Class

    Public Class UltraGridColumnsCollection
        Inherits List(Of UltraGridColumn)

        Public Overloads Sub AddRange(columns As Object())
            For Each column In columns
                Add(CType(column, UltraGridColumn))
            Next
        End Sub
    End Class

    Public Class UltraGridBand
        ''' <summary>
        ''' In this stub the key and index are ignored, and the band keeps neither.
        ''' </summary>
        Public Sub New(key As String, index As Integer)
        End Sub

        Public ReadOnly Property Columns As New UltraGridColumnsCollection
    End Class

    Public Class GroupByBox
        Public Property Appearance As Appearance
        Public Property BandLabelAppearance As Appearance
        Public Property BorderStyle As UIElementBorderStyle
        Public Property PromptAppearance As Appearance
    End Class

    Public Class UltraGridOverride
        Public Property ActiveCellAppearance As Appearance
        Public Property ActiveRowAppearance As Appearance
        Public Property AllowAddNew As AllowAddNew
        Public Property AllowDelete As DefaultableBoolean
        Public Property AllowRowFiltering As DefaultableBoolean
        Public Property AllowUpdate As DefaultableBoolean
        Public Property BorderStyleCell As UIElementBorderStyle
        Public Property BorderStyleRow As UIElementBorderStyle
        Public Property CardAreaAppearance As Appearance
        Public Property CellAppearance As Appearance
        Public Property CellClickAction As CellClickAction
        Public Property CellPadding As Integer
        Public Property GroupByRowAppearance As Appearance
        Public Property HeaderAppearance As Appearance
        Public Property HeaderClickAction As HeaderClickAction
        Public Property HeaderStyle As HeaderStyle
        Public Property RowAppearance As Appearance
        Public Property RowSelectorHeaderStyle As RowSelectorHeaderStyle
        Public Property RowSelectors As DefaultableBoolean
        Public Property SelectTypeCell As SelectType
        Public Property SelectTypeCol As SelectType
        Public Property SelectTypeRow As SelectType
        Public Property TemplateAddRowAppearance As Appearance
    End Class

    Public Class UltraGridLayout
        Public Property Appearance As Appearance
        Public Property AutoFitStyle As AutoFitStyle
        Public ReadOnly Property BandsSerializer As New List(Of UltraGridBand)
        Public Property BorderStyle As UIElementBorderStyle
        Public Property CaptionVisible As DefaultableBoolean
        Public ReadOnly Property GroupByBox As New GroupByBox
        Public Property MaxColScrollRegions As Integer
        Public Property MaxRowScrollRegions As Integer
        Public ReadOnly Property Override As New UltraGridOverride
        Public Property ScrollBounds As ScrollBounds
        Public Property ScrollStyle As ScrollStyle
    End Class

    Public Class UltraGridCell
        Private ReadOnly _cell As DataGridViewCell

        Friend Sub New(cell As DataGridViewCell)
            _cell = cell
        End Sub

        Public ReadOnly Property Value As Object
            Get
                Return _cell.Value
            End Get
        End Property
    End Class

    Public Class UltraGridCellsCollection
        Private ReadOnly _row As DataGridViewRow

        Friend Sub New(row As DataGridViewRow)
            _row = row
        End Sub

        Default Public ReadOnly Property Item(key As String) As UltraGridCell
            Get
                Return New UltraGridCell(_row.Cells(key))
            End Get
        End Property
    End Class

    ''' <summary>A row of the grid; two UltraGridRow objects for the same row are equal.</summary>
    Public Class UltraGridRow
        Friend ReadOnly ViewRow As DataGridViewRow

        Friend Sub New(row As DataGridViewRow)
            ViewRow = row
        End Sub

        Public ReadOnly Property Cells As UltraGridCellsCollection
            Get
                Return New UltraGridCellsCollection(ViewRow)
            End Get
        End Property

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, UltraGridRow)
            Return other IsNot Nothing AndAlso other.ViewRow Is ViewRow
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return ViewRow.GetHashCode()
        End Function
    End Class

    Public Class UltraGridRowsCollection
        Private ReadOnly _rows As DataGridViewRowCollection

        Friend Sub New(rows As DataGridViewRowCollection)
            _rows = rows
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraGridRow
            Get
                ' Each call wraps the row in a new UltraGridRow, unlike Infragistics, which hands
                ' back the same row object each time. Rows from this stub must therefore be
                ' compared with Equals rather than Is.
                Return New UltraGridRow(_rows(index))
            End Get
        End Property
    End Class

    Public Class SelectedRowsCollection
        Private ReadOnly _grid As UltraGrid

        Friend Sub New(grid As UltraGrid)
            _grid = grid
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _grid.View.SelectedRows.Count
            End Get
        End Property

        ''' <summary>Selects the row (the only one, as the grid selects single rows) and raises AfterSelectChange.</summary>
        Public Sub Add(row As UltraGridRow)
            _grid.SelectRow(row.ViewRow)
        End Sub
    End Class

    Public Class SelectedItems
        Friend Sub New(grid As UltraGrid)
            Rows = New SelectedRowsCollection(grid)
        End Sub

        Public ReadOnly Property Rows As SelectedRowsCollection
    End Class

    Public Class AfterSelectChangeEventArgs
        Inherits EventArgs

        Public Sub New(type As Type)
            Me.Type = type
        End Sub

        ''' <summary>The kind of object whose selection changed (UltraGridRow).</summary>
        Public ReadOnly Property Type As Type
    End Class

    ''' <summary>
    ''' Shows the rows of its DataSource (a DataTable, DataView or list) read-only; the user selects one
    ''' row at a time, which makes it the active row and raises AfterSelectChange.
    ''' </summary>
    Public Class UltraGrid
        Inherits Control
        Implements ISupportInitialize

        Friend ReadOnly View As New DataGridView With {
            .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
            .MultiSelect = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .BackgroundColor = SystemColors.Window}
        Private _dataSource As Object
        Private _filling As Boolean

        Public Event AfterSelectChange(sender As Object, e As AfterSelectChangeEventArgs)

        Public Sub New()
            Controls.Add(View)
            Selected = New SelectedItems(Me)
            AddHandler View.SelectionChanged, AddressOf View_SelectionChanged
        End Sub

        Public ReadOnly Property DisplayLayout As New UltraGridLayout
        Public ReadOnly Property Selected As SelectedItems

        Public ReadOnly Property Rows As UltraGridRowsCollection
            Get
                Return New UltraGridRowsCollection(View.Rows)
            End Get
        End Property

        ''' <summary>Replaces the rows with the data source's; afterwards the first row is the active one.</summary>
        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                ' In this stub the values are copied once, when DataSource is set, so later
                ' changes to the data source do not show. Infragistics instead stays bound to the
                ' source and follows its changes.
                _dataSource = value
                _filling = True
                View.Rows.Clear()
                View.Columns.Clear()
                If value IsNot Nothing Then
                    Dim list = ListBindingHelper.GetList(value, Nothing)
                    Dim props = ListBindingHelper.GetListItemProperties(list)
                    For Each prop As PropertyDescriptor In props
                        Dim index = View.Columns.Add(prop.Name, prop.DisplayName)
                        View.Columns(index).Visible = Not IsHidden(prop.Name)
                    Next
                    For Each item In CType(list, IEnumerable)
                        Dim values As New List(Of Object)
                        For Each prop As PropertyDescriptor In props
                            values.Add(prop.GetValue(item))
                        Next
                        View.Rows.Add(values.ToArray())
                    Next
                End If
                ' As with a grid kept in step with its data source's position, the first row is active.
                View.CurrentCell = If(View.Rows.Count = 0, Nothing, FirstVisibleCell(View.Rows(0)))
                _filling = False
            End Set
        End Property

        Public Property ActiveRow As UltraGridRow
            Get
                Return If(View.CurrentRow Is Nothing, Nothing, New UltraGridRow(View.CurrentRow))
            End Get
            Set(value As UltraGridRow)
                _filling = True
                View.CurrentCell = If(value Is Nothing, Nothing, FirstVisibleCell(value.ViewRow))
                _filling = False
            End Set
        End Property

        Friend Sub SelectRow(row As DataGridViewRow)
            _filling = True
            View.ClearSelection()
            row.Selected = True
            _filling = False
            RaiseEvent AfterSelectChange(Me, New AfterSelectChangeEventArgs(GetType(UltraGridRow)))
        End Sub

        Private Sub View_SelectionChanged(sender As Object, e As EventArgs)
            If _filling OrElse View.SelectedRows.Count = 0 Then Return
            ' A row the user selects also becomes the active row.
            If View.CurrentRow IsNot View.SelectedRows(0) Then
                _filling = True
                View.CurrentCell = FirstVisibleCell(View.SelectedRows(0))
                _filling = False
            End If
            RaiseEvent AfterSelectChange(Me, New AfterSelectChangeEventArgs(GetType(UltraGridRow)))
        End Sub

        Private Function IsHidden(key As String) As Boolean
            For Each band In DisplayLayout.BandsSerializer
                For Each column In band.Columns
                    If String.Equals(column.Key, key, StringComparison.OrdinalIgnoreCase) Then Return column.Hidden
                Next
            Next
            Return False
        End Function

        Private Shared Function FirstVisibleCell(row As DataGridViewRow) As DataGridViewCell
            For Each cell As DataGridViewCell In row.Cells
                If cell.Visible Then Return cell
            Next
            Return Nothing
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
