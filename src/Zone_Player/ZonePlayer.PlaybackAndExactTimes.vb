' Starts playlist items in the zone's output mixer, fills the zone's playlist on a background
' scheduling thread, and plays exact-time messages over the music. StartPlayback takes the next
' valid item, puts its stream in a player slot, sets its gain effects and its end, free, mix-point
' and stall syncs, and then unpauses it in the mixer. ThreadedScheduler sleeps on _schedulerSleep;
' each time it wakes it works on a deep copy of _playlist, filling music spokes and then content
' spokes, and it writes the copy back before retiming every scheduled entry. One timer reloads the
' day's exact-time events and another polls them. A due event plays in slot 2 while the items in
' slots 0 and 1 are ducked, and any item started during it is held back or dipped until it ends.
Imports System.Threading
Imports System.ComponentModel
Imports System.IO
Imports BackgroundMusicSystem.Audio
Imports BackgroundMusicSystem.Database
Imports BackgroundMusicSystem.Database.Model
Imports BackgroundMusicSystem.Tools
Imports Un4seen.Bass
Imports Un4seen.Bass.AddOn.Fx
Imports Un4seen.Bass.AddOn.Mix

Namespace Zone_Player
Partial Public Class ZonePlayer
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Returns True only when a new item is actually playing. The guards run in this order: halt
    ''' mode, forced stop, no active schedule, empty playlist, a call already in progress, and no
    ''' playable item. None of them changes any state, so a False from them leaves the current
    ''' playback untouched.
    ''' </summary>
    Private Function StartPlayback() As Boolean
        _logger.Debug("StartPlayback: zone {0}", Me.ZoneId)

        If _halt Then
            _logger.Debug("Zone {0}, halt mode is active, cannot StartPlayback", Me.ZoneId)
            Return False
        End If

        If _stopForced Then
            _logger.Debug("Zone {0}, zone has been stopped, cannot StartPlayback", Me.ZoneId)
            Return False
        End If

        If Not IsThereAnActiveSchedule() Then
            _logger.Debug("The channel for zone {0} is either not set, or is a stop command, cannot progress", ZoneId)
            Return False
        End If

        If Not IsThereAnythingInThePlaylist() Then
            _logger.Debug("StartPlayback: zone {0}.  The playlist is totally empty, unable to play anything!", Me.ZoneId)
            Return False
        End If

        ' Re-entry is possible because the wait loop below calls Application.DoEvents, which lets
        ' UI events such as button clicks run StartPlayback again before this call finishes.
        If _inStartPlayback Then
            _logger.Error("Zone {0}, Unexpected StartPlayback call, StartPlayback is already active, cannot continue", ZoneId)
            Dim st As New StackTrace
            _logger.Error(st.ToString())
            Return False
        End If
        Dim nextItem As BackgroundMusicSystem.Database.Models.WheelSpoke = GetNextValidPlaylistItem()
        If nextItem Is Nothing Then
            _logger.Debug("StartPlayback: zone {0}.  Unable to play anything in the playlist - items were either not scheduled or audio didn't exist", ZoneId)
            Return False
        End If
        ' _haltTimer and _inStartPlayback stay set for the whole start and are cleared together
        ' only on the successful path at the end of this method.
        _haltTimer = True
        _inStartPlayback = True
        UpdateProgressBarText(String.Empty)
        UpdateProgressBarPosition(0.0)
        UpdatePlaylistGrid()
        ' Keeps the current slot so it can be restored below if the stream for the new slot can't
        ' be created.
        Dim previousHandleIndex As Integer = _playerHandleIndex
        ' Switch_Handle chooses the slot for the new item from the current one. The item that is
        ' still playing keeps its own slot, so the two can overlap at the mix point.
        _playerHandleIndex = Switch_Handle(_playerHandleIndex)
        'check to see if there isn't something in this handle.... (resume / freeze perhaps) if so, we have to free it up so we can use it later
        If _audioChannelHandle(_playerHandleIndex) <> 0 Then
            _logger.Debug("Zone {0}, the previously playing (in player {1}) item is still not cleared, freeing it now", ZoneId, _playerHandleIndex)
            _currentHandles.Remove(_audioChannelHandle(_playerHandleIndex))
            Bass.BASS_StreamFree(_audioChannelHandle(_playerHandleIndex))
            ' Nothing in this method writes 0 to the slot, so this loop ends only when another
            ' path clears it. The free sync set below carries the slot index as its user data for
            ' that. DoEvents keeps the UI message loop running while it waits.
            Do
                Application.DoEvents()
            Loop Until _audioChannelHandle(_playerHandleIndex) = 0
            _logger.Debug("Zone {0}, previously playing item has now been freed properly", ZoneId)
        End If
        Dim audioHandle = GetValidAudioHandle(_playerHandleIndex, nextItem)
        If audioHandle = 0 Then
            _playerHandleIndex = previousHandleIndex
            PlaybackStartError($"Could not create audio handle, error: {CommonAudioFunctions.BASS_GetErrorDescription(Bass.BASS_ErrorGetCode())}")
            Return False
        End If

        ' From here on the slot index (_playerHandleIndex) is the key into the per-slot arrays
        ' _audioChannelHandle, _mixPosition and _hasMixedOk.
        _audioChannelHandle(_playerHandleIndex) = audioHandle
        Dim sAudioFilename As String = nextItem.AudioFilename
        _logger.Debug("StartPlayback: zone {0}, loaded audio file {1} to audio channel {2}", ZoneId, sAudioFilename, _audioChannelHandle(_playerHandleIndex))
        Dim stream_info As BASS_CHANNELINFO = Bass.BASS_ChannelGetInfo(audioHandle)

        _logger.Debug("File {0} loaded. Handle: {1}, Channels: {2}, Freq: {3}, Internal Player {4}", Path.GetFileName(sAudioFilename), audioHandle, stream_info.chans, stream_info.freq, _playerHandleIndex)

        ' A LevelReference of exactly 1.0 means unity gain, so no volume effect is added. Any
        ' other value is applied as a volume effect on the stream.
        If Not nextItem.LevelReference.Equals(1.0F) Then
            setFXVolume(audioHandle, nextItem.LevelReference)
        End If

        ' Songs are levelled to the zone's music target in dB. Every other item uses its
        ' category's level offset, so a non-song item is expected to have fk_message_categories_id
        ' set.
        If nextItem.songID.HasValue Then
            setupFxAGCGainController(audioHandle, _zoneSettings.Music_TargetDB)
        Else
            'For ordinary items, we add a lift to it (most of the time)
            Dim categoryOffset As Single = NonMusicItems.GetCategoryLevelOffset(nextItem.fk_message_categories_id.Value)
            setupFxAGCGainController(audioHandle, categoryOffset)
        End If

        Dim startOffset As Integer = 0
        ' _exactHandle is non-zero while an exact-time item is playing. A message started during
        ' it is held back in the mixer by the item's remaining seconds, converted to this stream's
        ' bytes, so the two don't overlap. A song starts at once but is dipped by
        ' Create_Volume_Automation.
        If _exactHandle Then
            If Not nextItem.songID.HasValue Then
                startOffset = CInt(Bass.BASS_ChannelSeconds2Bytes(audioHandle, ExactTimeRemaining()))
            Else
                Create_Volume_Automation(audioHandle)
            End If
        End If
        ' BASS_MIXER_PAUSE adds the channel paused, so its position and syncs can be set before
        ' anything is heard; it is unpaused below. AUTOFREE frees the stream when it ends, and
        ' that fires the free sync. DOWNMIX matches the mixer's channel count. BUFFER keeps source
        ' data for level and data reads.
        If BassMix.BASS_Mixer_StreamAddChannelEx(_outputMixerHandle, _
                                                 audioHandle, _
                                                 BASSFlag.BASS_MIXER_DOWNMIX Or _
                                                 BASSFlag.BASS_MIXER_BUFFER Or _
                                                 BASSFlag.BASS_STREAM_AUTOFREE Or _
                                                 BASSFlag.BASS_MIXER_PAUSE,
                                                 startOffset,
                                                 0L) Then
            ' _currentHandles is added to only once the mixer has accepted the stream. Each later
            ' failure path removes the handle again.
            _currentHandles.Add(audioHandle)
            _currentPlaylistItem = nextItem

            Dim len As Long = Bass.BASS_ChannelGetLength(audioHandle, BASSMode.BASS_POS_BYTES) ' length in bytes
            Dim totaltime As Double = Bass.BASS_ChannelBytes2Seconds(audioHandle, len) ' the total time length

            Bass.BASS_ChannelSetSync(audioHandle, BASSSync.BASS_SYNC_END, 0, _mySyncProc, IntPtr.Zero)
            ' The slot index travels as the sync's user data, so the free handler knows which
            ' _audioChannelHandle entry to clear. That clearing is what the wait loop above
            ' depends on.
            Bass.BASS_ChannelSetSync(audioHandle, BASSSync.BASS_SYNC_FREE, 0, _mySyncProcChannelFree, New IntPtr(_playerHandleIndex))

            ' With no cue markers the item plays from its start and mixes 2 s before its end. For
            ' example, a 180 s file gets a mix point at 178 s.
            If nextItem.CueMarkerMix.Equals(0.0) Then
                _logger.Info("Zone {0}, there are no cue markers for file {1}!!!", ZoneId, sAudioFilename)
                nextItem.CueMarkerMix = totaltime - 2
                nextItem.CueMarkerStart = 0
            End If

            Try
                ' The Double overload of BASS_ChannelSetPosition takes seconds, so the start cue
                ' is given in seconds rather than bytes.
                Bass.BASS_ChannelSetPosition(audioHandle, nextItem.CueMarkerStart)
            Catch ex As DivideByZeroException
                _logger.Error(ex, "Attempted to set the channel position to {0}, track length is {1}, filename is {2}", nextItem.CueMarkerStart, totaltime, nextItem.AudioFilename)
            Catch ex As Exception
                _logger.Error(ex)
            End Try

            'ok - now we have loaded the track, if the entry is too short to play from start once through to second last track, we can cheat here
            'and tweak the cue duck marker accordingly.

            nextItem.CueMarkerMix = CheckCuePoints.CheckMixMarker(nextItem.CueMarkerMix, totaltime)

            _logger.Debug("Song {3} has been loaded in zone {0} with an length of {1:0.00} and mix mark of {2:0.00}", ZoneId, totaltime, nextItem.CueMarkerMix, Path.GetFileName(sAudioFilename))
            _mixPosition(_playerHandleIndex) = nextItem.CueMarkerMix
            ' _hasMixedOk for the slot is reset to 0 for the new item. The ONETIME position sync
            ' then fires _mySyncProcMix once, when playback reaches the mix point given in
            ' seconds.
            _hasMixedOk(_playerHandleIndex) = 0
            Dim syncHandle As Integer = Bass.BASS_ChannelSetSync(audioHandle, BASSSync.BASS_SYNC_POS Or BASSSync.BASS_SYNC_ONETIME, Bass.BASS_ChannelSeconds2Bytes(audioHandle, nextItem.CueMarkerMix), _mySyncProcMix, IntPtr.Zero)
            If syncHandle = 0 Then
                _logger.Error("Unable to set the mix marker on channel {0} on zone {1}, last error reported is {2}", audioHandle, ZoneId, CommonAudioFunctions.BASS_GetErrorDescription(Bass.BASS_ErrorGetCode()))
            End If

            syncHandle = Bass.BASS_ChannelSetSync(audioHandle, BASSSync.BASS_SYNC_STALL, 0, _mySyncProcStall, IntPtr.Zero)
            If syncHandle = 0 Then
                _logger.Error("Unable to set the stall marker on channel {0} on zone {1}, last error reported is {2}", audioHandle, ZoneId, CommonAudioFunctions.BASS_GetErrorDescription(Bass.BASS_ErrorGetCode()))
            End If

            'Now the playlist and the progress bar
            UpdateProgressBarMaximum(nextItem.CueMarkerMix)

            ' This unpauses the channel, which was added with BASS_MIXER_PAUSE. The cue position,
            ' effects and syncs are therefore all in place before anything is heard.
            If Not BassMix.BASS_Mixer_ChannelPlay(audioHandle) Then '' start it from this mixer!
                _logger.Error("Unable to start playing channel {0} on zone {1}, last error reported is {2}", audioHandle, ZoneId, CommonAudioFunctions.BASS_GetErrorDescription(Bass.BASS_ErrorGetCode()))
                _currentHandles.Remove(audioHandle)
                PlaybackStartError($"Could not start playback of audio, error: {CommonAudioFunctions.BASS_GetErrorDescription(Bass.BASS_ErrorGetCode())}")
                Return False
            End If

            If nextItem.songID.HasValue Then
                LogSongAsPlayed(nextItem.songID.Value, ZoneId)
                ' The text is the title plus the non-empty artists joined by "/". For example,
                ' title "T" with artists "A", "", "C" gives "T - A/C".
                UpdateProgressBarText(nextItem.Title + " - " + String.Join("/", Array.FindAll(New String() {nextItem.Artist1, nextItem.Artist2, nextItem.Artist3}, Function(s) Not String.IsNullOrEmpty(s))))
            Else
                NonMusicItems.logMessagePlayed(nextItem.MessageID.Value, ZoneId)
                UpdateProgressBarText(nextItem.Title)
            End If
            btnPlayPauseEnable(False)
            btnStopEnable(True)
            btnNextEnable(True)
        Else
            _logger.Debug("Zone {0}, could not plug {1} into mixer channel, error: {2}", ZoneId, audioHandle, CommonAudioFunctions.BASS_GetErrorDescription(Bass.BASS_ErrorGetCode()))
            _currentHandles.Remove(audioHandle)
            PlaybackStartError($"Could not add audio handle to zone player mixer, error: {CommonAudioFunctions.BASS_GetErrorDescription(Bass.BASS_ErrorGetCode())}")
            Return False
        End If
        _logger.Info("Zone {0}, StartPlayback has completed successfully", ZoneId)
        _haltTimer = False
        _inStartPlayback = False
        Return True
    End Function

    ''' <summary>
    ''' Puts a volume envelope on the whole output mixer, timed from the mixer's current position.
    ''' For example, at position 100 s with seconds = 10, the level is full until 100 s, silent by
    ''' 100.5 s, held silent until 110 s, and back to full at 111 s. Returns whether the envelope
    ''' parameters were set.
    ''' </summary>
    Public Function DuckPlayerMasterOutput(seconds As Double) As Boolean

        Dim curPosition As Double = Bass.BASS_ChannelBytes2Seconds(_outputMixerHandle, Bass.BASS_ChannelGetPosition(_outputMixerHandle))

        Dim envelope As BASS_BFX_VOLUME_ENV = New BASS_BFX_VOLUME_ENV(New BASS_BFX_ENV_NODE() {
                                                      New BASS_BFX_ENV_NODE(0.0, 1.0F),
                                                      New BASS_BFX_ENV_NODE(curPosition, 1.0F),
                                                      New BASS_BFX_ENV_NODE(curPosition + 0.5, 0.0F),
                                                      New BASS_BFX_ENV_NODE(curPosition + seconds, 0.0F),
                                                      New BASS_BFX_ENV_NODE(curPosition + seconds + 1.0, 1.0F)
                                                  })
        ' A new volume-envelope effect is added on every call. The result of BASS_FXSetParameters
        ' on it becomes the method's return value.
        Dim fx_handle As Integer = Bass.BASS_ChannelSetFX(_outputMixerHandle, BASSFXType.BASS_FX_BFX_VOLUME_ENV, 1)
        Return Bass.BASS_FXSetParameters(fx_handle, envelope)
    End Function
    Public Sub FadePlayer(bFadeOut As Boolean)
        FadeMasterMixer(bFadeOut)
    End Sub

    Private Sub btnPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlay.Click
        _logger.Info("Zone {0}, Play Button has been clicked!", ZoneId)
        ' Clears the forced stop so the StartPlayback guard lets playback through again.
        _stopForced = False
        ' SyncStartNextItem does the actual starting. This handler only clears the forced-stop
        ' flag first.
        SyncStartNextItem()
    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        _logger.Info("The user has ejected the song '{0}' from zone {1}", ProgressBarAudio.Text, ZoneId)
        ' Next stays disabled until tmrEnableButton, started here, acts. This spaces out repeated
        ' ejects.
        btnNextEnable(False)
        tmrEnableButton.Enabled = True
        ' _currentHandles is emptied before FadeAndPlay, so the ejected stream is no longer
        ' tracked as current.
        _currentHandles.Clear()
        FadeAndPlay()
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        StopPlayback()
    End Sub

    Private Sub btnSelectChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectChannel.Click
        ' The button toggles the channel list. The list is reloaded each time it opens, so it
        ' shows current channels.
        If Not PopupSetList.IsDisplayed Then
            LoadChannelList()
            PopupSetList.PreferredDropDownSize = New Size(400, 400)
            PopupSetList.Show(TableLayoutPanelControlButtons)
        Else
            PopupSetList.Close()
        End If
    End Sub

    ''' <summary>
    ''' Scans from the end of the list for the last scheduled entry. New music is timed to start
    ''' when that entry ends, or now if no entry is scheduled.
    ''' </summary>
    Private Function GetLastScheduledEndTime() As DateTime
        If _playlist.Count > 0 Then
            For i As Integer = _playlist.Count - 1 To 0 Step -1
                If _playlist(i).isScheduled Then Return _playlist(i).EstimatedEndTime
            Next
        End If
        Return DateTime.Now
    End Function

    ''' <summary>
    ''' Walks back from the entry before position and returns the end time of the first scheduled
    ''' one. The loop never takes the list's last index. Position 0, an empty list, or no match
    ''' gives now. It reads the live _playlist, not the scheduler's working copy.
    ''' </summary>
    Private Function GetPreviousScheduledEndTimeForPosition(position As Integer) As DateTime
        If _playlist.Count > 0 AndAlso position >= 1 Then
            For i As Integer = position - 1 To 0 Step -1
                If i < _playlist.Count - 1 AndAlso _playlist(i).isScheduled Then Return _playlist(i).EstimatedEndTime
            Next
        End If
        Return DateTime.Now
    End Function


    Private Delegate Sub ScheduleProgress(ByVal value As Integer)
    ''' <summary>
    ''' Invoke runs the call on the UI thread and blocks until it is done. The scheduler thread
    ''' therefore waits for each increment. Invoke can throw InvalidOperationException, for example
    ''' when the control's handle is gone, and the callers catch that.
    ''' </summary>
    Private Sub SchedulerReportProgress(ByVal value As Integer)
        If UltraProgressScheduling.InvokeRequired Then
            Dim d As New ScheduleProgress(AddressOf SchedulerReportProgress)
            Me.UltraProgressScheduling.Invoke(d, New Object() {value})
        Else
            Try
                Me.UltraProgressScheduling.IncrementValue(value)
            Catch ex As Exception
                _logger.Error(ex)
            End Try
        End If
    End Sub

    Private Delegate Sub ScheduleComplete()
    ''' <summary>
    ''' Marshals to the UI thread in the same way. It then calls SchedulingCompleted, hides the
    ''' progress bar and collapses row 4 of the layout to zero height.
    ''' </summary>
    Private Sub SchedulerComplete()
        If UltraProgressScheduling.InvokeRequired Then
            Dim d As New ScheduleComplete(AddressOf SchedulerComplete)
            Me.UltraProgressScheduling.Invoke(d)
        Else
            SchedulingCompleted()
            UltraProgressScheduling.Visible = False
            TableLayoutPanel1.RowStyles(4).Height = 0
        End If
    End Sub

    ''' <summary>
    ''' The thread blocks until _schedulerSleep is signalled, and after each pass it resets the
    ''' event and waits again. It ends when _quitScheduler is set on a wake, when _threadAbort is
    ''' seen, or when the playlist can't be cloned or completion can't be reported.
    ''' </summary>
    Private Sub ThreadedScheduler()
        _schedulerSleep.Reset()
        _schedulerSleep.WaitOne()
        If _quitScheduler Then Return

        Do
            _schedulerRunning = True

            Dim defaultSchedulingChannelID As Guid = _defaultSchedulingChannelId ' Listener channel
            Dim durableList As List(Of Database.Models.WheelSpoke) ' Makes a copy of list
            Try
                ' The playlist is deep-cloned, so the slow database work below doesn't touch the
                ' live list the player reads. Only the final write-back takes the lock.
                durableList = NClone.Clone.ObjectGraph(_playlist)
            Catch ex As Exception
                Try
                    SchedulerComplete()
                Catch ex2 As InvalidOperationException
                    _logger.Error(ex2)
                End Try
                Exit Do
            End Try
            ' startTime then advances by each song scheduled in this pass. For example, a song
            ' with start cue 2 s and mix cue 182 s runs from T to T + 180 s, and the next song
            ' starts at T + 180 s.
            Dim startTime As DateTime = GetLastScheduledEndTime()

            ' Other code counts items removed from the live playlist while this pass runs. That
            ' many entries are dropped from the front of the copy before it replaces the live
            ' list.
            _countItemsRemoved = 0
            For Each spoke As Database.Models.WheelSpoke In durableList

                If _threadAbort Then Return
                If spoke.isScheduled Then Continue For

                If spoke.fk_message_categories_id.HasValue Then Continue For ' we don't schedules commercial category spokes - let the thread that is processing commercial messages handle them, this thread handles the background music only

                If spoke.fk_channel_id.HasValue Then
                    _logger.Info($"   ... attempting to schedule music in wheel position {spoke.Position} from playlist {spoke.fk_channel_id}")
                    spoke.songID = ScheduleSingleSong(spoke.fk_channel_id.Value, startTime, durableList)
                Else
                    _logger.Info($"   ... attempting to schedule music in wheel position {spoke.Position} from playlist {defaultSchedulingChannelID}")
                    spoke.songID = ScheduleSingleSong(defaultSchedulingChannelID, startTime, durableList)
                End If


                ' A song is marked scheduled only when its database record is found. A spoke whose
                ' record is missing stays unscheduled and does not move startTime.
                If Not spoke.songID.Equals(Guid.Empty) Then
                    _logger.Info($"           song {spoke.songID} was scheduled in {spoke.Position}")
                    Dim songRecord As song = DBRoutines.Select_Song(spoke.songID.Value)

                    If Not songRecord Is Nothing Then
                        spoke.Artist1 = songRecord.Artist1
                        spoke.Artist2 = songRecord.Artist2
                        spoke.Artist3 = songRecord.Artist3
                        spoke.Title = songRecord.Title
                        spoke.AudioFilename = songRecord.AudioFilename
                        spoke.CueMarkerMix = songRecord.CueMarkerMix
                        spoke.CueMarkerStart = songRecord.CueMarkerStart
                        spoke.LevelReference = CType(songRecord.LevelReference, Single)
                        spoke.UserDef1 = songRecord.UserDef1
                        spoke.UserDef2 = songRecord.UserDef2
                        spoke.UserDef3 = songRecord.UserDef3
                        spoke.UserDef4 = songRecord.UserDef4
                        spoke.UserDef5 = songRecord.UserDef5
                        spoke.UserDef6 = songRecord.UserDef6
                        spoke.UserDef7 = songRecord.UserDef7
                        spoke.UserDef8 = songRecord.UserDef8
                        spoke.UserDef9 = songRecord.UserDef9
                        spoke.UserDef10 = songRecord.UserDef10
                        spoke.EstimatedStartTime = startTime
                        spoke.EstimatedEndTime = startTime.AddSeconds(songRecord.CueMarkerMix - songRecord.CueMarkerStart)
                        spoke.isScheduled = True

                        startTime = startTime.AddSeconds(songRecord.CueMarkerMix - songRecord.CueMarkerStart)
                    End If
                Else
                    _logger.Error($"           unable to schedule a song in {spoke.Position}")
                End If

                Try
                    ' Progress goes up by one for every unscheduled music spoke that is tried,
                    ' whether or not a song was found.
                    SchedulerReportProgress(1)
                Catch ex As InvalidOperationException
                    _logger.Error(ex)
                End Try
            Next

            Dim spokepos As Integer = 0

            ' The second pass handles content spokes. spokepos counts every spoke, scheduled or
            ' not, so it stays equal to the spoke's index in durableList.
            For Each spoke As Database.Models.WheelSpoke In durableList

                If _threadAbort Then Return

                ' Nullable Equals(Guid.Empty) is True only when the category has the empty Guid as
                ' its value. Spokes with no category still pass here, but only those with a
                ' category get content in the Else branch.
                If Not spoke.isScheduled AndAlso Not spoke.fk_message_categories_id.Equals(Guid.Empty) Then

                    ' Each content spoke is timed from the end of the scheduled entry before it,
                    ' not from the running music startTime.
                    startTime = GetPreviousScheduledEndTimeForPosition(spokepos)

                    _logger.Info($"   ... attempting to schedule content in position {spokepos}")

                    ' Conditional content is chosen only when EvaluateContent passes. Otherwise
                    ' the spoke stays unscheduled and is logged below.
                    If Not String.IsNullOrEmpty(spoke.ConditionColumn) Then
                        _logger.Debug($"Content item has conditions, evaluating the condition now")

                        If EvaluateContent(spokepos) Then
                            _logger.Debug($"Content condition has passed, scheduling position")
                            spoke.MessageID = NonMusicItems.GetNonMusicItem(spoke.fk_message_categories_id.Value, _zoneSettings.Id, startTime)
                            ' An empty MessageID means nothing was chosen. The spoke then stays
                            ' unscheduled and the selection is not logged.
                            If Not spoke.MessageID.Equals(Guid.Empty) Then
                                NonMusicItems.logMessageSelected(spoke.MessageID.Value, _zoneSettings.Id)

                                Dim message As CommercialMessage = NonMusicItems.Select_Message(spoke.MessageID.Value)

                                spoke.Title = message.Title
                                spoke.AudioFilename = message.AudioFilename
                                spoke.CueMarkerMix = message.CueMarkerMix
                                spoke.CueMarkerStart = message.CueMarkerStart
                                spoke.LevelReference = CType(message.LevelReference, Single)
                                spoke.EstimatedStartTime = startTime
                                spoke.EstimatedEndTime = startTime.AddSeconds(message.CueMarkerMix - message.CueMarkerStart)
                                spoke.isScheduled = True
                            End If
                        End If
                    Else
                        If spoke.fk_message_categories_id.HasValue Then
                            _logger.Debug("Finding content for category {0}", spoke.fk_message_categories_id)
                            spoke.MessageID = NonMusicItems.GetNonMusicItem(spoke.fk_message_categories_id.Value, _zoneSettings.Id, startTime)
                            If Not spoke.MessageID.Equals(Guid.Empty) Then
                                NonMusicItems.logMessageSelected(spoke.MessageID.Value, _zoneSettings.Id)

                                Dim message As CommercialMessage = NonMusicItems.Select_Message(spoke.MessageID.Value)

                                spoke.Title = message.Title
                                spoke.AudioFilename = message.AudioFilename
                                spoke.CueMarkerMix = message.CueMarkerMix
                                spoke.CueMarkerStart = message.CueMarkerStart
                                spoke.LevelReference = CType(message.LevelReference, Single)
                                spoke.EstimatedStartTime = startTime
                                spoke.EstimatedEndTime = startTime.AddSeconds(message.CueMarkerMix - message.CueMarkerStart)
                                spoke.isScheduled = True
                            End If
                        End If
                    End If


                    If spoke.isScheduled Then
                        _logger.Info($"           content {spoke.MessageID} was scheduled in position {spoke.Position}")
                    Else
                        _logger.Error($"           content could not be scheduled in position {spoke.Position}")
                    End If

                    Try
                        SchedulerReportProgress(1)
                    Catch ex As InvalidOperationException
                        _logger.Error(ex)
                    End Try

                End If

                spokepos += 1

            Next

            If _threadAbort Then Exit Do
            ' RemoveAt(0) is repeated once per removed item. If the copy runs short, the error is
            ' logged and the trimming stops.
            If _countItemsRemoved > 0 Then
                For i As Integer = 0 To _countItemsRemoved - 1
                    Try
                        durableList.RemoveAt(0)
                    Catch ex As ArgumentOutOfRangeException
                        _logger.Error(ex)
                        Exit For
                    End Try
                Next
            End If

            SyncLock _playlist
                Try
                    ' The live list is replaced by a fresh clone of the working copy. Readers that
                    ' held the old list keep that old instance.
                    _playlist = NClone.Clone.ObjectGraph(durableList)
                Catch ex As Exception
                    _logger.Error(ex)
                End Try
            End SyncLock
            ' Retiming runs after the write-back, so the new entries get times chained from the
            ' current item's remaining duration.
            ReTimePlaylist()

            Try
                SchedulerComplete()
            Catch ex As InvalidOperationException
                _logger.Error(ex)
                Exit Do
            End Try
            _schedulerRunning = False
            _schedulerSleep.Reset()
            _schedulerSleep.WaitOne()
        Loop Until _quitScheduler

    End Sub

    ''' <summary>
    ''' Chains start and end times across the scheduled entries, beginning at now plus
    ''' GetCurrentRemainingDuration. Unscheduled entries get no times and take up no time. For
    ''' example, with 30 s remaining and two entries of 180 s and 20 s (mix cue minus start cue),
    ''' they run from now+30 to now+210 and from now+210 to now+230.
    ''' </summary>
    Private Sub ReTimePlaylist()
        SyncLock _playlist

            Dim secondsRemaining As Double = GetCurrentRemainingDuration()
            Dim estStartTime As DateTime = Now.AddSeconds(secondsRemaining)

            For i As Integer = 0 To _playlist.Count - 1
                If _playlist(i).isScheduled Then
                    _playlist(i).EstimatedStartTime = estStartTime
                    Dim estEndTime As DateTime = estStartTime.AddSeconds(_playlist(i).CueMarkerMix - _playlist(i).CueMarkerStart)
                    _playlist(i).EstimatedEndTime = estEndTime
                    estStartTime = estEndTime
                End If
            Next

        End SyncLock
    End Sub

    Private Sub PlayExactItemNow(ByVal message As CommercialMessage, exactEvent As ExactTimedEvent)


        ' Only one exact-time item can play at a time. A second event that comes due while one is
        ' playing is not played.
        If _exactHandle Then Return


        Dim sPath As String = Path.Combine(My.Settings.updateBaseDirectory, message.AudioFilename)
        ' Slot 2 is kept for exact-time items, apart from the playlist slots 0 and 1. The free
        ' sync below carries 2 as its user data, so the free handler knows to clear this slot.
        Dim audioHandle As Integer = GetValidAudioHandle(2, sPath)
        ' For an Integer, Nothing compares as 0, which means the stream could not be created.
        If audioHandle = Nothing Then Return
        ' _exactHandle is set before the mixer add. StartPlayback and the exact-time helpers read
        ' it as the playing exact item.
        _exactHandle = audioHandle
        Dim categoryOffset As Single = NonMusicItems.GetCategoryLevelOffset(message.fk_message_categories_id)
        setupFxAGCGainController(audioHandle, categoryOffset)

        Bass.BASS_ChannelSetPosition(audioHandle, message.CueMarkerStart)
        Bass.BASS_ChannelSetSync(audioHandle, BASSSync.BASS_SYNC_FREE, 0, _mySyncProcChannelFree, New IntPtr(2))

        Dim startOffset As Long
        ' The exact item is held back in the mixer by the pad time, so the duck set below starts
        ' before it is heard. A pad of 1.5 s becomes 1.5 s worth of this stream's bytes.
        startOffset = Bass.BASS_ChannelSeconds2Bytes(audioHandle, exactEvent.pad_message_seconds)

        ' NORAMPIN starts the item at full level with no fade-in. AUTOFREE frees it when it ends,
        ' and that fires the free sync set above.
        If BassMix.BASS_Mixer_StreamAddChannelEx(_outputMixerHandle,
                                                 audioHandle,
                                                 BASSFlag.BASS_MIXER_NORAMPIN Or
                                                 BASSFlag.BASS_STREAM_AUTOFREE,
                                                 startOffset,
                                                 0L) Then


            ' The padding and dip are kept, so a song started while this item plays can be given
            ' the same dip and recovery in Create_Volume_Automation.
            _exactPadding = exactEvent.pad_message_seconds
            _exactdBDip = exactEvent.background_fade_dB

        Else
            ' Freeing the refused stream fires its free sync, which clears _exactHandle.
            Bass.BASS_StreamFree(audioHandle)
            Exit Sub
        End If
        ' Slots 0 and 1 are ducked for the item's playing length (mix cue minus start cue). The
        ' dip completes over the pad, which matches the delay the item was added with.
        Duck_Current_Playing_Items(message.CueMarkerMix - message.CueMarkerStart, exactEvent.background_fade_dB, exactEvent.pad_message_seconds)

    End Sub

    ''' <summary>
    ''' The new list replaces the old one outright, including any events CheckExactList had removed.
    ''' </summary>
    Private Sub RefreshExactList()
        SyncLock _exactPlays
            _exactPlays = ExactTimes.Select_Exact_Events_For_Day_Zone(ZoneId)
        End SyncLock
    End Sub

    ''' <summary>
    ''' An event matches when its time and the current seconds-of-day, each rounded to a whole
    ''' second, are equal. So an event can only be found by a tick that lands in that second. The
    ''' match is removed, so later ticks in the same second don't play it again.
    ''' </summary>
    Private Function CheckExactList() As ExactTimedEvent
        Dim foundEvent As ExactTimedEvent = Nothing
        Dim arrayIndex As Integer = 0

        SyncLock _exactPlays
            For Each item In _exactPlays
                Try
                    If Convert.ToInt32((item.event_time_seconds)) = Convert.ToInt32(Now.TimeOfDay.TotalSeconds) Then
                        foundEvent = item
                        Exit For
                    End If
                Catch ex As OverflowException
                    _logger.Error(ex)
                End Try
                ' Exit For skips this increment, so on a match arrayIndex is the matched item's
                ' index.
                arrayIndex += 1
            Next

            If Not foundEvent Is Nothing Then
                Try
                    _exactPlays.RemoveAt(arrayIndex)
                Catch ex As ArgumentOutOfRangeException
                    _logger.Error(ex)
                End Try
            End If
        End SyncLock

        Return foundEvent
    End Function

    ''' <summary>
    ''' Seconds left until the playing exact-time item ends.
    ''' </summary>
    Private Function ExactTimeRemaining() As Double
        ' The Integer overload of BASS_ChannelGetLength counts in bytes, the same unit as the
        ' position. Length minus position, converted to seconds, is the time left.
        Return Bass.BASS_ChannelBytes2Seconds(_exactHandle, Bass.BASS_ChannelGetLength(_exactHandle) - Bass.BASS_ChannelGetPosition(_exactHandle))
    End Function

    ''' <summary>
    ''' A song started while an exact-time item plays stays at the item's dip until the item ends,
    ''' then comes back to full level over the item's padding.
    ''' </summary>
    Private Sub Create_Volume_Automation(handle As Integer)
        ' For example, with 20 s left of the exact item and 1.5 s padding, the song is held at the
        ' dip from 0 s to 20 s and rises to full level by 21.5 s.
        Dim dip As Single = CSng(Utils.DBToLevel(_exactdBDip, 1.0R))
        Dim remaining As Double = ExactTimeRemaining()
        Dim volumeEnvelope As New BASS_BFX_VOLUME_ENV(New BASS_BFX_ENV_NODE(0.0, dip),
                                                     New BASS_BFX_ENV_NODE(remaining, dip),
                                                     New BASS_BFX_ENV_NODE(remaining + _exactPadding, 1.0F))
        Bass.BASS_FXSetParameters(Bass.BASS_ChannelSetFX(handle, BASSFXType.BASS_FX_BFX_VOLUME_ENV, 1), volumeEnvelope)
    End Sub

    ''' <summary>
    ''' Dips each item still sounding in the two playlist slots (one past its mix point too) by
    ''' dipDb over padSeconds, so the dip is complete when the exact-time item starts after its pad,
    ''' holds it for duration, then brings it back over padSeconds.
    ''' </summary>
    Private Sub Duck_Current_Playing_Items(duration As Double, dipDb As Double, padSeconds As Double)
        Dim dip As Single = CSng(Utils.DBToLevel(dipDb, 1.0R))
        ' Slots 0 and 1 are both ducked, so an outgoing item and an incoming item that overlap at
        ' a mix point drop together.
        For Each handle As Integer In {_audioChannelHandle(0), _audioChannelHandle(1)}
            Dim pos As Double = Bass.BASS_ChannelBytes2Seconds(handle, Bass.BASS_ChannelGetPosition(handle))
            ' For example, at position 60 s with a pad of 1.5 s and a duration of 30 s, the level
            ' is full at 60 s, dipped at 61.5 s, held to 91.5 s, and full again at 93 s, all on
            ' each stream's own timeline.
            Dim volumeEnvelope As New BASS_BFX_VOLUME_ENV(New BASS_BFX_ENV_NODE(pos, 1.0F),
                                                         New BASS_BFX_ENV_NODE(pos + padSeconds, dip),
                                                         New BASS_BFX_ENV_NODE(pos + padSeconds + duration, dip),
                                                         New BASS_BFX_ENV_NODE(pos + padSeconds + duration + padSeconds, 1.0F))
            Bass.BASS_FXSetParameters(Bass.BASS_ChannelSetFX(handle, BASSFXType.BASS_FX_BFX_VOLUME_ENV, 1), volumeEnvelope)
        Next
    End Sub

    ''' <summary>
    ''' Plays the exact-time event due now: its own message, or one chosen from its category.
    ''' </summary>
    Private Sub tmrExactMessagePlayer_Tick(sender As Object, e As EventArgs) Handles tmrExactMessagePlayer.Tick
        Dim exactEvent As ExactTimedEvent = CheckExactList()
        If exactEvent Is Nothing Then Return

        Dim messageId As Guid = exactEvent.fk_message_id
        ' A fixed message wins. With none set, a message is chosen from the event's category for
        ' this zone at the current time. If that also gives the empty Guid, nothing plays.
        If messageId = Guid.Empty Then messageId = NonMusicItems.GetNonMusicItem(exactEvent.fk_message_category, ZoneId, Now)
        If messageId <> Guid.Empty Then PlayExactItemNow(NonMusicItems.Select_Message(messageId), exactEvent)
    End Sub

    ''' <summary>
    ''' The reload brings in events for the current day and zone as the day changes.
    ''' </summary>
    Private Sub tmrReloadExactList_Tick(sender As Object, e As EventArgs) Handles tmrReloadExactList.Tick
        RefreshExactList()
    End Sub

End Class
End Namespace
