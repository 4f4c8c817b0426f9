' Builds and maintains the zone's play queue (_playlist) from the active schedule or a manually
' chosen channel, and reports what is playing now. CheckTimedEvents is the entry point: it picks a
' manual channel, a wheel or a scheduled channel, and ScheduleWheel or ScheduleChannel lays out
' spokes, turns some into drop-ins, refreshes the grid and calls FillEmptySchedule.
' _schedulingLock stops runs from overlapping; after a successful build it stays set until
' SchedulingCompleted clears it and starts playback if nothing is playing. ScheduleSingleSong runs
' the ScheduleEngine synchronously, blocking on _scheduleWait until an engine event or a timeout.
' Commercials can be put in or taken out directly, under a lock on _playlist.
Imports System.Threading
Imports System.Windows.Forms
Imports BackgroundMusicSystem.Database
Imports BackgroundMusicSystem.Database.Model
Imports BackgroundMusicSystem.Database.Models
Imports BackgroundMusicSystem.Scheduler
Imports BackgroundMusicSystem.Scheduler.Model
Imports BackgroundMusicSystem.Utilities
Imports Newtonsoft.Json
Imports NLog

Namespace Zone_Player
Partial Public Class ZonePlayer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Returns a fresh NowPlaying on each read. With no current item it comes back with every field
    ''' left at its default.
    ''' </summary>
    Public ReadOnly Property CurrentPlayingItem As Server.Models.NowPlaying
        Get
            Dim nowPlaying = New Server.Models.NowPlaying

            If _currentPlaylistItem IsNot Nothing Then
                nowPlaying.Title = _currentPlaylistItem.Title

                Dim artists As String() = {_currentPlaylistItem.Artist1, _currentPlaylistItem.Artist2, _currentPlaylistItem.Artist3}
                ' Joins only the artist fields that are set. For example, "A", Nothing and "C"
                ' give "A/C", and if all three are empty the result is an empty string.
                nowPlaying.Artist = String.Join("/", Array.FindAll(artists, Function(s) Not String.IsNullOrEmpty(s)))

                nowPlaying.RemainingDuration = GetCurrentRemainingDuration()

                ' An item without a song ID is reported as a commercial. This matches the spokes
                ' built by Insert_Message_Into_Playlist, which carry a messageID and no songID.
                If _currentPlaylistItem.songID Is Nothing Then
                    nowPlaying.Type = "commercial"
                Else
                    nowPlaying.Type = "song"
                End If
            End If

            Return nowPlaying
        End Get
    End Property

    ''' <summary>
    ''' Counts only scheduled spokes, the ones already bound to a track or message. The builders
    ''' treat a count above 4 as enough queued and skip rebuilding. An exception counts as 0, which
    ''' lets a rebuild go ahead.
    ''' </summary>
    Private Function CountPlaylist() As Integer
        Try
            Return _playlist.Where(Function(y) y.isScheduled).Count()
        Catch ex As Exception
            _logger.Error(ex)
            Return 0
        End Try
    End Function

    Private Sub CheckTimedEvents()
        ' Skips the run while the scheduler is busy or a previous build still holds
        ' _schedulingLock.
        If CBool(_schedulerRunning) Then
            Exit Sub
        End If

        If _schedulingLock Then
            Exit Sub
        End If

        _schedulingLock = True

        Dim scheduleMade As Boolean = False

        ' A manual channel choice that has not expired takes priority over the zone's schedule. If
        ' ScheduleChannel returns False because enough is already queued, the label is left
        ' unchanged.
        If _manuallySelectedExpiry <> DateTime.MinValue AndAlso _manuallySelectedExpiry > DateTime.Now Then
            scheduleMade = ScheduleChannel(_manuallySelectedChannel)
            If scheduleMade Then
                lblSetTitle.Text = String.Format("{0} until {1:HH:mm:ss}", DBRoutines.Select_Channel(_manuallySelectedChannel).Name, _manuallySelectedExpiry)
            End If
        Else
            ' When the manual choice has expired, the queue is dropped and the expiry is reset to
            ' MinValue. Because of that reset, the rest of this same call falls through to the
            ' normal schedule.
            If _manuallySelectedExpiry <> DateTime.MinValue AndAlso _manuallySelectedExpiry < DateTime.Now Then
                _playlist.Clear()
                lblSetTitle.Text = "- No Schedule -"
                _manuallySelectedExpiry = DateTime.MinValue
                UpdatePlaylistGrid()
            End If
        End If

        Dim activeSchedule As Schedule = DBRoutines.Select_CurrentSchedule(ZoneId)
        ' When there is neither a schedule nor a manual choice, the queue and current schedule ID
        ' are cleared. The lock is released here because no build will call SchedulingCompleted.
        If activeSchedule Is Nothing AndAlso _manuallySelectedExpiry = DateTime.MinValue Then
            lblSetTitle.Text = "- No Schedule -"
            _playlist.Clear()
            _currentScheduleId = Guid.Empty
            _schedulingLock = False
            Exit Sub
        End If

        ' This branch runs only when no manual choice is in force, so activeSchedule cannot be
        ' Nothing at this point. A schedule with a wheel takes precedence over a plain channel
        ' schedule.
        If Not scheduleMade AndAlso _manuallySelectedExpiry = DateTime.MinValue Then
            If activeSchedule.fk_wheel_Id IsNot Nothing Then
                scheduleMade = ScheduleWheel(activeSchedule)
                lblSetTitle.Text = activeSchedule.Name
            Else
                scheduleMade = ScheduleChannel(activeSchedule)
                lblSetTitle.Text = activeSchedule.ChannelName
            End If

            _currentScheduleId = activeSchedule.Id

        End If

        ' When no build happened, the lock is released now. After a successful build it stays set
        ' until SchedulingCompleted clears it.
        If Not scheduleMade Then
            _schedulingLock = False
        End If
    End Sub

    ''' <summary>
    ''' Ends a build: it releases _schedulingLock and redraws the grid. It starts the next item only
    ''' if no playback handles are open and playback is not halted.
    ''' </summary>
    Private Sub SchedulingCompleted()
        _schedulingLock = False
        UpdatePlaylistGrid()
        If _currentHandles.Count = 0 AndAlso Not _halt Then
            _logger.Debug("Scheduling is complete.  There are no current playing handles.  Calling StartPlayback")
            SyncStartNextItem()
        End If
    End Sub

    ''' <summary>
    ''' The playlist is kept when the wheel and its default music channel are both unchanged. In
    ''' that case, if more than 4 spokes are still scheduled it returns False and nothing is
    ''' rebuilt.
    ''' </summary>
    Private Function ScheduleWheel(schedule As Schedule) As Boolean

        If Not schedule.fk_wheel_Id.Equals(_currentWheelId) Then
            _playlist.Clear()
        End If

        If schedule.fk_channel_Id IsNot Nothing Then
            If (_defaultMusicForWheel = schedule.fk_channel_Id) = False Then
                _playlist.Clear()
            End If
        End If


        If (CountPlaylist() > 4) Then
            Return False
        End If

        ' The wheel's spokes are appended to whatever survived the checks above. The channel
        ' passed to FillEmptySchedule is Guid.Empty when the schedule names no default music
        ' channel.
        _currentWheelId = schedule.fk_wheel_Id.Value

        _logger.Debug("Playlist Scheduler: Creating a schedule for wheel {0}", _currentWheelId)

        CreateEmptyScheduleGrid(schedule.fk_wheel_Id.Value)
        ModifyScheduleGridForDropIns()
        UpdatePlaylistGrid()

        Dim channel As Guid = Guid.Empty

        If schedule.fk_channel_Id IsNot Nothing Then
            channel = schedule.fk_channel_Id.Value
            _defaultMusicForWheel = channel
        End If

        FillEmptySchedule(channel)

        Return True
    End Function

    Private Function ScheduleChannel(schedule As Schedule) As Boolean

        ' A changed channel drops the queue. A schedule with no channel also fails this Equals,
        ' because a Nullable with no value equals only Nothing.
        If Not schedule.fk_channel_Id.Equals(_currentChannelId) Then
            _playlist.Clear()
        End If

        ' An explicit empty channel ID empties the queue and reports no schedule made, so the
        ' caller releases the lock.
        If schedule.fk_channel_Id IsNot Nothing AndAlso schedule.fk_channel_Id = Guid.Empty Then
            _playlist.Clear()
            Return False
        End If

        If schedule.fk_channel_Id Is Nothing OrElse CountPlaylist() > 4 Then
            Return False
        End If

        'clear old schedules
        _currentWheelId = Guid.Empty
        _currentChannelId = schedule.fk_channel_Id.Value

        'rebuild

        _logger.Debug("Playlist Scheduler: Creating a schedule for channel {0}, scheduling 10 items", _currentChannelId)

        For i = 0 To 9
            Dim ws As New WheelSpoke With {
                .fk_channel_id = _currentChannelId,
                .Position = i + 1
            }
            _playlist.Add(ws)
        Next
        ModifyScheduleGridForDropIns()
        UpdatePlaylistGrid()
        FillEmptySchedule(schedule.fk_channel_Id.Value)
        Return True
    End Function

    ''' <summary>
    ''' Overload used for a manual channel choice. Unlike the Schedule version, it never clears the
    ''' queue or resets the wheel ID, and its ten spokes get no Position.
    ''' </summary>
    Private Function ScheduleChannel(channel As Guid) As Boolean

        If CountPlaylist() > 4 Then
            Return False
        End If

        _logger.Debug("Playlist Scheduler: Creating a schedule for channel {0}, scheduling 10 items", channel)

        _currentChannelId = channel
        For i = 0 To 9
            Dim ws As New WheelSpoke With {
                .fk_channel_id = channel
                }
            _playlist.Add(ws)
        Next
        ModifyScheduleGridForDropIns()
        UpdatePlaylistGrid()
        FillEmptySchedule(channel)
        Return True
    End Function


    ''' <summary>
    ''' Reads the zone's valid mixin. When there is none, the playlist is left as it is.
    ''' </summary>
    Private Sub ModifyScheduleGridForDropIns()
        _logger.Debug("Zone {0}, checking for dropins which are scheduled/valid", ZoneId)
        Dim validMixin As Mixin = DBRoutines.Select_Valid_Mixin(ZoneId)
        If validMixin IsNot Nothing Then
            _logger.Debug("Zone {0}, valid mixing found! {1}", ZoneId, JsonConvert.SerializeObject(validMixin))

            ' spokesSinceDropIn counts spokes since the last drop-in. An unscheduled spoke with no
            ' message category becomes a drop-in once the count exceeds the interval. With interval 3
            ' and no prior drop-ins, spokes 4 and 8 are converted. Scheduled spokes still advance the
            ' count.
            Dim spokesSinceDropIn As Integer = 0
            For Each spoke In _playlist
                spokesSinceDropIn += 1

                If spoke.isDropIn Then
                    spokesSinceDropIn = 0
                Else
                    If Not spoke.isScheduled Then
                        If spoke.fk_message_categories_id Is Nothing AndAlso spokesSinceDropIn > validMixin.interval Then
                            spoke.fk_channel_id = validMixin.fk_channel_Id
                            spoke.isDropIn = True
                            spokesSinceDropIn = 0
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Appends the wheel's stored spokes to _playlist. If the read fails, the error is logged and
    ''' the playlist is left as it was.
    ''' </summary>
    Private Sub CreateEmptyScheduleGrid(id As Guid)
        Try
            _playlist.AddRange(DBRoutines.GetWheelSpokes(id))
        Catch ex As Exception
            _logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the ScheduleEngine for one song on the given channel and returns its ID. It returns
    ''' Guid.Empty on an empty channel, an engine error or a timeout.
    ''' </summary>
    Private Function ScheduleSingleSong(channelId As Guid, itemScheduleStart As DateTime, playlist As List(Of WheelSpoke)) As Guid
        If channelId = Guid.Empty Then
            Return Nothing
        End If

        ' The engine is reused for up to an hour and then disposed and rebuilt. Handlers are
        ' attached only when an engine is created, so each engine gets them once.
        If _scheduleEngineExpire < DateTime.Now AndAlso _scheduleEngine IsNot Nothing Then
            _scheduleEngine.Dispose()
            _scheduleEngine = Nothing
        End If

        If _scheduleEngine Is Nothing Then
            _scheduleEngine = New ScheduleEngine(_zoneSettings.Id)

            AddHandler _scheduleEngine.SongScheduled, AddressOf SongScheduled
            AddHandler _scheduleEngine.SchedulingError, AddressOf SchedulerError
            _scheduleEngineExpire = DateTime.Now.AddHours(1)
        End If


        _scheduleEngine.ScheduleCount = 1

        _scheduleEngine.ScheduleBaseDateTime = itemScheduleStart

        ' Passes the engine the song IDs of spokes already scheduled in the given playlist.
        ' Message spokes have no songID and are skipped.
        Dim existingSongs = New List(Of Guid)
        For Each ws As WheelSpoke In playlist
            If ws.isScheduled Then
                If ws.songID IsNot Nothing Then
                    existingSongs.Add(ws.songID.Value)
                End If
            End If
        Next
        _scheduleEngine.ExistingSongList = existingSongs

        _logger.Trace("There were {0} track(s) already found in the playlist [{1}]", existingSongs.Count, String.Join(" / ", existingSongs))

        _scheduleEngine.ChannelId = channelId
        ' Resets the result before starting, so a stale ID from an earlier call cannot be returned
        ' after a timeout.
        _scheduledTrackId = Guid.Empty

        Dim schedulingStartTime As DateTime = DateTime.Now

        _logger.Info(String.Format("{0}:: Scheduling started for zone {1}", Thread.CurrentThread.Name, ZoneId))
        _scheduleWait.Reset()
        _scheduleEngine.StartScheduling()

        Dim timeOutTimeMilliSeconds As Double = New TimeSpan(0, 0, 0, 30).TotalMilliseconds
        _logger.Debug(String.Format("Scheduling song on zone {0} will timeout in {1} ms", ZoneId, timeOutTimeMilliSeconds))

        ' The wait returns when SongScheduled or SchedulerError sets the event (cleared before the
        ' start, so one the engine raises at once counts too), or after 30000 ms.
        ' Its result is not checked: a timeout or an error leaves _scheduledTrackId at Guid.Empty.
        _scheduleWait.WaitOne(CInt(timeOutTimeMilliSeconds))

        Dim schedulingTime As Double = (DateTime.Now - schedulingStartTime).TotalSeconds

        _logger.Debug(String.Format("Scheduling song on zone {0} took {1:0.000} seconds", ZoneId, schedulingTime))

        Return _scheduledTrackId
    End Function

    ''' <summary>
    ''' Stores the ID before signalling, so the thread waiting in ScheduleSingleSong reads it once
    ''' it wakes.
    ''' </summary>
    Private Sub SongScheduled(songId As Guid)
        _scheduledTrackId = songId
        Try
            _scheduleWait.Set()
        Catch ex As Exception
            _logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Wakes the waiting thread without setting an ID, so ScheduleSingleSong returns Guid.Empty.
    ''' </summary>
    Private Sub SchedulerError(errorNumber As Integer, errorMessage As String)
        _logger.Error("Error scheduling track, {0}, {1}", errorNumber, errorMessage)
        Try
            _scheduleWait.Set()
        Catch ex As Exception
            _logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Puts a commercial at the top of the playlist, so it plays next.
    ''' </summary>
    Public Sub Insert_Message_Into_Playlist(message As CommercialMessage)
        ' Marking the spoke as scheduled means it counts toward CountPlaylist. Because of that
        ' flag, ModifyScheduleGridForDropIns never turns it into a drop-in.
        SyncLock _playlist
            _playlist.Insert(0, New WheelSpoke With {
                .messageID = message.ID,
                .fk_message_categories_id = message.fk_message_categories_id,
                .Title = message.Title,
                .AudioFilename = message.AudioFilename,
                .CueMarkerStart = message.CueMarkerStart,
                .CueMarkerMix = message.CueMarkerMix,
                .LevelReference = CSng(message.LevelReference),
                .isScheduled = True})
        End SyncLock
        UpdatePlaylistGrid()
    End Sub

    ''' <summary>
    ''' Takes a withdrawn commercial out of the playlist.
    ''' </summary>
    Public Sub Remove_Message_From_Players(filename As String)
        SyncLock _playlist
            ' Only message spokes are removed, meaning those with a messageID. A song spoke that
            ' uses the same audio file is kept.
            _playlist.RemoveAll(Function(spoke) spoke.messageID.HasValue AndAlso spoke.AudioFilename = filename)
        End SyncLock
        UpdatePlaylistGrid()
    End Sub

End Class
End Namespace
