' Keeps a grid of exact timed events in step with the exact_timed_events table. When the form is
' shown, it fills four drop-down lists (days, message categories, messages and zones), builds the
' grid columns, attaches those lists to them, and then loads the rows. Each committed cell edit
' checks the whole row and writes it with an INSERT or an UPDATE; an id of Guid.Empty marks a row
' that is not yet stored. Deleting removes the selected rows from the table first and then only
' those rows from the grid.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports BackgroundMusicSystem.Tools.FormMetrics
Imports TenTec.Windows.iGridLib

Public Class ExactManager

    Private ReadOnly _categoryCombo As New iGDropDownList
    Private ReadOnly _messageCombo As New iGDropDownList
    Private ReadOnly _dayCombo As New iGDropDownList
    Private ReadOnly _zoneCombo As New iGDropDownList

    ''' <summary>
    ''' Each item's value is the DayOfWeek integer, so day_of_week stores Sunday as 0 and Saturday
    ''' as 6, even though the list shows Monday first.
    ''' </summary>
    Private Sub LoadDayCombo()
        _dayCombo.Items.Add(CType(DayOfWeek.Monday, Integer), DayOfWeek.Monday.ToString)
        _dayCombo.Items.Add(CType(DayOfWeek.Tuesday, Integer), DayOfWeek.Tuesday.ToString)
        _dayCombo.Items.Add(CType(DayOfWeek.Wednesday, Integer), DayOfWeek.Wednesday.ToString)
        _dayCombo.Items.Add(CType(DayOfWeek.Thursday, Integer), DayOfWeek.Thursday.ToString)
        _dayCombo.Items.Add(CType(DayOfWeek.Friday, Integer), DayOfWeek.Friday.ToString)
        _dayCombo.Items.Add(CType(DayOfWeek.Saturday, Integer), DayOfWeek.Saturday.ToString)
        _dayCombo.Items.Add(CType(DayOfWeek.Sunday, Integer), DayOfWeek.Sunday.ToString)
    End Sub

    ''' <summary>
    ''' Zone has no blank entry, unlike messages and categories, because ValidateRequiredCols
    ''' requires a zone.
    ''' </summary>
    Private Sub LoadZoneCombo()
        Using connection As New SqlConnection
            If Open_Database_Connection(connection) Then
                Using cmd As New SqlCommand("SELECT ID, Name FROM zones 
                            ORDER BY zones.zone_number ASC", connection)
                    Try
                        _zoneCombo.FillWithData(cmd, "ID", "Name")
                    Catch ex As Exception
                    End Try
                End Using
            End If
        End Using
    End Sub

    Private Sub LoadMessageCategoryCombo()
        Using connection As New SqlConnection
            If Open_Database_Connection(connection) Then
                Using cmd As New SqlCommand("SELECT Id, Name FROM message_categories 
                            ORDER BY Name ASC", connection)
                    ' If the query fails, the list gets no database entries, but the blank entry
                    ' below is still added.
                    Try
                        _categoryCombo.FillWithData(cmd, "Id", "Name")
                    Catch ex As Exception
                    End Try
                    ' The blank item with DBNull lets the user clear the optional category back to
                    ' NULL.
                    _categoryCombo.Items.Add(DBNull.Value, "")
                End Using
            End If
        End Using
    End Sub

    Private Sub LoadMessagesCombo()
        Using connection As New SqlConnection
            If Open_Database_Connection(connection) Then
                Using cmd As New SqlCommand("SELECT Id, Title FROM messages 
                            ORDER BY Title ASC", connection)
                    Try
                        _messageCombo.FillWithData(cmd, "Id", "Title")
                    Catch ex As Exception
                    End Try
                    ' The blank item with DBNull lets the user set the row to no message, stored
                    ' as NULL.
                    _messageCombo.Items.Add(DBNull.Value, "")
                End Using
            End If
        End Using
    End Sub

    Private Sub LoadGridData()
        Const sql As String = "SELECT * FROM exact_timed_events ORDER BY event_time ASC"

        Using connection As New SqlConnection
            If Open_Database_Connection(connection) Then
                Using cmd As New SqlCommand(sql, connection)
                    IGridTimes.FillWithData(cmd, True)
                End Using
            End If
        End Using

        ' The columns are sized after the fill so their widths fit both headers and the loaded
        ' cell text.
        IGridTimes.AutoWidthColMode = iGAutoWidthColMode.HeaderAndCells
        IGridTimes.AutoResizeCols = True

    End Sub

    Private Sub RemoveTimes()
        Dim removeIndexes As New List(Of Integer)
        If IGridTimes.Rows.Count > 0 Then
            Dim conn As SqlConnection = New SqlConnection()
            ' Rows are deleted one at a time, and a failed delete does not stop the rest of the
            ' selection.
            If Open_Database_Connection(conn) Then
                For Each irow As iGRow In IGridTimes.SelectedRows
                    Using cmd As SqlCommand = New SqlCommand("DELETE FROM exact_timed_events WHERE id = @id", conn)
                        cmd.Parameters.Add(New SqlParameter("@id", irow.Cells("id").Value))
                        Try
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            ' A row whose delete failed stays in the grid.
                            MsgBox("Unable to perform the requested delete, please try again", MsgBoxStyle.Exclamation, "Error!")
                            Continue For
                        End Try
                    End Using
                    ' Only rows whose DELETE succeeded are recorded, so the grid keeps any row
                    ' still in the table.
                    removeIndexes.Add(irow.Index)
                Next

                ' Each RemoveAt shifts later rows up by one. With selected rows 2 and 5, row 2
                ' goes first, the old row 5 is now at 4, and 5 - 1 removes it.
                Dim cumulativeRemovals As Integer = 0
                For Each idx As Integer In removeIndexes
                    IGridTimes.Rows.RemoveAt(idx - cumulativeRemovals)
                    cumulativeRemovals += 1
                Next

                conn.Close()
            End If
        End If
    End Sub

    Private Sub SetupGridLayout()
        'Configures grid cols and properties

        With IGridTimes
            ' The hidden id column holds each row's Guid, which AfterCommitEdit uses to choose
            ' between INSERT and UPDATE.
            .Cols.Add("id", "id").Visible = False
            .Cols.Add("name", "Name")
            .Cols.Add("event_time", "Event Time")
            ' The column keys are the names AfterCommitEdit reads when it builds its SQL
            ' parameters, so a renamed key must be changed there too.
            .Cols.Add("fk_zone_id", "Zone").CellStyle.DropDownControl = _zoneCombo
            .Cols.Add("fk_message_id", "Message").CellStyle.DropDownControl = _messageCombo
            .Cols.Add("fk_message_category", "Category").CellStyle.DropDownControl = _categoryCombo

            With .Cols.Add("background_fade_dB", "Music fade dB")
                .ColHdrStyle.TextAlign = iGContentAlignment.MiddleRight
                ' This shows one decimal place, so the default -30 appears as -30.0.
                .CellStyle.FormatString = "{0:0.0}"
                .CellStyle.TextAlign = iGContentAlignment.MiddleRight
            End With

            With .Cols.Add("pad_message_seconds", "Pad seconds")
                .ColHdrStyle.TextAlign = iGContentAlignment.MiddleRight
                .CellStyle.FormatString = "{0:0.0}"
                .CellStyle.TextAlign = iGContentAlignment.MiddleRight
            End With

            .Cols.Add("day_of_week", "Day").CellStyle.DropDownControl = _dayCombo

            With .Cols.Add("immediate", "Immediate")
                .CellStyle.Type = iGCellType.Check
                .CellStyle.SingleClickEdit = iGBool.True
            End With
        End With
    End Sub

    Private Sub ToolStripButtonNewTime_Click(sender As Object, e As EventArgs) Handles ToolStripButtonNewTime.Click
        'Add new row
        IGridTimes.Rows.Add()
        ' Guid.Empty marks the row as not yet in the table, so its first complete edit runs an
        ' INSERT.
        IGridTimes.Cells(IGridTimes.Rows.Count - 1, "id").Value = Guid.Empty
        'Some default values that make sense
        IGridTimes.Cells(IGridTimes.Rows.Count - 1, "background_fade_dB").Value = -30.0!
        IGridTimes.Cells(IGridTimes.Rows.Count - 1, "pad_message_seconds").Value = 1.0!
        'Move the autoeditor to the new row
        IGridTimes.SetCurCell(IGridTimes.Rows.Count - 1, "name")
    End Sub

    ''' <summary>
    ''' This is called after every committed edit, so a row is not saved until name, zone, day and a
    ''' valid time are all filled in.
    ''' </summary>
    Private Function ValidateRequiredCols(rowIndex As Integer) As Boolean
        'Required cols are name, zone, event_time, day_of_week

        'Name is required
        If IGridTimes.Cells(rowIndex, "name").Value Is Nothing OrElse
            IGridTimes.Cells(rowIndex, "name").Value.ToString.Length = 0 Then Return False

        'Zone is required
        If IGridTimes.Cells(rowIndex, "fk_zone_id").Value Is Nothing Then Return False

        'Day is required
        If IGridTimes.Cells(rowIndex, "day_of_week").Value Is Nothing Then Return False

        'Event time is required and must be valid
        If IGridTimes.Cells(rowIndex, "event_time").Value Is Nothing Then Return False
        Dim eventTime As TimeSpan
        ' The cell value is passed to TryParse as a string; text such as "abc" fails here and the
        ' row is not saved.
        If Not TimeSpan.TryParse(IGridTimes.Cells(rowIndex, "event_time").Value, eventTime) Then Return False
        ' A value like 1.02:00:00 (one day, two hours) parses, but its TotalHours is 26, so it is
        ' rejected. A negative time like -01:00 fails on Hours < 0.
        If eventTime.Hours < 0 OrElse eventTime.TotalHours >= 24 Then Return False
        If eventTime.Minutes < 0 OrElse eventTime.Minutes > 59 Then Return False
        If eventTime.Seconds < 0 OrElse eventTime.Seconds > 59 Then Return False

        'All tests passed
        Return True
    End Function

    Private Sub IGridTimes_BeforeCommitEdit(sender As Object, e As iGBeforeCommitEditEventArgs) Handles IGridTimes.BeforeCommitEdit
        Select Case IGridTimes.Cols(e.ColIndex).Key

            Case "name"
                ' Over-long names are caught before commit, and Revert puts back the cell's
                ' previous text, so the 100-character limit is kept in the grid and never reaches
                ' the database.
                If e.NewText.Length > 100 Then
                    MsgBox("Exceeds maximum name length (100 characters)", MsgBoxStyle.Information)
                    e.Result = iGEditResult.Revert
                    Exit Sub
                End If

        End Select
    End Sub

    Private Sub IGridTimes_AfterCommitEdit(sender As Object, e As iGAfterCommitEditEventArgs) Handles IGridTimes.AfterCommitEdit
        'Validate commited row
        If Not ValidateRequiredCols(e.RowIndex) Then Exit Sub

        Dim uuid As Guid = CType(IGridTimes.Cells(e.RowIndex, "id").Value, Guid)
        Dim sql As String
        If uuid = Guid.Empty Then
            sql = "INSERT INTO exact_timed_events 
                        (id, name, fk_zone_id, fk_message_id, event_time,
                         fk_message_category, background_fade_dB, pad_message_seconds,
                         day_of_week, immediate)
                     VALUES (@id, @name, @fk_zone_id, @fk_message_id, @event_time,
                         @fk_message_category, @background_fade_dB, @pad_message_seconds,
                         @day_of_week, @immediate)"
            ' The new Guid is made here but stored in the cell only after the INSERT succeeds.
            uuid = Guid.NewGuid
        Else
            'Update row
            sql = "UPDATE exact_timed_events SET 
                        name = @name, 
                        event_time = @event_time,
                        fk_zone_id = @fk_zone_id, 
                        fk_message_id = @fk_message_id, 
                        fk_message_category = @fk_message_category, 
                        background_fade_dB = @background_fade_dB, 
                        pad_message_seconds = @pad_message_seconds,
                        day_of_week = @day_of_week, 
                        immediate = @immediate
                        WHERE id=@id"
        End If

        Using connection As New SqlConnection
            If Open_Database_Connection(connection) Then
                Using cmd As New SqlCommand(sql, connection)
                    cmd.Parameters.AddWithValue("@name", IGridTimes.Cells(e.RowIndex, "name").Value)
                    cmd.Parameters.AddWithValue("@event_time", IGridTimes.Cells(e.RowIndex, "event_time").Value)
                    cmd.Parameters.AddWithValue("@fk_zone_id", IGridTimes.Cells(e.RowIndex, "fk_zone_id").Value)
                    cmd.Parameters.AddWithValue("@fk_message_id", IGridTimes.Cells(e.RowIndex, "fk_message_id").Value)
                    cmd.Parameters.AddWithValue("@fk_message_category", IGridTimes.Cells(e.RowIndex, "fk_message_category").Value)
                    cmd.Parameters.AddWithValue("@background_fade_dB", IGridTimes.Cells(e.RowIndex, "background_fade_dB").Value)
                    cmd.Parameters.AddWithValue("@pad_message_seconds", IGridTimes.Cells(e.RowIndex, "pad_message_seconds").Value)
                    ' The check-box state is taken from EffectiveCheckState, not from Value, so
                    ' @immediate gets the CheckState value the grid shows.
                    cmd.Parameters.AddWithValue("@immediate", IGridTimes.Cells(e.RowIndex, "immediate").EffectiveCheckState)
                    cmd.Parameters.AddWithValue("@day_of_week", IGridTimes.Cells(e.RowIndex, "day_of_week").Value)
                    cmd.Parameters.AddWithValue("@id", uuid)

                    ' Parameters whose value is Nothing are not sent by SqlClient, and the command
                    ' then fails, so such values are replaced with DBNull to store NULL, for
                    ' example an unset message or category.
                    For Each p As SqlParameter In cmd.Parameters
                        If Is_Null_Or_Nothing(p.Value) Then p.Value = DBNull.Value
                    Next

                    Try
                        cmd.ExecuteNonQuery()
                        ' The id is written back only once the row is stored, so that later edits
                        ' to this row run the UPDATE instead of inserting a second copy.
                        IGridTimes.Cells(e.RowIndex, "id").Value = uuid
                    Catch ex As Exception
                        ' On failure the cell keeps Guid.Empty for a new row, so the next edit
                        ' tries the INSERT again with a fresh Guid.
                        MsgBox("Unable to perform the requested edit, please try again", MsgBoxStyle.Exclamation, "Error!")
                    End Try
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The combos must be filled before SetupGridLayout attaches them as drop-downs, and the
    ''' columns must exist before LoadGridData fills the rows.
    ''' </summary>
    Private Sub ExactManager_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        LoadDayCombo()
        LoadMessageCategoryCombo()
        LoadMessagesCombo()
        LoadZoneCombo()
        SetupGridLayout()
        LoadGridData()
        ' Paired with SaveScreenMetrics in FormClosed.
        ReturnScreenMetrics(Me)
    End Sub

    Private Sub ExactManager_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

    Private Sub ToolStripButtonDeleteTime_Click(sender As Object, e As EventArgs) Handles ToolStripButtonDeleteTime.Click
        ' RemoveTimes does nothing when the grid is empty, and deletes only the selected rows.
        RemoveTimes()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs)

    End Sub

    Private Sub ExactManager_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Called on every close, so whatever ReturnScreenMetrics reads on the next Shown reflects
        ' this session.
        SaveScreenMetrics(Me)
    End Sub
End Class
