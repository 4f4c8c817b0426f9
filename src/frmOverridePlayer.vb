' Plays a stored override playlist over chosen zones and edits those playlists. InitAudioPlayer
' builds a decoding BASS mixer and splits a copy of it into the mixer of each selected zone on
' this machine. It then fades those zones' own players and calls StartPlayback. StartPlayback
' alternates tracks between two decks (0 and 1), and the BASS sync callbacks start each next track
' with a 2-second crossfade. Stop_The_Player sets a fade envelope on the mixer and a position sync
' that frees it and closes the form. Playlist edits change only the grid until SaveSet rewrites
' every row of override_channel_songs for the chosen channel and reloads the grid.
Imports NLog
Imports Un4seen.Bass
Imports Un4seen.Bass.AddOn.Mix
Imports Un4seen.Bass.AddOn.Fx
Imports Un4seen.Bass.Misc
Imports System.ComponentModel
Imports System.Threading
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Imports Newtonsoft.Json
Imports BackgroundMusicSystem.Database.Model
Imports BackgroundMusicSystem.DatabaseConnection
Imports BackgroundMusicSystem.File_Handling
Imports TenTec.Windows
Imports TenTec.Windows.iGridLib
Public Class frmOverridePlayer

    ''' <summary>
    ''' The zone player form, read from frmMDI on Load. It stays Nothing if that read throws, which
    ''' is why FadeZonePlayers checks it first.
    ''' </summary>
    Private frmPlayers As frmChannels
    ''' <summary>
    ''' The row index where a dragged song would be inserted. It is -1 when the pointer is outside
    ''' the cell area, and equals Rows.Count when the song would go after the last row.
    ''' </summary>
    Private fDstIndex As Integer
    ''' <summary>
    ''' True only while DoDragDrop runs inside IGrid1_StartDragCell.
    ''' </summary>
    Private fDragging As Boolean
    ''' <summary>
    ''' The channel whose playlist is in the grid, so the drag handlers can reload it without
    ''' reading the combo.
    ''' </summary>
    Private SelectedPlaybackChannel As Guid

    ''' <summary>
    ''' Set only through PreloadSettings_And_Play. When present, Load selects the playlist and zones
    ''' from it and starts playback without the Launch button, and Send_Network_Command does
    ''' nothing.
    ''' </summary>
    Private _preLoadedSettings As OverrideMessage = Nothing
    Private _preLoadedConfig As Boolean = False

    Private ReadOnly _logger As Logger = LogManager.GetLogger("Override Player")

    Delegate Sub SetButtonCallback(bEnabled As Boolean)
    Delegate Sub ColourItemCallback(item As Integer, colour As Color)
    Private Delegate Sub FadeZonePlayersDel(bFadeOut As Boolean)

    ''' <summary>
    ''' Each two-element array is indexed by deck number (lHandleID, 0 or 1). The same number is
    ''' passed to BASS as user data for the syncs and file procs, so each callback finds its own
    ''' deck's slots.
    ''' </summary>
    Private lOutputHandle(1) As Integer
    Private lOutroSyncHdl(1) As Integer
    ''' <summary>
    ''' Set to 0 when a track starts on the deck and to -1 once its outro sync has fired.
    ''' EndSyncProc reads it to tell whether the next track was already started.
    ''' </summary>
    Private bHasMixedOK(1) As Integer
    Private lEndSyncHdl(1) As Integer
    ''' <summary>
    ''' The deck of the track most recently started. It is -1 before the first track, so the first
    ''' StartPlayback picks deck 0.
    ''' </summary>
    Private lHandleID As Integer
    ''' <summary>
    ''' The decoding mixer that every deck plays into. Split streams carry its output into the zone
    ''' mixers, and it is 0 or -1 when creation failed.
    ''' </summary>
    Private _overrideMixerHandle As Integer

    ''' <summary>
    ''' The sync delegates live in fields so they stay reachable for as long as BASS holds pointers
    ''' to them.
    ''' </summary>
    Private MySyncProc_Outro As SYNCPROC
    Private MySyncProc As SYNCPROC
    Private MySyncProc_Slider As SYNCPROC
    Private MySyncProc_Position As SYNCPROC
    ''' <summary>
    ''' The grid row of the next track to start. After a track starts, it points one past the row
    ''' now playing.
    ''' </summary>
    Private iPlaybackListIndex As Integer = 0

    ''' <summary>
    ''' Per-deck DSPs. StartPlayback attaches gainDSP(deck) to each new stream on that deck.
    ''' </summary>
    Private ReadOnly gainDSP(1) As DSP_Gain
    Private ReadOnly monoDSP(1) As DSP_Mono
    ''' <summary>
    ''' WithEvents makes the meter's Notification event drive the two peak meter controls.
    ''' </summary>
    Private WithEvents _peakLevelMeter As DSP_PeakLevelMeter
    ' File reading vars
    Private ReadOnly _streamHandle(32) As Integer
    ''' <summary>
    ''' The four file callbacks BASS uses to read the audio, built in InitAudioPlayer and kept in a
    ''' field for the same reason as the sync delegates.
    ''' </summary>
    Private _myStreamCreateUser As BASS_FILEPROCS
    ''' <summary>
    ''' One open file per deck, indexed by the user value BASS passes to the file procs.
    ''' </summary>
    Private ReadOnly _fs(1) As FileStream

    ''' <summary>
    ''' Starts the same fade-and-close as the Stop button, but does not build the stop command list.
    ''' </summary>
    Public Sub CloseOverride()
        Stop_The_Player()
    End Sub

    ''' <summary>
    ''' Must be set before the form loads, because Load checks _preLoadedConfig only once. The value
    ''' must not be Nothing, since the log line reads OriginComputer from it.
    ''' </summary>
    Public WriteOnly Property PreloadSettings_And_Play As OverrideMessage
        Set(ByVal value As OverrideMessage)
            _preLoadedSettings = value
            _preLoadedConfig = True
            _logger.Debug("Override player has been pre-loaded with a configuration from {0}", _preLoadedSettings.OriginComputer)
        End Set
    End Property

    ''' <summary>
    ''' Sets up the playlist grid. The hidden Id, songId and position columns use the column names
    ''' from the playlist query, and StartPlayback, the drag code and DeleteSelectedSongs read them
    ''' by key.
    ''' </summary>
    Private Sub setupGrid()
        With Me.IGrid1
            .Cols.Clear()
            .Cols.Add("Id", "ID").Visible = False
            .Cols.Add("songId", "Song Id").Visible = False
            .Cols.Add("position", "Order").Visible = False
            .Cols.Add("Title", "Title", 180)
            .Cols.Add("Artist1", "Artist", 170)
            .SelectionMode = iGSelectionMode.MultiExtended
            .ReadOnly = True
            .ImageList = Me.ImageList1
            .RowMode = True
            .DefaultRow.Height = .GetPreferredRowHeight(True, True)
            .GridLines.Mode = iGGridLinesMode.Horizontal
            .Header.AllowPress = False
        End With
    End Sub

    ''' <summary>
    ''' Binds the channel combo to every override channel, sorted by name. If the fill throws, the
    ''' form closes.
    ''' </summary>
    Private Sub loadOverrideList()
        Dim sSQL As String = "SELECT Id, 
                                    Name 
                                    FROM override_channel 
                                    ORDER BY Name ASC"

        Using objConnection As New SqlConnection()
            If Open_Database_Connection(objConnection) Then
                Using adapter As New SqlDataAdapter(sSQL, objConnection)
                    Using overrideChannels As New DataSet
                        Try
                            adapter.Fill(overrideChannels)
                            Me.UltraComboChannels.DisplayMember = "Name"
                            Me.UltraComboChannels.ValueMember = "Id"
                            Me.UltraComboChannels.SetDataBinding(overrideChannels.Tables(0), Nothing)
                        Catch ex As Exception
                            _logger.Error(ex)
                            Me.Close()
                        End Try

                    End Using
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Records the channel and fills the grid with its songs in stored position order. The position
    ''' column is what DeleteSelectedSongs later matches on.
    ''' </summary>
    Private Sub loadOverridePlaylist(channelId As Guid)
        SelectedPlaybackChannel = channelId


        Dim sSQL As String = "SELECT override_channel_songs.id, songs.id as songId, songs.Title, songs.Artist1, override_channel_songs.position 
                                FROM override_channel_songs 
                                JOIN songs ON songs.Id = override_channel_songs.fk_song_id
                                WHERE override_channel_songs.fk_override_channel_Id = @ChannelID 
                                ORDER BY position ASC"

        Dim DBConnection As New SqlConnection
        If Open_Database_Connection(DBConnection) Then
            Using oCommand As New SqlCommand(sSQL, DBConnection)
                oCommand.Parameters.Add(New SqlParameter("@ChannelID", channelId))
                Me.IGrid1.FillWithData(oCommand, True)
            End Using
            DBConnection.Close()
        End If
    End Sub

    ''' <summary>
    ''' StartPlayback also runs on BASS callback and worker threads, so row colouring is marshalled
    ''' to the grid's thread here.
    ''' </summary>
    Private Sub ColourGridRow(iRow As Integer, colour As Color)
        If IGrid1.InvokeRequired Then
            Dim d As New ColourItemCallback(AddressOf colourItem)
            Invoke(d, iRow, colour)
        Else
            colourItem(iRow, colour)
        End If
    End Sub

    Private Sub colourItem(item As Integer, colour As Color)
        IGrid1.Rows(item).CellStyle.BackColor = colour
    End Sub

    ''' <summary>
    ''' Callable from any thread. Disabling swaps Launch for Stop, and Tag 0 or 1 tells
    ''' btnLaunch_Click which action to take. Nothing is left to set once the form has closed.
    ''' </summary>
    Private Sub SetButtonsStatus(bEnabled As Boolean)
        ' Once the form has been disposed, Invoke would throw, so the call does nothing.
        If IsDisposed Then Return
        If InvokeRequired Then
            Dim d As New SetButtonCallback(AddressOf btnStatus)
            Invoke(d, bEnabled)
        Else
            btnStatus(bEnabled)
        End If
    End Sub

    Private Sub btnStatus(bEnabled As Boolean)
        ' The channel combo is locked while playing, so the playlist being played cannot be
        ' switched underneath it.
        UltraComboChannels.Enabled = bEnabled

        If bEnabled Then
            btnLaunch.Text = "Launch!"
            btnLaunch.Tag = 0
        Else
            btnLaunch.Text = "Stop!"
            btnLaunch.Tag = 1
        End If
    End Sub

    Delegate Sub CloseFormCallback()

    ''' <summary>
    ''' A stop near the end of the list closes the form twice, at the end of the list and at the
    ''' end of the fade; the later one finds it closed already.
    ''' </summary>
    Private Sub CloseForm()
        ' CloseForm can be reached from several threads (StopOutputMixer, SliderSyncProc,
        ' clearAudioPlayer); each one goes through here so Close runs on the UI thread.
        If Me.IsDisposed Then Return
        If Me.InvokeRequired Then
            Dim d As New CloseFormCallback(AddressOf CloseTheForm)
            Invoke(d)
        Else
            CloseTheForm()
        End If
    End Sub

    Private Sub CloseTheForm()
        Me.Close()
    End Sub

    ''' <summary>
    ''' BASS calls this when it frees a deck's stream. Clearing the slot lets StartPlayback open the
    ''' next file for that deck, because it only opens a file into an empty slot.
    ''' </summary>
    Private Sub MyFileProcUserClose(user As IntPtr)
        If _fs(user.ToInt32()) IsNot Nothing Then
            _fs(user.ToInt32()).Close()
            _fs(user.ToInt32()) = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns a length of 0 when the deck has no open file.
    ''' </summary>
    Private Function MyFileProcUserLength(user As IntPtr) As Long
        If _fs(user.ToInt32()) Is Nothing Then
            Return 0
        End If

        Return _fs(user.ToInt32()).Length
    End Function

    ''' <summary>
    ''' Fills the BASS buffer from the deck's file. It returns 0 when there is no file or the read
    ''' throws, and BASS treats that as no more data.
    ''' </summary>
    Private Function MyFileProcUserRead(buffer As IntPtr, length As Integer, user As IntPtr) As Integer
        If _fs(user.ToInt32()) Is Nothing Then
            Return 0
        End If

        Dim bytesRead As Integer
        Try
            ' The temporary array is sized to what BASS asked for, but only bytesRead bytes of it
            ' hold file data.
            Dim data = New Byte(length - 1) {}

            bytesRead = _fs(user.ToInt32()).Read(data, 0, length)
            ' BitArray.Not flips every bit in place, and CopyTo writes the result back into data.
            ' For example, a byte 0x0F read from disk reaches BASS as 0xF0, so the files are
            ' stored with every bit inverted.
            Dim ba As New BitArray(data)
            Dim inverted As BitArray = ba.Not
            inverted.CopyTo(data, 0)
            ' Only bytesRead bytes are copied, so a short read at the end of the file leaves the rest of
            ' the BASS buffer untouched.
            Marshal.Copy(data, 0, buffer, bytesRead)
        Catch
            Return 0
        End Try
        Return bytesRead

    End Function

    ''' <summary>
    ''' Seeks are always absolute from the start of the file. It returns False when the deck has no
    ''' file or the seek throws.
    ''' </summary>
    Private Function MyFileProcUserSeek(offset As Long, user As IntPtr) As Boolean
        If _fs(user.ToInt32()) Is Nothing Then
            Return False
        End If

        Try
            _fs(user.ToInt32()).Seek(offset, SeekOrigin.Begin)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on its own thread, started by PositionSyncProc once the stop fade has ended. It frees
    ''' the mixer and then closes the form.
    ''' </summary>
    Private Sub StopOutputMixer()

        ' The mixer is freed before CloseForm, because FormClosing cancels the close while the
        ' mixer still reports that it is playing.
        Bass.BASS_StreamFree(_overrideMixerHandle)
        CloseForm()

    End Sub

    ''' <summary>
    ''' Fired by the position sync set in SetupEndOfFadeSync. The work moves to a new thread so the
    ''' BASS callback returns at once, instead of waiting on the Invoke inside CloseForm.
    ''' </summary>
    Public Sub PositionSyncProc(handle As Integer, channel As Integer, data As Integer, user As Integer)
        Dim stopThread As New System.Threading.Thread(AddressOf StopOutputMixer) With {
            .Priority = System.Threading.ThreadPriority.Normal
        }

        Try
            stopThread.Start()
        Catch ex As Exception
            _logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A mixtime sync at the deck's outro marker. It marks the deck as mixed, so EndSyncProc won't
    ''' start another track, then runs FadeAndPlay on a new thread to crossfade into the next track.
    ''' </summary>
    Public Sub OutroSyncProc(handle As Integer, channel As Integer, data As Integer, user As Integer)
        bHasMixedOK(user) = -1
        lOutroSyncHdl(user) = 0

        Dim nextTrack As New System.Threading.Thread(AddressOf FadeAndPlay) With {
            .Priority = System.Threading.ThreadPriority.Normal
        }

        Try
            nextTrack.Start()
        Catch ex As Exception
            _logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fired when a deck's source ends in the mixer. It removes that deck's syncs and clears their
    ''' stored handles.
    ''' </summary>
    Public Sub EndSyncProc(handle As Integer, channel As Integer, data As Integer, user As Integer)
        Logging.WriteAudit("ZonePlayer:: EndSyncProc called for channel " & user)
        If lOutroSyncHdl(user) <> 0 Then
            ' The mix happened probably
            Try
                Bass.BASS_ChannelRemoveSync(lOutputHandle(user), lOutroSyncHdl(user))
            Catch ex As Exception
                Logging.WriteAudit("ZonePlayer:: EndSyncProc Error, ChannelRemoveSync (mix), " & ex.Message)
            End Try
        End If
        Try
            Bass.BASS_ChannelRemoveSync(lOutputHandle(user), lEndSyncHdl(user))
        Catch ex As Exception
            Logging.WriteAudit("ZonePlayer:: EndSyncProc Error, ChannelRemoveSync (end), " & ex.Message)
        End Try

        lOutroSyncHdl(user) = 0
        lEndSyncHdl(user) = 0


        ' If the outro sync never fired on this deck, nothing has started the next track yet, so
        ' it is started directly from here.
        If bHasMixedOK(user) <> -1 Then
            ' this is the failed mix
            StartPlayback()
        End If
    End Sub

    ''' <summary>
    ''' With a deck number, this fires when FadeAndPlay's 2-second slide finishes, and it stops and
    ''' frees that faded deck. With -1, it frees every per-zone stream and the mixer and then closes
    ''' the form.
    ''' </summary>
    Public Sub SliderSyncProc(handle As Integer, channel As Integer, data As Integer, user As Integer)
        If user <> -1 Then
            ' Individual player
            If _peakLevelMeter IsNot Nothing Then _peakLevelMeter.Stop()

            Try
                Bass.BASS_ChannelStop(lOutputHandle(user))
            Catch ex As Exception
                Logging.WriteAudit("ZonePlayer:: SliderSyncProc, ChannelStop Error, " & ex.Message)
            End Try
            Try
                Bass.BASS_StreamFree(lOutputHandle(user))
            Catch ex As Exception
                Logging.WriteAudit("ZonePlayer:: SliderSyncProc, StreamFree Error, " & ex.Message)
            End Try
        Else

            ' screeching halt
            For chn As Integer = 0 To modLicenseSystem.LicensedZoneCount - 1
                If _streamHandle(chn) <> 0 Then
                    Bass.BASS_StreamFree(_streamHandle(chn))
                    _streamHandle(chn) = 0
                End If
            Next

            Bass.BASS_ChannelStop(_overrideMixerHandle)

            Bass.BASS_StreamFree(_overrideMixerHandle)

            CloseForm()
        End If
    End Sub


    ''' <summary>
    ''' Wraps each sync handler in a lambda that turns BASS's IntPtr user data into an Integer deck
    ''' number. For example, New IntPtr(1) becomes 1, and the -1 from SetupEndOfFadeSync stays -1.
    ''' </summary>
    Private Sub InitAudioSyncs()

        Try
            MySyncProc_Position = Sub(handle, channel, data, user)
                                      PositionSyncProc(handle, channel, data, CInt(user))
                                  End Sub
        Catch ex As Exception

        End Try


        Try
            MySyncProc_Outro = Sub(handle, channel, data, user)
                                   OutroSyncProc(handle, channel, data, CInt(user))
                               End Sub
        Catch ex As Exception
            Logging.WriteAudit("ZonePlayer Error, InitAudioSyncs(Outro), " & ex.Message)
        End Try

        Try
            ' Set up the sync for the new sound file
            MySyncProc = Sub(handle, channel, data, user)
                             EndSyncProc(handle, channel, data, CInt(user))
                         End Sub
        Catch ex As Exception
            Logging.WriteAudit("ZonePlayer Error, InitAudioSyncs(End Of Data), " & ex.Message)
        End Try
        Try
            MySyncProc_Slider = Sub(handle, channel, data, user)
                                    SliderSyncProc(handle, channel, data, CInt(user))
                                End Sub
        Catch ex As Exception
            Logging.WriteAudit("ZonePlayer Error, InitAudioSyncs(End Of Fade), " & ex.Message)
        End Try

        ' Set up in case we ever need mono
        monoDSP(0) = New DSP_Mono
        monoDSP(1) = New DSP_Mono

        ' Set up a DSP to handle VolumeGain
        gainDSP(0) = New DSP_Gain
        gainDSP(1) = New DSP_Gain
    End Sub

    ''' <summary>
    ''' For each selected zone on this machine, it creates a decoding split of the override mixer
    ''' and adds it to that zone's mixer. The zone mixer index is the zone number minus this
    ''' machine's start zone; for example, start zone 5 and Zone_Number 7 give ZoneMixerHandle(2).
    ''' </summary>
    Private Sub SetupStreamCopying()

        ' Lock the mixer (thread safety)
        Bass.BASS_ChannelLock(_overrideMixerHandle, True)
        For Each zone As iGRow In iGridZones.SelectedRows
            ' Zones that belong to other machines are skipped here.
            If zone.Cells("Machine").Value = Machine_Configuration.Machine_Name Then
                ' Only process local zones

                _logger.Debug(String.Format("Creating split mixer output for zone {0}", zone.Cells("ID").Value))

                Dim splitHandle As Integer = BassMix.BASS_Split_StreamCreate(_overrideMixerHandle, BASSFlag.BASS_STREAM_DECODE Or BASSFlag.BASS_SAMPLE_FLOAT, Nothing)

                Dim zoneIndex As Integer = CInt(zone.Cells("Zone_Number").Value)

                ' By adding the split stream to the zone mixer, we have cloned the stream.
                If splitHandle <> 0 Then
                    ' The stream was cloned successfully
                    BassMix.BASS_Mixer_StreamAddChannel(CommonAudioFunctions.ZoneMixerHandle(zoneIndex - Machine_Configuration.Machine_Get_Start_Zone()), splitHandle, BASSFlag.BASS_STREAM_AUTOFREE)
                End If
            End If
        Next zone

        ' Reset the mixer to get sync
        _logger.Debug("Resetting the mixer to gain sync")
        Bass.BASS_ChannelLock(_overrideMixerHandle, False)

        ' Resetting the split buffers after unlocking makes all the zone copies start from the
        ' same point in the override mixer.
        BassMix.BASS_Split_StreamReset(_overrideMixerHandle)

        _logger.Debug("Completed copying the streams")
    End Sub

    ''' <summary>
    ''' Runs when the outro marker of the current deck is reached. It slides that deck's volume to 0
    ''' over 2000 ms, and StartPlayback flips to the other deck, so the new track starts while the
    ''' old one fades. When the slide ends, SliderSyncProc frees the faded deck.
    ''' </summary>
    Private Sub FadeAndPlay()
        ' Set a sync for the slider callback when the fade is complete
        Bass.BASS_ChannelSetSync(lOutputHandle(lHandleID), BASSSync.BASS_SYNC_SLIDE, 2, MySyncProc_Slider, New IntPtr(lHandleID))
        Bass.BASS_ChannelSlideAttribute(lOutputHandle(lHandleID), BASSAttribute.BASS_ATTRIB_VOL, 0.0F, 2000)

        StartPlayback()
    End Sub

    ''' <summary>
    ''' Only acts when this machine started the override (nothing preloaded) and a queue server is
    ''' configured. It collects the IDs of the selected zones.
    ''' </summary>
    Private Sub Send_Network_Command()
        If Not _preLoadedConfig Then
            ' This computer started the override, so send out the command to any other machine listening

            If My.Settings.QueueServer.Length <> 0 Then
                _logger.Debug("The override has been started from this machine, so sending a network command to the MQ server")

                Dim msgItem As New List(Of Guid)
                For Each zone As iGRow In iGridZones.SelectedRows
                    msgItem.Add(zone.Cells("ID").Value)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collects the selected zone IDs whenever a queue server is configured, whether or not the
    ''' override was preloaded.
    ''' </summary>
    Private Sub Send_Network_Stop_Command()

        If My.Settings.QueueServer.Length <> 0 Then
            _logger.Debug("Sending stop command to RabbitMQ")

            Dim msgItem As New List(Of Guid)
            For Each zone As iGRow In iGridZones.SelectedRows
                msgItem.Add(zone.Cells("ID").Value)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread, re-invoking itself if needed. It gathers the IDs of the selected
    ''' zones and passes them, with the flag, to the zone player form: InitAudioPlayer passes True
    ''' as the override starts, and the stop paths pass False.
    ''' </summary>
    Private Sub FadeZonePlayers(bFadeOut As Boolean)

        If iGridZones.InvokeRequired Then
            Dim d As New FadeZonePlayersDel(AddressOf FadeZonePlayers)
            Invoke(d, bFadeOut)
        Else
            _logger.Debug("Fading the zone players")
            Dim selectedZones As New List(Of Guid)
            For Each zone As iGRow In iGridZones.Rows
                If zone.Selected Then
                    selectedZones.Add(CType(zone.Cells("ID").Value, Guid))
                End If
            Next
            If frmPlayers IsNot Nothing Then
                frmPlayers.fadePlayers(bFadeOut, selectedZones)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs when the playlist runs out. It hands the zones back to their players, sleeps the
    ''' calling thread for 3 seconds, re-enables Launch, and then frees the mixer before closing, so
    ''' FormClosing does not cancel.
    ''' </summary>
    Private Sub clearAudioPlayer()

        ' Send the fade command
        FadeZonePlayers(False)

        ' Pause for 3000        
        Thread.Sleep(3000)

        SetButtonsStatus(True)

        Bass.BASS_ChannelStop(_overrideMixerHandle)
        Bass.BASS_StreamFree(_overrideMixerHandle)
        CloseForm()

    End Sub

    ''' <summary>
    ''' Order matters. The buttons switch to Stop, the syncs and file procs are built, and the deck
    ''' is reset; then the mixer is created. Only once the mixer exists do the meter, gain, zone
    ''' splits, zone fade and first track follow.
    ''' </summary>
    Private Sub InitAudioPlayer()

        ' Zone Player
        SetButtonsStatus(False)
        InitAudioSyncs()

        ' Initiate file loading
        _myStreamCreateUser = New BASS_FILEPROCS(New FILECLOSEPROC(AddressOf MyFileProcUserClose),
                                                 New FILELENPROC(AddressOf MyFileProcUserLength),
                                                 New FILEREADPROC(AddressOf MyFileProcUserRead),
                                                 New FILESEEKPROC(AddressOf MyFileProcUserSeek))


        lHandleID = -1

        ' Get an output mixer for the streams - doing it this way makes sure that all the streams are in sync
        Try
            ' Set up the output / mixer for this zone output
            _overrideMixerHandle = BassMix.BASS_Mixer_StreamCreate(CInt(My.Settings.EngineSampleRate), 2, BASSFlag.BASS_STREAM_DECODE Or BASSFlag.BASS_MIXER_NONSTOP Or BASSFlag.BASS_SAMPLE_FLOAT)

            _logger.Debug(String.Format("Override player:: MixerOutputInit handle = {0}", _overrideMixerHandle))
            _logger.Debug(String.Format("Mixer status:: {0}", Bass.BASS_ChannelIsActive(_overrideMixerHandle).ToString))

            ' For an Integer, Nothing is 0, so this tests that the mixer handle is non-zero.
            If _overrideMixerHandle <> Nothing Then
                ' Initial the VU meter stream
                _peakLevelMeter = New DSP_PeakLevelMeter(_overrideMixerHandle, 1) With {
                    .UpdateTime = 0.04F,
                    .CalcRMS = False
                    }
                _peakLevelMeter.Start()


                'Apply FX to output / mixer for this zone
                Dim volumeFx As Integer
                ' Calling into the FX add-on first makes sure it is loaded before the BFX volume
                ' effect is requested on the mixer.
                BassFx.BASS_FX_GetVersion()
                volumeFx = Bass.BASS_ChannelSetFX(_overrideMixerHandle, BASSFXType.BASS_FX_BFX_VOLUME, 2)

                Dim volumeParameters As New BASS_BFX_VOLUME
                If volumeFx <> Nothing Then
                    ' Converts the decibel offset to a linear factor with 10^(dB/20). For example,
                    ' an offset of -6 gives about 0.501, and 0 gives 1.0.
                    volumeParameters.fVolume = CSng(Math.Pow(10, My.Settings.Override_Player_Offset / 20))

                    Bass.BASS_FXSetParameters(volumeFx, volumeParameters)
                Else
                    _logger.Fatal("Unable to initiate gain control on override player with error {1}", CommonAudioFunctions.BASS_GetErrorDescription(Bass.BASS_ErrorGetCode()))
                End If

                ' setup the stream copies
                SetupStreamCopying()

                ' Send out the command to any other machines listening - but only if this computer is starting the sequence
                Send_Network_Command()

                ' Fade the decks
                FadeZonePlayers(True)

                ' Play the override
                StartPlayback()
            Else
                _logger.Debug("Could not create output mixer = {0}:{1}", Bass.BASS_ErrorGetCode(), CommonAudioFunctions.BASS_GetErrorDescription(Bass.BASS_ErrorGetCode()))
                _logger.Info("Could not create output mixer :: " & CommonAudioFunctions.BASS_GetErrorDescription(Bass.BASS_ErrorGetCode()))
            End If
        Catch ex As Exception
            ' -1 marks a mixer that failed to be created.
            _overrideMixerHandle = -1
            _logger.Info("Could not create output mixer :: " & ex.Message)
            _logger.Error(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Starts the next playlist row on the other deck. It resolves the file, creates a decoding
    ''' stream read through the file procs, applies the song's gain, adds the stream to the mixer at
    ''' its intro marker, and sets its end and outro syncs.
    ''' </summary>
    Private Sub StartPlayback()

        _logger.Debug("Starting playback")

        ' lHandleID alternates between the two decks: -1 on the first call gives 0, then 1, 0, 1
        ' and so on. A call that skips a missing or unreadable file flips it back before calling
        ' itself, so the next file goes on the same deck and the other deck can finish its fade.
        If lHandleID = -1 Then
            lHandleID = 0
        ElseIf lHandleID = 0 Then
            lHandleID = 1
        ElseIf lHandleID = 1 Then
            lHandleID = 0
        End If

        ' Free the old channel to play the "next" track
        Bass.BASS_StreamFree(lOutputHandle(lHandleID))

        ' See if the list of items to play is greater than 0
        If IGrid1.Rows.Count <> 0 Then
            ' For example, with 3 rows the index reaches 3 after the third track starts. The next
            ' call un-colours row 2 and ends the override.
            If iPlaybackListIndex >= IGrid1.Rows.Count Then
                ' Reached the end of the playlist
                ColourGridRow(iPlaybackListIndex - 1, Color.White)
                clearAudioPlayer()
                Exit Sub
            End If

            ' reset the colour on the last playing item
            If iPlaybackListIndex > 0 Then
                ColourGridRow(iPlaybackListIndex - 1, Color.White)
            End If

            ' Get the guid for the music track
            Dim songId As Guid = CType(IGrid1.Cells(iPlaybackListIndex, "songId").Value, Guid)

            ' Get the details from the database for the next track

            Dim songRecord As song = Select_Song(songId)

            ' Turns the stored audio file name into a path on this machine. A path that doesn't
            ' exist makes the track be skipped.
            Dim fileName As String = FileLocator.Find_File(songRecord.AudioFilename)

            ' Does the file exist?
            If Not IO.File.Exists(fileName) Then
                _logger.Info("Cannot find file {0} skipping item", fileName)

                ' Skip to the next item
                iPlaybackListIndex += 1
                lHandleID = 1 - lHandleID
                StartPlayback()
                Exit Sub
            End If

            Dim lIntroMarker As Double = songRecord.CueMarkerStart
            Dim lStartOfOutroMarker As Double = songRecord.CueMarkerMix

            Dim songVolume As Double = songRecord.LevelReference

            ' The close proc empties this slot when BASS frees the deck's stream, so normally a
            ' fresh file for the new track is opened here.
            If _fs(lHandleID) Is Nothing Then
                _fs(lHandleID) = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            End If

            ' NOBUFFER sends BASS's reads straight to the file procs, and DECODE is needed because
            ' the mixer pulls the data. The user pointer carries the deck number that the procs
            ' use as an index into _fs.
            lOutputHandle(lHandleID) = Bass.BASS_StreamCreateFileUser(BASSStreamSystem.STREAMFILE_NOBUFFER, BASSFlag.BASS_STREAM_DECODE Or BASSFlag.BASS_SAMPLE_FLOAT, _myStreamCreateUser, New IntPtr(lHandleID))
            _logger.Debug(String.Format("Song audio handle {0} is {1}", lHandleID, lOutputHandle(lHandleID)))

            ' Was the stream created OK?
            If lOutputHandle(lHandleID) = 0 Then
                _logger.Error("Error creating audio handle, error= " & CommonAudioFunctions.BASS_GetErrorDescription(Bass.BASS_ErrorGetCode()))
            End If

            If lOutputHandle(lHandleID) <> 0 Then
                gainDSP(lHandleID).ChannelHandle = lOutputHandle(lHandleID)
                ' The song's LevelReference is used as the gain factor for this deck.
                gainDSP(lHandleID).Gain = songVolume
                gainDSP(lHandleID).Start()

                _logger.Debug("Starting audio file {0} with a DSP gain factor of {1} ", fileName, songVolume)

                ' Add the scheduler output to the mixer
                _logger.Debug("Adding to source channel to the mixer")
                If BassMix.BASS_Mixer_StreamAddChannel(_overrideMixerHandle, lOutputHandle(lHandleID), BASSFlag.BASS_STREAM_AUTOFREE) Then
                    '
                    ' Set a callback on the stream we view as outputhandle
                    Dim audioLen As Double = Bass.BASS_ChannelBytes2Seconds(lOutputHandle(lHandleID), Bass.BASS_ChannelGetLength(lOutputHandle(lHandleID)))

                    ' The outro marker is treated as unset when it is 0 or less, or past the end.
                    ' For example, on a 200-second track with marker 0, the cue points are
                    ' detected, and then whatever was found for the outro is replaced with 199.9
                    ' seconds.
                    If lStartOfOutroMarker > audioLen Or lStartOfOutroMarker <= 0 Then
                        ' The cue points haven't been set.
                        Utils.DetectCuePoints(lOutputHandle(lHandleID), 1, lIntroMarker, lStartOfOutroMarker, My.Settings.studioIntroDB, My.Settings.studioOutroDB, 1)
                        lStartOfOutroMarker = audioLen - 0.1F
                    End If
                    ' The Double overload takes seconds, so playback begins at the intro marker.
                    Bass.BASS_ChannelSetPosition(lOutputHandle(lHandleID), lIntroMarker)

                    ' Set the position of the callback
                    BassMix.BASS_Mixer_ChannelSetSync(lOutputHandle(lHandleID), BASSSync.BASS_SYNC_END, 0, MySyncProc, New IntPtr(lHandleID))

                    ' set the position of the outro sync for xfade earlier
                    BassMix.BASS_Mixer_ChannelSetSync(lOutputHandle(lHandleID), BASSSync.BASS_SYNC_POS Or BASSSync.BASS_SYNC_MIXTIME, Bass.BASS_ChannelSeconds2Bytes(lOutputHandle(lHandleID), lStartOfOutroMarker), MySyncProc_Outro, New IntPtr(lHandleID))

                    ' Marks the deck as not yet mixed, colours the playing row, and moves the
                    ' index to the next row.
                    bHasMixedOK(lHandleID) = 0
                    ColourGridRow(iPlaybackListIndex, Color.Red)
                    iPlaybackListIndex += 1
                Else
                    _logger.Info("Could not plugin mixer channel, error:: " & CommonAudioFunctions.BASS_GetErrorDescription(Bass.BASS_ErrorGetCode()))
                End If
            Else
                ' Skip if there's a problem with the file
                iPlaybackListIndex += 1
                lHandleID = 1 - lHandleID
                StartPlayback()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lists every zone on every machine, sorted by zone number. The Machine column is what
    ''' SetupStreamCopying compares with this machine's name.
    ''' </summary>
    Private Sub LoadZoneConfigList()
        With iGridZones
            .Cols.Add("ID", "ID").Visible = False
            .Cols.Add("Zone_Number", "Zone Number").Visible = False
            .Cols.Add("Name", "Name", 200).Visible = True
            .Cols.Add("Machine", "Machine", 200).Visible = True

            .RowMode = True
            .SelectionMode = iGSelectionMode.MultiSimple

            .HScrollBar.Visibility = iGScrollBarVisibility.Hidden

            Using DBconnection As New SqlConnection()
                If Open_Database_Connection(DBconnection) Then
                    Using oCommand As New SqlCommand("SELECT Zones.ID, Zones.Name, Zones.Zone_Number, Machines.Name As Machine FROM Zones 
                                                    JOIN Machines ON Zones.fk_machine_id = Machines.id
                                                    ORDER BY Zone_Number ASC", DBconnection)
                        iGridZones.FillWithData(oCommand, True)
                    End Using
                    DBconnection.Close()
                End If
            End Using
        End With
    End Sub

    Private Sub frmOverridePlayer_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Refuses to close while the mixer reports that it is playing. The stop and end paths free
        ' the mixer before closing, so their close goes through.
        If Bass.BASS_ChannelIsActive(_overrideMixerHandle) = BASSActive.BASS_ACTIVE_PLAYING Then
            MsgBox("Unable to close form while override is still playing", MsgBoxStyle.Exclamation)
            e.Cancel = True
        End If
    End Sub

    Private Sub frmOverridePlayer_HelpButtonClicked(sender As Object, e As CancelEventArgs) Handles Me.HelpButtonClicked

    End Sub

    ''' <summary>
    ''' Builds the zone list, the playlist grid and the channel list, and sets Launch mode. In the
    ''' preloaded case, it then loads the given channel, selects the zones whose IDs were sent, and
    ''' starts playback at once.
    ''' </summary>
    Private Sub frmOverridePlayer_Load(sender As Object, e As EventArgs) Handles Me.Load
        _logger.Info("Loading the override player")

        Try
            frmPlayers = frmMDI.ZonePlayerForm
        Catch ex As Exception
            _logger.Error(ex)
        End Try
        LoadZoneConfigList()

        Call setupGrid()
        Call loadOverrideList()
        SetButtonsStatus(True)

        If _preLoadedConfig Then
            _logger.Debug("There is already a pre-configured setting available for the override player")
            _logger.Debug(JsonConvert.SerializeObject(_preLoadedSettings))

            _logger.Debug("Loading the pre-configured playlist")
            loadOverridePlaylist(_preLoadedSettings.channelId)
            _logger.Debug("Loading the pre-configured zones")
            For Each row As iGRow In iGridZones.Rows
                If _preLoadedSettings.ZonesToPlay.Contains(CType(row.Cells("Id").Value, Guid)) Then
                    row.Selected = True
                End If
            Next

            InitAudioPlayer()
        End If
    End Sub

    ''' <summary>
    ''' Puts a volume envelope on the mixer that holds full volume until 0.2 seconds past the
    ''' current position and then falls linearly to 0 at 3.5 seconds past it. For example, at 60
    ''' seconds it is full until 60.2 and silent at 63.5.
    ''' </summary>
    Private Sub CreateFadeCurve(channel As Integer)

        ' Create the fade curve to take us from full volume to 0 volume in about 4 seconds.
        Dim bytePosition As Long = Bass.BASS_ChannelGetPosition(channel)
        Dim positionSeconds As Double = (Bass.BASS_ChannelBytes2Seconds(channel, bytePosition))

        Dim vol As New BASS_BFX_VOLUME_ENV(New BASS_BFX_ENV_NODE(0, 1.0F), New BASS_BFX_ENV_NODE(positionSeconds + 0.2, 1.0F), New BASS_BFX_ENV_NODE(positionSeconds + 3.5, 0.0F))
        Bass.BASS_FXSetParameters(Bass.BASS_ChannelSetFX(channel, BASSFXType.BASS_FX_BFX_VOLUME_ENV, 100), vol)

    End Sub

    ''' <summary>
    ''' Sets a position sync on the mixer at 3.8 seconds past the current position, with user -1.
    ''' For example, at 60 seconds it fires at 63.8 seconds, and PositionSyncProc then frees the
    ''' mixer and closes the form.
    ''' </summary>
    Private Sub SetupEndOfFadeSync(channel As Integer)
        ' Set the cue point for when the fade finishes
        Dim bytePosition As Long = Bass.BASS_ChannelGetPosition(channel)
        Dim positionSeconds As Double = (Bass.BASS_ChannelBytes2Seconds(channel, bytePosition))


        Dim fadeEndPosition As Long = Bass.BASS_ChannelSeconds2Bytes(channel, positionSeconds + 3.8)
        ' Set the cue point 300 milliseconds later for when the fade finishes
        Bass.BASS_ChannelSetSync(_overrideMixerHandle, BASSSync.BASS_SYNC_POS, fadeEndPosition, MySyncProc_Position, New IntPtr(-1))
    End Sub


    ''' <summary>
    ''' The envelope and the end sync are both measured from the mixer's current position, so the
    ''' close lands after the fade. Launch is disabled so a second stop can't stack another fade,
    ''' and the zone players are handed back.
    ''' </summary>
    Public Sub Stop_The_Player()

        _logger.Debug("Override Player is about to stop (Stop_The_Player)")

        CreateFadeCurve(_overrideMixerHandle)
        SetupEndOfFadeSync(_overrideMixerHandle)

        btnLaunch.Text = My.Resources.Languages.frmOverridePlayer_Stop_The_Player_Fading_and_closing
        btnLaunch.Enabled = False

        FadeZonePlayers(False)

    End Sub

    ''' <summary>
    ''' Inserts a channel with a new GUID and the entered name. The list is reloaded even if the
    ''' insert failed.
    ''' </summary>
    Private Sub createNewPlaylist()
        Using nameDialog As New DialogAddNewOverride
            If nameDialog.ShowDialog() = DialogResult.OK Then

                Dim sSQL As String = "INSERT INTO override_channel (Id, Name) VALUES (@id, @name)"

                Using objConnection As New SqlConnection()
                    If Open_Database_Connection(objConnection) Then
                        Using oCommand As New SqlCommand(sSQL, objConnection)
                            oCommand.Parameters.AddWithValue("@ID", Guid.NewGuid)
                            oCommand.Parameters.AddWithValue("@name", nameDialog.EnteredText)
                            Try
                                oCommand.ExecuteNonQuery()
                            Catch ex As Exception
                                _logger.Error(ex)
                            End Try
                        End Using
                    End If
                End Using
                Call loadOverrideList()
            End If
        End Using


    End Sub

    Private Sub btnAddSongs_Click(sender As Object, e As EventArgs)

    End Sub

#Region "Playlist Editor"

    Private Sub IGrid1_Click(sender As Object, e As EventArgs) Handles IGrid1.Click

    End Sub

    ''' <summary>
    ''' Only copy drops are taken, which is what StartDragCell and DragOver set, and only over the
    ''' rows: fDstIndex is -1 outside the cell area. The new row carries
    ''' just the song Id; SaveSet rewrites the playlist and reloads the grid to fill the other
    ''' columns.
    ''' </summary>
    Private Sub IGrid1_DragDrop(sender As Object, e As DragEventArgs) Handles IGrid1.DragDrop
        ' Only copy drops landing over the rows are handled, so a drop outside the cell area
        ' (fDstIndex -1) changes nothing.
        If e.AllowedEffect = DragDropEffects.Copy AndAlso fDstIndex >= 0 Then
            Dim songId As Guid = CType(e.Data.GetData(GetType(Guid)), Guid)

            IGrid1.PerformAction(iGActions.PasteCurrentItem)

            ' For example, with rows 0 to 4, dropping on the lower half of row 2 gives fDstIndex
            ' 3, and the song goes between the old rows 2 and 3.
            IGrid1.Rows.Insert(fDstIndex).Cells("songId").Value = songId

            Cursor = Cursors.Default
            e.Effect = DragDropEffects.None
            ' Resetting the index stops Paint from drawing the insertion line.
            fDstIndex = -1
            ClearHighlightItem()

            SaveSet()
        End If
    End Sub

    Private Sub IGrid1_DragLeave(sender As Object, e As EventArgs) Handles IGrid1.DragLeave
        Call ClearHighlightItem()
        IGrid1.Cursor = Cursors.Default
        fDstIndex = -1
        ' Under Mono a drag given up over the rows can end before its DragLeave comes
        If Not fDragging Then loadOverridePlaylist(SelectedPlaybackChannel)
    End Sub

    ''' <summary>
    ''' Scrolls the grid when the pointer is within half a row of the top or bottom edge of the cell
    ''' area; for example, 20-pixel rows give a 10-pixel band. It then works out the insertion index
    ''' and invalidates the thin strip where Paint draws the line.
    ''' </summary>
    Private Sub IGrid1_DragOver(sender As Object, e As DragEventArgs) Handles IGrid1.DragOver
        Call ClearHighlightItem()

        ' Retrieve the mouse cordindates
        Dim myPoint As New Point(e.X, e.Y)
        myPoint = IGrid1.PointToClient(myPoint)

        ' Retrieve half the height of a row
        Dim iRowHalfHeight As Integer = IGrid1.DefaultRow.Height \ 2

        ' Retrieve the bounds of the cell area
        Dim grdBounds As Rectangle = IGrid1.CellsAreaBounds

        If myPoint.Y - grdBounds.Top <= iRowHalfHeight Then
            ' The mouse cordinates are within the top area of the cell area, so scroll up
            IGrid1.VScrollBar.Value -= IGrid1.VScrollBar.SmallChange
        ElseIf grdBounds.Bottom - myPoint.Y <= iRowHalfHeight Then
            ' The mouse coordinates are within the bottom area of the cell area, so scroll down
            IGrid1.VScrollBar.Value += IGrid1.VScrollBar.SmallChange
        End If

        ' Retrieve an index for the current mouse cursor coordinates
        fDstIndex = GetDstIndexFromPoint(IGrid1, myPoint.X, myPoint.Y)

        ' Indicate that we will copy
        e.Effect = DragDropEffects.Copy

        ' Do the actual highlighting of the item
        If fDstIndex >= 0 AndAlso Not IGrid1 Is Nothing Then
            If fDstIndex < IGrid1.Rows.Count Then
                IGrid1.Invalidate(New Rectangle(0, IGrid1.Rows(fDstIndex).Y - 2, IGrid1.Width, 3))
            ElseIf fDstIndex > 0 Then
                IGrid1.Invalidate(New Rectangle(0, IGrid1.Rows(fDstIndex - 1).Y + IGrid1.Rows(fDstIndex - 1).Height - 2, IGrid1.Width, 3))
            Else
                IGrid1.Invalidate(New Rectangle(0, IGrid1.CellsAreaBounds.Y, IGrid1.Width, 1))
            End If
        End If
    End Sub

    Private Sub IGrid1_KeyDown(sender As Object, e As KeyEventArgs) Handles IGrid1.KeyDown
        If e.KeyCode = Keys.Delete Then DeleteSelectedSongs()
    End Sub

    Private Sub IGrid1_Paint(sender As Object, e As PaintEventArgs) Handles IGrid1.Paint
        ' Do the actual highlighting of the item
        If fDstIndex >= 0 AndAlso IGrid1 Is sender Then
            ' Retrieve the bounds of the cell area
            Dim grdBounds As Rectangle = IGrid1.CellsAreaBounds
            Dim iTop As Integer
            If fDstIndex < IGrid1.Rows.Count Then
                iTop = IGrid1.Rows(fDstIndex).Y - 2
            ElseIf fDstIndex > 0 Then
                iTop = IGrid1.Rows(fDstIndex - 1).Y + IGrid1.Rows(fDstIndex - 1).Height - 2
            Else
                iTop = grdBounds.Y - 2
            End If

            ' Paint line.
            Dim prevClip As Region = e.Graphics.Clip
            e.Graphics.SetClip(grdBounds, Drawing2D.CombineMode.Intersect)
            Try
                e.Graphics.FillRectangle(Brushes.SandyBrown, New Rectangle(0, iTop, IGrid1.Width, 3))
            Finally
                e.Graphics.Clip = prevClip
            End Try
        End If
    End Sub

    ''' <summary>
    ''' A move is done as remove and re-insert. The row leaves the grid before the drag starts, and
    ''' the drop puts it back at the new index; nothing reaches the database until SaveSet runs.
    ''' </summary>
    Private Sub IGrid1_StartDragCell(sender As Object, e As iGStartDragCellEventArgs) Handles IGrid1.StartDragCell
        Dim songId As Guid = CType(IGrid1.Cells(e.RowIndex, "songId").Value, Guid)

        IGrid1.Rows.RemoveAt(e.RowIndex)

        ' Do the actual dragdrop                
        fDragging = True
        IGrid1.DoDragDrop(songId, DragDropEffects.Copy)
        fDragging = False

        ' A drag that ended off the rows (dropped elsewhere or cancelled) put nothing back, so the grid
        ' shows the stored list again; over the rows the drop (or DragLeave, if the drag was cancelled)
        ' still does that, and under Mono it can come after this
        If fDstIndex < 0 Then loadOverridePlaylist(SelectedPlaybackChannel)
    End Sub


    ''' <summary>
    ''' The upper half of a row gives that row's index and the lower half gives the next index.
    ''' Empty space inside the cell area gives Rows.Count (append), and anywhere else gives -1. For
    ''' example, a row at top 100 with height 20 gives its own index at y=105 and index+1 at y=115.
    ''' </summary>
    Private Function GetDstIndexFromPoint(ByVal grid As iGrid, ByVal x As Integer, ByVal y As Integer) As Integer
        Dim iTop, iHeight As Integer

        ' Retieve the grid row from where we are currently dragging
        Dim ptRow As iGRow = grid.Rows.FromY(y, iTop, iHeight)

        If Not ptRow Is Nothing Then
            If y < iTop + iHeight / 2 Then
                Return ptRow.Index
            Else
                Return ptRow.Index + 1
            End If
        ElseIf grid.CellsAreaBounds.Contains(x, y) Then
            Return grid.Rows.Count
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Invalidates the same strip that DragOver and Paint use, so the old line is erased. It must
    ''' run before fDstIndex changes.
    ''' </summary>
    Private Sub ClearHighlightItem()
        If fDstIndex >= 0 AndAlso Not IGrid1 Is Nothing Then
            If fDstIndex < IGrid1.Rows.Count Then
                IGrid1.Invalidate(New Rectangle(0, IGrid1.Rows(fDstIndex).Y - 2, IGrid1.Width, 3))
            ElseIf fDstIndex > 0 Then
                IGrid1.Invalidate(New Rectangle(0, IGrid1.Rows(fDstIndex - 1).Y + IGrid1.Rows(fDstIndex - 1).Height - 2, IGrid1.Width, 3))
            Else
                IGrid1.Invalidate(New Rectangle(0, IGrid1.CellsAreaBounds.Y, IGrid1.Width, 1))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected rows' stored entries by channel and position in one transaction, then
    ''' removes the same rows from the grid. Positions match row indexes because SaveSet writes
    ''' row.Index as the position.
    ''' </summary>
    Private Sub DeleteSelectedSongs()
        If MsgBox("Remove selected audio clips", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "Remove songs") = MsgBoxResult.Yes Then
            Dim iRemoveCount As Integer = 0
            Dim removedRow As New ArrayList

            If IGrid1.Rows.Count > 0 Then
                Dim DBconnection As New SqlConnection()
                If Open_Database_Connection(DBconnection) Then
                    Dim sqlTrans As SqlTransaction = DBconnection.BeginTransaction()
                    For Each song As iGRow In IGrid1.SelectedRows

                        Dim sSQL As String = "DELETE FROM override_channel_songs 
                                             WHERE fk_override_channel_id = @Channel 
                                             AND Position = @Order"

                        Using deleteCommand As New SqlCommand(sSQL, DBconnection, sqlTrans)
                            deleteCommand.Parameters.Add(New SqlParameter("@Channel", UltraComboChannels.Value))
                            deleteCommand.Parameters.Add(New SqlParameter("@Order", song.Cells("position").Value))
                            Try
                                deleteCommand.ExecuteNonQuery()
                            Catch ex As Exception
                                _logger.Error(ex)
                            End Try
                        End Using
                        removedRow.Add(song.Index)
                    Next
                    sqlTrans.Commit()
                    DBconnection.Close()
                End If

                iRemoveCount = 0
                ' Each removal shifts the later rows up by one, so the index is reduced by the
                ' number already removed. For example, selected rows 1 and 3 become RemoveAt(1)
                ' and then RemoveAt(2). This holds when the indexes come in ascending order.
                For Each row In removedRow
                    IGrid1.Rows.RemoveAt(CInt(row) - iRemoveCount)
                    iRemoveCount += 1
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the whole playlist. It deletes every entry for the channel and then inserts one per
    ''' grid row, with position equal to row.Index, so the stored positions run 0 to n-1 after each
    ''' save.
    ''' </summary>
    Private Sub SaveSet()
        Using DBconnection As New SqlConnection()
            If Open_Database_Connection(DBconnection) Then
                Dim SQLTrans As SqlTransaction = DBconnection.BeginTransaction()
                Dim bSavedOK As Boolean = True

                Dim sSQL As String = "DELETE FROM override_channel_songs WHERE fk_override_channel_id = @ID"

                Using objCommand As New SqlCommand(sSQL, DBconnection, SQLTrans)
                    objCommand.Parameters.Add(New SqlParameter("@ID", UltraComboChannels.Value))
                    Try
                        objCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        _logger.Error(ex)
                        bSavedOK = False
                    End Try
                End Using

                If IGrid1.Rows.Count > 0 Then
                    For Each row As iGRow In IGrid1.Rows

                        Dim sql As String = "INSERT INTO override_channel_songs (id, fk_override_Channel_ID, fk_song_ID, position) VALUES (@id, @fk_overrideChannelID, @fk_songID, @playorder)"
                        Using objCommand As New SqlCommand(sql, DBconnection, SQLTrans)
                            objCommand.Parameters.Add(New SqlParameter("@id", Guid.NewGuid))
                            objCommand.Parameters.Add(New SqlParameter("@fk_overrideChannelID", UltraComboChannels.Value))
                            objCommand.Parameters.Add(New SqlParameter("@fk_songID", row.Cells("songId").Value))
                            objCommand.Parameters.Add(New SqlParameter("@playorder", row.Index))


                            ' Insert the playlist
                            Try
                                objCommand.ExecuteNonQuery()

                            Catch ex As Exception
                                _logger.Error(ex)
                                bSavedOK = False
                            End Try
                        End Using

                    Next
                End If
                ' A failed delete or insert rolls the whole playlist back, so it is never saved in part
                Try
                    If bSavedOK Then SQLTrans.Commit() Else SQLTrans.Rollback()
                Catch ex As Exception
                    _logger.Error(ex)
                End Try

            End If
        End Using
        ' Reloads the grid from the database whether the save committed or rolled back. This fills
        ' in the title and artist for rows that carry only a song Id.
        loadOverridePlaylist(CType(UltraComboChannels.Value, Guid))
    End Sub

    Private Sub btnDeleteSongs_Click(sender As Object, e As EventArgs)


    End Sub

    Private Sub iGridZones_Click(sender As Object, e As EventArgs) Handles iGridZones.Click

    End Sub

    Private Sub chkAllZones_CheckedChanged(sender As Object, e As EventArgs) Handles chkAllZones.CheckedChanged
        ' Selects or clears every zone row to match the check box.
        For Each zone As iGRow In iGridZones.Rows
            zone.Selected = chkAllZones.Checked
        Next
    End Sub

#End Region

    Private Sub _peakLevelMeter_Notification(sender As Object, e As EventArgs) Handles _peakLevelMeter.Notification
        ' Copies the mixer's left and right peak levels, in dBV, onto the two meters.
        PeakMeterLeft.ValueDB = _peakLevelMeter.LevelL_dBV
        PeakMeterRight.ValueDB = _peakLevelMeter.LevelR_dBV
    End Sub

    Private Sub btnCreateNewPlaylist_Click(sender As Object, e As EventArgs) Handles btnCreateNewPlaylist.Click
        createNewPlaylist()
    End Sub

    Private Sub btnDeletePlaylist_Click(sender As Object, e As EventArgs) Handles btnDeletePlaylist.Click
        ' Deletes the selected channel after confirmation, then rebinds the channel list.
        If MsgBox("Delete the override playlist", vbYesNo + vbQuestion, "Delete?") = vbYes Then
            Call BackgroundMusicSystem.Database.override.DeleteOverrideChannel(CType(UltraComboChannels.Value, Guid))
            Call loadOverrideList()
        End If
    End Sub

    Private Sub btnLaunch_Click(sender As Object, e As EventArgs) Handles btnLaunch.Click

        ' Tag 0 means Launch mode and starts playback. Any other Tag means Stop mode, which
        ' collects the stop command and starts the fade-and-close.
        If btnLaunch.Tag = 0 Then
            InitAudioPlayer()
        Else
            Send_Network_Stop_Command()
            Stop_The_Player()
        End If

    End Sub

    Private Sub btnDeleteSong_Click(sender As Object, e As EventArgs) Handles btnDeleteSong.Click
        DeleteSelectedSongs()
    End Sub

    Private Sub btnAddSong_Click(sender As Object, e As EventArgs) Handles btnAddSong.Click
        ' Appends each song picked in the library dialog as a row holding only its Id, then saves
        ' and reloads the grid.
        Dim frmPopupLibrary As New DialogPopupLibrary()

        If frmPopupLibrary.ShowDialog = DialogResult.OK Then
            ' Add the songs the user selected
            For Each song As iGRow In frmPopupLibrary.IGrid1.SelectedRows
                IGrid1.Rows.Add.Cells("songId").Value = song.Cells("Id").Value
            Next

            SaveSet()
        End If
    End Sub

    Private Sub UltraComboChannels_ValueChanged(sender As Object, e As EventArgs) Handles UltraComboChannels.ValueChanged
        ' Shows the newly chosen channel's playlist.
        loadOverridePlaylist(CType(UltraComboChannels.Value, Guid))
    End Sub

    Private Sub frmOverridePlayer_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Restores the form's saved window metrics.
        Tools.FormMetrics.FormMetrics.ReturnScreenMetrics(Me)
    End Sub

    Private Sub frmOverridePlayer_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Saves the form's window metrics on close.
        Tools.FormMetrics.FormMetrics.SaveScreenMetrics(Me)

    End Sub


End Class
