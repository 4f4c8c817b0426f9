' Updater brings this site's content from the update server: it downloads new or changed audio
' files into the audio folder and writes the songs, channels, characteristics, commercials,
' wheels and time schedule into the database. frmMDI runs it from "Check for update" and as the
' Quartz job of each updateConfig row.

Namespace Updater
''' <summary>
''' Each instance keeps its settings in its properties. StartUpdater and Execute both end in
''' RunUpdate. Started, the two progress events and Finished are raised on the thread that runs
''' RunUpdate: a pool thread when StartUpdater started it, or the scheduler's thread when Execute
''' did. They are not raised on the caller's thread.
''' </summary>
Public Class Updater
    Implements IJob

    ''' <summary>
    ''' The parts of an update, as updateConfig.Include stores them.
    ''' </summary>
    Public Enum UpdateElements
        ''' <summary>
        ''' AllContent is zero, so it cannot be tested as a bit, and Includes treats it as every
        ''' part. The other members are single bits that can be combined; for example, 5 means Music
        ''' and TimeSchedule.
        ''' </summary>
        AllContent = 0
        Music = 1
        Commercials = 2
        TimeSchedule = 4
    End Enum

    ' The server: GET {EndPointURL}sites/{siteId}/{part} with the secret key in the header below
    ' answers the part as a JSON array of the Models; a wrong key is refused (401 or 403). Songs
    ' and messages carry the PresignedURL their audio file is downloaded from.
    Private Const ContentResource As String = "sites/{siteId}/{part}"
    Private Const SecretKeyHeader As String = "X-Secret-Key"

    ' updateLog.result
    Private Const ResultFailed As Short = 0
    ''' <summary>
    ''' These values are passed as the result argument of CreateUpdateLogEvent. GetContent and
    ''' Record pass one or the other.
    ''' </summary>
    Private Const ResultDone As Short = 1

    Public Event Started()
    Public Event Finished()
    ''' <summary>
    ''' progress counts songs and then messages, from 1 up to total. The event is raised before each
    ''' file, whether or not that file is then downloaded.
    ''' </summary>
    Public Event SyncronisingFile(ByVal file As String, ByVal progress As Integer, ByVal total As Integer)
    ''' <summary>
    ''' percent is the current file's progress as Downloader reports it. total is the same
    ''' song-plus-message count that SyncronisingFile reports.
    ''' </summary>
    Public Event DownloadingFile(ByVal file As String, ByVal percent As Integer, ByVal total As Integer)

    Private ReadOnly _logger As Logger = LogManager.GetLogger("Updater")
    Public Property AudioFolder As String
    Public Property SiteId As Guid
    Public Property SecretKey As Guid
    Public Property ConnectionString As String
    Public Property EndPointURL As String
    ''' <summary>
    ''' Left at AllContent, every part is fetched and written unless the caller or the job data sets
    ''' another value.
    ''' </summary>
    Public Property UpdateParts As UpdateElements = UpdateElements.AllContent

    ''' <summary>
    ''' Returns at once. Failures are only logged inside RunUpdate, so the caller learns that the
    ''' update has ended only through Finished.
    ''' </summary>
    Public Sub StartUpdater()
        Task.Run(AddressOf RunUpdate)
    End Sub

    ''' <summary>
    ''' A scheduled update: the job data is set by frmMDI.SetupScheduleJob.
    ''' </summary>
    Public Function Execute(context As IJobExecutionContext) As Task Implements IJob.Execute
        ' The SiteId and SecretKey entries must hold Guid values, because CType unboxes them. The
        ' string entries are read with GetString.
        Dim data As JobDataMap = context.MergedJobDataMap
        AudioFolder = data.GetString("audioFolder")
        ConnectionString = data.GetString("ConnectionString")
        SiteId = CType(data("SiteId"), Guid)
        SecretKey = CType(data("SecretKey"), Guid)
        EndPointURL = data.GetString("EndPointURL")
        ' When the key is absent, UpdateParts keeps its current value, which is AllContent unless
        ' it was set earlier.
        If data.ContainsKey("UpdateParts") Then UpdateParts = CType(data.GetInt("UpdateParts"), UpdateElements)
        _logger.Info("Scheduled update {0}", data("updateJobId"))
        ' The update runs synchronously on the scheduler's thread, so the task returned below is
        ' already complete when the update has finished.
        RunUpdate()
        Return Task.CompletedTask
    End Function

    ''' <summary>
    ''' Example: UpdateParts = 5. Includes(Music) computes 5 And 1 = 1, which equals Music, so it is
    ''' True. Includes(Commercials) computes 5 And 2 = 0, so it is False.
    ''' </summary>
    Private Function Includes(part As UpdateElements) As Boolean
        Return UpdateParts = UpdateElements.AllContent OrElse (UpdateParts And part) = part
    End Function

    Private Sub RunUpdate()
        ' Finished is raised in the Finally block, so each Started is matched by a Finished even
        ' when a fetch or the connection fails.
        RaiseEvent Started()
        Try
            ' Everything is fetched before anything is written, so a refused or failed request
            ' leaves the audio folder and the database as they were.
            Dim characteristics As New List(Of Models.characteristic)
            Dim channels As New List(Of Models.Channel)
            Dim songs As New List(Of Models.Song)
            Dim categories As New List(Of Models.message_category)
            Dim messages As New List(Of Models.Message)
            Dim wheels As New List(Of Models.Wheel)
            Dim schedule As New List(Of Models.schedule)
            ' A part that is not included leaves its lists empty, so its write loops below do
            ' nothing.
            If Includes(UpdateElements.Music) Then
                characteristics = GetContent(Of Models.characteristic)("characteristics", update_type.Music)
                channels = GetContent(Of Models.Channel)("channels", update_type.Channel)
                songs = GetContent(Of Models.Song)("songs", update_type.Music)
            End If
            If Includes(UpdateElements.Commercials) Then
                categories = GetContent(Of Models.message_category)("messagecategories", update_type.Commercial)
                messages = GetContent(Of Models.Message)("messages", update_type.Commercial)
            End If
            If Includes(UpdateElements.TimeSchedule) Then
                wheels = GetContent(Of Models.Wheel)("wheels", update_type.Wheel)
                schedule = GetContent(Of Models.schedule)("schedule", update_type.Time_Schedule)
            End If

            Using cn As New SqlConnection(ConnectionString)
                cn.Open()
                ' Writes run in dependency order. Characteristics and channels come before the
                ' songs that link to them, categories before messages, and wheels before the
                ' schedule rows that name them.
                For Each item In characteristics
                    Record(update_type.Music, item.ID, Sub() SaveCharacteristic(cn, item))
                Next
                For Each item In channels
                    Record(update_type.Channel, item.ID, Sub() SaveChannel(cn, item))
                Next
                ' Example: 3 songs and 2 messages give total 5. Songs report 1/5 to 3/5, and
                ' messages then report 4/5 and 5/5.
                Dim total As Integer = songs.Count + messages.Count
                Dim progress As Integer = 0
                For Each item In songs
                    progress += 1
                    RaiseEvent SyncronisingFile(item.AudioFileName, progress, total)
                    ' Fetch runs before SaveSong inside one Record call. A failed download
                    ' therefore throws before the row is written, the song is logged as failed,
                    ' and the loop goes on to the next song.
                    Record(update_type.Music, item.SongId, Sub()
                                                               Fetch(item.AudioFileName, item.AudioChecksum, item.PresignedURL, total)
                                                               SaveSong(cn, item)
                                                           End Sub)
                Next
                For Each item In categories
                    Record(update_type.Commercial, item.ID, Sub() SaveCategory(cn, item))
                Next
                For Each item In messages
                    progress += 1
                    RaiseEvent SyncronisingFile(item.AudioFileName, progress, total)
                    Record(update_type.Commercial, item.ID, Sub()
                                                                Fetch(item.AudioFileName, item.AudioChecksum, item.PresignedURL, total)
                                                                SaveMessage(cn, item)
                                                            End Sub)
                Next
                For Each item In wheels
                    Record(update_type.Wheel, item.ID, Sub() SaveWheel(cn, item))
                Next
                ' The schedule of each synchronised zone the server names is replaced.
                For Each zone In schedule.Select(Function(s) s.zone).Distinct
                    ' Only zone numbers that appear in the fetched schedule are cleared, so other
                    ' zones keep their rows, and an empty schedule deletes nothing. This statement
                    ' is not wrapped in Record, so an error here ends the update after the earlier
                    ' parts have been written.
                    cn.Execute("DELETE FROM schedule WHERE fk_zone_id IN (SELECT Id FROM zones WHERE Zone_Number = @zone AND Synchronise_Schedule = 1)", New With {zone})
                Next
                For Each item In schedule
                    Record(update_type.Time_Schedule, item.scheduleID, Sub() SaveScheduleItem(cn, item))
                Next
            End Using
        Catch ex As Exception
            ' Only fetch failures, connection failures and the schedule DELETE reach this handler,
            ' because per-item errors are caught in Record. Parts already written stay written.
            _logger.Error(ex, "The update did not complete")
        Finally
            RaiseEvent Finished()
        End Try
    End Sub

    ''' <summary>
    ''' Asks the server for one part of this site's content. A refused or failed request is logged
    ''' and throws, which ends the update.
    ''' </summary>
    Private Function GetContent(Of T)(part As String, type As update_type) As List(Of T)
        ' A new client is built for each part.
        Dim client As New RestClient(EndPointURL)
        Dim request As New RestRequest(ContentResource, Method.GET)
        request.AddUrlSegment("siteId", SiteId.ToString)
        request.AddUrlSegment("part", part)
        request.AddHeader(SecretKeyHeader, SecretKey.ToString)
        ' Execute reports HTTP errors and failed transport through the response rather than by
        ' throwing. IsSuccessful is False in both cases, and ErrorException, when set, becomes the
        ' inner exception below.
        Dim response As IRestResponse = client.Execute(request)
        If Not response.IsSuccessful Then
            ' The failure is logged under the part's update type, with the site id in place of an
            ' item id.
            CreateUpdateLogEvent(type, ResultFailed, SiteId.ToString)
            Throw New InvalidOperationException(String.Format("The update server answered {0} {1} for {2}", CInt(response.StatusCode), response.StatusDescription, part), response.ErrorException)
        End If
        ' Properties are filled from the JSON by name. A body of [] gives an empty list.
        Return JsonConvert.DeserializeObject(Of List(Of T))(response.Content)
    End Function

    ''' <summary>
    ''' This isolates each item. An exception in work is logged and recorded as failed, and the
    ''' caller continues with the next item. Success is recorded only after work returns. Statements
    ''' that work had already run before it failed are not undone.
    ''' </summary>
    Private Sub Record(type As update_type, objectId As Guid, work As Action)
        Try
            work()
            CreateUpdateLogEvent(type, ResultDone, objectId.ToString)
        Catch ex As Exception
            _logger.Error(ex, "Updating {0} {1} failed", type, objectId)
            CreateUpdateLogEvent(type, ResultFailed, objectId.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Downloads an audio file unless the audio folder holds it with the server's checksum, which
    ''' is getFileMd5 of the file as the program keeps it (see Downloader).
    ''' </summary>
    Private Sub Fetch(filename As String, checksum As String, url As String, total As Integer)
        Dim target As String = Path.Combine(AudioFolder, filename)
        ' A file that exists and hashes to the server's checksum is left as it is, with no
        ' download and no DownloadingFile events. A missing file or one with a different hash is
        ' downloaded over it.
        If File.Exists(target) AndAlso getFileMd5(target) = checksum Then Return

        ' The hash is rechecked only when DownloadFile returned True, because of OrElse. The
        ' IOException makes Record mark the item as failed, so its row is not saved.
        Dim download As New Downloader With {.AudioFolder = AudioFolder, .URL = url, .Filename = filename}
        AddHandler download.DownloadFileProgress, Sub(file, percent) RaiseEvent DownloadingFile(file, percent, total)
        ' The downloaded file is also checked against the server's checksum.
        If Not download.DownloadFile() OrElse getFileMd5(target) <> checksum Then Throw New IOException("Download of " & filename & " failed")
    End Sub

    Private Sub Upsert(cn As SqlConnection, updateSql As String, insertSql As String, item As Object)
        ' The UPDATE runs first. When it affects 0 rows, no row has that Id, so the INSERT runs.
        ' Dapper fills both statements' parameters from the item's properties by name.
        If cn.Execute(updateSql, item) = 0 Then cn.Execute(insertSql, item)
    End Sub

    Private Sub SaveCharacteristic(cn As SqlConnection, item As Models.characteristic)
        ' The list is found by matching ListNumber against attributeNumber. When no list matches,
        ' the subquery yields NULL for fk_characteristic_list_Id.
        Upsert(cn, "UPDATE characteristics SET Name = @Name,
                        fk_characteristic_list_Id = (SELECT Id FROM characteristic_lists WHERE ListNumber = @attributeNumber)
                    WHERE Id = @ID",
                   "INSERT INTO characteristics (Id, Name, fk_characteristic_list_Id, CreationDate)
                    VALUES (@ID, @Name, (SELECT Id FROM characteristic_lists WHERE ListNumber = @attributeNumber), @CreationDate)", item)
    End Sub

    Private Sub SaveChannel(cn As SqlConnection, item As Models.Channel)
        ' Each parameter is the item property with the same name, except that column
        ' last_play_song_rule_mins takes @last_play_song_rule_minutes.
        Upsert(cn, "UPDATE channel SET Name = @Name,
                        setAttrib_1_amount = @setAttrib_1_amount, setAttrib_2_amount = @setAttrib_2_amount,
                        setAttrib_3_amount = @setAttrib_3_amount, setAttrib_4_amount = @setAttrib_4_amount,
                        setAttrib_1_breakable = @setAttrib_1_breakable, setAttrib_2_breakable = @setAttrib_2_breakable,
                        setAttrib_3_breakable = @setAttrib_3_breakable, setAttrib_4_breakable = @setAttrib_4_breakable,
                        seasonalRestriction_breakable = @seasonalRestriction_breakable,
                        dayRestrictions_breakable = @dayRestrictions_breakable, timeRestrictions_breakable = @timeRestrictions_breakable,
                        last_play_song_rule_on = @last_play_song_rule_on, last_play_song_rule_days = @last_play_song_rule_days,
                        last_play_song_rule_mins = @last_play_song_rule_minutes,
                        yesterday_artist_rule_on = @yesterday_artist_rule_on, yesterday_artist_rule_mins = @yesterday_artist_rule_mins,
                        yesterday_song_rule_on = @yesterday_song_rule_on, yesterday_song_rule_mins = @yesterday_song_rule_mins
                    WHERE Id = @ID",
                   "INSERT INTO channel (Id, Name, setAttrib_1_amount, setAttrib_2_amount, setAttrib_3_amount, setAttrib_4_amount,
                        setAttrib_1_breakable, setAttrib_2_breakable, setAttrib_3_breakable, setAttrib_4_breakable,
                        seasonalRestriction_breakable, dayRestrictions_breakable, timeRestrictions_breakable,
                        last_play_song_rule_on, last_play_song_rule_days, last_play_song_rule_mins,
                        yesterday_artist_rule_on, yesterday_artist_rule_mins, yesterday_song_rule_on, yesterday_song_rule_mins)
                    VALUES (@ID, @Name, @setAttrib_1_amount, @setAttrib_2_amount, @setAttrib_3_amount, @setAttrib_4_amount,
                        @setAttrib_1_breakable, @setAttrib_2_breakable, @setAttrib_3_breakable, @setAttrib_4_breakable,
                        @seasonalRestriction_breakable, @dayRestrictions_breakable, @timeRestrictions_breakable,
                        @last_play_song_rule_on, @last_play_song_rule_days, @last_play_song_rule_minutes,
                        @yesterday_artist_rule_on, @yesterday_artist_rule_mins, @yesterday_song_rule_on, @yesterday_song_rule_mins)", item)
    End Sub

    Private Sub SaveSong(cn As SqlConnection, item As Models.Song)
        ' Upsert_Song writes what the library editor edits; the other columns follow it.
        cn.Execute("Upsert_Song", New With {
                   .Id = item.SongId, item.Title, item.Artist1, item.Artist2, item.Artist3, .AudioFilename = item.AudioFileName,
                   item.CueMarkerStart, item.CueMarkerMix, item.Priority,
                   .Monday = item.dowMonday, .Tuesday = item.dowTuesday, .Wednesday = item.dowWednesday, .Thursday = item.dowThursday,
                   .Friday = item.dowFriday, .Saturday = item.dowSaturday, .Sunday = item.dowSunday,
                   item.LevelReference, item.TodStart, item.TodEnd, item.SeasonalDateStart, item.SeasonalDateEnd,
                   item.UserDef1, item.UserDef2, item.UserDef3, item.UserDef4, item.UserDef5,
                   item.UserDef6, item.UserDef7, item.UserDef8, item.UserDef9, item.UserDef10, .Local = False},
                   commandType:=CommandType.StoredProcedure)
        ' Year, the dates and the checksum are set after the procedure has run. They reach the row
        ' only if a songs row with Id = SongId exists at that point.
        cn.Execute("UPDATE songs SET Year = @Year, commenceDate = @CommenceDate, expireDate = @ExpireDate, AudioChecksum = @AudioChecksum
                    WHERE Id = @SongId", item)
        ' Channel links are replaced rather than merged. Dapper runs the INSERT once per element,
        ' each with a new Guid. Example: two channel ids give two rows. A Nothing list leaves the
        ' song with no links.
        cn.Execute("DELETE FROM channel_songs WHERE fk_song_id = @SongId", item)
        cn.Execute("INSERT INTO channel_songs (ID, fk_channel_id, fk_song_id) VALUES (@ID, @Channel, @SongId)",
                   If(item.Channels, Enumerable.Empty(Of Guid)).Select(Function(c) New With {.ID = Guid.NewGuid, .Channel = c, item.SongId}))
        ' Characteristic links are replaced in the same way as the channel links above.
        cn.Execute("DELETE FROM song_characteristics WHERE fk_song_Id = @SongId", item)
        cn.Execute("INSERT INTO song_characteristics (Id, fk_song_Id, fk_characteristic_Id) VALUES (@ID, @SongId, @Characteristic)",
                   If(item.Characteristics, Enumerable.Empty(Of Guid)).Select(Function(c) New With {.ID = Guid.NewGuid, .Characteristic = c, item.SongId}))
    End Sub

    Private Sub SaveCategory(cn As SqlConnection, item As Models.message_category)
        ' CreationMachine is written only when a new row is inserted. An update keeps the stored
        ' value.
        Upsert(cn, "UPDATE message_categories SET Name = @Name, VolumeOffset = @VolumeOffset WHERE Id = @ID",
                   "INSERT INTO message_categories (Id, Name, VolumeOffset, CreationMachine)
                    VALUES (@ID, @Name, @VolumeOffset, @CreationMachine)", item)
    End Sub

    Private Sub SaveMessage(cn As SqlConnection, item As Models.Message)
        ' The message's ID is not among the parameters, and no link rows are written here.
        cn.Execute("Upsert_Message_API", New With {
                   .fk_message_categories_Id = item.fk_messageCategoryID, item.Title, item.AudioFileName,
                   item.commenceDate, item.expireDate,
                   item.Monday, item.Tuesday, item.Wednesday, item.Thursday, item.Friday, item.Saturday, item.Sunday,
                   item.CueMarkerMix, item.CueMarkerStart, item.LevelReference, item.todStart, item.todEnd, item.AudioChecksum,
                   item.targetPlaysPerDay, item.minimumSeperationMinutes},
                   commandType:=CommandType.StoredProcedure)
    End Sub

    Private Sub SaveWheel(cn As SqlConnection, item As Models.Wheel)
        Upsert(cn, "UPDATE message_wheels SET Name = @Name WHERE Id = @ID",
                   "INSERT INTO message_wheels (Id, Name) VALUES (@ID, @Name)", item)
        ' Spokes are replaced wholesale, one INSERT per spoke. A Guid.Empty category is written as
        ' NULL rather than as the empty Guid.
        cn.Execute("DELETE FROM message_wheel_spokes WHERE fk_message_wheel_id = @ID", item)
        ' A spoke with no category plays music.
        cn.Execute("INSERT INTO message_wheel_spokes (Id, fk_message_wheel_id, fk_message_categories_id, fk_channel_id,
                        Position, ConditionColumn, ConditionArgs, ConditionPrevious, ConditionOperator)
                    VALUES (@ID, @Wheel, @Category, @fk_ChannelID,
                        @Position, @ConditionColumn, @ConditionArgs, @ConditionPrevious, @ConditionOperator)",
                   If(item.Spokes, Enumerable.Empty(Of Models.WheelSpoke)).Select(Function(s) New With {
                       s.ID, .Wheel = item.ID, .Category = If(s.fk_MessageCategoryID = Guid.Empty, Nothing, CType(s.fk_MessageCategoryID, Guid?)),
                       s.fk_ChannelID, s.Position, s.ConditionColumn, s.ConditionArgs, s.ConditionPrevious, s.ConditionOperator}))
    End Sub

    ''' <summary>
    ''' The INSERT ... SELECT adds one row for each synchronised zone with that number, and every
    ''' such row gets scheduleID as its Id. Example: two synchronised zones numbered 3 give two
    ''' rows. A Guid.Empty wheel is written as NULL.
    ''' </summary>
    Private Sub SaveScheduleItem(cn As SqlConnection, item As Models.schedule)
        ' The item goes to the synchronised zone with its zone number; hhmm is startminute's HHmm.
        Dim added As Integer = cn.Execute("INSERT INTO schedule (Id, fk_zone_id, fk_channel_id, fk_wheel_id, dow, startminute)
                    SELECT @scheduleID, Id, @fk_setID, @Wheel, @day_of_week, @hhmm FROM zones
                    WHERE Zone_Number = @zone AND Synchronise_Schedule = 1",
                   New With {item.scheduleID, item.fk_setID, .Wheel = If(item.fk_wheelID = Guid.Empty, Nothing, CType(item.fk_wheelID, Guid?)),
                             item.day_of_week, item.hhmm, item.zone})
        ' Zero rows means no synchronised zone has this number. Throwing makes Record log the item
        ' as failed instead of dropping it without a trace.
        If added = 0 Then Throw New InvalidOperationException("No synchronised zone " & item.zone)
    End Sub

End Class
End Namespace
