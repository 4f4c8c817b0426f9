''' <summary>
''' Edits one song (SongId): its title, artists and priority, the days, times, season and dates it
''' may play in, the channels it is in and its characteristics. OK writes them all back in one
''' transaction.
''' </summary>
Public Class AudioEditor
    ''' <summary>
    ''' Receives the exceptions from each database statement in SaveSong and SaveList; a failed
    ''' statement is logged and the next one still runs.
    ''' </summary>
    Private Logger As Logger = LogManager.GetLogger("Audio editor")

    ''' <summary>
    ''' Must be set before the form is shown. The Load handler reads the song by it, both lists tick
    ''' the rows linked to it, and every write is keyed on it.
    ''' </summary>
    Public Property SongId As Guid

    ''' <summary>
    ''' Fills a CheckedListBox from two queries on one open connection. itemsSql gives the Id and
    ''' Name (and optionally a group) of every item, checkedSql gives the Ids linked to SongId, and
    ''' an item is ticked when its Id is in that set.
    ''' </summary>
    Private Sub LoadList(list As CheckedListBox, con As SqlConnection, itemsSql As String, checkedSql As String)
        ' The items are buffered so the first reader is closed before the second command runs on
        ' the same connection.
        Dim items As New List(Of KeyValuePair(Of Guid, String))
        Using cmd As New SqlCommand(itemsSql, con)
            Using reader As SqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    ' A third column names the group the item belongs to and is shown before it.
                    items.Add(New KeyValuePair(Of Guid, String)(reader("Id"), If(reader.FieldCount > 2, $"{reader(2)}: ", "") & reader("Name")))
                End While
            End Using
        End Using

        ' A HashSet makes each lookup in the loop below constant-time, and duplicate links
        ' collapse into one tick.
        Dim ticked As New HashSet(Of Guid)
        Using cmd As New SqlCommand(checkedSql, con)
            cmd.Parameters.AddWithValue("@song", SongId)
            Using reader As SqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    ticked.Add(reader.GetGuid(0))
                End While
            End Using
        End Using

        ' Each entry is a KeyValuePair: the box shows its Value text, and its Key Guid is what
        ' SaveList reads back from CheckedItems.
        list.DisplayMember = "Value"
        For Each item In items
            ' Items keep itemsSql's order; a linked Id that is not among the items is not shown.
            list.Items.Add(item, ticked.Contains(item.Key))
        Next
    End Sub

    Private Sub AudioEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' When no song is found, the form's controls keep their designer values and the lists stay
        ' unfilled.
        Dim song As Database.Model.song = DBRoutines.Select_Song(SongId)
        If song Is Nothing Then Exit Sub

        txtTitle.Text = song.Title
        txtArtist1.Text = song.Artist1
        txtArtist2.Text = song.Artist2
        txtArtist3.Text = song.Artist3
        ' The value is kept within 0 to 49 before it reaches the control: 60 shows as 49 and -3 as
        ' 0.
        NumericPriority.Value = Math.Max(0, Math.Min(49, song.Priority))

        CheckMonday.Checked = song.Monday
        CheckTuesday.Checked = song.Tuesday
        CheckWednesday.Checked = song.Wednesday
        CheckThursday.Checked = song.Thursday
        CheckFriday.Checked = song.Friday
        CheckSaturday.Checked = song.Saturday
        CheckSunday.Checked = song.Sunday

        ' Times of day are stored as HHmm and seasons as MMdd; the pickers only show those parts.
        PickerTimeStart.Value = New Date(2000, 1, 1, song.todStart \ 100, song.todStart Mod 100, 0)
        ' 1730 splits as 1730 \ 100 = 17 and 1730 Mod 100 = 30, giving 17:30.
        PickerTimeEnd.Value = New Date(2000, 1, 1, song.todEnd \ 100, song.todEnd Mod 100, 0)
        ' 2000 is a leap year, so a season bound of 229 (29 February) still builds a valid date;
        ' the year is dropped on save.
        PickerSeasonStart.Value = New Date(2000, song.seasonalDateStart \ 100, song.seasonalDateStart Mod 100)
        PickerSeasonEnd.Value = New Date(2000, song.seasonalDateEnd \ 100, song.seasonalDateEnd Mod 100)

        ' A NULL date comes back with year 1 and leaves its box unticked: no limit.
        PickerCommence.Checked = song.commenceDate.Year <> 1
        ' The value is set only for a real date; an unticked picker keeps whatever value it
        ' already had.
        If PickerCommence.Checked Then PickerCommence.Value = song.commenceDate
        PickerExpire.Checked = song.expireDate.Year <> 1
        If PickerExpire.Checked Then PickerExpire.Value = song.expireDate

        ' The connection lives only for the two list loads and is disposed after them.
        Using con As New SqlConnection
            If Open_Database_Connection(con) Then
                ' The all-zero "stop" channel holds no songs, so it is not offered.
                LoadList(ListChannels, con,
                         "SELECT Id, Name FROM channel WHERE Id <> '00000000-0000-0000-0000-000000000000' ORDER BY Name ASC",
                         "SELECT fk_channel_id FROM channel_songs WHERE fk_song_id = @song")
                ' Each characteristic is shown after the name of its list, which is the channel
                ' rule it counts for.
                LoadList(ListCharacteristics, con,
                         "SELECT characteristics.Id, characteristics.Name, characteristic_lists.Name AS ListName FROM characteristics
                          JOIN characteristic_lists ON characteristics.fk_characteristic_list_Id = characteristic_lists.Id
                          ORDER BY characteristic_lists.ListNumber ASC, characteristics.Name ASC",
                         "SELECT fk_characteristic_Id FROM song_characteristics WHERE fk_song_Id = @song")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Writes the song row and then replaces its channel and characteristic links, all inside one
    ''' transaction that is committed once at the end.
    ''' </summary>
    Private Sub SaveSong()
        Dim sSql As String = "UPDATE songs SET Title = @Title, Artist1 = @Artist1, Artist2 = @Artist2, Artist3 = @Artist3,
                                Priority = @Priority, commenceDate = @commenceDate, expireDate = @expireDate,
                                Monday = @Monday, Tuesday = @Tuesday, Wednesday = @Wednesday, Thursday = @Thursday,
                                Friday = @Friday, Saturday = @Saturday, Sunday = @Sunday,
                                todStart = @todStart, todEnd = @todEnd,
                                seasonalDateStart = @seasonalDateStart, seasonalDateEnd = @seasonalDateEnd
                              WHERE Id = @Id"
        Using con As New SqlConnection
            If Open_Database_Connection(con) Then
                ' Every command below is given this transaction, as SqlClient requires for
                ' commands on a connection with a pending transaction; SaveList receives it too.
                Using transaction As SqlTransaction = con.BeginTransaction()
                    Using cmd As New SqlCommand(sSql, con, transaction)
                        cmd.Parameters.AddWithValue("@Title", txtTitle.Text)
                        ' An empty artist is stored as NULL, as the library's import does.
                        cmd.Parameters.AddWithValue("@Artist1", If(txtArtist1.Text.Length = 0, DBNull.Value, CObj(txtArtist1.Text)))
                        cmd.Parameters.AddWithValue("@Artist2", If(txtArtist2.Text.Length = 0, DBNull.Value, CObj(txtArtist2.Text)))
                        cmd.Parameters.AddWithValue("@Artist3", If(txtArtist3.Text.Length = 0, DBNull.Value, CObj(txtArtist3.Text)))
                        ' NumericUpDown.Value is a Decimal, so it is converted to an integer for
                        ' the column.
                        cmd.Parameters.AddWithValue("@Priority", Convert.ToInt32(NumericPriority.Value))
                        ' .Date drops the time of day. An unticked box writes NULL, which the Load
                        ' handler reads back as year 1 and leaves unticked.
                        cmd.Parameters.AddWithValue("@commenceDate", If(PickerCommence.Checked, CObj(PickerCommence.Value.Date), DBNull.Value))
                        cmd.Parameters.AddWithValue("@expireDate", If(PickerExpire.Checked, CObj(PickerExpire.Value.Date), DBNull.Value))
                        cmd.Parameters.AddWithValue("@Monday", CheckMonday.Checked)
                        cmd.Parameters.AddWithValue("@Tuesday", CheckTuesday.Checked)
                        cmd.Parameters.AddWithValue("@Wednesday", CheckWednesday.Checked)
                        cmd.Parameters.AddWithValue("@Thursday", CheckThursday.Checked)
                        cmd.Parameters.AddWithValue("@Friday", CheckFriday.Checked)
                        cmd.Parameters.AddWithValue("@Saturday", CheckSaturday.Checked)
                        cmd.Parameters.AddWithValue("@Sunday", CheckSunday.Checked)
                        ' 17:30 is stored as 17 * 100 + 30 = 1730, the inverse of the split made
                        ' on load.
                        cmd.Parameters.AddWithValue("@todStart", PickerTimeStart.Value.Hour * 100 + PickerTimeStart.Value.Minute)
                        cmd.Parameters.AddWithValue("@todEnd", PickerTimeEnd.Value.Hour * 100 + PickerTimeEnd.Value.Minute)
                        ' 29 February is stored as 2 * 100 + 29 = 229.
                        cmd.Parameters.AddWithValue("@seasonalDateStart", PickerSeasonStart.Value.Month * 100 + PickerSeasonStart.Value.Day)
                        cmd.Parameters.AddWithValue("@seasonalDateEnd", PickerSeasonEnd.Value.Month * 100 + PickerSeasonEnd.Value.Day)
                        cmd.Parameters.AddWithValue("@Id", SongId)
                        Try
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            Logger.Error(ex)
                        End Try
                    End Using

                    ' The song's channels and characteristics are replaced by the ticked ones.
                    SaveList(ListChannels, con, transaction, "DELETE FROM channel_songs WHERE fk_song_id = @song",
                             "INSERT INTO channel_songs (ID, fk_channel_id, fk_song_id) VALUES (@Id, @item, @song)")
                    SaveList(ListCharacteristics, con, transaction, "DELETE FROM song_characteristics WHERE fk_song_Id = @song",
                             "INSERT INTO song_characteristics (Id, fk_characteristic_Id, fk_song_Id) VALUES (@Id, @item, @song)")

                    ' Reached after both SaveList calls, so the row update and the new links are
                    ' committed in one step.
                    transaction.Commit()
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Deletes every link of SongId in the table, then inserts one row per ticked item, so the
    ''' table ends up holding exactly the ticked items. With nothing ticked, the song is left with
    ''' no links there.
    ''' </summary>
    Private Sub SaveList(list As CheckedListBox, con As SqlConnection, transaction As SqlTransaction, deleteSql As String, insertSql As String)
        Using cmd As New SqlCommand(deleteSql, con, transaction)
            cmd.Parameters.AddWithValue("@song", SongId)
            Try
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                Logger.Error(ex)
            End Try
        End Using

        ' The cast holds because LoadList added only KeyValuePair(Of Guid, String) entries.
        For Each item As KeyValuePair(Of Guid, String) In list.CheckedItems
            Using cmd As New SqlCommand(insertSql, con, transaction)
                ' Each link row gets its own new Guid as its Id.
                cmd.Parameters.AddWithValue("@Id", Guid.NewGuid)
                cmd.Parameters.AddWithValue("@item", item.Key)
                cmd.Parameters.AddWithValue("@song", SongId)
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    Logger.Error(ex)
                End Try
            End Using
        Next
    End Sub

    ''' <summary>
    ''' The save runs before the dialog result is set, so the caller sees OK only after SaveSong has
    ''' returned.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        SaveSong()
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Nothing is written before OK, so closing here leaves the song as it was.
    ''' </summary>
    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
