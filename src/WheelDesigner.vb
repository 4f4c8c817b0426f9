' Edits message wheels, where each wheel is an ordered list of spokes. A spoke with a null
' category is a music row that can carry a song condition; any other category makes it a message
' row with a channel. When the form is shown, four drop-down lists are filled, the grid's columns
' are built with those lists attached, and the wheel combo is bound last. Choosing a wheel reloads
' its spokes into the grid, and per-row handlers colour and lock cells by category. Saving
' replaces every spoke of the selected wheel in one transaction, numbering positions by grid
' order.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports NLog
Imports TenTec.Windows.iGridLib

Public Class WheelDesigner
    ''' <summary>
    ''' Each of these drop-down lists is attached to one grid column in setupWheelGrid, and each
    ''' carries a DBNull item so a cell can be set back to null.
    ''' </summary>
    Private ReadOnly _comboMessageCategories As New iGDropDownList
    Private ReadOnly _comboChannels As New iGDropDownList
    Private ReadOnly _comboOperators As New iGDropDownList
    Private ReadOnly _comboSongColumns As New iGDropDownList
    ''' <summary>
    ''' Lets rows be dragged to new places within IGrid1, and the resulting row order is the order
    ''' ButtonSave_Click saves as Position.
    ''' </summary>
    Private _dragDropManager As New iGDragDropManager
    Private bLoading As Boolean = False
    ''' <summary>
    ''' Failures from spoke deletes, inserts and wheel add or delete are written here under the
    ''' "WheelManager" logger name.
    ''' </summary>
    Private Logger As Logger = LogManager.GetLogger("WheelManager")

    ''' <summary>
    ''' Each stored value equals its shown text, so ConditionColumn holds the column name itself,
    ''' e.g. "UserDef3", and the final DBNull item shows blank and stores null.
    ''' </summary>
    Private Sub LoadSongColumns()
        _comboSongColumns.Items.Add("Title", "Title")
        _comboSongColumns.Items.Add("Artist1", "Artist1")
        _comboSongColumns.Items.Add("Artist2", "Artist2")
        _comboSongColumns.Items.Add("Artist3", "Artist3")
        _comboSongColumns.Items.Add("AudioFileName", "AudioFileName")
        _comboSongColumns.Items.Add("UserDef1", "UserDef1")
        _comboSongColumns.Items.Add("UserDef2", "UserDef2")
        _comboSongColumns.Items.Add("UserDef3", "UserDef3")
        _comboSongColumns.Items.Add("UserDef4", "UserDef4")
        _comboSongColumns.Items.Add("UserDef5", "UserDef5")
        _comboSongColumns.Items.Add("UserDef6", "UserDef6")
        _comboSongColumns.Items.Add("UserDef7", "UserDef7")
        _comboSongColumns.Items.Add("UserDef8", "UserDef8")
        _comboSongColumns.Items.Add("UserDef9", "UserDef9")
        _comboSongColumns.Items.Add("UserDef10", "UserDef10")

        _comboSongColumns.Items.Add(DBNull.Value, "")
    End Sub

    ''' <summary>
    ''' Operators are stored as Int16 codes 0 to 4. For example, choosing "CONTAINS" writes 4 to
    ''' ConditionOperator, and the blank item writes null.
    ''' </summary>
    Private Sub LoadOperatorCombo()
        _comboOperators.Items.Add(Convert.ToInt16(0), "=")
        _comboOperators.Items.Add(Convert.ToInt16(1), "NOT")
        _comboOperators.Items.Add(Convert.ToInt16(2), ">")
        _comboOperators.Items.Add(Convert.ToInt16(3), "<")
        _comboOperators.Items.Add(Convert.ToInt16(4), "CONTAINS")

        _comboOperators.Items.Add(DBNull.Value, "")
    End Sub

    Private Sub LoadWheelList()
        Dim strSQL As String = "SELECT * FROM message_wheels ORDER BY Name ASC"
        Dim wheels As New SortedList()
        Using mySQLConnection As New SqlConnection
            If Open_Database_Connection(mySQLConnection) Then
                Using adapter As New SqlDataAdapter(strSQL, mySQLConnection)
                    Using Data As New DataSet
                        adapter.Fill(Data)
                        For Each row As DataRow In Data.Tables(0).Rows
                            ' SortedList keeps its entries ordered by key, here the Id rather than
                            ' the SQL name order, and Add throws if an Id repeats.
                            wheels.Add(row.Item("Id"), row.Item("Name"))
                        Next
                    End Using
                End Using
            End If
        End Using
        ' With no rows the combo is not rebound, so binding only happens when at least one wheel
        ' exists.
        If wheels.Count > 0 Then
            comboWheels.DisplayMember = "Value"
            comboWheels.ValueMember = "Key"
            comboWheels.Enabled = True
            ' A BindingSource over the SortedList exposes each entry with Key and Value, which is
            ' why DisplayMember and ValueMember name them. Assigning DataSource last can raise
            ' SelectedIndexChanged, which loads the first wheel's spokes.
            comboWheels.DataSource = New BindingSource(wheels, Nothing)
        End If
    End Sub


    Private Sub LoadMusicChannelCombo()
        Using mySQLConnection As New SqlConnection
            If Open_Database_Connection(mySQLConnection) Then
                Using Command As New SqlCommand("SELECT Id, Name FROM channel WHERE Id <> '00000000-0000-0000-0000-000000000000' ORDER BY Name ASC", mySQLConnection)
                    _comboChannels.FillWithData(Command, "Id", "Name")
                End Using
                ' "_Default" is appended after the query rows and stores null in fk_channel_Id. It
                ' is added only when the connection opened.
                _comboChannels.Items.Add(DBNull.Value, "_Default")
            End If
        End Using
    End Sub

    Private Sub LoadMessageCategoryCombo()
        ' Clearing first keeps a repeat call from duplicating entries.
        _comboMessageCategories.Items.Clear()
        Using mySQLConnection As New SqlConnection
            If Open_Database_Connection(mySQLConnection) Then
                Using Command As New SqlCommand("SELECT Id, Name FROM message_categories ORDER BY Name ASC", mySQLConnection)
                    _comboMessageCategories.FillWithData(Command, "Id", "Name")
                End Using
            End If
        End Using
        ' Added even when the connection fails, so the list always holds at least the null "*
        ' Music *" entry, the value that marks a spoke as a music row.
        _comboMessageCategories.Items.Add(DBNull.Value, "* Music *")
    End Sub

    ''' <summary>
    ''' Replaces the grid's rows with the given wheel's spokes in Position order, and
    ''' IGrid1_FillWithDataRowAdded styles each loaded row. Query or fill errors show a message box.
    ''' </summary>
    Private Sub openSpokes(ID As Guid)
        Dim SpokesData As New DataSet
        Dim strSQL As String = "SELECT * FROM message_wheel_spokes WHERE fk_message_wheel_id = @ID ORDER BY Position ASC"
        Dim mySQLConnection As New SqlConnection



        ' Cleared before the connection opens, so a failed connection leaves an empty grid rather
        ' than the previous wheel's spokes.
        IGrid1.Rows.Clear()

        IGrid1.Cols("fk_message_categories_id").CellStyle.DropDownControl = _comboMessageCategories


        If Open_Database_Connection(mySQLConnection) Then
            Dim myCommand As New SqlCommand(strSQL, mySQLConnection)

            myCommand.Parameters.Add(New SqlParameter("@ID", ID))
            Dim myAdapter As New SqlDataAdapter(myCommand)
            Try
                myAdapter.Fill(SpokesData)
                IGrid1.FillWithData(SpokesData.Tables(0))
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            mySQLConnection.Close()
        End If
    End Sub

    ''' <summary>
    ''' Column keys are the message_wheel_spokes column names. openSpokes fills the grid from that
    ''' table, and ButtonSave_Click reads cells back by these same keys.
    ''' </summary>
    Private Sub setupWheelGrid()
        Dim cols = IGrid1.Cols

        ' Hidden, and never read on save, since every saved spoke gets a new Guid.
        cols.Add("Id", "ID", 0).Visible = False
        cols.Add("fk_message_categories_id", "Message category").CellStyle.DropDownControl = _comboMessageCategories
        cols.Add("fk_channel_Id", "Channel").CellStyle.DropDownControl = _comboChannels
        cols.Add("ConditionColumn", "Condition").CellStyle.DropDownControl = _comboSongColumns
        cols.Add("ConditionArgs", "Condition Args")
        cols.Add("ConditionOperator", "Condition Operator").CellStyle.DropDownControl = _comboOperators
        cols.Add("ConditionPrevious", "Previous").CellStyle.Type = iGCellType.Check
        With IGrid1
            .ReadOnly = False
            .DefaultRow.Height = .GetPreferredRowHeight(True, False)
            .RowMode = True
            .AutoResizeCols = True
            .GridLines.Mode = iGGridLinesMode.Both
        End With

        _dragDropManager.AllowMoveWithinOneGrid = True
        _dragDropManager.AllowCopy = False
        _dragDropManager.AllowInsert = True
        _dragDropManager.AllowMove = True
        _dragDropManager.Manage(IGrid1, True, True)

    End Sub

    Private Sub WheelDesigner_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Runs on the caller's connection and transaction, so the delete is undone if a later insert
    ''' fails. Errors are logged and rethrown so they reach the caller's rollback.
    ''' </summary>
    Private Sub DeleteOldSpokes(ID As Guid, mySQLConnection As SqlConnection, trans As SqlTransaction)
        Dim strSQL As String = "DELETE FROM message_wheel_spokes WHERE fk_message_wheel_id = @ID"
        Using Command = New SqlCommand(strSQL, mySQLConnection, trans)
            Command.Parameters.Add(New SqlParameter("@ID", ID))
            Try
                Command.ExecuteNonQuery()
            Catch ex As Exception
                Logger.Error(ex)
                Throw
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' The old spokes are deleted in the transaction below, with the inserts, so a failed save is
    ''' rolled back whole and shown in a message box, and the stored spokes are kept.
    ''' </summary>
    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        Dim Position As Integer = 0
        ' SelectedValue is the bound entry's Key, converted to Guid here; each insert reads
        ' SelectedValue again for the wheel column.
        Dim WheelID As Guid = comboWheels.SelectedValue

        Dim mySQLConnection As New SqlConnection
        If Open_Database_Connection(mySQLConnection) Then
            ' One transaction covers the delete and all the inserts. An insert that throws
            ' SqlException is logged, and nothing of the save is committed.
            Dim trans As SqlTransaction = mySQLConnection.BeginTransaction
            Try
                DeleteOldSpokes(WheelID, mySQLConnection, trans)
                ' Rows are saved in grid order, so Position runs 0, 1, 2 down the grid. For
                ' example, after the third row is dragged to the top, it is stored with Position
                ' 0.
                For Each row As iGRow In IGrid1.Rows
                    Dim strSQL As String = "INSERT INTO message_wheel_spokes 
                                        (Id, fk_message_wheel_id, fk_message_categories_id, fk_channel_Id, 
                                        Position, ConditionColumn, ConditionArgs, ConditionPrevious, ConditionOperator) 
                                        VALUES (@Id, @fk_message_wheel_id, @fk_message_categories_id, @fk_channel_Id, 
                                        @Position, @ConditionColumn, @ConditionArgs, @ConditionPrevious, @ConditionOperator)"
                    Using spokeCommand = New SqlCommand(strSQL, mySQLConnection, trans)
                        ' Each save writes fresh Ids, so spoke Ids change every time a wheel is
                        ' saved.
                        spokeCommand.Parameters.Add(New SqlParameter("@Id", Guid.NewGuid))
                        spokeCommand.Parameters.Add(New SqlParameter("@fk_message_wheel_id", comboWheels.SelectedValue))
                        spokeCommand.Parameters.Add(New SqlParameter("@fk_message_categories_id", row.Cells("fk_message_categories_id").Value))
                        spokeCommand.Parameters.Add(New SqlParameter("@fk_channel_Id", row.Cells("fk_channel_Id").Value))
                        spokeCommand.Parameters.Add(New SqlParameter("@ConditionColumn", row.Cells("ConditionColumn").Value))
                        spokeCommand.Parameters.Add(New SqlParameter("@ConditionArgs", row.Cells("ConditionArgs").Value))
                        spokeCommand.Parameters.Add(New SqlParameter("@ConditionPrevious", row.Cells("ConditionPrevious").Value))
                        spokeCommand.Parameters.Add(New SqlParameter("@ConditionOperator", row.Cells("ConditionOperator").Value))
                        spokeCommand.Parameters.Add(New SqlParameter("@Position", Position))
                        Position = Position + 1
                        Try
                            spokeCommand.ExecuteNonQuery()
                        Catch Sqlex As SqlException
                            Logger.Error(Sqlex)
                            Throw
                        End Try
                    End Using

                Next
                trans.Commit()
            Catch ex As Exception
                ' Any exception, from the delete or any insert, lands here. The grid is not
                ' reloaded, so it still shows the unsaved edits after the rollback.
                trans.Rollback()
                MsgBox(ex.Message)
            End Try
            mySQLConnection.Close()
        End If


    End Sub


    Private Sub comboWheels_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboWheels.SelectedIndexChanged
        ' The count check avoids reading SelectedValue while the combo has no items.
        If comboWheels.Items.Count > 0 Then
            openSpokes(comboWheels.SelectedValue)
        End If

    End Sub

    Private Sub comboWheels_TextUpdate(sender As Object, e As EventArgs)

    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        ' InputBox returns an empty string when cancelled or cleared, so the Length check skips
        ' the insert in both cases.
        Dim NewWheelText = InputBox("Enter the title of the new wheel", "New Wheel", "New Wheel")
        If NewWheelText.Length > 0 Then
            ' The new Id is passed to the query in its string form.
            Dim NewWheelID = Guid.NewGuid.ToString
            Dim strSQL As String = "INSERT INTO message_wheels (Id, Name) VALUES (@ID, @Name)"
            Using mySQLConnection = New SqlConnection
                If Open_Database_Connection(mySQLConnection) Then
                    Using Command = New SqlCommand(strSQL, mySQLConnection)
                        Command.Parameters.Add(New SqlParameter("@ID", NewWheelID))
                        Command.Parameters.Add(New SqlParameter("@Name", NewWheelText))
                        Try
                            Command.ExecuteNonQuery()
                        Catch ex As Exception
                            ' A failed insert is only logged, with no message to the user, and the
                            ' list is reloaded anyway.
                            Logger.Error(ex)
                        End Try
                    End Using
                End If
            End Using
            LoadWheelList()
        End If

    End Sub


    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        If comboWheels.Items.Count > 0 Then
            Dim WheelText As String = comboWheels.Text
            ' Captured before the prompt, and this Id of the wheel shown in the combo is the one
            ' deleted.
            Dim WheelID As Guid = comboWheels.SelectedValue
            Dim Answer = MsgBox($"Please confirm you want to delete the '{WheelText}' wheel?", vbYesNo Or vbQuestion, "Delete Wheel?")
            If Answer = vbYes Then
                Dim strSQL As String = "DELETE FROM message_wheels WHERE Id = @ID"
                Using mySQLConnection = New SqlConnection
                    If Open_Database_Connection(mySQLConnection) Then
                        Using Command = New SqlCommand(strSQL, mySQLConnection)
                            Command.Parameters.Add(New SqlParameter("@ID", WheelID))
                            Try
                                Command.ExecuteNonQuery()
                            Catch ex As Exception
                                ' As with adding, a failed delete is only logged.
                                Logger.Error(ex)
                            End Try
                        End Using
                    End If
                End Using
                ' LoadWheelList rebinds only when at least one wheel remains.
                LoadWheelList()
            End If
        End If
    End Sub

    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        ' A new spoke starts as a music row: null category and channel, white, channel locked,
        ' conditions editable and null. This matches the state IGrid1_AfterCommitEdit gives when
        ' the category is committed as null.
        Dim item As iGRow = IGrid1.Rows.Add

        item.Cells("Id").Value = Guid.Empty
        item.Cells("fk_message_categories_id").Value = DBNull.Value
        item.Cells("fk_channel_Id").Value = DBNull.Value
        item.CellStyle.BackColor = Color.White

        item.Cells("fk_Channel_id").Enabled = iGBool.False
        item.Cells("ConditionOperator").Enabled = iGBool.True
        item.Cells("ConditionColumn").Enabled = iGBool.True
        item.Cells("ConditionArgs").Enabled = iGBool.True
        item.Cells("ConditionPrevious").Enabled = iGBool.True

        item.Cells("ConditionOperator").Value = DBNull.Value
        item.Cells("ConditionColumn").Value = DBNull.Value
        item.Cells("ConditionArgs").Value = DBNull.Value
        item.Cells("ConditionPrevious").Value = DBNull.Value
    End Sub

    Private Sub ToolStripButton5_Click(sender As Object, e As EventArgs) Handles ToolStripButton5.Click
        ' Deletes only when exactly one row is selected; with none or several, nothing happens.
        If IGrid1.SelectedRows.Count = 1 Then
            IGrid1.Rows.RemoveAt(IGrid1.SelectedRows(0).Index)
        End If
    End Sub

    ''' <summary>
    ''' Runs after a category cell edit. The row's category decides the layout. A null category gives a
    ''' white music row with the condition cells editable. Any other category gives a tomato message
    ''' row with the channel editable and the conditions locked.
    ''' </summary>
    Private Sub IGrid1_AfterCommitEdit(sender As Object, e As iGAfterCommitEditEventArgs) Handles IGrid1.AfterCommitEdit
        ' Commits to any other column are ignored.
        If IGrid1.Cols(e.ColIndex).Key <> "fk_message_categories_id" Then Exit Sub
        If IGrid1.Rows(e.RowIndex).Cells("fk_message_categories_id").Value.Equals(DBNull.Value) Then
            IGrid1.Rows(e.RowIndex).CellStyle.BackColor = Color.White
            IGrid1.Rows(e.RowIndex).Cells("fk_Channel_id").Enabled = iGBool.False
            IGrid1.Rows(e.RowIndex).Cells("ConditionOperator").Enabled = iGBool.True
            IGrid1.Rows(e.RowIndex).Cells("ConditionColumn").Enabled = iGBool.True
            IGrid1.Rows(e.RowIndex).Cells("ConditionArgs").Enabled = iGBool.True
            IGrid1.Rows(e.RowIndex).Cells("ConditionPrevious").Enabled = iGBool.True

            ' Condition values are reset to null each time the category is committed as null, even
            ' when the row already was a music row.
            IGrid1.Rows(e.RowIndex).Cells("ConditionOperator").Value = DBNull.Value
            IGrid1.Rows(e.RowIndex).Cells("ConditionColumn").Value = DBNull.Value
            IGrid1.Rows(e.RowIndex).Cells("ConditionArgs").Value = DBNull.Value
            IGrid1.Rows(e.RowIndex).Cells("ConditionPrevious").Value = DBNull.Value
        Else
            IGrid1.Rows(e.RowIndex).Cells("fk_Channel_id").Enabled = iGBool.True
            IGrid1.Rows(e.RowIndex).Cells("ConditionOperator").Enabled = iGBool.False
            IGrid1.Rows(e.RowIndex).Cells("ConditionColumn").Enabled = iGBool.False
            IGrid1.Rows(e.RowIndex).Cells("ConditionArgs").Enabled = iGBool.False
            IGrid1.Rows(e.RowIndex).Cells("ConditionPrevious").Enabled = iGBool.False

            ' The channel is cleared whenever a non-null category is committed, so picking a
            ' different category also drops the chosen channel.
            IGrid1.Rows(e.RowIndex).Cells("fk_Channel_id").Value = DBNull.Value
            IGrid1.Rows(e.RowIndex).CellStyle.BackColor = Color.Tomato
        End If
    End Sub

    ''' <summary>
    ''' Gives rows loaded from the database the same colour and lock layout as
    ''' IGrid1_AfterCommitEdit, but leaves their stored values untouched.
    ''' </summary>
    Private Sub IGrid1_FillWithDataRowAdded(sender As Object, e As iGFillWithDataRowAddedEventArgs) Handles IGrid1.FillWithDataRowAdded
        If IGrid1.Rows(e.RowIndex).Cells("fk_message_categories_id").Value.Equals(DBNull.Value) Then
            IGrid1.Rows(e.RowIndex).CellStyle.BackColor = Color.White
            IGrid1.Rows(e.RowIndex).Cells("fk_Channel_id").Enabled = iGBool.False
            IGrid1.Rows(e.RowIndex).Cells("ConditionOperator").Enabled = iGBool.True
            IGrid1.Rows(e.RowIndex).Cells("ConditionColumn").Enabled = iGBool.True
            IGrid1.Rows(e.RowIndex).Cells("ConditionArgs").Enabled = iGBool.True
            IGrid1.Rows(e.RowIndex).Cells("ConditionPrevious").Enabled = iGBool.True

        Else
            IGrid1.Rows(e.RowIndex).CellStyle.BackColor = Color.Tomato
            IGrid1.Rows(e.RowIndex).Cells("fk_Channel_id").Enabled = iGBool.True
            IGrid1.Rows(e.RowIndex).Cells("fk_Channel_id").DropDownControl = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The lists are filled before the grid and the combo. LoadWheelList runs last because binding
    ''' the wheels can load spokes, which needs the columns from setupWheelGrid.
    ''' </summary>
    Private Sub WheelDesigner_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Tools.FormMetrics.FormMetrics.ReturnScreenMetrics(Me)

        LoadMessageCategoryCombo()
        LoadMusicChannelCombo()
        LoadOperatorCombo()
        LoadSongColumns()



        setupWheelGrid()
        LoadWheelList()
    End Sub

    Private Sub WheelDesigner_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Paired with ReturnScreenMetrics in WheelDesigner_Shown.
        Tools.FormMetrics.FormMetrics.SaveScreenMetrics(Me)
    End Sub
End Class
