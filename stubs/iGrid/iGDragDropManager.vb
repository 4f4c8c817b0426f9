' Stand-in for 10Tec iGrid.NET (TenTec.Windows.iGridLib.iGDragDropManager): lets a person drag the
' selected rows of a managed grid to another place in it (moved, or copied with Ctrl held when
' AllowCopy is set). The grid's row order afterwards is what the program reads back.

Namespace TenTec.Windows.iGridLib

    Public Class iGDragDropManager
        Private _dropIndex As Integer = -1

        Public Property AllowMoveWithinOneGrid As Boolean
        Public Property AllowCopy As Boolean
        ''' <summary>True lets rows be dropped between other rows; False only at the end.</summary>
        Public Property AllowInsert As Boolean = True
        Public Property AllowMove As Boolean = True

        Private Class DraggedRows
            Public Grid As iGrid
            Public Rows As List(Of iGRow)
        End Class

        ''' <summary>asSource lets rows be dragged out of the grid, asTarget lets them be dropped on it.</summary>
        Public Sub Manage(grid As iGrid, asSource As Boolean, asTarget As Boolean)
            If asSource Then grid.DragManager = Me
            If Not asTarget Then Return
            grid.AllowDrop = True
            AddHandler grid.DragOver, AddressOf Grid_DragOver
            AddHandler grid.DragDrop, AddressOf Grid_DragDrop
            AddHandler grid.DragLeave, Sub(s, e) ShowDropIndex(DirectCast(s, iGrid), -1)
            AddHandler grid.Paint, AddressOf Grid_Paint
        End Sub

        Friend Sub StartDrag(grid As iGrid, rowIndex As Integer)
            Dim rows = grid.SelectedRows.ToList()
            If Not rows.Contains(grid.Rows(rowIndex)) Then rows = New List(Of iGRow) From {grid.Rows(rowIndex)}
            grid.DoDragDrop(New DataObject(GetType(DraggedRows).FullName, New DraggedRows With {.Grid = grid, .Rows = rows}),
                            DragDropEffects.Move Or DragDropEffects.Copy)
        End Sub

        Private Function Effect(grid As iGrid, e As DragEventArgs) As DragDropEffects
            Dim dragged = TryCast(e.Data.GetData(GetType(DraggedRows).FullName), DraggedRows)
            If dragged Is Nothing OrElse dragged.Grid IsNot grid Then Return DragDropEffects.None
            If AllowCopy AndAlso (e.KeyState And 8) <> 0 Then Return DragDropEffects.Copy
            If AllowMove AndAlso AllowMoveWithinOneGrid Then Return DragDropEffects.Move
            Return DragDropEffects.None
        End Function

        ''' <summary>Where rows dropped at client y go: before the row under the upper half, after it under the lower half.</summary>
        Private Function DropIndex(grid As iGrid, y As Integer) As Integer
            If Not AllowInsert Then Return grid.Rows.Count
            Dim top, height As Integer
            Dim row = grid.Rows.FromY(y, top, height)
            If row Is Nothing Then Return If(y < grid.CellsAreaBounds.Top, 0, grid.Rows.Count)
            Return If(y < top + height \ 2, row.Index, row.Index + 1)
        End Function

        Private Sub Grid_DragOver(sender As Object, e As DragEventArgs)
            Dim grid = DirectCast(sender, iGrid)
            e.Effect = Effect(grid, e)
            ShowDropIndex(grid, If(e.Effect = DragDropEffects.None, -1, DropIndex(grid, grid.PointToClient(New Point(e.X, e.Y)).Y)))
        End Sub

        Private Sub Grid_DragDrop(sender As Object, e As DragEventArgs)
            Dim grid = DirectCast(sender, iGrid)
            Dim index = _dropIndex
            ShowDropIndex(grid, -1)
            Dim effect = Me.Effect(grid, e)
            If effect = DragDropEffects.None OrElse index < 0 Then Return
            Dim dragged = DirectCast(e.Data.GetData(GetType(DraggedRows).FullName), DraggedRows)
            grid.MoveRows(dragged.Rows, index, effect = DragDropEffects.Copy)
        End Sub

        Private Sub ShowDropIndex(grid As iGrid, index As Integer)
            If index = _dropIndex Then Return
            _dropIndex = index
            grid.Invalidate()
        End Sub

        Private Sub Grid_Paint(sender As Object, e As PaintEventArgs)
            Dim grid = DirectCast(sender, iGrid)
            If _dropIndex < 0 OrElse grid.Rows.Count = 0 Then Return
            Dim y = If(_dropIndex < grid.Rows.Count, grid.Rows(_dropIndex).Y, grid.Rows(grid.Rows.Count - 1).Y + grid.DefaultRow.Height)
            e.Graphics.FillRectangle(SystemBrushes.Highlight, New Rectangle(0, y - 1, grid.Width, 3))
        End Sub
    End Class

End Namespace
