' Copies one zone's schedule entries from one weekday onto another weekday. On load, the zone
' combo is filled from the Zones table in Zone_Number order, and both day combos get the values 1
' for Monday through 7 for Sunday. On OK, the handler checks that all three combos have a
' selection and then calls CopyDay. CopyDay reads the source day's rows for the zone and inserts
' one new row per source row, all in a single transaction on the same connection. If
' Open_Database_Connection returns False, loading or copying is skipped without a message.
Imports System.Data.SqlClient
Imports Infragistics.Win
Imports NLog

Public Class DialogCopyDay
    ''' <summary>
    ''' Receives the errors caught from each row insert and from the commit in CopyDay.
    ''' </summary>
    Private Logger As Logger = LogManager.GetLogger("Copy schedule")
    Private Sub CopyDay()
        Dim data As New DataSet

        Dim dow As Integer = comboDay.SelectedItem.DataValue
        Dim destination As Integer = Convert.ToInt32(comboDestination.SelectedItem.DataValue)

        ' Every column is read, but only startminute, fk_channel_id and fk_wheel_id are carried
        ' over to the new rows.
        Dim selectquery As String = "SELECT * FROM schedule WHERE dow = @dow AND fk_zone_id = @player"
        Dim con As New SqlConnection
        If Open_Database_Connection(con) Then
            Using cmd As SqlCommand = New SqlCommand(selectquery, con)
                cmd.Parameters.AddWithValue("@dow", dow)
                cmd.Parameters.AddWithValue("@player", comboZone.SelectedItem.DataValue)
                Dim adapter As New SqlDataAdapter(cmd)
                ' Fill runs before BeginTransaction, so the read is not part of the insert
                ' transaction; an empty source day still yields Tables(0) with zero rows.
                adapter.Fill(data)
                Using transaction As SqlTransaction = con.BeginTransaction()
                    Using command As SqlCommand = New SqlCommand("INSERT INTO schedule (Id, dow, fk_zone_id, startminute, fk_channel_id, fk_wheel_id) 
                                                 VALUES (@Id, @dow, @fk_zone_id, @startminute, @fk_channel_id, @fk_wheel_id)", con, transaction)
                        command.Prepare()
                        command.Parameters.Add("@dow", SqlDbType.Int)
                        command.Parameters.Add("@fk_zone_id", SqlDbType.UniqueIdentifier)
                        command.Parameters.Add("@Id", SqlDbType.UniqueIdentifier)
                        command.Parameters.Add("@startminute", SqlDbType.Int)
                        command.Parameters.Add("@fk_channel_id", SqlDbType.UniqueIdentifier)
                        command.Parameters.Add("@fk_wheel_id", SqlDbType.UniqueIdentifier)

                        ' Destination day and zone are the same for every copied row, so they are
                        ' set once; for example, copying Monday to Wednesday writes dow 3 on each
                        ' new row.
                        command.Parameters("@dow").Value = destination
                        command.Parameters("@fk_zone_id").Value = comboZone.SelectedItem.DataValue

                        ' With no source rows the loop does nothing and an empty transaction is
                        ' committed.
                        For Each dr As DataRow In data.Tables(0).Rows
                            ' Each copy gets a new Guid and nothing is deleted first, so copying
                            ' the same day twice adds a second set of entries.
                            command.Parameters("@Id").Value = Guid.NewGuid()
                            command.Parameters("@startminute").Value = dr("startminute")
                            command.Parameters("@fk_channel_id").Value = dr("fk_channel_id")
                            command.Parameters("@fk_wheel_id").Value = dr("fk_wheel_id")
                            ' A failed insert is logged and the loop moves to the next row, so the
                            ' commit still keeps the rows that succeeded.
                            Try
                                command.ExecuteNonQuery()
                            Catch ex As Exception
                                Logger.Error(ex)
                            End Try

                        Next

                    End Using
                    ' A commit failure is only logged; CopyDay returns normally and the caller
                    ' cannot tell that it failed.
                    Try
                        transaction.Commit()
                    Catch ex As Exception
                        Logger.Error(ex)
                    End Try
                End Using
            End Using
            con.Close()
        End If
    End Sub
    ''' <summary>
    ''' DialogResult is OK whether or not CopyDay inserted any rows. The day combos start with no
    ''' selection, so OK asks for a zone and both days first.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        If comboZone.SelectedItem Is Nothing OrElse comboDay.SelectedItem Is Nothing OrElse comboDestination.SelectedItem Is Nothing Then
            MsgBox("Please select a zone and the days to copy from and to", MsgBoxStyle.Exclamation, "Day error")
            Exit Sub
        End If
        CopyDay()
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DialogCopyDay_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim con As New SqlConnection
        If Open_Database_Connection(con) Then
            Using cmd As SqlCommand = New SqlCommand("SELECT ID, Name FROM Zones ORDER BY Zone_Number ASC", con)

                ' Keyed by zone ID, so a repeated ID from the query would make Add throw.
                Dim zones As New Dictionary(Of Guid, String)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        zones.Add(reader("ID"), reader("Name"))
                    End While
                End Using
                comboZone.DisplayMember = "Value"
                comboZone.ValueMember = "Key"

                ' The BindingSource exposes KeyValuePair items, so the zone name is shown and the
                ' Guid key becomes the DataValue that CopyDay sends as the zone parameter.
                comboZone.DataSource = New BindingSource(zones, Nothing)
            End Using
            con.Close()
        End If

        ' Only the DayOfWeek names are used; the stored values are this form's own 1 to 7
        ' numbering, not the enum's numbers.
        comboDay.Items.Add(1, DayOfWeek.Monday.ToString)
        comboDay.Items.Add(2, DayOfWeek.Tuesday.ToString)
        comboDay.Items.Add(3, DayOfWeek.Wednesday.ToString)
        comboDay.Items.Add(4, DayOfWeek.Thursday.ToString)
        comboDay.Items.Add(5, DayOfWeek.Friday.ToString)
        comboDay.Items.Add(6, DayOfWeek.Saturday.ToString)
        comboDay.Items.Add(7, DayOfWeek.Sunday.ToString)

        comboDestination.Items.Add(1, DayOfWeek.Monday.ToString)
        comboDestination.Items.Add(2, DayOfWeek.Tuesday.ToString)
        comboDestination.Items.Add(3, DayOfWeek.Wednesday.ToString)
        comboDestination.Items.Add(4, DayOfWeek.Thursday.ToString)
        comboDestination.Items.Add(5, DayOfWeek.Friday.ToString)
        comboDestination.Items.Add(6, DayOfWeek.Saturday.ToString)
        comboDestination.Items.Add(7, DayOfWeek.Sunday.ToString)

        ' Only the zone combo gets a default selection; both day combos stay empty until the user
        ' picks a day.
        If comboZone.Items.Count > 0 Then
            comboZone.SelectedIndex = 0
        End If

    End Sub


End Class
