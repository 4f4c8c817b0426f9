''' <summary>
''' Edits one message's title, category and the days, times, season and dates it may play in. OK
''' writes them back to the messages row given by MessageId.
''' </summary>
Public Class frmMessageEditor
    Private Logger As Logger = LogManager.GetLogger("Message editor")

    ''' <summary>
    ''' Must be set before the form loads: Load reads the row by it, and SaveMessage updates the row
    ''' whose Id equals it.
    ''' </summary>
    Public Property MessageId As Guid

    Private Sub frmMessageEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim categories As Dictionary(Of Guid, String) = NonMusicItems.Select_Message_Category_Names()
        ' The BindingSource over the dictionary lists KeyValuePair items, so the names show and
        ' SelectedValue gives the category Guid.
        comboCategory.DisplayMember = "Value"
        comboCategory.ValueMember = "Key"
        ' With no categories the combo gets no data source and stays empty, so SaveMessage later
        ' writes a NULL category.
        If categories.Count > 0 Then
            comboCategory.DataSource = New BindingSource(categories, Nothing)
        End If

        Dim message As CommercialMessage = NonMusicItems.Select_Message(MessageId)
        ' When no row comes back, the controls keep their designer defaults, and OK would still
        ' write those to MessageId's row.
        If message Is Nothing Then Exit Sub

        txtTitle.Text = message.Title
        ' A category id missing from the list clears the selection instead, and saving then stores
        ' NULL.
        If categories.ContainsKey(message.fk_message_categories_id) Then
            comboCategory.SelectedValue = message.fk_message_categories_id
        Else
            comboCategory.SelectedIndex = -1
        End If

        CheckMonday.Checked = message.Monday
        CheckTuesday.Checked = message.Tuesday
        CheckWednesday.Checked = message.Wednesday
        CheckThursday.Checked = message.Thursday
        CheckFriday.Checked = message.Friday
        CheckSaturday.Checked = message.Saturday
        CheckSunday.Checked = message.Sunday

        ' Times of day are stored as HHmm and seasons as MMdd; the pickers only show those parts.
        PickerTimeStart.Value = New Date(2000, 1, 1, message.todStart \ 100, message.todStart Mod 100, 0)
        ' For example, todEnd 1730 gives hour 1730 \ 100 = 17 and minute 1730 Mod 100 = 30, so
        ' 17:30; the 2000-01-01 date part is never read back.
        PickerTimeEnd.Value = New Date(2000, 1, 1, message.todEnd \ 100, message.todEnd Mod 100, 0)
        ' Year 2000 is a leap year, so a stored 229 still builds 29 February; 1225 gives month 12,
        ' day 25.
        PickerSeasonStart.Value = New Date(2000, message.seasonalDateStart \ 100, message.seasonalDateStart Mod 100)
        PickerSeasonEnd.Value = New Date(2000, message.seasonalDateEnd \ 100, message.seasonalDateEnd Mod 100)

        ' A NULL date comes back with year 1 and leaves its box unticked: no limit.
        PickerCommence.Checked = message.commenceDate.Year <> 1
        If PickerCommence.Checked Then PickerCommence.Value = message.commenceDate
        PickerExpire.Checked = message.expireDate.Year <> 1
        If PickerExpire.Checked Then PickerExpire.Value = message.expireDate
    End Sub

    ''' <summary>
    ''' Writes every control back in one UPDATE, turning the pickers into the same HHmm and MMdd
    ''' integers that Load splits apart.
    ''' </summary>
    Private Sub SaveMessage()
        Dim sSql As String = "UPDATE messages SET fk_message_categories_id = @category, Title = @Title,
                                commenceDate = @commenceDate, expireDate = @expireDate,
                                Monday = @Monday, Tuesday = @Tuesday, Wednesday = @Wednesday, Thursday = @Thursday,
                                Friday = @Friday, Saturday = @Saturday, Sunday = @Sunday,
                                todStart = @todStart, todEnd = @todEnd,
                                seasonalDateStart = @seasonalDateStart, seasonalDateEnd = @seasonalDateEnd
                              WHERE Id = @Id"
        Using con As New SqlConnection
            ' Nothing is written when Open_Database_Connection returns False.
            If Open_Database_Connection(con) Then
                Using cmd As New SqlCommand(sSql, con)
                    ' With no category selected the parameter is DBNull, so the column is set to
                    ' NULL.
                    cmd.Parameters.AddWithValue("@category", If(comboCategory.SelectedIndex < 0, DBNull.Value, comboCategory.SelectedValue))
                    cmd.Parameters.AddWithValue("@Title", txtTitle.Text)
                    ' An unticked picker stores NULL, which Load reads back as year 1 and leaves
                    ' unticked; .Date drops the time of day.
                    cmd.Parameters.AddWithValue("@commenceDate", If(PickerCommence.Checked, CObj(PickerCommence.Value.Date), DBNull.Value))
                    cmd.Parameters.AddWithValue("@expireDate", If(PickerExpire.Checked, CObj(PickerExpire.Value.Date), DBNull.Value))
                    cmd.Parameters.AddWithValue("@Monday", CheckMonday.Checked)
                    cmd.Parameters.AddWithValue("@Tuesday", CheckTuesday.Checked)
                    cmd.Parameters.AddWithValue("@Wednesday", CheckWednesday.Checked)
                    cmd.Parameters.AddWithValue("@Thursday", CheckThursday.Checked)
                    cmd.Parameters.AddWithValue("@Friday", CheckFriday.Checked)
                    cmd.Parameters.AddWithValue("@Saturday", CheckSaturday.Checked)
                    cmd.Parameters.AddWithValue("@Sunday", CheckSunday.Checked)
                    ' 17:30 gives 17 * 100 + 30 = 1730, the value Load splits again.
                    cmd.Parameters.AddWithValue("@todStart", PickerTimeStart.Value.Hour * 100 + PickerTimeStart.Value.Minute)
                    cmd.Parameters.AddWithValue("@todEnd", PickerTimeEnd.Value.Hour * 100 + PickerTimeEnd.Value.Minute)
                    ' 25 December gives 12 * 100 + 25 = 1225.
                    cmd.Parameters.AddWithValue("@seasonalDateStart", PickerSeasonStart.Value.Month * 100 + PickerSeasonStart.Value.Day)
                    cmd.Parameters.AddWithValue("@seasonalDateEnd", PickerSeasonEnd.Value.Month * 100 + PickerSeasonEnd.Value.Day)
                    cmd.Parameters.AddWithValue("@Id", MessageId)
                    ' A failed update is logged and not rethrown, so SaveMessage returns normally
                    ' either way.
                    Try
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        Logger.Error(ex)
                    End Try
                End Using
            End If
        End Using
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' DialogResult becomes OK whether or not the update in SaveMessage succeeded.
        SaveMessage()
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        ' Cancel writes nothing, so any edits in the controls are dropped.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
