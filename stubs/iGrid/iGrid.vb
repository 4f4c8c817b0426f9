' Stand-in for the 10Tec iGrid.NET control (TenTec.Windows.iGridLib.iGrid): a grid of keyed columns
' and rows that the program fills, edits and reads back. Its own model (iGridModel.vb) holds the
' data; a DataGridView in virtual mode shows it and paints every cell from the model. Editing (text
' box, drop-down list, check box, ellipsis button), grouping, sorting and drag starts are done here.

Namespace TenTec.Windows.iGridLib

    ''' <summary>The DataGridView that shows the grid. It counts the user input it is handling, so the
    ''' grid can take the selection the person made and undo the view's own changes of it.</summary>
    Friend Class iGridView
        Inherits DataGridView

        Friend UserInput As Integer
        Friend Event BeforeMouseDown As MouseEventHandler
        Friend Event UserInputDone As EventHandler

        Public Sub New()
            DoubleBuffered = True
        End Sub

        Private Sub Track(action As Action)
            UserInput += 1
            Try
                action()
            Finally
                UserInput -= 1
            End Try
            If UserInput = 0 Then RaiseEvent UserInputDone(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            RaiseEvent BeforeMouseDown(Me, e)
            Track(Sub() MyBase.OnMouseDown(e))
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            Track(Sub() MyBase.OnMouseMove(e))
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            Track(Sub() MyBase.OnMouseUp(e))
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            Track(Sub() MyBase.OnKeyDown(e))
        End Sub

        Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
            Dim handled As Boolean
            Track(Sub() handled = MyBase.ProcessDialogKey(keyData))
            Return handled
        End Function
    End Class

    ''' <summary>The grid's column layout as XML text (key, width, visibility), saved and restored by the program.</summary>
    Public Class iGLayout
        Private ReadOnly _grid As iGrid

        Friend Sub New(grid As iGrid)
            _grid = grid
        End Sub

        Public Property Text As String
            Get
                Return New XElement("Layout", _grid.Cols.List.Select(Function(c) New XElement("Col",
                    New XAttribute("Key", If(c.Key, "")), New XAttribute("Width", c.Width), New XAttribute("Visible", c.Visible)))).ToString()
            End Get
            Set(value As String)
                If String.IsNullOrWhiteSpace(value) Then Return
                For Each element In XElement.Parse(value).Elements("Col")
                    Dim col = _grid.Cols.Find(element.Attribute("Key")?.Value)
                    If col Is Nothing Then Continue For
                    col.Width = CInt(element.Attribute("Width").Value)
                    col.Visible = CBool(element.Attribute("Visible").Value)
                Next
            End Set
        End Property
    End Class

    Public Class iGrid
        Inherits Control
        Implements ISupportInitialize

        Friend ReadOnly View As New iGridView
        Friend DragManager As iGDragDropManager
        Private _syncing As Boolean
        Private _updating As Integer
        Private _curRow As iGRow
        Private _curCol As iGCol
        Private _selectionMode As iGSelectionMode
        Private _backSet As Boolean
        Private _cellBack As Color
        Private _cellFore As Color
        Private _imageList As ImageList
        Private _autoResize As Boolean
        Private _groupFont As Font
        ' Mouse press: the cell pressed, where, whether it was already current, the selection before.
        Private _downRow As Integer = -1
        Private _downPoint As Point
        Private _downWasCurrent As Boolean
        Private _downSelection As List(Of iGRow)
        Private _toggleRow As iGRow
        Private _viewChanged As Boolean
        Private _restorePending As Boolean
        ' Editing: the cell being edited and its editors.
        Private _editRow As iGRow
        Private _editCol As iGCol
        Private _committing As Boolean
        Private _customEdit As Boolean
        Private _textEditor As TextBox
        Private _listForm As Form
        Private _list As ListBox
        Private _listSource As iGDropDownList
        Private _search As String = ""
        Private _searchTime As Date

        Public Event AfterCommitEdit As EventHandler(Of iGAfterCommitEditEventArgs)
        Public Event BeforeCommitEdit As EventHandler(Of iGBeforeCommitEditEventArgs)
        Public Event BeforeRowStateChanged As EventHandler(Of iGBeforeRowStateChangedEventArgs)
        Public Event AdjustTreeButtonLocation As EventHandler(Of iGAdjustTreeButtonLocationEventArgs)
        Public Event CellClick As EventHandler(Of iGCellClickEventArgs)
        Public Event CellDoubleClick As EventHandler(Of iGCellDoubleClickEventArgs)
        Public Event CellEllipsisButtonClick As EventHandler(Of iGEllipsisButtonClickEventArgs)
        Public Event CurRowChanged As EventHandler
        Public Event FillWithDataRowAdded As EventHandler(Of iGFillWithDataRowAddedEventArgs)
        ''' <summary>Raised when a custom editor (RequestEdit with DoDefault False) should close: the grid was clicked or scrolled.</summary>
        Public Event QuitCustomEdit As EventHandler
        Public Event RequestEdit As EventHandler(Of iGRequestEditEventArgs)
        Public Event SelectionChanged As EventHandler
        ''' <summary>Raised when a person starts dragging a cell of a grid no iGDragDropManager manages.</summary>
        Public Event StartDragCell As EventHandler(Of iGStartDragCellEventArgs)

        Public Sub New()
            SetStyle(ControlStyles.Selectable, True)
            Cols = New iGColCollection(Me)
            Rows = New iGRowCollection(Me)
            Cells = New iGCellCollection(Me)
            DefaultRow = New iGRowPattern(Me)
            Header = New iGHeader(Me)
            GridLines = New iGGridLines With {.Owner = Me}
            HScrollBar = New iGScrollBar(Me, False)
            VScrollBar = New iGScrollBar(Me, True)
            LayoutObject = New iGLayout(Me)
            With View
                .Dock = DockStyle.Fill
                .VirtualMode = True
                .ReadOnly = True
                .EditMode = DataGridViewEditMode.EditProgrammatically
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToResizeRows = False
                .RowHeadersVisible = False
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .MultiSelect = False
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                .BackgroundColor = SystemColors.Window
                .BorderStyle = System.Windows.Forms.BorderStyle.None
                .CellBorderStyle = DataGridViewCellBorderStyle.None
                .StandardTab = True
                .RowTemplate.Height = DefaultRow.Height
            End With
            Controls.Add(View)
            AddHandler View.CellPainting, AddressOf View_CellPainting
            AddHandler View.RowPostPaint, AddressOf View_RowPostPaint
            AddHandler View.SelectionChanged, AddressOf View_SelectionChanged
            AddHandler View.CurrentCellChanged, AddressOf View_SelectionChanged
            AddHandler View.ColumnWidthChanged, AddressOf View_ColumnWidthChanged
            AddHandler View.BeforeMouseDown, AddressOf View_BeforeMouseDown
            AddHandler View.UserInputDone, AddressOf View_UserInputDone
            AddHandler View.CellMouseClick, AddressOf View_CellMouseClick
            AddHandler View.CellMouseDoubleClick, AddressOf View_CellMouseDoubleClick
            AddHandler View.MouseMove, AddressOf View_MouseMove
            AddHandler View.KeyDown, AddressOf View_KeyDown
            AddHandler View.KeyPress, AddressOf View_KeyPress
            AddHandler View.Scroll, AddressOf View_Scroll
            AddHandler View.KeyUp, Sub(s, e) OnKeyUp(e)
            AddHandler View.MouseUp, Sub(s, e) OnMouseUp(e)
            AddHandler View.Click, Sub(s, e) OnClick(e)
            AddHandler View.Paint, Sub(s, e) OnPaint(e)
            AddHandler View.DragEnter, Sub(s, e) OnDragEnter(e)
            AddHandler View.DragOver, Sub(s, e) OnDragOver(e)
            AddHandler View.DragDrop, Sub(s, e) OnDragDrop(e)
            AddHandler View.DragLeave, Sub(s, e) OnDragLeave(e)
        End Sub

#Region "Properties"

        Public ReadOnly Property Cols As iGColCollection
        Public ReadOnly Property Rows As iGRowCollection
        Public ReadOnly Property Cells As iGCellCollection
        Public ReadOnly Property DefaultRow As iGRowPattern
        Public ReadOnly Property DefaultAutoGroupRow As New iGAutoGroupRowPattern
        Public ReadOnly Property DefaultCol As New iGColPattern
        Public ReadOnly Property Header As iGHeader
        Public ReadOnly Property GridLines As iGGridLines
        Public ReadOnly Property SearchAsType As New iGSearchAsType
        Public ReadOnly Property ScrollBarSettings As New iGScrollBarSettings
        Public ReadOnly Property HScrollBar As iGScrollBar
        Public ReadOnly Property VScrollBar As iGScrollBar
        Public ReadOnly Property LayoutObject As iGLayout
        Public ReadOnly Property GroupObject As New iGSortObject
        Public ReadOnly Property SortObject As New iGSortObject

        ''' <summary>True lets no cell be edited.</summary>
        Public Property [ReadOnly] As Boolean
        ''' <summary>Rows are always selected whole here; without RowMode the current cell is outlined.</summary>
        Public Property RowMode As Boolean
        ''' <summary>
        ''' Appearance, UseXPStyles, FocusRect, BorderStyle and AutoWidthColMode are only stored in
        ''' this stub, and nothing here reads them. iGrid uses them for how it draws itself, its
        ''' focus rectangle, its border and how it widens columns automatically.
        ''' </summary>
        Public Property Appearance As iGControlPaintAppearance
        Public Property UseXPStyles As Boolean = True
        Public Property FocusRect As Boolean = True
        Public Property BorderStyle As iGBorderStyle
        Public Property AutoWidthColMode As iGAutoWidthColMode

        Public Property SelectionMode As iGSelectionMode
            Get
                Return _selectionMode
            End Get
            Set(value As iGSelectionMode)
                _selectionMode = value
                View.MultiSelect = value <> iGSelectionMode.One
            End Set
        End Property

        ''' <summary>True fits the columns to their headers and cells now and whenever rows change.</summary>
        Public Property AutoResizeCols As Boolean
            Get
                Return _autoResize
            End Get
            Set(value As Boolean)
                _autoResize = value
                If value Then FitColumns()
            End Set
        End Property

        Public Property ImageList As ImageList
            Get
                Return _imageList
            End Get
            Set(value As ImageList)
                _imageList = value
                Redraw()
            End Set
        End Property

        Public Property CellCtrlBackColor As Color
            Get
                Return _cellBack
            End Get
            Set(value As Color)
                _cellBack = value
                Redraw()
            End Set
        End Property

        Public Property CellCtrlForeColor As Color
            Get
                Return _cellFore
            End Get
            Set(value As Color)
                _cellFore = value
                Redraw()
            End Set
        End Property

        Public Overrides Property AllowDrop As Boolean
            Get
                Return MyBase.AllowDrop
            End Get
            Set(value As Boolean)
                MyBase.AllowDrop = value
                View.AllowDrop = value
            End Set
        End Property

        Public ReadOnly Property CurRow As iGRow
            Get
                Return _curRow
            End Get
        End Property

        Public ReadOnly Property SelectedRows As ReadOnlyCollection(Of iGRow)
            Get
                Return Rows.List.FindAll(Function(r) r.SelectedFlag).AsReadOnly()
            End Get
        End Property

        ''' <summary>The area the rows are shown in, below the header and inside the scroll bars.</summary>
        Public ReadOnly Property CellsAreaBounds As Rectangle
            Get
                Dim top = CellsTop()
                Dim width = View.ClientSize.Width
                Dim height = View.ClientSize.Height - top
                If View.ScrollBars = ScrollBars.Both AndAlso View.Columns.GetColumnsWidth(DataGridViewElementStates.Visible) > width Then
                    height -= SystemInformation.HorizontalScrollBarHeight
                End If
                If Rows.Count * DefaultRow.Height > height Then width -= SystemInformation.VerticalScrollBarWidth
                Return New Rectangle(0, top, Math.Max(width, 0), Math.Max(height, 0))
            End Get
        End Property

        ''' <summary>
        ''' Both arguments are ignored here, and the height is always the grid font's height for the
        ''' text "Ag" plus 6 pixels. iGrid, by contrast, uses includeCells and includeGroupRows to
        ''' decide whether cells and group rows are measured.
        ''' </summary>
        Public Function GetPreferredRowHeight(includeCells As Boolean, includeGroupRows As Boolean) As Integer
            Return TextRenderer.MeasureText("Ag", Font).Height + 6
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

#End Region

#Region "Filling, grouping and sorting"

        ''' <summary>Replaces the rows with one per record the command returns. Each column takes the
        ''' field of the same name (any letter case); fields without a column are left out. Columns are
        ''' made from the fields only when keepCols is False.</summary>
        Public Sub FillWithData(command As IDbCommand, keepCols As Boolean)
            Using reader = command.ExecuteReader()
                Fill(reader, keepCols)
            End Using
        End Sub

        Public Sub FillWithData(table As DataTable)
            Using reader = table.CreateDataReader()
                Fill(reader, True)
            End Using
        End Sub

        Private Sub Fill(reader As IDataReader, keepCols As Boolean)
            CancelEdit()
            _updating += 1
            Try
                If Not keepCols Then
                    Cols.Clear()
                    For i = 0 To reader.FieldCount - 1
                        Cols.Add(reader.GetName(i), reader.GetName(i))
                    Next
                End If
                Dim fields(Cols.Count - 1) As Integer
                For c = 0 To Cols.Count - 1
                    fields(c) = -1
                    For i = reader.FieldCount - 1 To 0 Step -1
                        If String.Equals(reader.GetName(i), Cols.List(c).Key, StringComparison.OrdinalIgnoreCase) Then fields(c) = i
                    Next
                Next
                Rows.List.Clear()
                While reader.Read()
                    Dim row As New iGRow(Me) With {.IndexCache = Rows.List.Count}
                    For c = 0 To fields.Length - 1
                        If fields(c) >= 0 Then row.GetData(c, True).Value = reader.GetValue(fields(c))
                    Next
                    Rows.List.Add(row)
                    RaiseEvent FillWithDataRowAdded(Me, New iGFillWithDataRowAddedEventArgs(row.IndexCache, reader))
                End While
            Finally
                _updating -= 1
            End Try
            RowsChanged()
            ColumnsChanged()
        End Sub

        ''' <summary>Orders the rows by the GroupObject columns and puts a group row above each group
        ''' (group rows count in Rows, their cells are empty). Rows within a group keep the SortObject order.</summary>
        Public Sub Group()
            Arrange(GroupObject.Items.Count > 0)
        End Sub

        ''' <summary>Orders the rows by the SortObject columns, within their groups if the grid is grouped.</summary>
        Public Sub Sort()
            Arrange(Rows.List.Exists(Function(r) r.IsGroup))
        End Sub

        Private Sub Arrange(grouped As Boolean)
            CancelEdit()
            Dim groupKeys = If(grouped, GroupObject.Items, New List(Of iGSortItem))
            Dim keys = groupKeys.Concat(SortObject.Items).Select(Function(i) (Col:=Cols(i.ColKey), Alpha:=i.SortType = iGSortType.Alpha)).ToList()
            Dim data = Rows.List.FindAll(Function(r) Not r.IsGroup)
            Dim order = Enumerable.Range(0, data.Count).ToList()
            order.Sort(Function(a, b)
                           For Each k In keys
                               Dim c = CompareCells(data(a), data(b), k.Col, k.Alpha)
                               If c <> 0 Then Return c
                           Next
                           Return a.CompareTo(b)
                       End Function)
            Rows.List.Clear()
            Dim previous As iGRow = Nothing
            For Each index In order
                Dim row = data(index)
                Dim broken = previous Is Nothing
                For level = 0 To groupKeys.Count - 1
                    Dim col = keys(level).Col
                    If broken OrElse CompareCells(previous, row, col, False) <> 0 Then
                        broken = True
                        Dim text = CellText(row, col)
                        Rows.List.Add(New iGRow(Me) With {.IsGroup = True, .GroupLevel = level,
                                      .GroupText = $"{col.HeaderText}: {If(text.Length = 0, "(none)", text)}"})
                    End If
                Next
                Rows.List.Add(row)
                previous = row
            Next
            RowsChanged()
        End Sub

        Private Function CompareCells(a As iGRow, b As iGRow, col As iGCol, alpha As Boolean) As Integer
            If alpha Then Return StringComparer.CurrentCultureIgnoreCase.Compare(CellText(a, col), CellText(b, col))
            Return CompareValues(a.GetData(col.Index, False)?.Value, b.GetData(col.Index, False)?.Value)
        End Function

        Private Shared Function CompareValues(a As Object, b As Object) As Integer
            Dim aNull = a Is Nothing OrElse TypeOf a Is DBNull, bNull = b Is Nothing OrElse TypeOf b Is DBNull
            If aNull OrElse bNull Then Return If(aNull, 0, 1) - If(bNull, 0, 1)
            If TypeOf a Is String OrElse TypeOf b Is String Then
                Return StringComparer.CurrentCultureIgnoreCase.Compare(a.ToString(), b.ToString())
            End If
            If a.GetType() Is b.GetType() AndAlso TypeOf a Is IComparable Then Return DirectCast(a, IComparable).CompareTo(b)
            Try
                Return Convert.ToDouble(a).CompareTo(Convert.ToDouble(b))
            Catch ex As Exception
                Return String.CompareOrdinal(a.ToString(), b.ToString())
            End Try
        End Function

        ''' <summary>Moves (or copies) rows to a position, as iGDragDropManager drops them; they end up selected.</summary>
        Friend Sub MoveRows(moving As List(Of iGRow), index As Integer, copy As Boolean)
            CancelEdit()
            moving = moving.Where(Function(r) Rows.List.Contains(r)).OrderBy(Function(r) r.Index).ToList()
            If moving.Count = 0 Then Return
            If copy Then
                moving = moving.Select(Function(r) r.Copy()).ToList()
            Else
                index -= moving.Where(Function(r) r.Index < index).Count()
                Rows.List.RemoveAll(Function(r) moving.Contains(r))
            End If
            Rows.List.ForEach(Sub(r) r.SelectedFlag = False)
            Rows.List.InsertRange(Math.Min(Math.Max(index, 0), Rows.List.Count), moving)
            moving.ForEach(Sub(r) r.SelectedFlag = True)
            _curRow = moving(0)
            RowsChanged()
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub

#End Region

#Region "Current cell and selection"

        Public Sub SetCurRow(rowIndex As Integer)
            SetCurrent(Rows(rowIndex), If(_curCol, Cols.List.Find(Function(c) c.Shown)))
        End Sub

        Public Sub SetCurCell(rowIndex As Integer, colKey As String)
            SetCurrent(Rows(rowIndex), Cols(colKey))
        End Sub

        ''' <summary>Makes a cell current; its row becomes the one selected row.</summary>
        Private Sub SetCurrent(row As iGRow, col As iGCol)
            CommitEdit()
            Dim rowChanged = row IsNot _curRow
            _curRow = row
            _curCol = col
            Dim selectionChanged = False
            For Each r In Rows.List
                Dim selected = r Is row AndAlso Not r.IsGroup
                If r.SelectedFlag <> selected Then
                    r.SelectedFlag = selected
                    selectionChanged = True
                End If
            Next
            ApplySelection()
            ScrollToRow(row.Index)
            If rowChanged Then RaiseEvent CurRowChanged(Me, EventArgs.Empty)
            If selectionChanged Then RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub

        Friend Sub SetRowSelected(row As iGRow, value As Boolean)
            If row.IsGroup OrElse row.SelectedFlag = value Then Return
            If value AndAlso _selectionMode = iGSelectionMode.One Then Rows.List.ForEach(Sub(r) r.SelectedFlag = False)
            row.SelectedFlag = value
            ApplySelection()
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Shows the model's current cell and selection in the view.</summary>
        Private Sub ApplySelection()
            If _updating > 0 OrElse View.RowCount <> Rows.Count Then Return
            _syncing = True
            Try
                Dim col = If(_curCol IsNot Nothing AndAlso _curCol.Shown, _curCol, Cols.List.Find(Function(c) c.Shown))
                If _curRow IsNot Nothing AndAlso col IsNot Nothing Then
                    If View.CurrentCellAddress <> New Point(col.Index, _curRow.Index) Then View.CurrentCell = View(col.Index, _curRow.Index)
                ElseIf View.CurrentCell IsNot Nothing Then
                    View.CurrentCell = Nothing
                End If
                View.ClearSelection()
                For Each r In Rows.List
                    If r.SelectedFlag Then View.Rows(r.Index).Selected = True
                Next
            Finally
                _syncing = False
            End Try
        End Sub

        ''' <summary>The view changed its selection or current cell: from a person's input it is taken
        ''' once the input is handled; otherwise (the view resetting itself) the model's is shown again.</summary>
        Private Sub View_SelectionChanged(sender As Object, e As EventArgs)
            If _syncing Then Return
            If View.UserInput > 0 Then
                _viewChanged = True
            ElseIf Not _restorePending AndAlso View.IsHandleCreated Then
                _restorePending = True
                View.BeginInvoke(New Action(Sub()
                                                _restorePending = False
                                                ApplySelection()
                                            End Sub))
            End If
        End Sub

        Private Sub View_UserInputDone(sender As Object, e As EventArgs)
            If Not _viewChanged AndAlso _toggleRow Is Nothing Then Return
            _viewChanged = False
            Dim address = View.CurrentCellAddress
            Dim row = If(address.Y >= 0 AndAlso address.Y < Rows.Count, Rows.List(address.Y), Nothing)
            If address.X >= 0 AndAlso address.X < Cols.Count Then _curCol = Cols.List(address.X)
            Dim rowChanged = row IsNot Nothing AndAlso row IsNot _curRow AndAlso Not row.IsGroup
            If rowChanged Then _curRow = row
            Dim selected As New HashSet(Of Integer)
            For Each viewRow As DataGridViewRow In View.SelectedRows
                selected.Add(viewRow.Index)
            Next
            Dim toggled = _toggleRow IsNot Nothing
            If toggled Then
                ' With MultiSimple a plain click adds its row to the selection or takes it out.
                selected = New HashSet(Of Integer)(_downSelection.Select(Function(r) r.Index))
                If Not selected.Remove(_toggleRow.Index) Then selected.Add(_toggleRow.Index)
                _toggleRow = Nothing
            End If
            Dim changed = False
            For Each r In Rows.List
                Dim s = selected.Contains(r.Index) AndAlso Not r.IsGroup
                If s <> r.SelectedFlag Then
                    r.SelectedFlag = s
                    changed = True
                End If
            Next
            If toggled OrElse Rows.List.Exists(Function(r) r.IsGroup AndAlso selected.Contains(r.Index)) Then ApplySelection()
            If rowChanged Then RaiseEvent CurRowChanged(Me, EventArgs.Empty)
            If changed Then RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub

#End Region

#Region "Model to view"

        Friend Sub Redraw()
            If _updating = 0 Then View.Invalidate()
        End Sub

        Friend Sub RowsChanged()
            For i = 0 To Rows.List.Count - 1
                Rows.List(i).IndexCache = i
            Next
            If _curRow IsNot Nothing AndAlso (_curRow.IndexCache >= Rows.Count OrElse Rows.List(_curRow.IndexCache) IsNot _curRow) Then _curRow = Nothing
            If _editRow IsNot Nothing AndAlso Not Rows.List.Contains(_editRow) Then CancelEdit()
            RefreshView()
        End Sub

        Friend Sub ColumnsChanged()
            If _updating > 0 Then Return
            _syncing = True
            Try
                If View.ColumnCount <> Cols.Count Then
                    View.RowCount = 0
                    View.Columns.Clear()
                    For Each c In Cols.List
                        View.Columns.Add(New DataGridViewTextBoxColumn With {.SortMode = DataGridViewColumnSortMode.NotSortable, .MinimumWidth = 2})
                    Next
                End If
                For i = 0 To Cols.Count - 1
                    Dim c = Cols.List(i), viewCol = View.Columns(i)
                    viewCol.HeaderText = c.HeaderText
                    viewCol.Visible = c.Shown
                    If c.Shown Then viewCol.Width = Math.Max(c.Width, 2)
                    viewCol.HeaderCell.Style.Alignment = If(c.ColHdrStyle.TextAlign = iGContentAlignment.MiddleRight,
                        DataGridViewContentAlignment.MiddleRight, DataGridViewContentAlignment.MiddleLeft)
                Next
            Finally
                _syncing = False
            End Try
            RefreshView()
        End Sub

        Private Sub RefreshView()
            If _updating > 0 Then Return
            Dim count = If(View.ColumnCount = 0, 0, Rows.Count)
            If View.RowCount <> count Then
                _syncing = True
                Try
                    View.RowCount = count
                Finally
                    _syncing = False
                End Try
            End If
            If _autoResize Then FitColumns()
            ApplySelection()
            View.Invalidate()
        End Sub

        Friend Sub RowHeightChanged()
            View.RowTemplate.Height = DefaultRow.Height
            If View.RowCount = 0 Then Return
            Dim count = View.RowCount
            _syncing = True
            Try
                View.RowCount = 0
                View.RowCount = count
            Finally
                _syncing = False
            End Try
            ApplySelection()
        End Sub

        ''' <summary>Sizes each shown column to its header and the text of its cells.</summary>
        Friend Sub FitColumns()
            If _updating > 0 OrElse View.ColumnCount <> Cols.Count Then Return
            _syncing = True
            Try
                For Each col In Cols.List
                    If Not col.Shown Then Continue For
                    Dim width = TextRenderer.MeasureText(col.HeaderText, Font).Width + 12
                    For i = 0 To Math.Min(Rows.Count, 500) - 1
                        Dim row = Rows.List(i)
                        If row.IsGroup Then Continue For
                        Dim extra = If(CellFlags(row, col).HasFlag(iGCellTypeFlags.HasEllipsisButton), 20, 0)
                        Dim image = row.GetData(col.Index, False)?.ImageIndex
                        If _imageList IsNot Nothing AndAlso image.HasValue AndAlso image.Value >= 0 Then extra += _imageList.ImageSize.Width + 2
                        width = Math.Max(width, TextRenderer.MeasureText(CellText(row, col), Font).Width + 10 + extra)
                    Next
                    col.SetShownWidth(width)
                    View.Columns(col.Index).Width = width
                Next
            Finally
                _syncing = False
            End Try
        End Sub

        Private Sub View_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs)
            If Not _syncing AndAlso e.Column.Index < Cols.Count Then Cols.List(e.Column.Index).SetShownWidth(e.Column.Width)
        End Sub

        Private Function CellsTop() As Integer
            Return If(View.ColumnHeadersVisible, View.ColumnHeadersHeight, 0)
        End Function

        Friend Function RowTop(index As Integer) As Integer
            If index >= 0 AndAlso index < View.RowCount Then
                Dim shown = View.GetRowDisplayRectangle(index, False)
                If shown.Height > 0 Then Return shown.Top
            End If
            Return CellsTop() + (index - Math.Max(View.FirstDisplayedScrollingRowIndex, 0)) * DefaultRow.Height
        End Function

        Friend Function RowIndexFromY(y As Integer) As Integer
            If y < CellsTop() Then Return -1
            For i = Math.Max(View.FirstDisplayedScrollingRowIndex, 0) To View.RowCount - 1
                Dim r = View.GetRowDisplayRectangle(i, False)
                If r.Height = 0 Then Exit For
                If y >= r.Top AndAlso y < r.Bottom Then Return i
            Next
            Return -1
        End Function

        Friend Function CellBounds(rowIndex As Integer, colIndex As Integer) As Rectangle
            If rowIndex < 0 OrElse rowIndex >= View.RowCount OrElse colIndex >= View.ColumnCount Then Return Rectangle.Empty
            Return View.GetCellDisplayRectangle(colIndex, rowIndex, False)
        End Function

        Friend Sub ScrollToRow(index As Integer)
            If index < 0 OrElse index >= View.RowCount Then Return
            Dim first = View.FirstDisplayedScrollingRowIndex
            Dim shown = View.DisplayedRowCount(False)
            If first < 0 OrElse index < first Then
                ScrollToTop(index)
            ElseIf index >= first + shown Then
                ScrollToTop(index - Math.Max(shown, 1) + 1)
            End If
        End Sub

        Friend Sub ScrollToTop(index As Integer)
            If View.RowCount = 0 Then Return
            View.FirstDisplayedScrollingRowIndex = Math.Min(Math.Max(index, 0), View.RowCount - 1)
        End Sub

        Protected Overrides Sub OnInvalidated(e As InvalidateEventArgs)
            MyBase.OnInvalidated(e)
            View.Invalidate(e.InvalidRect)
        End Sub

        Protected Overrides Sub OnBackColorChanged(e As EventArgs)
            MyBase.OnBackColorChanged(e)
            _backSet = True
            View.BackgroundColor = BackColor
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            View.Focus()
        End Sub

