' Shows the schedule table as an editable grid, grouped by zone and then day, with drop-down lists
' of channels and, when bNonMusicEnabled is set, message wheels. On load the two lists are filled
' first, then the columns are built, and then loadSchedule fills the rows from the ViewSchedule
' stored procedure and moves each day number into AuxValue behind a readable label. Any committed
' cell edit sets RequiresSave, which leads to a save prompt on closing, and saveGrid writes the
' rows back inside one transaction. Deleting removes the selected rows from the database and then
' from the grid, and the add and copy dialogs are each followed by a full reload.
Imports System.Data.SqlClient
Imports NLog
Imports TenTec.Windows.iGridLib

Public Class frmSetTimeController
    ReadOnly _logger As Logger = LogManager.GetLogger("Channel Scheduler")
    ''' <summary>
    ''' Set only by IGrid1_AfterCommitEdit and read only in FormClosing; nothing here resets it, so
    ''' after the first committed edit the close prompt appears even if the copy tool has already
    ''' saved.
    ''' </summary>
    Dim RequiresSave As Boolean = False

    ''' <summary>
    ''' Writes each grid row that has an ID back to its schedule record, reusing one parameterised
    ''' UPDATE for every row inside a single transaction. Nothing happens when the grid has no rows
    ''' or Open_Database_Connection reports failure.
    ''' </summary>
    Private Sub saveGrid()
        _logger.Info("Saving Channel Schedule")
        If (IGrid1.Rows.Count > 0) Then
            Dim thisConnection As New SqlConnection
            If (Open_Database_Connection(thisConnection)) Then
                Using thisTransaction = thisConnection.BeginTransaction
                    Dim sql_query = "UPDATE schedule 
                                                SET dow = @dow, 
                                                    startminute = @startmin, 
                                                    fk_channel_Id = @fk_channel_id, 
                                                    fk_wheel_Id = @fk_wheel_id 
                                                    WHERE Id = @Id"
                    Using sqlCommand As New SqlCommand(sql_query, thisConnection, thisTransaction)
                        sqlCommand.Prepare()
                        ' The five parameters are created once, and only their values change for
                        ' each row.
                        sqlCommand.Parameters.Add(New SqlParameter("@dow", SqlDbType.Int))
                        sqlCommand.Parameters.Add(New SqlParameter("@startmin", SqlDbType.Int))
                        sqlCommand.Parameters.Add(New SqlParameter("@fk_channel_id", SqlDbType.UniqueIdentifier))
                        sqlCommand.Parameters.Add(New SqlParameter("@Id", SqlDbType.UniqueIdentifier))
                        sqlCommand.Parameters.Add(New SqlParameter("@fk_wheel_id", SqlDbType.UniqueIdentifier))
                        For Each aRow As iGRow In IGrid1.Rows
                            ' Rows with an empty ID cell produce no UPDATE.
                            If Not (aRow.Cells("ID").Value Is Nothing) Then
                                ' The day is read from AuxValue because loadSchedule replaces the
                                ' cell's Value with a label such as "(3) Wednesday", which is not
                                ' an integer.
                                sqlCommand.Parameters("@dow").Value = aRow.Cells("dow").AuxValue
                                sqlCommand.Parameters("@startmin").Value = aRow.Cells("startminute").Value
                                sqlCommand.Parameters("@fk_channel_id").Value = aRow.Cells("fk_channel_id").Value
                                sqlCommand.Parameters("@Id").Value = aRow.Cells("Id").Value
                                ' setupGrid creates the fk_wheel_id column only when
                                ' bNonMusicEnabled is True, so when it is off the wheel link is
                                ' written as NULL rather than read from a cell.
                                If (bNonMusicEnabled) Then
                                    sqlCommand.Parameters("@fk_wheel_id").Value = aRow.Cells("fk_wheel_id").Value
                                Else
                                    sqlCommand.Parameters("@fk_wheel_id").Value = DBNull.Value
                                End If
                                ' Each execute has its own Try, so a row the database rejects is
                                ' logged and the loop moves on to the next row.
                                Try
                                    sqlCommand.ExecuteNonQuery()
                                Catch ex As Exception
                                    _logger.Error(ex)
                                End Try
                            End If
                        Next
                    End Using
                    Try
                        ' The commit runs even when some row updates failed. A failed commit is
                        ' logged and thrown on to the caller, which then does not go on as saved.
                        thisTransaction.Commit()
                    Catch ex As Exception
                        _logger.Error(ex)
                        Throw
                    End Try
                End Using
                Try
                    ' A failure to close is only logged, because the transaction has already been
                    ' committed at this point.
                    thisConnection.Close()
                Catch e As SqlException
                    _logger.Error(e)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the grid columns. The other methods read cells by these keys, so renaming a key means
    ''' changing those reads as well.
    ''' </summary>
    Private Sub setupGrid()
        '1. Setup the zone grid

        _logger.Info("Setting up schedule grid")

        With IGrid1
            ' Id, FriendlyName and player are hidden, but FriendlyName still drives the first
            ' grouping level set below.
            .Cols.Add("Id", "Id").Visible = False
            .Cols.Add("FriendlyName", "Zone").Visible = False
            .Cols.Add("player", "Zone").Visible = False

            With .Cols.Add("dow", "Day", 60)
            End With
            With .Cols.Add("startminute", "Start Minute", 50)
                .CellStyle.Type = iGCellType.Text
                ' Pads the start minute to four digits, so 90 shows as 0090.
                .CellStyle.FormatString = "{0:0000}"
            End With

            With .Cols.Add("fk_channel_id", "Playlist Channel", 200)
                .CellStyle.DropDownControl = IGDropDownList1
            End With

            If bNonMusicEnabled = True Then
                With .Cols.Add("fk_wheel_id", "Wheel", 200)
                    .CellStyle.DropDownControl = IGDropDownList_NonMusic
                End With
            End If

            .GridLines.Mode = iGGridLinesMode.None
            .RowMode = True
            .Header.AllowPress = False
            ' Rows are grouped by zone and then by day, and sorted by start minute within each
            ' group. loadSchedule calls Sort and Group after filling so these settings take
            ' effect.
            .GroupObject.Add("FriendlyName")
            .GroupObject.Add("dow")
            .SortObject.Add("startminute")
        End With
    End Sub

    ''' <summary>
    ''' Refills the wheel drop-down with a leading "None" entry whose value is DBNull, followed by
    ''' every message wheel ordered by name. Choosing "None" puts DBNull in the cell, which saveGrid
    ''' writes as NULL. The "None" entry is present even when the connection cannot be opened.
    ''' </summary>
    Private Sub openWheelList()
        Dim DataSet1 As New DataSet
        Dim SQLQuery As String

        SQLQuery = "SELECT Id, Name from message_wheels ORDER BY Name ASC"

        IGDropDownList_NonMusic.Items.Clear()
        IGDropDownList_NonMusic.Items.Add(DBNull.Value, "None")

        Using openConn As New SqlConnection
            If (Open_Database_Connection(openConn)) Then
                Dim myAdapter As New SqlDataAdapter(SQLQuery, openConn)
                myAdapter.Fill(DataSet1)
                For Each oRow As DataRow In DataSet1.Tables(0).Rows
                    IGDropDownList_NonMusic.Items.Add(oRow("Id"), oRow("Name"))
                Next
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Refills the channel drop-down with every channel's ID and name in alphabetical order. Unlike
    ''' the wheel list, it offers no empty choice, and it stays empty if the connection cannot be
    ''' opened.
    ''' </summary>
    Private Sub LoadChannelList()
        Dim SQLQuery As String
        SQLQuery = "SELECT Id, Name FROM channel ORDER BY Name ASC"

        IGDropDownList1.Items.Clear()
        Using openConn As New SqlConnection
            If (Open_Database_Connection(openConn)) Then
                Dim myadapter As New SqlDataAdapter(SQLQuery, openConn)
                Dim DataSet1 As New DataSet
                myadapter.Fill(DataSet1)
                If DataSet1.Tables(0).Rows.Count > 0 Then
                    For Each oRow As DataRow In DataSet1.Tables(0).Rows
                        IGDropDownList1.Items.Add(oRow("ID"), oRow("Name"))
                    Next
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Fills the grid from the ViewSchedule stored procedure, then swaps each numeric day for a
    ''' label. For example, dow 3 becomes AuxValue 3 with the text "(3) Wednesday". The number
    ''' prefix keeps the labels in Monday-to-Sunday order when compared as text.
    ''' </summary>
    Private Sub loadSchedule()
        _logger.Info("Loading schedule to grid")
        Dim openConnection As New SqlClient.SqlConnection
        If (Open_Database_Connection(openConnection)) Then
            Using Sqlcommand As New SqlCommand("ViewSchedule", openConnection)
                Sqlcommand.CommandType = CommandType.StoredProcedure
                IGrid1.FillWithData(Sqlcommand, True)

                For Each oRow As iGRow In IGrid1.Rows
                    ' A dow outside 1 to 7 keeps its numeric Value and is given no AuxValue.
                    If oRow.Cells("dow").Value = 1 Then
                        oRow.Cells("dow").AuxValue = 1
                        oRow.Cells("dow").Value = "(1) Monday"
                    ElseIf oRow.Cells("dow").Value = 2 Then
                        oRow.Cells("dow").AuxValue = 2
                        oRow.Cells("dow").Value = "(2) Tuesday"
                    ElseIf oRow.Cells("dow").Value = 3 Then
                        oRow.Cells("dow").AuxValue = 3
                        oRow.Cells("dow").Value = "(3) Wednesday"
                    ElseIf oRow.Cells("dow").Value = 4 Then
                        oRow.Cells("dow").AuxValue = 4
                        oRow.Cells("dow").Value = "(4) Thursday"
                    ElseIf oRow.Cells("dow").Value = 5 Then
                        oRow.Cells("dow").AuxValue = 5
                        oRow.Cells("dow").Value = "(5) Friday"
                    ElseIf oRow.Cells("dow").Value = 6 Then
                        oRow.Cells("dow").AuxValue = 6
                        oRow.Cells("dow").Value = "(6) Saturday"
                    ElseIf oRow.Cells("dow").Value = 7 Then
                        oRow.Cells("dow").AuxValue = 7
                        oRow.Cells("dow").Value = "(7) Sunday"
                    End If
                Next
                ' Sorting and grouping run after the labels are in place, so the day groups are
                ' built on the labelled values.
                IGrid1.Sort()
                IGrid1.Group()


            End Using

            openConnection.Close()
        End If
    End Sub

    ''' <summary>
    ''' Asks only when an edit has been committed; No closes without saving. An exception from a
    ''' failed commit in saveGrid propagates out of this handler.
    ''' </summary>
    Private Sub frmSetTimeController_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyClass.FormClosing
        If RequiresSave Then
            Dim response = MsgBox("Save changes to schedule?", vbYesNo + vbQuestion, "Save?")
            If (response = vbYes) Then
                saveGrid()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Lists first, then columns, then rows: loadSchedule fills cells under the column keys that
    ''' setupGrid creates.
    ''' </summary>
    Private Sub frmSetTimeController_Load(sender As Object, e As EventArgs) Handles Me.Load
        LoadChannelList()
        openWheelList()
        setupGrid()
        loadSchedule()
    End Sub

    ''' <summary>
    ''' Deletes every selected row from the schedule table in one transaction, then removes the same
    ''' rows from the grid. A row whose DELETE fails is logged and still removed from the grid. If
    ''' the connection cannot be opened, the list stays empty and no grid rows are removed.
    ''' </summary>
    Private Sub DeleteScheduleItem()

        ' A Yes/No box with an information icon, so only No cancels.
        If MsgBox("Delete selected channel schedules", MsgBoxStyle.YesNo + MsgBoxStyle.Information, "Delete schedule") = vbNo Then Exit Sub
        _logger.Info("Deleting channel schedules (user confirmed OK on messagebox)")
        ' Step 1. Delete all selected rows from the DB

        Dim rowsToDelete As ArrayList = New ArrayList
        If (IGrid1.Rows.Count > 0) Then
            Dim thisConnection As New SqlConnection
            If (Open_Database_Connection(thisConnection)) Then
                Dim thisTransaction = thisConnection.BeginTransaction
                For Each aRow As iGRow In IGrid1.SelectedRows
                    Dim sql_query = "DELETE FROM schedule WHERE id = @ID"
                    Using sqlCommand As New SqlCommand(sql_query, thisConnection, thisTransaction)
                        ' The ID cell value is passed as a parameter, so the DELETE matches
                        ' exactly one schedule ID per selected row.
                        sqlCommand.Parameters.AddWithValue("@ID", aRow.Cells("ID").Value)
                        Try
                            sqlCommand.ExecuteNonQuery()
                        Catch ex As Exception
                            _logger.Error(ex)
                        End Try

                    End Using
                    ' Step 2. Remove the rows from the grid - can't do this here as it breaks the loop.  So get a list of row indexes to delete and delete them when we've finished deleting from the DB
                    rowsToDelete.Add(aRow.Index)

                Next
                thisTransaction.Commit()
                thisConnection.Close()
            End If

            ' Remove from the highest index down so the remaining indexes stay valid
            rowsToDelete.Sort()
            rowsToDelete.Reverse()
            For Each rowno As Integer In rowsToDelete
                IGrid1.Rows.RemoveAt(rowno)
            Next
        End If



    End Sub

    ''' <summary>
    ''' The only place RequiresSave is set; it fires once per committed cell edit.
    ''' </summary>
    Private Sub IGrid1_AfterCommitEdit(sender As Object, e As iGAfterCommitEditEventArgs) Handles IGrid1.AfterCommitEdit
        RequiresSave = True
    End Sub

    Private Sub IGrid1_CellClick(sender As Object, e As iGCellClickEventArgs) Handles IGrid1.CellClick
        ' Delete is enabled only for rows that loadSchedule gave a day number of 1 or more.
        If IGrid1.Cells(e.RowIndex, "dow").AuxValue >= 1 Then
            ToolStripButtonDelete.Enabled = True
        Else
            ToolStripButtonDelete.Enabled = False
        End If
    End Sub

    Private Sub IGrid1_Click(sender As Object, e As EventArgs) Handles IGrid1.Click
    End Sub

    ''' <summary>
    ''' Opens frmNewScheduleItem modally, then reloads the whole schedule so the grid reflects the
    ''' database once the dialog closes.
    ''' </summary>
    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        Dim f As New frmNewScheduleItem
        f.ShowDialog()
        loadSchedule()
    End Sub

    Private Sub ToolStripButtonDelete_Click(sender As Object, e As EventArgs) Handles ToolStripButtonDelete.Click
        DeleteScheduleItem()
    End Sub

    ''' <summary>
    ''' Saves the grid before opening DialogCopyDay so the copy tool works from the database with
    ''' the current edits. If the commit throws, neither the following log line nor the dialog is
    ''' reached.
    ''' </summary>
    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        _logger.Info("Launching schedule copy tool, save schedule first")
        saveGrid()
        _logger.Info("Schedule saved OK, now open copy tool dialog")

        Dim f As New DialogCopyDay
        f.ShowDialog()
        loadSchedule()

    End Sub
End Class
