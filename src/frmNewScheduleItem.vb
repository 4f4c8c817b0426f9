' Provides a dialog for adding one row to the Schedule table: a time typed as hhmm, a zone, a day
' of the week, a set and an optional message wheel. When the form is shown, it fills the day list
' with Monday to Sunday and binds the zone, set and wheel lists to database rows, using each row's
' ID as the value and Name as the display text. Leaving the time box checks the time range, and
' Insert re-checks the required entries before writing a row with a fresh Guid key. The form
' closes after Insert or Cancel, but stays open when a check fails or the insert throws.
Imports System.Data.SqlClient
Public Class frmNewScheduleItem

    Private Sub btnInsert_Click(sender As Object, e As EventArgs) Handles btnInsert.Click
        ' Insert selected settings
        If txtTime.Text.Length <> 4 Then
            MsgBox("Please enter the time correctly - formatted as hhmm", MsgBoxStyle.Exclamation, "Time error")
            txtTime.Focus()
            Exit Sub
        End If

        If comboZone.SelectedIndex < 0 Then
            MsgBox("Please select a zone from the dropdown list", MsgBoxStyle.Exclamation, "Zone error")
            comboZone.Focus()
            Exit Sub
        End If

        If comboDay.SelectedIndex < 0 Then
            MsgBox("Please select a day from the dropdown list", MsgBoxStyle.Exclamation, "Day error")
            comboDay.Focus()
            Exit Sub
        End If

        If comboSet.SelectedIndex < 0 Then
            MsgBox("Please select a set from the dropdown list", MsgBoxStyle.Exclamation, "Set error")
            comboSet.Focus()
            Exit Sub
        End If

        Using connection As New SqlConnection
            If Open_Database_Connection(connection) Then

                '' Everything is OK so insert the new record

                ' DOW (day of week) is 3 for the third day of the week - to fbd+1

                Dim sql As String = "INSERT INTO Schedule (Id, fk_zone_Id, fk_channel_id, fk_wheel_id, dow, startminute) 
                                                VALUES (@Id, @fk_zone_Id, @fk_channel_id, @fk_wheel_id, @dow, @startminute)"

                Using command As New SqlCommand(sql, connection)

                    ' The new row's key is generated here as a fresh Guid.
                    command.Parameters.AddWithValue("@Id", Guid.NewGuid())
                    ' Monday is index 0 and is stored as 1, while Sunday, the last item, is stored
                    ' as 7. The order in which the Shown handler adds the days sets this mapping.
                    command.Parameters.AddWithValue("@dow", comboDay.SelectedIndex + 1)
                    command.Parameters.AddWithValue("@fk_zone_id", comboZone.SelectedValue)
                    ' The four digits are sent as one number, so 0730 becomes 730.
                    command.Parameters.AddWithValue("@startminute", Convert.ToInt32(txtTime.Text))
                    command.Parameters.AddWithValue("@fk_channel_id", comboSet.SelectedValue)
                    ' SelectedValue is Nothing when no wheel is chosen, so the column receives a
                    ' database NULL instead.
                    command.Parameters.AddWithValue("@fk_wheel_id", If(comboWheel.SelectedValue, DBNull.Value))

                    Try
                        command.ExecuteNonQuery()

                    Catch ex As Exception
                        ' The dialog stays open with the entries, so the user can try again.
                        MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Insert error")
                        Exit Sub
                    End Try

                End Using

            End If

        End Using

        ' This line runs whether or not the connection opened, so the dialog closes after Insert
        ' unless the insert itself failed.
        Me.Close()

    End Sub

    Private Sub txtTime_LostFocus(sender As Object, e As EventArgs) Handles txtTime.LostFocus
        ' An empty box is left alone so the user can move away from it. A non-empty entry must
        ' have four characters, and any failure reselects the text and returns focus to the box.
        If txtTime.Text.Length <> 0 Then
            If txtTime.Text.Length <> 4 Then
                MsgBox("Time must be from 0000 to 2359")
                txtTime.SelectAll()
                txtTime.Focus()
            Else
                ' Mod 100 takes the last two digits as minutes, so 1275 fails here with 75. The
                ' value 2400 passes this test and is caught by the next one for being above 2359.
                If CInt(txtTime.Text) < 0 OrElse CInt(txtTime.Text) Mod 100 > 59 Then
                    MsgBox("Invalid time entered")
                    txtTime.SelectAll()
                    txtTime.Focus()
                Else
                    If CInt(txtTime.Text) > 2359 Then
                        MsgBox("Time cannot be greater than 2359")
                        txtTime.SelectAll()
                        txtTime.Focus()
                    End If
                End If
            End If

        End If
    End Sub

    Private Sub txtTime_MaskInputRejected(sender As Object, e As MaskInputRejectedEventArgs) Handles txtTime.MaskInputRejected

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs each time the form is shown. The days are added Monday first so that their indexes
    ''' match the dow values written on insert.
    ''' </summary>
    Private Sub frmNewScheduleItem_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' Add the days of the week to the combo box comboDay

        comboDay.Items.Add(DayOfWeek.Monday.ToString)
        comboDay.Items.Add(DayOfWeek.Tuesday.ToString)
        comboDay.Items.Add(DayOfWeek.Wednesday.ToString)
        comboDay.Items.Add(DayOfWeek.Thursday.ToString)
        comboDay.Items.Add(DayOfWeek.Friday.ToString)
        comboDay.Items.Add(DayOfWeek.Saturday.ToString)
        comboDay.Items.Add(DayOfWeek.Sunday.ToString)

        ' Fill it!
        Using connection As New SqlConnection
            If Open_Database_Connection(connection) Then
                ' The zone list comes from a stored procedure whose first result set must have
                ' Name and ID columns for the binding below.
                Using command As New SqlCommand("ViewZoneList", connection)
                    command.CommandType = CommandType.StoredProcedure
                    Using da As New SqlDataAdapter(command)
                        Dim ds As New DataSet : da.Fill(ds)
                        comboZone.DataSource = ds.Tables(0)
                        comboZone.DisplayMember = "Name"
                        comboZone.ValueMember = "ID"
                        comboZone.Enabled = True
                    End Using
                End Using

                ' Sets come from the channel table, so the chosen set's ID is written to
                ' fk_channel_id.
                Using command As New SqlCommand("SELECT ID, Name FROM channel ORDER BY Name", connection)

                    Using da As New SqlDataAdapter(command)
                        Using ds As New DataSet
                            da.Fill(ds)
                            comboSet.DataSource = ds.Tables(0)
                            comboSet.DisplayMember = "Name"
                            comboSet.ValueMember = "ID"
                            comboSet.Enabled = True
                        End Using
                    End Using
                End Using

                Using command As New SqlCommand("SELECT ID, Name FROM message_wheels ORDER BY Name", connection)

                    Using da As New SqlDataAdapter(command)
                        Using ds As New DataSet
                            da.Fill(ds)
                            comboWheel.DataSource = ds.Tables(0)
                            comboWheel.DisplayMember = "Name"
                            comboWheel.ValueMember = "ID"
                            ' Binding selects the first row by default, and clearing the selection
                            ' leaves the wheel empty, which Insert turns into NULL.
                            comboWheel.SelectedIndex = -1
                            comboWheel.Enabled = True
                        End Using
                    End Using
                End Using

            End If
        End Using
    End Sub

    Private Sub frmNewScheduleItem_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
