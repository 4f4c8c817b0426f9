''' <summary>
''' Adds, renames and deletes message categories and sets each one's volume offset, the level in dB
''' its messages are played at. Each edit is written to message_categories as soon as it is made.
''' </summary>
Public Class NonMusicCategoryManager
    ''' <summary>
    ''' Receives the exception of each failed statement; the handler that made the call then goes
    ''' on.
    ''' </summary>
    Private Logger As Logger = LogManager.GetLogger("Message categories")

    ''' <summary>
    ''' Rebuilds the grid from scratch, sorted by name. It runs on load and after each add and
    ''' delete, so row indexes taken before a call do not hold after it.
    ''' </summary>
    Private Sub LoadCategories()
        GridCategories.Rows.Clear()
        Using con As New SqlConnection
            If Open_Database_Connection(con) Then
                Using cmd As New SqlCommand("SELECT Id, Name, VolumeOffset FROM message_categories ORDER BY Name ASC", con)
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            ' Rows.Add fills cells by column position, so the grid's first three
                            ' columns must be ColId, ColName and ColVolumeOffset, in that order.
                            GridCategories.Rows.Add(reader("Id"), reader("Name"), reader("VolumeOffset"))
                        End While
                    End Using
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Writes the row's name and volume offset back.
    ''' </summary>
    Private Sub SaveCategory(rowIndex As Integer)
        ' Reads both editable cells of the row, so an edit to either one rewrites the name and the
        ' offset together.
        Dim row As DataGridViewRow = GridCategories.Rows(rowIndex)

        Using con As New SqlConnection
            If Open_Database_Connection(con) Then
                Using cmd As New SqlCommand("UPDATE message_categories SET Name = @Name, VolumeOffset = @VolumeOffset WHERE Id = @Id", con)
                    ' The name is trimmed before it is stored: " News " is saved as "News".
                    cmd.Parameters.AddWithValue("@Name", Convert.ToString(row.Cells("ColName").Value).Trim)
                    ' CellValidating has already refused text that Double.TryParse cannot read, so
                    ' "-3.5" arrives here as -3.5.
                    cmd.Parameters.AddWithValue("@VolumeOffset", Convert.ToDouble(row.Cells("ColVolumeOffset").Value))
                    ' The Id cell holds the Guid loaded from the table, or the one made by Add,
                    ' and picks the row to update.
                    cmd.Parameters.AddWithValue("@Id", row.Cells("ColId").Value)
                    Try
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        Logger.Error(ex)
                    End Try
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Loading only fills the grid; all writes happen as cells are edited or rows added and
    ''' deleted.
    ''' </summary>
    Private Sub NonMusicCategoryManager_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadCategories()
    End Sub

    ''' <summary>
    ''' A blank name or an offset that is not a number is taken back to the value it had.
    ''' </summary>
    Private Sub GridCategories_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles GridCategories.CellValidating
        Dim volumeOffset As Double
        ' Only ColName and ColVolumeOffset are checked. Double.TryParse follows the current
        ' culture, so the decimal separator it accepts depends on that culture.
        If (GridCategories.Columns(e.ColumnIndex).Name = "ColName" AndAlso Convert.ToString(e.FormattedValue).Trim.Length = 0) OrElse
           (GridCategories.Columns(e.ColumnIndex).Name = "ColVolumeOffset" AndAlso Not Double.TryParse(Convert.ToString(e.FormattedValue), volumeOffset)) Then
            ' CancelEdit puts the cell back to its value from before the edit, and e.Cancel then
            ' keeps that cell current.
            GridCategories.CancelEdit()
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Fires for each edit that ends, even when the value is unchanged, so each one costs one
    ''' UPDATE.
    ''' </summary>
    Private Sub GridCategories_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles GridCategories.CellEndEdit
        SaveCategory(e.RowIndex)
    End Sub

    ''' <summary>
    ''' The new category takes the table's default volume offset and is put in edit mode for its
    ''' name.
    ''' </summary>
    Private Sub ToolStripButtonAdd_Click(sender As Object, e As EventArgs) Handles ToolStripButtonAdd.Click
        ' The Id is made here rather than by the database so the new row can be found again after
        ' the grid is reloaded.
        Dim newId As Guid = Guid.NewGuid
        Using con As New SqlConnection
            If Open_Database_Connection(con) Then
                ' VolumeOffset is left out, so the column's default fills it.
                Using cmd As New SqlCommand("INSERT INTO message_categories (Id, Name, CreationMachine) VALUES (@Id, @Name, @CreationMachine)", con)
                    cmd.Parameters.AddWithValue("@Id", newId)
                    cmd.Parameters.AddWithValue("@Name", "New category")
                    cmd.Parameters.AddWithValue("@CreationMachine", Environment.MachineName)
                    Try
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        Logger.Error(ex)
                    End Try
                End Using
            End If
        End Using

        ' The row is found by its Id because the name sort can place it anywhere in the grid.
        LoadCategories()
        For Each row As DataGridViewRow In GridCategories.Rows
            ' Guid.Equals(Object) compares against the boxed cell value and is False for anything
            ' that is not an equal Guid.
            If newId.Equals(row.Cells("ColId").Value) Then
                GridCategories.CurrentCell = row.Cells("ColName")
                ' BeginEdit(True) selects the cell's text, so typing replaces "New category";
                ' ending that edit then saves through CellEndEdit.
                GridCategories.BeginEdit(True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The category's messages are kept and left without a category; its import folders go with
    ''' it.
    ''' </summary>
    Private Sub ToolStripButtonDelete_Click(sender As Object, e As EventArgs) Handles ToolStripButtonDelete.Click
        ' With no current row there is nothing to delete.
        If GridCategories.CurrentRow Is Nothing Then Exit Sub
        Dim row As DataGridViewRow = GridCategories.CurrentRow

        If MsgBox($"Delete category '{row.Cells("ColName").Value}'?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Delete category") = MsgBoxResult.Yes Then
            Using con As New SqlConnection
                If Open_Database_Connection(con) Then
                    Using transaction As SqlTransaction = con.BeginTransaction()
                        ' Messages are unlinked first, so no message still refers to the category
                        ' when its row is deleted; both statements share the transaction.
                        For Each sSql In {"UPDATE messages SET fk_message_categories_id = NULL WHERE fk_message_categories_id = @Id",
                                          "DELETE FROM message_categories WHERE Id = @Id"}
                            Using cmd As New SqlCommand(sSql, con, transaction)
                                cmd.Parameters.AddWithValue("@Id", row.Cells("ColId").Value)
                                Try
                                    cmd.ExecuteNonQuery()
                                Catch ex As Exception
                                    Logger.Error(ex)
                                End Try
                            End Using
                        Next
                        ' Commits the unlink and the delete together.
                        transaction.Commit()
                    End Using
                End If
            End Using
            ' Runs only after Yes; the reload drops the deleted row from the grid.
            LoadCategories()
        End If
    End Sub

    ''' <summary>
    ''' Each edit is saved as soon as it ends, so closing has nothing left to write.
    ''' </summary>
    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

End Class
