' Gathers the program's database reads and writes into one module of shared routines, most of
' which open their own SQL Server connection through Open_Database_Connection, run one query or
' command, and dispose the connection. Reads are mapped to model objects by Dapper. Read failures
' are logged through the shared Logger and answered with Nothing, an empty value or Guid.Empty,
' while the channel insert, update and delete log and rethrow. Schedule and mixin lookups turn the
' local clock into a weekday number with Sunday as 7 and an HHMM or MMDD integer before querying.
' getFilenameFromID and doesArtistExist can instead run on a caller's connection and transaction.
Imports System.Data.SqlClient
Imports BackgroundMusicSystem.Database.Model
Imports Dapper
Imports NLog

''' <summary>
''' Only shared members live here, so callers reach each routine by name; no state is kept between
''' calls apart from Logger.
''' </summary>
Module DBRoutines
    ''' <summary>
    ''' One named logger is shared by all routines, and each caught exception is written to it
    ''' before the routine returns its fallback or rethrows.
    ''' </summary>
    Private Logger As Logger = LogManager.GetLogger("Database")

    ''' <summary>
    ''' Returns the category whose Id matches, or Nothing when no row matches, the connection cannot
    ''' be opened, or the query fails; SingleOrDefault throws on two or more rows, which the Catch
    ''' turns into a logged Nothing.
    ''' </summary>
    Function Select_Message_Category(Id As System.Guid) As message_categories
        Using Database As SqlConnection = New SqlConnection
            If Open_Database_Connection(Database) Then
                Dim sSql = "SELECT Id, Name, VolumeOffset FROM message_categories WHERE Id = @ID"

                Try
                    ' Dapper maps the Id, Name and VolumeOffset columns onto message_categories
                    ' members of the same names, and the anonymous object's Id property supplies
                    ' @ID.
                    Return (Database.Query(Of message_categories)(sSql, New With {.Id = Id})).SingleOrDefault
                Catch ex As Exception
                    Logger.Error(ex)
                    Return Nothing

                End Try
            End If
        End Using

        ' Reached only when Open_Database_Connection returns False.
        Return Nothing

    End Function

    ''' <summary>
    ''' Loads one song's playback and scheduling columns by Id, with the same fallbacks as
    ''' Select_Message_Category: Nothing for no row, duplicate rows, a failed open or a query error.
    ''' </summary>
    Function Select_Song(songId As System.Guid) As song
        Using Database As SqlConnection = New SqlConnection

            If Open_Database_Connection(Database) Then
                ' Columns are listed explicitly, so only these can reach the song object; a new
                ' song column has to be added to this list as well.
                Dim sSql = "SELECT Id, Title, Artist1, Artist2, Artist3, AudioFilename, 
                                    CueMarkerStart, CueMarkerMix, LevelReference, Priority, 
                                    commenceDate, expireDate, Monday, Tuesday, Wednesday, Thursday, Friday, Saturday, Sunday,
                                    todStart, todEnd, seasonalDateStart, seasonalDateEnd FROM songs WHERE Id = @ID"

                Try
                    Return (Database.Query(Of song)(sSql, New With {.Id = songId})).SingleOrDefault

                Catch ex As Exception
                    Logger.Error(ex)
                    Return Nothing

                End Try
            End If

        End Using

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns every channel row as a list; an empty table gives an empty list, while Nothing means
    ''' the open or query failed, so callers must tell the two apart.
    ''' </summary>
    Public Function Get_Channel_List() As List(Of channel)
        Using Database As SqlConnection = New SqlConnection

            If Open_Database_Connection(Database) Then
                ' SELECT * maps whichever columns the table has onto channel fields of the same
                ' name; Dapper ignores columns without a matching field.
                Dim sSql = "Select * FROM channel"

                Try
                    Return (Database.Query(Of channel)(sSql)).ToList

                Catch ex As Exception
                    Logger.Error(ex)
                    Return Nothing

                End Try
            End If

        End Using

        Return Nothing

    End Function
    ''' <summary>
    ''' Returns zone names and IDs only, mapped to SimpleZone; as with Get_Channel_List, Nothing
    ''' signals failure and an empty list signals no zones.
    ''' </summary>
    Public Function Get_Zone_List() As List(Of SimpleZone)
        Using Database As SqlConnection = New SqlConnection

            If Open_Database_Connection(Database) Then
                Dim sSql = "Select Name, ID FROM Zones"

                Try
                    Return (Database.Query(Of SimpleZone)(sSql)).ToList

                Catch ex As Exception
                    Logger.Error(ex)
                    Return Nothing

                End Try
            End If

        End Using

        Return Nothing

    End Function

    Function Select_Channel(id As Guid) As channel
        ' Logged before any database work, so the entry appears even when the lookup then fails.
        Logger.Debug("Select Channel [{0}]", id)
        Using Database As SqlConnection = New SqlConnection
            If Open_Database_Connection(Database) Then
                Dim sSql = "Select * FROM channel WHERE Id = @ID"

                Try
                    ' SingleOrDefault gives Nothing for an unknown id, and throws if the id is
                    ' duplicated, which the Catch logs and turns into Nothing.
                    Return (Database.Query(Of channel)(sSql, New With {.Id = id})).SingleOrDefault
                Catch ex As Exception
                    Logger.Error(ex)
                    Return Nothing

                End Try
            End If
        End Using

        Return Nothing

    End Function

    ''' <summary>
    ''' Writes every editable channel setting back to the row with the same Id; Id itself is never
    ''' changed. An Id with no row updates nothing and raises no error, and if the connection cannot
    ''' be opened the call returns without writing or signalling.
    ''' </summary>
    Sub Save_Channel(channel As channel)
        Using Database As SqlConnection = New SqlConnection
            If Open_Database_Connection(Database) Then
                Dim sSql = "UPDATE channel SET
                                    [Name] = @Name,
                                    [setAttrib_1_amount] = @setAttrib_1_amount, 
                                    [setAttrib_2_amount] = @setAttrib_2_amount, 
                                    [setAttrib_3_amount] = @setAttrib_3_amount, 
                                    [setAttrib_4_amount] = @setAttrib_4_amount,
                                    [setAttrib_1_breakable] = @setAttrib_1_breakable,
                                    [setAttrib_2_breakable] = @setAttrib_2_breakable,
                                    [setAttrib_3_breakable] = @setAttrib_3_breakable, 
                                    [setAttrib_4_breakable] = @setAttrib_4_breakable,
                                    [seasonalRestriction_breakable] = @seasonalRestriction_breakable,
                                    [dayRestrictions_breakable] = @dayRestrictions_breakable, 
                                    [timeRestrictions_breakable] = @timeRestrictions_breakable,  
                                    [last_play_song_rule_on] = @last_play_song_rule_on, 
                                    [last_play_song_rule_days] = @last_play_song_rule_days, 
                                    [last_play_song_rule_mins] = @last_play_song_rule_mins, 
                                    [yesterday_artist_rule_on] = @yesterday_artist_rule_on, 
                                    [yesterday_artist_rule_mins] = @yesterday_artist_rule_mins, 
                                    [yesterday_song_rule_on] = @yesterday_song_rule_on, 
                                    [yesterday_song_rule_mins] = @yesterday_song_rule_mins
                                    WHERE Id = @Id"

                ' Parameters are bound by name, so the order of the AddWithValue calls does not
                ' matter, but each parameter in the SQL needs one here or ExecuteNonQuery fails.
                Using command As SqlCommand = New SqlCommand(sSql, Database)
                    command.Parameters.AddWithValue("@name", channel.Name)
                    command.Parameters.AddWithValue("@setAttrib_1_amount", channel.setAttrib_1_amount)
                    command.Parameters.AddWithValue("@setAttrib_2_amount", channel.setAttrib_2_amount)
                    command.Parameters.AddWithValue("@setAttrib_3_amount", channel.setAttrib_3_amount)
                    command.Parameters.AddWithValue("@setAttrib_4_amount", channel.setAttrib_4_amount)
                    command.Parameters.AddWithValue("@setAttrib_1_breakable", channel.setAttrib_1_breakable)
                    command.Parameters.AddWithValue("@setAttrib_2_breakable", channel.setAttrib_2_breakable)
                    command.Parameters.AddWithValue("@setAttrib_3_breakable", channel.setAttrib_3_breakable)
                    command.Parameters.AddWithValue("@setAttrib_4_breakable", channel.setAttrib_4_breakable)
                    command.Parameters.AddWithValue("@seasonalRestriction_breakable", channel.seasonalRestriction_breakable)
                    command.Parameters.AddWithValue("@dayRestrictions_breakable", channel.dayRestrictions_breakable)
                    command.Parameters.AddWithValue("@timeRestrictions_breakable", channel.timeRestrictions_breakable)
                    command.Parameters.AddWithValue("@last_play_song_rule_on", channel.last_play_song_rule_on)
                    command.Parameters.AddWithValue("@last_play_song_rule_days", channel.last_play_song_rule_days)
                    command.Parameters.AddWithValue("@last_play_song_rule_mins", channel.last_play_song_rule_mins)
                    command.Parameters.AddWithValue("@yesterday_artist_rule_on", channel.yesterday_artist_rule_on)
                    command.Parameters.AddWithValue("@yesterday_artist_rule_mins", channel.yesterday_artist_rule_mins)
                    command.Parameters.AddWithValue("@yesterday_song_rule_on", channel.yesterday_song_rule_on)
                    command.Parameters.AddWithValue("@yesterday_song_rule_mins", channel.yesterday_song_rule_mins)
                    command.Parameters.AddWithValue("@Id", channel.Id)
                    Try
                        command.ExecuteNonQuery()

                    Catch ex As Exception
                        ' Unlike the read routines, write failures are logged and then rethrown so
                        ' the caller learns the save did not happen.
                        Logger.Error(ex)
                        Throw
                    End Try

                End Using

            End If
        End Using

    End Sub

    ''' <summary>
    ''' Creates a channel row holding only Id and Name; the other channel columns take whatever the
    ''' table supplies for omitted columns, and Save_Channel sets them afterwards. A failed insert
    ''' is logged and rethrown.
    ''' </summary>
    Sub Insert_Channel(id As Guid, Name As String)
        Using Database As SqlConnection = New SqlConnection
            If Open_Database_Connection(Database) Then
                Dim sSql = "INSERT INTO channel (Id, Name) VALUES (@Id, @Name)"

                Using command As SqlCommand = New SqlCommand(sSql, Database)
                    command.Parameters.AddWithValue("@Id", id)
                    command.Parameters.AddWithValue("@Name", Name)

                    Try
                        command.ExecuteNonQuery()

                    Catch ex As Exception
                        Logger.Error(ex)
                        Throw
                    End Try

                End Using

            End If

        End Using

    End Sub
    ''' <summary>
    ''' Deletes the row with this Id; an unknown Id deletes nothing without error, and failures are
    ''' logged and rethrown. Rows in other tables that refer to the channel are not touched by this
    ''' routine.
    ''' </summary>
    Sub Delete_Channel(id As Guid)
        Using Database As SqlConnection = New SqlConnection
            If Open_Database_Connection(Database) Then
                Dim sSql = "DELETE FROM channel WHERE Id = @Id"

                Using command As SqlCommand = New SqlCommand(sSql, Database)
                    command.Parameters.AddWithValue("@Id", id)

                    Try
                        command.ExecuteNonQuery()

                    Catch ex As Exception
                        Logger.Error(ex)
                        Throw
                    End Try

                End Using

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Returns the channel's name, or String.Empty when the name is NULL, the connection cannot be
    ''' opened or the query fails, so an empty result does not tell these cases apart.
    ''' </summary>
    Public Function GetChannelName(ID As Guid) As String

        Dim sSql As String = "Select Name FROM channel WHERE ID=@ID"

        Using Database As SqlConnection = New SqlConnection

            Dim Result As String = String.Empty

            If Open_Database_Connection(Database) Then

                Using _command As New SqlCommand(sSql, Database)

                    _command.Parameters.Add(New SqlParameter("@ID", ID))

                    Try
                        ' ExecuteScalar returns the first column of the first row; a NULL Name
                        ' comes back as DBNull, which is skipped so Result stays empty.
                        Dim retVal As Object = _command.ExecuteScalar

                        If Not IsDBNull(retVal) Then
                            Result = CStr(retVal)
                        End If

                    Catch ex As Exception
                        Logger.Error(ex)

                    End Try

                End Using

            End If

            Return Result

        End Using

    End Function
    ''' <summary>
    ''' Select the Channel ID for which music is currently scheduled for the specified zone
    ''' </summary>
    ''' <param name="zoneId"></param>
    ''' <returns></returns>
    Function GetCurrentScheduledChannelId(zoneId As Guid) As Guid
        ' Finds the slot that started most recently today: rows for this zone and weekday whose
        ' start is at or before now, latest first, keeping only one.
        Dim sSQL =
                "Select TOP 1 fk_channel_id FROM schedule   
                                WHERE (fk_zone_id = @zone) 
                                AND (dow = @dow) 
                                AND (startminute <= @start) 
                                ORDER BY startminute DESC"

        ' The weekday comes from the local clock; DayOfWeek gives Sunday as 0 and Monday to
        ' Saturday as 1 to 6.
        Dim DayOfWeek As Integer = DateTime.Now.DayOfWeek

        ' To our weekday numbering system, Sunday is 7, not 0.
        If DayOfWeek = 0 Then
            DayOfWeek = 7
        End If

        ' Builds an HHMM integer from local time: at 09:05 the string is "0905" and the value 905,
        ' at 23:59 it is 2359, so it fits Int16 and is compared with startminute in the same HHMM
        ' form that Select_CurrentSchedule uses.
        Dim _time As Integer = Convert.ToInt16(Format$(Now.Hour, "00") + Format$(Now.Minute, "00"))
        ' Stays DBNull if the connection cannot be opened or the query fails.
        Dim channelId As Object = DBNull.Value

        Using Database As SqlConnection = New SqlConnection
            If Open_Database_Connection(Database) Then
                Using _command As New SqlCommand(sSQL, Database)

                    _command.Parameters.AddWithValue("@zone", zoneId)
                    _command.Parameters.AddWithValue("@dow", DayOfWeek)
                    _command.Parameters.AddWithValue("@start", _time)

                    Try
                        channelId = _command.ExecuteScalar
                    Catch ex As Exception
                        Logger.Error(ex)

                    End Try

                End Using
            End If
        End Using

        ' When no slot has started yet today, ExecuteScalar finds no row and the result is
        ' Guid.Empty; unlike Select_CurrentSchedule, earlier days are not searched, so at 00:30
        ' with today's first slot at 600 the zone gets Guid.Empty.
        If Not Is_Null_Or_Nothing(channelId) Then
            Return CType(channelId, Guid)
        End If

        Return Guid.Empty

    End Function

    ''' <summary>
    ''' Runs the given text as one command batch on a fresh connection, exactly as given and with no
    ''' parameters; errors are logged and swallowed, so callers get no sign of failure.
    ''' </summary>
    Public Sub executeSQLScript(sSQL As String)
        Using Database As SqlConnection = New SqlConnection
            If Open_Database_Connection(Database) Then
                Using command As SqlCommand = New SqlCommand(sSQL, Database)
                    command.CommandType = CommandType.Text

                    Try
                        command.ExecuteNonQuery()
                    Catch ex As Exception
                        Logger.Error(ex)
                    End Try

                End Using
            End If

        End Using
    End Sub
    ''' <summary>
    ''' Returns the song's AudioFilename, or String.Empty when there is no row, the value is null,
    ''' or the query fails.
    ''' </summary>
    Public Function getFilenameFromID(songId As Guid, Optional Database As SqlClient.SqlConnection = Nothing,
                                      Optional Transaction As SqlTransaction = Nothing) As String


        Dim sSql = "SELECT AudioFilename FROM songs WHERE Id = @ID"
        Dim Filename As String = String.Empty
        Dim OpenedHere = False

        ' A caller's connection and transaction are used as given, and stay the caller's to close.
        ' A connection is opened and disposed here only when none is passed, and that is tracked
        ' by OpenedHere.
        If Database Is Nothing Then
            Database = New SqlConnection
            Open_Database_Connection(Database)
            OpenedHere = True
        End If
        Using command As New SqlCommand(sSql, Database)
            If Transaction IsNot Nothing Then
                ' SqlClient refuses to run a command on a connection with a pending local
                ' transaction unless the command is enlisted in it, which is why the caller's
                ' transaction is attached.
                command.Transaction = Transaction
            End If

            command.Parameters.Add(New SqlParameter("@ID", songId))
            Try
                ' The query runs twice, once to test the result and again to read it, both inside
                ' the same transaction when one is given.
                If Not Is_Null_Or_Nothing(command.ExecuteScalar) Then
                    Filename = Convert.ToString(command.ExecuteScalar)
                End If

            Catch ex As Exception
                Logger.Error(ex)

            End Try
        End Using

        ' Only a connection created in this call is closed; a caller's connection is left open for
        ' its further work.
        If OpenedHere Then
            Database.Close()
            Database.Dispose()
        End If

        Return Filename

    End Function

    ''' <summary>
    ''' Returns everything up to and including the last backslash: "C:\Music\a.mp3" has its last
    ''' backslash at index 8, so Position becomes 9 and the result is "C:\Music\". With no
    ''' backslash, LastIndexOfAny gives -1, Position becomes 0 and the result is an empty string;
    ''' forward slashes are not treated as separators.
    ''' </summary>
    Public Function FolderFromFileName(ByVal FileFullPath As String) As String
        ' This function returns the folder (and only the folder) for the specified file.
        Dim Position As Integer = FileFullPath.LastIndexOfAny("\")
        Position += 1

        Return FileFullPath.Substring(0, Position)
    End Function
    ''' <summary>
    ''' Reports whether any song row already uses this exact AudioFilename, checked in the database
    ''' and not on disk.
    ''' </summary>
    Public Function doesFileExist(ByVal sFileName As String) As Boolean
        Dim sSql = "SELECT COUNT(AudioFilename) FROM songs WHERE AudioFilename = @File"
        Dim count As Object = Nothing

        Using Database As SqlConnection = New SqlConnection

            If Open_Database_Connection(Database) Then
                Using command As New SqlCommand(sSql, Database)
                    command.Parameters.Add(New SqlParameter("@File", sFileName))
                    Try
                        count = command.ExecuteScalar
                    Catch ex As Exception
                        Logger.Error(ex)
                    End Try
                End Using
            End If
        End Using
        If Is_Null_Or_Nothing(count) Then
            Return False
        Else
            ' COUNT becomes a Boolean: 0 gives False and any positive count, such as 2 for a
            ' duplicated filename, gives True; a failed open or query leaves count Nothing and the
            ' result False.
            Return Convert.ToBoolean(count)
        End If
    End Function
    ''' <summary>
    ''' Runs the same count test as doesFileExist against artist names, but on the caller's
    ''' connection, which must already be open and is neither opened nor closed here; pass the
    ''' caller's transaction when one is active on that connection.
    ''' </summary>
    Public Function doesArtistExist(ByVal sArtistName As String, Database As SqlConnection,
                                    Optional Transaction As SqlTransaction = Nothing) As Boolean
        Dim sSql = "SELECT COUNT(Name) FROM artist WHERE Name = @Name"
        Dim count As Object = Nothing

        Using command As New SqlCommand(sSql, Database)
            If Transaction IsNot Nothing Then
                command.Transaction = Transaction
            End If

            command.Parameters.Add(New SqlParameter("@Name", sArtistName))
            Try
                count = command.ExecuteScalar
            Catch ex As Exception
                Logger.Error(ex)
            End Try
        End Using


        If Is_Null_Or_Nothing(count) Then
            Return False
        Else
            Return Convert.ToBoolean(count)
        End If
    End Function

    ''' <summary>
    ''' Records a play of a song in a zone through the Log_Song_Played stored procedure, stamped
    ''' with the local clock at the time of the call; failures are logged and not raised to the
    ''' caller.
    ''' </summary>
    Public Sub LogSongPlayed(songId As Guid, zoneId As Guid)
        Using Database As SqlConnection = New SqlConnection

            If Open_Database_Connection(Database) Then
                Using _command As New SqlCommand("Log_Song_Played", Database)
                    _command.CommandType = CommandType.StoredProcedure

                    _command.Parameters.Add(New SqlParameter("@song_id", songId))
                    _command.Parameters.Add(New SqlParameter("@zone_id", zoneId))
                    _command.Parameters.Add(New SqlParameter("@played_timestamp", Now))

                    Try
                        _command.ExecuteNonQuery()
                    Catch ex As Exception
                        Logger.Error(ex)
                    End Try

                End Using
            End If

        End Using
    End Sub

    ''' <summary>
    ''' Returns a seasonal mixin for the zone whose month-day range contains today and whose
    ''' specific start and end dates, when set, also contain now; Nothing when none matches or on
    ''' failure.
    ''' </summary>
    Function Select_Valid_Mixin(zoneId As Guid) As Mixin
        Using Database As SqlConnection = New SqlConnection

            If Open_Database_Connection(Database) Then
                Dim sSQL = "SELECT id, fk_channel_id, interval, name 
                         FROM seasonal_mixins
                         WHERE fk_zone_id = @zoneID 
                         AND (mmdd_start <= @start and mmdd_end >= @start) 
                         AND (specific_start_date IS NULL OR specific_start_date <= @date) 
                         AND (specific_end_date IS NULL OR specific_end_date >= @date)"

                ' ------------------------------------------------------
                ' Get valid mixin for current date
                ' ------------------------------------------------------
                Dim monthDay = Convert.ToInt32(Now.ToString("MMdd"))

                ' Today's month and day form an MMDD integer, for example 14 March gives "0314"
                ' and 314, compared with mmdd_start and mmdd_end; a row matches only when its
                ' start is no greater than its end in that form, such as 1201 to 1231.
                Try
                    ' The query has no ORDER BY, so when several mixins match, which one
                    ' FirstOrDefault receives is up to the database.
                    Return Database.Query(Of Mixin)(sSQL,
                                               New With {.zoneID = zoneId, .start = monthDay, .date = Now}).FirstOrDefault


                Catch ex As Exception
                    Logger.Error(ex)
                    Return Nothing

                End Try
            End If
        End Using

        Return Nothing

    End Function
    ''' <summary>
    ''' Maps a date to the schedule's weekday numbering, Monday 1 through Sunday 7, as compared with
    ''' the dow column.
    ''' </summary>
    Private Function GetDayOfWeek_For_Date(scheduleDate As Date) As Integer
        Dim DayOfWeek As Integer = scheduleDate.DayOfWeek

        ' To our weekday numbering system, Sunday is 7, not 0.
        If DayOfWeek = 0 Then
            DayOfWeek = 7
        End If

        Return DayOfWeek
    End Function


    ''' <summary>
    ''' Finds the schedule entry in force for the zone, with its wheel and channel names through
    ''' left joins, so an entry with no wheel or channel still comes back with those names unset.
    ''' </summary>
    Function Select_CurrentSchedule(zoneId As Guid) As Schedule
        Using Database As SqlConnection = New SqlConnection
            If Open_Database_Connection(Database) Then

                ' scheduleDate and time are read once, so both lookups below start from the same
                ' instant.
                Dim scheduleDate = DateTime.Now,
                    time = Convert.ToInt32(String.Format("{0:00}{1:00}", scheduleDate.Hour, scheduleDate.Minute)),
                    sSql =
                        "SELECT TOP 1 Schedule.Id, message_wheels.Name, channel.Name as ChannelName, fk_zone_id, fk_channel_id,
                                                                        fk_wheel_id, dow, startminute 
                                                                        FROM Schedule
                                                                        LEFT JOIN message_wheels ON fk_wheel_id = message_wheels.id 
                                                                        LEFT JOIN channel ON fk_channel_id = channel.id
                                                                        WHERE fk_zone_id = @zoneId 
                                                                            AND (dow = @DOW) 
                                                                            AND (startminute <= @time) 
                                                                            ORDER BY startminute DESC",
                    sSqlPreviousDay =
                        "SELECT TOP 1 Schedule.Id, message_wheels.Name, channel.Name as ChannelName, fk_zone_id, fk_channel_id,
                                                                        fk_wheel_id, dow, startminute 
                                                                        FROM Schedule
                                                                        LEFT JOIN message_wheels ON fk_wheel_id = message_wheels.id 
                                                                        LEFT JOIN channel ON fk_channel_id = channel.id
                                                                        WHERE fk_zone_id = @zoneId 
                                                                            AND (dow = @DOW) 
                                                                            ORDER BY startminute DESC"

                ' First, try the current day
                Try
                    ' Today comes first: the latest slot starting at or before the current HHMM
                    ' time.
                    Dim sched = (Database.Query(Of Schedule)(sSql,
                                                        New With
                                                            {.zoneId = zoneId, .DOW = GetDayOfWeek_For_Date(scheduleDate),
                                                             .time = time}
                                     )
                        ).FirstOrDefault

                    If sched IsNot Nothing Then
                        Return sched
                    End If

                Catch ex As Exception
                    Logger.Error(ex)

                End Try

                ' Now, try the previous 6 days just in case
                For intDays = 1 To 6
                    ' If nothing has started yet today, the entry in force is the last slot of an
                    ' earlier day, so each of the previous six days is tried, newest first, with
                    ' no time filter. Example: Monday at 00:30 with Monday's first slot at 600
                    ' falls back to Sunday (7) and takes its latest slot; seven days without any
                    ' slot give Nothing.
                    scheduleDate = scheduleDate.Subtract(New TimeSpan(1, 0, 0, 0))
                    Try
                        ' The same open connection serves every lookup; an error on one day is
                        ' logged and the loop moves on to the next earlier day.
                        Dim returnVal = (Database.Query(Of Schedule)(sSqlPreviousDay,
                                                        New With
                                                            {.zoneId = zoneId, .DOW = GetDayOfWeek_For_Date(scheduleDate)}
                                     )
                        ).FirstOrDefault

                        If returnVal IsNot Nothing Then
                            Return returnVal
                        End If
                    Catch ex As Exception
                        Logger.Error(ex)
                    End Try

                Next

                ' No schedule found? Just return Nothing.
                Return Nothing

            End If
        End Using

        Return Nothing

    End Function
    ''' <summary>
    ''' Returns the spokes of one message wheel in ascending position order, an empty list for a
    ''' wheel with no spokes, or Nothing if the open or query fails.
    ''' </summary>
    Public Function GetWheelSpokes(wheelId As Guid) As IEnumerable(Of BackgroundMusicSystem.Database.Models.WheelSpoke)
        Using Database As SqlConnection = New SqlConnection

            If Open_Database_Connection(Database) Then

                Try

                    Return (Database.Query(Of BackgroundMusicSystem.Database.Models.WheelSpoke)(
                           "SELECT * FROM message_wheel_spokes WHERE fk_message_wheel_id = @Id ORDER BY position ASC",
                           New With {.Id = wheelId})).ToList

                Catch ex As Exception
                    Logger.Error(ex)
                    Return Nothing

                End Try
            End If
        End Using

        Return Nothing

    End Function

End Module