#End Region

#Region "Cell settings and painting"

        Friend Function CellType(row As iGRow, col As iGCol) As iGCellType
            Dim t = If(row.GetData(col.Index, False)?.Type, 0)
            If t = 0 Then t = col.CellStyle.Type
            Return If(t = 0, iGCellType.Text, t)
        End Function

        Friend Function CellFlags(row As iGRow, col As iGCol) As iGCellTypeFlags
            Return If(row.GetData(col.Index, False)?.TypeFlags, col.CellStyle.TypeFlags)
        End Function

        Friend Function CellDropDown(row As iGRow, col As iGCol) As iGDropDownList
            Return TryCast(If(row.GetData(col.Index, False)?.DropDown, col.CellStyle.DropDownControl), iGDropDownList)
        End Function

        ''' <summary>What a cell shows: its drop-down item's text, else its value through the format string.</summary>
        Friend Function CellText(row As iGRow, col As iGCol) As String
            Dim data = row.GetData(col.Index, False)
            Dim value = data?.Value
            Dim list = CellDropDown(row, col)
            Dim item = list?.FindItem(value)
            If item IsNot Nothing Then Return item.Text
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            Dim format = If(data?.FormatString, col.CellStyle.FormatString)
            Dim text As String
            Try
                text = If(String.IsNullOrEmpty(format), value.ToString(), String.Format(format, value))
            Catch ex As FormatException
                text = value.ToString()
            End Try
            If CellFlags(row, col).HasFlag(iGCellTypeFlags.Password) Then Return New String("*"c, text.Length)
            Return text
        End Function

        Friend Shared Function CheckStateOf(value As Object) As iGCheckState
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return iGCheckState.Unchecked
            If TypeOf value Is iGCheckState Then Return DirectCast(value, iGCheckState)
            Dim isChecked As Boolean
            If TypeOf value Is String Then
                If Not Boolean.TryParse(CStr(value), isChecked) Then Return iGCheckState.Unchecked
            Else
                isChecked = Convert.ToDouble(value) <> 0
            End If
            Return If(isChecked, iGCheckState.Checked, iGCheckState.Unchecked)
        End Function

        Private Shared Function EllipsisBounds(cell As Rectangle) As Rectangle
            Dim width = Math.Min(18, cell.Width)
            Return New Rectangle(cell.Right - width - 1, cell.Top + 1, width, cell.Height - 3)
        End Function

        Private Sub View_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse e.RowIndex >= Rows.Count OrElse e.ColumnIndex >= Cols.Count Then Return
            e.Handled = True
            Dim g = e.Graphics, bounds = e.CellBounds
            Dim row = Rows.List(e.RowIndex), col = Cols.List(e.ColumnIndex)
            If row.IsGroup Then
                g.FillRectangle(SystemBrushes.Control, bounds)
                Return
            End If
            Dim data = row.GetData(col.Index, False)
            Dim enabled = data Is Nothing OrElse data.Enabled <> iGBool.False
            Dim selected = row.SelectedFlag AndAlso col.IncludeInSelect
            Dim back = If(Not data?.BackColor.IsEmpty, data.BackColor, If(Not row.CellStyle.BackColor.IsEmpty, row.CellStyle.BackColor,
                       If(Not col.CellStyle.BackColor.IsEmpty, col.CellStyle.BackColor, If(Not _cellBack.IsEmpty, _cellBack, If(_backSet, BackColor, SystemColors.Window)))))
            Dim fore = If(Not row.CellStyle.ForeColor.IsEmpty, row.CellStyle.ForeColor, If(Not col.CellStyle.ForeColor.IsEmpty, col.CellStyle.ForeColor,
                       If(Not _cellFore.IsEmpty, _cellFore, ForeColor)))
            If selected Then
                back = SystemColors.Highlight
                fore = SystemColors.HighlightText
            End If
            If Not enabled Then fore = SystemColors.GrayText
            Using brush As New SolidBrush(back)
                g.FillRectangle(brush, bounds)
            End Using
            Dim mode = GridLines.Mode
            Using pen As New Pen(SystemColors.ControlLight)
                If mode = iGGridLinesMode.Horizontal OrElse mode = iGGridLinesMode.Both Then
                    pen.DashStyle = GridLines.Horizontal.DashStyle
                    g.DrawLine(pen, bounds.Left, bounds.Bottom - 1, bounds.Right - 1, bounds.Bottom - 1)
                End If
                If mode = iGGridLinesMode.Vertical OrElse mode = iGGridLinesMode.Both Then
                    pen.DashStyle = GridLines.Vertical.DashStyle
                    g.DrawLine(pen, bounds.Right - 1, bounds.Top, bounds.Right - 1, bounds.Bottom - 1)
                End If
            End Using
            Dim content = Rectangle.Inflate(bounds, -2, 0)
            If CellFlags(row, col).HasFlag(iGCellTypeFlags.HasEllipsisButton) Then
                Dim button = EllipsisBounds(bounds)
                ControlPaint.DrawButton(g, button, ButtonState.Normal)
                TextRenderer.DrawText(g, "...", Font, button, SystemColors.ControlText, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                content.Width -= button.Width + 1
            End If
            If CellType(row, col) = iGCellType.Check Then
                Dim box As New Rectangle(content.X + (content.Width - 13) \ 2, content.Y + (content.Height - 13) \ 2, 13, 13)
                Dim state = If(CheckStateOf(data?.Value) = iGCheckState.Checked, ButtonState.Checked, ButtonState.Normal)
                ControlPaint.DrawCheckBox(g, box, If(enabled, state, state Or ButtonState.Inactive))
            Else
                If _imageList IsNot Nothing AndAlso data IsNot Nothing AndAlso data.ImageIndex >= 0 AndAlso data.ImageIndex < _imageList.Images.Count Then
                    Dim size = _imageList.ImageSize
                    g.DrawImage(_imageList.Images(data.ImageIndex), content.X, content.Y + (content.Height - size.Height) \ 2, size.Width, size.Height)
                    content.X += size.Width + 2
                    content.Width -= size.Width + 2
                End If
                Dim flags = TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix Or
                    If(col.CellStyle.TextAlign = iGContentAlignment.MiddleRight, TextFormatFlags.Right, TextFormatFlags.Left)
                TextRenderer.DrawText(g, CellText(row, col), Font, content, fore, flags)
            End If
            ' FocusRect is not consulted here, so the outline is drawn whenever RowMode is off,
            ' even when FocusRect is False. iGrid leaves the focus rectangle out when FocusRect is
            ' False.
            If Not RowMode AndAlso row Is _curRow AndAlso col Is _curCol Then ControlPaint.DrawFocusRectangle(g, Rectangle.Inflate(bounds, -1, -1))
        End Sub

        Private Sub View_RowPostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs)
            If e.RowIndex >= Rows.Count OrElse Not Rows.List(e.RowIndex).IsGroup Then Return
            Dim row = Rows.List(e.RowIndex), bounds = e.RowBounds
            e.Graphics.FillRectangle(SystemBrushes.Control, bounds)
            e.Graphics.DrawLine(SystemPens.ControlDark, bounds.Left, bounds.Bottom - 1, bounds.Right, bounds.Bottom - 1)
            If _groupFont Is Nothing OrElse Not _groupFont.FontFamily.Equals(Font.FontFamily) OrElse _groupFont.Size <> Font.Size Then _groupFont = New Font(Font, FontStyle.Bold)
            Dim text As New Rectangle(bounds.X + 4 + row.GroupLevel * 16, bounds.Y, bounds.Width, bounds.Height)
            TextRenderer.DrawText(e.Graphics, row.GroupText, _groupFont, text, SystemColors.ControlText,
                                  TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.NoPrefix)
        End Sub

#End Region

#Region "Mouse and keyboard"

        Private Sub View_BeforeMouseDown(sender As Object, e As MouseEventArgs)
            If _customEdit Then
                _customEdit = False
                RaiseEvent QuitCustomEdit(Me, EventArgs.Empty)
            End If
            Dim hit = View.HitTest(e.X, e.Y)
            _downRow = If(e.Button = MouseButtons.Left, hit.RowIndex, -1)
            _downPoint = e.Location
            _downWasCurrent = _curRow IsNot Nothing AndAlso _curRow.Index = hit.RowIndex AndAlso _curCol IsNot Nothing AndAlso _curCol.Index = hit.ColumnIndex
            _downSelection = Rows.List.FindAll(Function(r) r.SelectedFlag)
            _toggleRow = If(_selectionMode = iGSelectionMode.MultiSimple AndAlso e.Button = MouseButtons.Left AndAlso ModifierKeys = Keys.None AndAlso
                hit.RowIndex >= 0 AndAlso hit.RowIndex < Rows.Count AndAlso Not Rows.List(Math.Max(hit.RowIndex, 0)).IsGroup, Rows.List(Math.Max(hit.RowIndex, 0)), Nothing)
        End Sub

        Private Function DataCell(rowIndex As Integer, colIndex As Integer, ByRef row As iGRow, ByRef col As iGCol) As Boolean
            If rowIndex < 0 OrElse colIndex < 0 OrElse rowIndex >= Rows.Count OrElse colIndex >= Cols.Count Then Return False
            row = Rows.List(rowIndex)
            col = Cols.List(colIndex)
            Return Not row.IsGroup
        End Function

        Private Sub View_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs)
            Dim row As iGRow = Nothing, col As iGCol = Nothing
            If e.Button <> MouseButtons.Left OrElse Not DataCell(e.RowIndex, e.ColumnIndex, row, col) Then Return
            If CellFlags(row, col).HasFlag(iGCellTypeFlags.HasEllipsisButton) AndAlso
                EllipsisBounds(CellBounds(row.Index, col.Index)).Contains(_downPoint) Then
                RaiseEvent CellEllipsisButtonClick(Me, New iGEllipsisButtonClickEventArgs(row.Index, col.Index))
                Return
            End If
            RaiseEvent CellClick(Me, New iGCellClickEventArgs(row.Index))
            Dim data = row.GetData(col.Index, False)
            If CellType(row, col) = iGCellType.Check Then
                ToggleCheck(row, col)
            ElseIf _downWasCurrent OrElse If(data?.SingleClickEdit, iGBool.NotSet) = iGBool.True OrElse col.CellStyle.SingleClickEdit = iGBool.True Then
                BeginEdit(row, col)
            End If
        End Sub

        Private Sub View_CellMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs)
            Dim row As iGRow = Nothing, col As iGCol = Nothing
            If e.Button <> MouseButtons.Left OrElse Not DataCell(e.RowIndex, e.ColumnIndex, row, col) Then Return
            RaiseEvent CellDoubleClick(Me, New iGCellDoubleClickEventArgs(row.Index))
            If CellType(row, col) <> iGCellType.Check AndAlso Not (CellFlags(row, col).HasFlag(iGCellTypeFlags.HasEllipsisButton) AndAlso
                EllipsisBounds(CellBounds(row.Index, col.Index)).Contains(_downPoint)) AndAlso row.Index >= 0 Then BeginEdit(row, col)
        End Sub

        Private Sub View_MouseMove(sender As Object, e As MouseEventArgs)
            If e.Button <> MouseButtons.Left OrElse _downRow < 0 OrElse _editRow IsNot Nothing Then Return
            Dim drag = SystemInformation.DragSize
            If Math.Abs(e.X - _downPoint.X) <= drag.Width AndAlso Math.Abs(e.Y - _downPoint.Y) <= drag.Height Then Return
            Dim index = _downRow
            _downRow = -1
            If index >= Rows.Count OrElse Rows.List(index).IsGroup Then Return
            If DragManager IsNot Nothing Then
                DragManager.StartDrag(Me, index)
            Else
                RaiseEvent StartDragCell(Me, New iGStartDragCellEventArgs(index))
            End If
        End Sub

        Private Sub View_KeyDown(sender As Object, e As KeyEventArgs)
            OnKeyDown(e)
            If e.Handled OrElse _curRow Is Nothing OrElse _curCol Is Nothing OrElse _curRow.IsGroup Then Return
            If e.KeyCode = Keys.F2 Then
                BeginEdit(_curRow, _curCol)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Space AndAlso CellType(_curRow, _curCol) = iGCellType.Check Then
                ToggleCheck(_curRow, _curCol)
                e.Handled = True
            End If
        End Sub

        ''' <summary>Typing starts editing the current cell; in a read-only grid with search-as-type it
        ''' moves to the first row whose text in the current column starts with what was typed.</summary>
        Private Sub View_KeyPress(sender As Object, e As KeyPressEventArgs)
            OnKeyPress(e)
            If e.Handled OrElse Char.IsControl(e.KeyChar) OrElse _curCol Is Nothing Then Return
            If Not [ReadOnly] Then
                If _curRow IsNot Nothing AndAlso Not _curRow.IsGroup AndAlso CellType(_curRow, _curCol) = iGCellType.Text AndAlso
                    CellDropDown(_curRow, _curCol) Is Nothing Then BeginEdit(_curRow, _curCol, e.KeyChar.ToString())
            ElseIf SearchAsType.Mode <> iGSearchAsTypeMode.None Then
                If (Date.Now - _searchTime).TotalSeconds > 1.5 Then _search = ""
                _searchTime = Date.Now
                _search &= e.KeyChar
                Dim found = Rows.List.Find(Function(r) Not r.IsGroup AndAlso CellText(r, _curCol).StartsWith(_search, StringComparison.CurrentCultureIgnoreCase))
                If found IsNot Nothing Then SetCurrent(found, _curCol)
            End If
            e.Handled = True
        End Sub

        Private Sub View_Scroll(sender As Object, e As ScrollEventArgs)
            CommitEdit()
            If _customEdit Then
                _customEdit = False
                RaiseEvent QuitCustomEdit(Me, EventArgs.Empty)
            End If
        End Sub

#End Region

#Region "Editing"

        Public Sub RequestEditCurCell()
            BeginEdit(_curRow, _curCol)
        End Sub

        Public Sub CommitEditCurCell()
            CommitEdit()
        End Sub

        ''' <summary>PasteCurrentItem commits the clipboard's text to the current cell of an editable grid.</summary>
        Public Sub PerformAction(action As iGActions)
            ' Every action except PasteCurrentItem does nothing in this stub, whereas iGrid's
            ' PerformAction carries out each iGActions value it defines.
            If action <> iGActions.PasteCurrentItem OrElse [ReadOnly] OrElse _curRow Is Nothing OrElse _curCol Is Nothing Then Return
            If Not CanEdit(_curRow, _curCol) OrElse Not Clipboard.ContainsText() Then Return
            Dim text = Clipboard.GetText()
            Commit(_curRow, _curCol, text, ValueFromText(text, _curRow.GetData(_curCol.Index, False)?.Value))
        End Sub

        Private Function CanEdit(row As iGRow, col As iGCol) As Boolean
            If [ReadOnly] OrElse row Is Nothing OrElse col Is Nothing OrElse row.IsGroup OrElse row.Index < 0 OrElse Not col.Shown Then Return False
            If row.GetData(col.Index, False)?.Enabled = iGBool.False Then Return False
            Return CellType(row, col) = iGCellType.Check OrElse CellDropDown(row, col) IsNot Nothing OrElse
                Not CellFlags(row, col).HasFlag(iGCellTypeFlags.NoTextEdit)
        End Function

        Private Sub ToggleCheck(row As iGRow, col As iGCol)
            If Not CanEdit(row, col) Then Return
            Dim value = CheckStateOf(row.GetData(col.Index, False)?.Value) <> iGCheckState.Checked
            Commit(row, col, value.ToString(), value)
        End Sub

        ''' <summary>Opens the cell's editor after RequestEdit: its drop-down list, or a text box.</summary>
        Private Sub BeginEdit(row As iGRow, col As iGCol, Optional typed As String = Nothing)
            If row Is _editRow AndAlso col Is _editCol Then Return
            CommitEdit()
            If _editRow IsNot Nothing OrElse Not CanEdit(row, col) OrElse CellType(row, col) = iGCellType.Check Then Return
            Dim request As New iGRequestEditEventArgs(row.Index, col.Index)
            RaiseEvent RequestEdit(Me, request)
            If Not request.DoDefault Then
                _customEdit = True
                Return
            End If
            ScrollToRow(row.Index)
            Dim bounds = CellBounds(row.Index, col.Index)
            If bounds.Width <= 0 OrElse bounds.Height <= 0 Then Return
            If CellFlags(row, col).HasFlag(iGCellTypeFlags.HasEllipsisButton) Then bounds.Width -= EllipsisBounds(bounds).Width + 1
            _editRow = row
            _editCol = col
            Dim list = CellDropDown(row, col)
            If list IsNot Nothing Then
                ShowList(list, bounds)
            Else
                ShowTextEditor(bounds, typed)
            End If
        End Sub

        Private Sub ShowTextEditor(bounds As Rectangle, typed As String)
            If _textEditor Is Nothing Then
                _textEditor = New TextBox With {.AutoSize = False, .Visible = False}
                AddHandler _textEditor.KeyDown, AddressOf Editor_KeyDown
                AddHandler _textEditor.Leave, Sub() If Not _committing Then CommitEdit()
                Controls.Add(_textEditor)
            End If
            Dim value = _editRow.GetData(_editCol.Index, False)?.Value
            _textEditor.PasswordChar = If(CellFlags(_editRow, _editCol).HasFlag(iGCellTypeFlags.Password), "*"c, ControlChars.NullChar)
            _textEditor.Text = If(typed, If(value Is Nothing OrElse TypeOf value Is DBNull, "", value.ToString()))
            _textEditor.Bounds = bounds
            _textEditor.Visible = True
            _textEditor.BringToFront()
            _textEditor.Focus()
            If typed Is Nothing Then _textEditor.SelectAll() Else _textEditor.SelectionStart = _textEditor.TextLength
        End Sub

        Private Sub Editor_KeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Tab Then
                e.SuppressKeyPress = True
                CommitEdit()
            ElseIf e.KeyCode = Keys.Escape Then
                e.SuppressKeyPress = True
                CancelEdit()
            End If
        End Sub

        Private Sub ShowList(source As iGDropDownList, bounds As Rectangle)
            If _list Is Nothing Then
                _list = New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
                _listForm = New Form With {.FormBorderStyle = FormBorderStyle.None, .ShowInTaskbar = False, .StartPosition = FormStartPosition.Manual}
                _listForm.Controls.Add(_list)
                AddHandler _list.MouseClick, Sub() CommitEdit()
                AddHandler _list.KeyDown, Sub(s, e)
                                              If e.KeyCode = Keys.Enter Then CommitEdit()
                                              If e.KeyCode = Keys.Escape Then CancelEdit()
                                          End Sub
                AddHandler _listForm.Deactivate, Sub() If Not _committing AndAlso _listSource IsNot Nothing Then CancelEdit()
            End If
            _listSource = source
            _list.Font = Font
            _list.Items.Clear()
            For Each item In source.Items.List
                _list.Items.Add(If(item.Text, ""))
            Next
            _list.SelectedIndex = source.Items.List.IndexOf(source.FindItem(_editRow.GetData(_editCol.Index, False)?.Value))
            Dim size As New Size(Math.Max(bounds.Width, 120), Math.Min(Math.Max(source.Items.List.Count, 1) * _list.ItemHeight + 6, 240))
            _listForm.Bounds = New Rectangle(View.PointToScreen(New Point(bounds.Left, bounds.Bottom)), size)
            _listForm.Show(FindForm())
            _list.Focus()
        End Sub

        Private Sub CommitEdit()
            If _editRow Is Nothing OrElse _committing Then Return
            If _listSource IsNot Nothing Then
                If _list.SelectedIndex < 0 Then
                    CancelEdit()
                    Return
                End If
                Dim item = _listSource.Items.List(_list.SelectedIndex)
                If _listSource.FindItem(_editRow.GetData(_editCol.Index, False)?.Value) IsNot item Then _listSource.OnSelectedItemChanged(item)
                Commit(_editRow, _editCol, item.Text, item.Value)
            ElseIf _textEditor IsNot Nothing AndAlso _textEditor.Visible Then
                Dim text = _textEditor.Text
                Commit(_editRow, _editCol, text, ValueFromText(text, _editRow.GetData(_editCol.Index, False)?.Value))
            End If
        End Sub

        ''' <summary>Text typed into a cell takes the type of the value it replaces, where it converts.</summary>
        Private Shared Function ValueFromText(text As String, old As Object) As Object
            If old Is Nothing OrElse TypeOf old Is DBNull OrElse TypeOf old Is String Then Return text
            If text.Length = 0 Then Return Nothing
            Try
                Return TypeDescriptor.GetConverter(old.GetType()).ConvertFromString(text)
            Catch ex As Exception
                Return text
            End Try
        End Function

        ''' <summary>The commit cycle: BeforeCommitEdit may accept, reject (the editor stays open) or
        ''' revert (the old value stays); an accepted value is stored and AfterCommitEdit raised.</summary>
        Private Sub Commit(row As iGRow, col As iGCol, text As String, value As Object)
            _committing = True
            Try
                Dim before As New iGBeforeCommitEditEventArgs(row.Index, col.Index, text, value)
                RaiseEvent BeforeCommitEdit(Me, before)
                If before.Result = iGEditResult.Reject AndAlso row Is _editRow AndAlso _textEditor IsNot Nothing AndAlso _textEditor.Visible Then
                    _textEditor.Focus()
                    Return
                End If
                EndEditors()
                If before.Result = iGEditResult.Accept Then
                    row.GetData(col.Index, True).Value = value
                    Redraw()
                    RaiseEvent AfterCommitEdit(Me, New iGAfterCommitEditEventArgs(row.Index, col.Index))
                End If
            Finally
                _committing = False
            End Try
        End Sub

        Private Sub CancelEdit()
            Dim wasCommitting = _committing
            _committing = True
            EndEditors()
            _committing = wasCommitting
        End Sub

        Private Sub EndEditors()
            _editRow = Nothing
            _editCol = Nothing
            If _textEditor IsNot Nothing AndAlso _textEditor.Visible Then
                Dim hadFocus = _textEditor.Focused
                _textEditor.Visible = False
                If hadFocus Then View.Focus()
            End If
            If _listSource IsNot Nothing Then
                _listSource = Nothing
                _listForm.Hide()
                FindForm()?.Activate()
                View.Focus()
            End If
        End Sub

#End Region

    End Class

End Namespace
