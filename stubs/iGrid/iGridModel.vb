' Stand-in for 10Tec iGrid.NET (TenTec.Windows.iGridLib): the grid's own model of columns, rows,
' cells and styles. It is the source of truth; the iGrid control only shows it.

Namespace TenTec.Windows.iGridLib

    ''' <summary>What one cell holds. Settings left at Nothing/NotSet fall back to the column style.</summary>
    Friend Class iGCellData
        Public Value As Object
        Public AuxValue As Object
        Public Type As iGCellType
        Public TypeFlags As iGCellTypeFlags?
        Public DropDown As IiGDropDownControl
        Public FormatString As String
        Public SingleClickEdit As iGBool
        Public Enabled As iGBool
        Public ImageIndex As Integer = -1
        Public BackColor As Color

        Public Function Clone() As iGCellData
            Return DirectCast(MemberwiseClone(), iGCellData)
        End Function
    End Class

    Public Class iGCellStyle
        Friend Owner As iGrid
        Private _dropDown As IiGDropDownControl
        Private _format As String
        Private _type As iGCellType
        Private _flags As iGCellTypeFlags
        Private _back As Color
        Private _fore As Color

        Public Sub New()
        End Sub

        Public Sub New(empty As Boolean)
        End Sub

        Public Property DropDownControl As IiGDropDownControl
            Get
                Return _dropDown
            End Get
            Set(value As IiGDropDownControl)
                _dropDown = value
                Owner?.Redraw()
            End Set
        End Property

        Public Property FormatString As String
            Get
                Return _format
            End Get
            Set(value As String)
                _format = value
                Owner?.Redraw()
            End Set
        End Property

        Public Property Type As iGCellType
            Get
                Return _type
            End Get
            Set(value As iGCellType)
                _type = value
                Owner?.Redraw()
            End Set
        End Property

        Public Property TypeFlags As iGCellTypeFlags
            Get
                Return _flags
            End Get
            Set(value As iGCellTypeFlags)
                _flags = value
                Owner?.Redraw()
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _back
            End Get
            Set(value As Color)
                _back = value
                Owner?.Redraw()
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return _fore
            End Get
            Set(value As Color)
                _fore = value
                Owner?.Redraw()
            End Set
        End Property

        Public Property TextAlign As iGContentAlignment
        Public Property ImageAlign As iGContentAlignment
        Public Property SingleClickEdit As iGBool
    End Class

    Public Class iGColHdrStyle
        Friend Owner As iGrid

        Public Sub New()
        End Sub

        Public Sub New(empty As Boolean)
        End Sub

        Private _align As iGContentAlignment
        Public Property TextAlign As iGContentAlignment
            Get
                Return _align
            End Get
            Set(value As iGContentAlignment)
                _align = value
                Owner?.ColumnsChanged()
            End Set
        End Property
    End Class

    Public Class iGCol
        Friend ReadOnly Grid As iGrid
        Friend ReadOnly HeaderText As String
        Private _width As Integer
        Private _visible As Boolean = True

        Friend Sub New(grid As iGrid, key As String, text As String, width As Integer)
            Me.Grid = grid
            Me.Key = key
            HeaderText = text
            _width = width
            CellStyle = New iGCellStyle With {.Owner = grid}
            ColHdrStyle = New iGColHdrStyle With {.Owner = grid}
        End Sub

        Public Property Key As String

        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                _width = value
                Grid.ColumnsChanged()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                Grid.ColumnsChanged()
            End Set
        End Property

        Friend Sub SetShownWidth(width As Integer)
            _width = width
        End Sub

        ''' <summary>False leaves this column's cells unhighlighted in a selected row.</summary>
        Public Property IncludeInSelect As Boolean = True

        Public ReadOnly Property CellStyle As iGCellStyle
        Public ReadOnly Property ColHdrStyle As iGColHdrStyle

        Friend ReadOnly Property Index As Integer
            Get
                Return Grid.Cols.List.IndexOf(Me)
            End Get
        End Property

        ''' <summary>Shown in the view: visible and wider than nothing.</summary>
        Friend ReadOnly Property Shown As Boolean
            Get
                Return _visible AndAlso _width <> 0
            End Get
        End Property
    End Class

    Public Class iGColCollection
        Private ReadOnly _grid As iGrid
        Friend ReadOnly List As New List(Of iGCol)

        Friend Sub New(grid As iGrid)
            _grid = grid
        End Sub

        Public Function Add(key As String, text As String) As iGCol
            Return Add(key, text, 100)
        End Function

        Public Function Add(key As String, text As String, width As Integer) As iGCol
            Dim col As New iGCol(_grid, key, text, width)
            List.Add(col)
            _grid.ColumnsChanged()
            Return col
        End Function

        ''' <summary>A column by index, or by key (any letter case).</summary>
        Default Public ReadOnly Property Item(index As Object) As iGCol
            Get
                If TypeOf index Is String Then
                    Dim col = Find(CStr(index))
                    If col Is Nothing Then Throw New ArgumentException($"No column with the key '{index}'.")
                    Return col
                End If
                Return List(CInt(index))
            End Get
        End Property

        Friend Function Find(key As String) As iGCol
            Return List.Find(Function(c) String.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Public Sub Clear()
            List.Clear()
            For Each row In _grid.Rows.List
                row.Data.Clear()
            Next
            _grid.ColumnsChanged()
        End Sub

        ''' <summary>Fits every visible column to its header and cells.</summary>
        Public Sub AutoWidth()
            _grid.FitColumns()
        End Sub
    End Class

    Public Class iGRow
        Friend ReadOnly Grid As iGrid
        Friend ReadOnly Data As New List(Of iGCellData)
        Friend IsGroup As Boolean
        Friend GroupLevel As Integer
        Friend GroupText As String
        Friend SelectedFlag As Boolean
        Friend IndexCache As Integer = -1

        Friend Sub New(grid As iGrid)
            Me.Grid = grid
            CellStyle = New iGCellStyle With {.Owner = grid}
        End Sub

        Public Property Key As String

        Public ReadOnly Property CellStyle As iGCellStyle

        Public ReadOnly Property Index As Integer
            Get
                Return IndexCache
            End Get
        End Property

        Public Property Selected As Boolean
            Get
                Return SelectedFlag
            End Get
            Set(value As Boolean)
                Grid.SetRowSelected(Me, value)
            End Set
        End Property

        Public ReadOnly Property Cells(col As Object) As iGCell
            Get
                Return New iGCell(Me, Grid.Cols(col))
            End Get
        End Property

        ''' <summary>Top of the row in the grid's client coordinates.</summary>
        Public ReadOnly Property Y As Integer
            Get
                Return Grid.RowTop(IndexCache)
            End Get
        End Property

        ''' <summary>
        ''' Every row reports the row pattern's height, and this property has no setter, unlike
        ''' iGrid.NET, where each row can be given its own height.
        ''' </summary>
        Public ReadOnly Property Height As Integer
            Get
                Return Grid.DefaultRow.Height
            End Get
        End Property

        Friend Function Copy() As iGRow
            Dim row As New iGRow(Grid) With {.Key = Key}
            row.Data.AddRange(Data.Select(Function(d) d?.Clone()))
            row.CellStyle.BackColor = CellStyle.BackColor
            row.CellStyle.ForeColor = CellStyle.ForeColor
            Return row
        End Function

        Friend Function GetData(colIndex As Integer, create As Boolean) As iGCellData
            If colIndex < Data.Count AndAlso Data(colIndex) IsNot Nothing Then Return Data(colIndex)
            If Not create Then Return Nothing
            While Data.Count <= colIndex
                Data.Add(Nothing)
            End While
            Data(colIndex) = New iGCellData
            Return Data(colIndex)
        End Function
    End Class

    Public Class iGRowCollection
        Implements IEnumerable(Of iGRow)

        Private ReadOnly _grid As iGrid
        Friend ReadOnly List As New List(Of iGRow)

        Friend Sub New(grid As iGrid)
            _grid = grid
        End Sub

        ''' <summary>Setting it adds empty rows at the end or removes rows from the end.</summary>
        Public Property Count As Integer
            Get
                Return List.Count
            End Get
            Set(value As Integer)
                While List.Count < value
                    List.Add(New iGRow(_grid))
                End While
                If List.Count > value Then List.RemoveRange(value, List.Count - value)
                _grid.RowsChanged()
            End Set
        End Property

        Default Public ReadOnly Property Item(index As Integer) As iGRow
            Get
                Return List(index)
            End Get
        End Property

        Public Function Add() As iGRow
            Return Insert(List.Count)
        End Function

        Public Function Insert(index As Integer) As iGRow
            Dim row As New iGRow(_grid)
            List.Insert(index, row)
            _grid.RowsChanged()
            Return row
        End Function

        Public Sub RemoveAt(index As Integer)
            List.RemoveAt(index)
            _grid.RowsChanged()
        End Sub

        Public Sub Clear()
            List.Clear()
            _grid.RowsChanged()
        End Sub

        ''' <summary>The row shown at client y, with its top and height; Nothing outside the rows.</summary>
        Public Function FromY(y As Integer, ByRef top As Integer, ByRef height As Integer) As iGRow
            Dim index = _grid.RowIndexFromY(y)
            If index < 0 Then Return Nothing
            top = _grid.RowTop(index)
            height = _grid.DefaultRow.Height
            Return List(index)
        End Function

        Friend Function Find(key As String) As iGRow
            Dim row = List.Find(Function(r) String.Equals(r.Key, key, StringComparison.OrdinalIgnoreCase))
            If row Is Nothing Then Throw New ArgumentException($"No row with the key '{key}'.")
            Return row
        End Function

        Public Function GetEnumerator() As IEnumerator(Of iGRow) Implements IEnumerable(Of iGRow).GetEnumerator
            Return DirectCast(List.ToArray(), IEnumerable(Of iGRow)).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class iGCell
        Private ReadOnly _row As iGRow
        Private ReadOnly _col As iGCol

        Friend Sub New(row As iGRow, col As iGCol)
            _row = row
            _col = col
        End Sub

        Private Function Data() As iGCellData
            Return _row.GetData(_col.Index, True)
        End Function

        Private Sub Changed()
            _row.Grid.Redraw()
        End Sub

        Public Property Value As Object
            Get
                Return _row.GetData(_col.Index, False)?.Value
            End Get
            Set(value As Object)
                Data().Value = value
                Changed()
            End Set
        End Property

        Public Property AuxValue As Object
            Get
                Return _row.GetData(_col.Index, False)?.AuxValue
            End Get
            Set(value As Object)
                Data().AuxValue = value
            End Set
        End Property

        Public Property Enabled As iGBool
            Get
                Return Data().Enabled
            End Get
            Set(value As iGBool)
                Data().Enabled = value
                Changed()
            End Set
        End Property

        ''' <summary>Nothing leaves the column's drop-down list in force.</summary>
        Public Property DropDownControl As IiGDropDownControl
            Get
                Return Data().DropDown
            End Get
            Set(value As IiGDropDownControl)
                Data().DropDown = value
                Changed()
            End Set
        End Property

        Public Property Type As iGCellType
            Get
                Return Data().Type
            End Get
            Set(value As iGCellType)
                Data().Type = value
                Changed()
            End Set
        End Property

        Public Property TypeFlags As iGCellTypeFlags
            Get
                Return _row.Grid.CellFlags(_row, _col)
            End Get
            Set(value As iGCellTypeFlags)
                Data().TypeFlags = value
                Changed()
            End Set
        End Property

        Public Property FormatString As String
            Get
                Return Data().FormatString
            End Get
            Set(value As String)
                Data().FormatString = value
                Changed()
            End Set
        End Property

        Public Property SingleClickEdit As iGBool
            Get
                Return Data().SingleClickEdit
            End Get
            Set(value As iGBool)
                Data().SingleClickEdit = value
            End Set
        End Property

        Public Property ImageIndex As Integer
            Get
                Return Data().ImageIndex
            End Get
            Set(value As Integer)
                Data().ImageIndex = value
                Changed()
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return Data().BackColor
            End Get
            Set(value As Color)
                Data().BackColor = value
                Changed()
            End Set
        End Property

        ''' <summary>The check state the value shows: True or a non-zero number is checked.</summary>
        Public ReadOnly Property EffectiveCheckState As iGCheckState
            Get
                Return iGrid.CheckStateOf(Value)
            End Get
        End Property

        Public ReadOnly Property RowIndex As Integer
            Get
                Return _row.Index
            End Get
        End Property

        Public ReadOnly Property ColIndex As Integer
            Get
                Return _col.Index
            End Get
        End Property

        ''' <summary>The cell's rectangle in the grid's client coordinates.</summary>
        Public ReadOnly Property Bounds As Rectangle
            Get
                Return _row.Grid.CellBounds(_row.Index, _col.Index)
            End Get
        End Property

        Public Sub EnsureVisible()
            _row.Grid.ScrollToRow(_row.Index)
        End Sub
    End Class

    Public Class iGCellCollection
        Private ReadOnly _grid As iGrid

        Friend Sub New(grid As iGrid)
            _grid = grid
        End Sub

        ''' <summary>A cell by row index or row key, and column index or column key.</summary>
        Default Public ReadOnly Property Item(row As Object, col As Object) As iGCell
            Get
                Dim r = If(TypeOf row Is String, _grid.Rows.Find(CStr(row)), _grid.Rows(CInt(row)))
                Return New iGCell(r, _grid.Cols(col))
            End Get
        End Property

        ''' <summary>The cell at a point of the grid's client area, or Nothing.</summary>
        Public Function FromPoint(x As Integer, y As Integer) As iGCell
            Dim hit = _grid.View.HitTest(x, y)
            If hit.RowIndex < 0 OrElse hit.ColumnIndex < 0 Then Return Nothing
            Return Item(hit.RowIndex, hit.ColumnIndex)
        End Function
    End Class

    Public Class iGRowPattern
        Private ReadOnly _grid As iGrid
        Private _height As Integer = 20

        Friend Sub New(grid As iGrid)
            _grid = grid
        End Sub

        Public Property Height As Integer
            Get
                Return _height
            End Get
            Set(value As Integer)
                _height = Math.Max(value, 4)
                _grid.RowHeightChanged()
            End Set
        End Property

        Public Property NormalCellHeight As Integer
    End Class

    Public Class iGAutoGroupRowPattern
        Public Property Height As Integer
    End Class

    Public Class iGColPattern
        Public Property CellStyle As iGCellStyle
        Public Property ColHdrStyle As iGColHdrStyle
    End Class

    Public Class iGHeader
        Private ReadOnly _grid As iGrid

        Friend Sub New(grid As iGrid)
            _grid = grid
        End Sub

        Public Property Visible As Boolean
            Get
                Return _grid.View.ColumnHeadersVisible
            End Get
            Set(value As Boolean)
                _grid.View.ColumnHeadersVisible = value
            End Set
        End Property

        Public Property Height As Integer
            Get
                Return _grid.View.ColumnHeadersHeight
            End Get
            Set(value As Integer)
                _grid.View.ColumnHeadersHeight = Math.Max(value, 4)
            End Set
        End Property

        Public Property AllowPress As Boolean = True
    End Class

    Public Class iGPenStyle
        Public Property Width As Integer = 1
        Public Property DashStyle As DashStyle = DashStyle.Solid
    End Class

    Public Class iGGridLines
        Friend Owner As iGrid
        Private _mode As iGGridLinesMode = iGGridLinesMode.Both

        Public Property Mode As iGGridLinesMode
            Get
                Return _mode
            End Get
            Set(value As iGGridLinesMode)
                _mode = value
                Owner?.Redraw()
            End Set
        End Property

        Public ReadOnly Property Horizontal As New iGPenStyle
        Public ReadOnly Property Vertical As New iGPenStyle
    End Class

    Public Class iGSearchAsType
        ''' <summary>Seek moves to the first row whose text in the current column starts with what is typed.</summary>
        Public Property Mode As iGSearchAsTypeMode
        Public Property DisplayKeyboardHint As Boolean
        Public Property DisplaySearchText As Boolean
    End Class

    Public Class iGScrollBarSettings
        Public Property Appearance As iGControlPaintAppearance
    End Class

    Public Class iGScrollBar
        Private ReadOnly _grid As iGrid
        Private ReadOnly _vertical As Boolean
        Private _visibility As iGScrollBarVisibility

        Friend Sub New(grid As iGrid, vertical As Boolean)
            _grid = grid
            _vertical = vertical
        End Sub

        Public Property Visibility As iGScrollBarVisibility
            Get
                Return _visibility
            End Get
            Set(value As iGScrollBarVisibility)
                _visibility = value
                _grid.View.ScrollBars = If(value = iGScrollBarVisibility.Show, ScrollBars.Both, ScrollBars.Vertical)
            End Set
        End Property

        ''' <summary>The vertical bar counts rows: its value is the first row shown.</summary>
        Public Property Value As Integer
            Get
                Return If(_vertical, Math.Max(_grid.View.FirstDisplayedScrollingRowIndex, 0), _grid.View.HorizontalScrollingOffset)
            End Get
            Set(value As Integer)
                If _vertical Then
                    _grid.ScrollToTop(value)
                Else
                    _grid.View.HorizontalScrollingOffset = Math.Max(value, 0)
                End If
            End Set
        End Property

        Public ReadOnly Property SmallChange As Integer
            Get
                Return If(_vertical, 1, 16)
            End Get
        End Property
    End Class

    Public Class iGSortItem
        Friend ReadOnly ColKey As String

        Friend Sub New(colKey As String)
            Me.ColKey = colKey
        End Sub

        Public Property SortOrder As iGSortOrder
        Public Property SortType As iGSortType
    End Class

    ''' <summary>The columns the grid sorts (SortObject) or groups (GroupObject) by, in order.</summary>
    Public Class iGSortObject
        Friend ReadOnly Items As New List(Of iGSortItem)

        Public Function Add(colKey As String) As iGSortItem
            Dim item As New iGSortItem(colKey)
            Items.Add(item)
            Return item
        End Function
    End Class

End Namespace
