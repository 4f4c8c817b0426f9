' Keeps the zone player's display and playback chain moving. Worker-thread updates to the playlist
' grid, labels, progress bar and buttons are marshalled onto the UI thread. BASS sync callbacks
' advance to the next item through SyncStartNextItem only when HasChannelMixed finds and removes
' the channel in _currentHandles, so the first callback for a channel advances and later ones for
' it do nothing. The code also opens audio into the two alternating slots of _fs and
' _audioChannelHandle, chosen by Switch_Handle, and adds compressor, AGC and volume effects. AGC
' effect handles are tracked per channel in _agcHandles. InitAudioSyncs must run before any sync
' uses the delegate fields.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Threading
Imports BackgroundMusicSystem.Database.Models
Imports BackgroundMusicSystem.File_Handling
Imports Infragistics.Win.Misc
Imports NLog
Imports TenTec.Windows.iGridLib
Imports Un4seen.Bass
Imports Un4seen.Bass.AddOn.Fx

Namespace Zone_Player
Partial Public Class ZonePlayer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Signature used to re-enter UpdatePlaylistGrid on the grid's owning thread.
    ''' </summary>
    Private Delegate Sub PopulatePlaylistDelegate()
    ''' <summary>
    ''' Rows are presized from CountPlaylist and filled by a counter that advances only for
    ''' scheduled spokes, so unscheduled spokes leave no gaps in the grid.
    ''' </summary>
    Private Sub UpdatePlaylistGrid()
        ' This routine loads the playlist into the grid for display
        If IGridPlaylist.InvokeRequired Then
            Dim d As New PopulatePlaylistDelegate(AddressOf UpdatePlaylistGrid)
            ' Invoke is synchronous, so the calling thread waits until the grid has been rebuilt
            ' on the UI thread.
            IGridPlaylist.Invoke(d)
        Else
            Dim iCounter As Integer

            ' Paired with ResumeLayout at the end so the grid is not re-laid out for every cell
            ' written.
            IGridPlaylist.SuspendLayout()
            If IGridPlaylist.Rows.Count > 0 Then
                Try
                    ' A failed clear is logged and the rebuild goes on, because the row count is
                    ' set again below.
                    IGridPlaylist.Rows.Clear()
                Catch ex As Exception
                    _logger.Error(ex)
                End Try
            End If

            ' GetNextValidPlaylistItem removes items under the same lock, so the list cannot
            ' shrink during this enumeration.
            SyncLock _playlist
                ' Setting the count creates that many empty rows, which the loop then fills by
                ' index.
                IGridPlaylist.Rows.Count = CountPlaylist()
                iCounter = 0
                For Each spoke In _playlist
                    If spoke.isScheduled Then
                        ' Empty artist slots are dropped before joining, so "A", "", "C" becomes
                        ' "A/C".
                        Dim artists As String() = {spoke.Artist1, spoke.Artist2, spoke.Artist3}
                        ' Write the line to the grid
                        If spoke.songID.HasValue Then
                            ' Image index 0 is the song icon and 1 the message icon. A spoke with
                            ' neither ID leaves the Type cell empty.
                            IGridPlaylist.Cells(iCounter, "Type").Value = "Song"
                            IGridPlaylist.Cells(iCounter, "Type").ImageIndex = 0
                        ElseIf spoke.messageID.HasValue Then
                            IGridPlaylist.Cells(iCounter, "Type").Value = "Message"
                            IGridPlaylist.Cells(iCounter, "Type").ImageIndex = 1
                        End If

                        If spoke.isDropIn Then
                            ' Only drop-ins get a colour. The rows were cleared above, so no
                            ' earlier highlight remains.
                            IGridPlaylist.Rows(iCounter).CellStyle.BackColor = Color.Crimson
                            IGridPlaylist.Rows(iCounter).CellStyle.ForeColor = Color.Beige
                        End If

                        'Title
                        IGridPlaylist.Cells(iCounter, "Title").Value = spoke.Title

                        'Artist
                        IGridPlaylist.Cells(iCounter, "Artists").Value = _
                            String.Join("/", Array.FindAll(artists, Function(s) Not String.IsNullOrEmpty(s)))

                        ' Advances only inside the isScheduled branch, keeping rows contiguous.
                        iCounter += 1
                    End If

                Next
                ' Column widths are fitted to headers and contents after all cells are written.
                IGridPlaylist.AutoWidthColMode = iGAutoWidthColMode.HeaderAndCells
                IGridPlaylist.AutoResizeCols = True
            End SyncLock
            IGridPlaylist.ResumeLayout()
        End If
    End Sub

    ''' <summary>
    ''' Fills the set list grid with each channel's Id, its Name and the number of channel_songs
    ''' rows that reference it, sorted by name.
    ''' </summary>
    Private Sub LoadChannelList()
        ' Load all the channels into the list
        Using loadConnection As New SqlConnection()
            Dim sqlQuery As String = "SELECT Id, Name, 
                                                    (SELECT COUNT(ID) FROM [dbo].[channel_songs] WHERE [fk_channel_id] = c.[ID]) AS count
                                                    FROM channel as c
                                                    WHERE Id > '00000000-0000-0000-0000-000000000000'
                                                    ORDER BY Name ASC"
            ' If the connection cannot be opened the grid keeps its old contents, but the column
            ' resize below still runs.
            If DatabaseConnection.Open_Database_Connection(loadConnection) Then

                Using sqlComm As New SqlCommand(sqlQuery, loadConnection)
                    iGridSetList.FillWithData(sqlComm, True)
                End Using
            End If
        End Using
        iGridSetList.AutoResizeCols = True
    End Sub

    Private Delegate Sub StatusPositionCallback(sNewText As String)
    ''' <summary>
    ''' Thread-safe setter for the label text; calls from other threads are re-issued through the
    ''' control's Invoke.
    ''' </summary>
    Private Sub UpdatePositionLabel(sNewText As String)
        If lblDownTime.InvokeRequired Then
            Dim d As New StatusPositionCallback(AddressOf UpdatePositionLabel)
            Invoke(d, sNewText)
        Else
            lblDownTime.Text = sNewText
        End If
    End Sub

    Private Delegate Sub ProgressMaximumCallback(maxValue As Double)
    ''' <summary>
    ''' The maximum is rounded by Convert.ToInt32 with banker's rounding, so 180.5 becomes 180 and
    ''' 181.5 becomes 182. An out-of-range conversion is caught and logged.
    ''' </summary>
    Private Sub UpdateProgressBarMaximum(maxValue As Double)
        If ProgressBarAudio.InvokeRequired Then
            Try
                Dim progressCB As New ProgressMaximumCallback(AddressOf UpdateProgressBarMaximum)
                Invoke(progressCB, maxValue)
            Catch ex As Exception

            End Try
        Else
            Try
                ProgressBarAudio.Maximum = Convert.ToInt32(maxValue)
            Catch ex As Exception
                _logger.Error(ex)
            End Try
        End If
    End Sub

    Private Delegate Sub ProgressCallback(position As Double)
    ''' <summary>
    ''' The position is rounded the same way. A value above the current Maximum is skipped rather
    ''' than assigned, so when the maximum for a new item is set late, the bar simply holds still.
    ''' </summary>
    Private Sub UpdateProgressBarPosition(position As Double)
        If ProgressBarAudio.InvokeRequired Then
            Try
                Dim progressCB As New ProgressCallback(AddressOf UpdateProgressBarPosition)
                Invoke(progressCB, position)
            Catch ex As Exception

            End Try
        Else
            Try
                Dim newValue As Integer = Convert.ToInt32(position)

                If newValue <= ProgressBarAudio.Maximum Then
                    ProgressBarAudio.Value = newValue
                End If

            Catch ex As Exception
                _logger.Error(ex)
            End Try
        End If
    End Sub

    Private Delegate Sub UpdateProgressBarTextInvoke(sNewText As String)
    ''' <summary>
    ''' Marshals through ProgressBarAudio.Invoke; a failed invoke is logged instead of thrown.
    ''' </summary>
    Private Sub UpdateProgressBarText(sNewText As String)
        ' This is a thread safe implementation of .Text
        ' see http://msdn.microsoft.com/en-us/library/ms171728.aspx

        If ProgressBarAudio.InvokeRequired Then
            Dim d As New UpdateProgressBarTextInvoke(AddressOf UpdateProgressBarText)
            Try
                ProgressBarAudio.Invoke(d, sNewText)
            Catch ex As Exception
                _logger.Error(ex)
            End Try
        Else
            ProgressBarAudio.Text = sNewText
        End If
    End Sub

    ''' <summary>
    ''' List.Remove returns True when the channel was present, so this returns False exactly once:
    ''' for the first caller after the channel was added. Every sync callback advances only on
    ''' False, which deduplicates the end, outro, stall and free callbacks for one channel.
    ''' </summary>
    Private Function HasChannelMixed(channel As Integer) As Boolean
        Return Not _currentHandles.Remove(channel)
    End Function

    ''' <summary>
    ''' Used by every sync callback here, by FadeAndPlay and by PlaybackStartError to advance the
    ''' playlist without running StartPlayback on the calling thread.
    ''' </summary>
    Private Sub SyncStartNextItem()

        Try
            ' StartPlayback runs on a pool thread, not on the BASS callback thread or the caller's
            ' stack. If the queue call throws, the error is only logged and nothing advances. A
            ' player disposed meanwhile (the zone players closed or reset) fails to show the item,
            ' and that is logged too, as the scheduling pass does.
            ThreadPool.QueueUserWorkItem(Sub()
                                             Try
                                                 StartPlayback()
                                             Catch ex As InvalidOperationException
                                                 _logger.Error(ex)
                                             End Try
                                         End Sub)
        Catch ex As Exception
            _logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Bound to _mySyncProc by InitAudioSyncs. It advances only when this channel's entry in
    ''' _currentHandles was still present.
    ''' </summary>
    Public Sub EndSyncProc(handle As Integer, channel As Integer, data As Integer,
                           user As IntPtr)
        _logger.Debug("Zone {0}, EncSyncProc callback for channel {1}", ZoneId, channel)


        ' If an outro, stall or free callback already consumed the entry, the next item is not
        ' started a second time.
        If Not HasChannelMixed(channel) Then
            SyncStartNextItem()
        End If
    End Sub

    ''' <summary>
    ''' Bound to _mySyncProcStall. A stall advances the playlist just like the end of an item,
    ''' subject to the same once-per-channel check.
    ''' </summary>
    Public Sub SyncChannelStall(handle As Integer, channel As Integer, data As Integer,
                                user As IntPtr)

        ' Only a stall (data 0) is acted on. The resumption (data 1) returns without logging or
        ' advancing.
        If data <> 0 Then
            Exit Sub
        End If
        ' ZoneId is logged here as the machine.
        _logger.Error("Machine {0}, Channel {1} has stalled!!!!", ZoneId, channel)

        If Not HasChannelMixed(channel) Then
            SyncStartNextItem()
        End If
    End Sub

    ''' <summary>
    ''' The delegates are kept in fields because BASS holds only a native pointer to each callback.
    ''' The managed delegate must stay referenced for as long as syncs using it can fire, or it
    ''' could be garbage-collected.
    ''' </summary>
    Public Sub InitAudioSyncs()
        _mySyncProcMix = New SYNCPROC(AddressOf OutroSyncProc)
        _mySyncProc = New SYNCPROC(AddressOf EndSyncProc)
        _mySyncProcChannelFree = New SYNCPROC(AddressOf Sync_Channel_Free)
        _mySyncProcStall = New SYNCPROC(AddressOf SyncChannelStall)
    End Sub

    ''' <summary>
    ''' Bound to _mySyncProcMix. It lets the next item start at the outro point, ahead of the
    ''' end-of-stream sync.
    ''' </summary>
    Public Sub OutroSyncProc(handle As Integer, channel As Integer, data As Integer,
                             user As IntPtr)
        _logger.Debug("Zone {0}, OutroSyncProc callback for channel {1}", ZoneId, channel)

        If Not HasChannelMixed(channel) Then
            SyncStartNextItem()
        Else
            ' Normal when another sync for the same channel already started the next item.
            _logger.Debug("Zone {0}, OutroSyncProc callback for channel {1}, but the mix flag has already been removed, so not starting the next item", ZoneId, channel)
        End If
    End Sub

    ''' <summary>
    ''' Bound to _mySyncProcChannelFree. The user pointer is read back as the slot index, 0 or 1,
    ''' into _fs and _audioChannelHandle.
    ''' </summary>
    Public Sub Sync_Channel_Free(handle As Integer, channel As Integer, data As Integer, user As IntPtr)
        _logger.Debug("Zone {0}, SyncChannelFree callback for channel {1}", ZoneId, channel)

        Dim slotIndex As Integer = user.ToInt32

        ' Clearing the slot makes GetValidAudioHandle open a fresh file stream the next time this
        ' slot is used, because it only opens when _fs(index) is Nothing.
        _fs(slotIndex) = Nothing
        _audioChannelHandle(slotIndex) = Nothing

        ' Dropping the entry keeps tmrAGC_Tick from reading a freed channel's effect. It also
        ' stops a later Add with the same handle value from throwing on a duplicate key.
        If _agcHandles.ContainsKey(channel) Then
            _agcHandles.Remove(channel)
        End If

        'Should also remove the fx from the stream here too
        ' for now we just reset the channel and the structure has to edit it
        If channel = _exactHandle Then
            _exactHandle = Nothing
        End If

        ' A channel freed before any other sync fired still advances the playlist once.
        If Not HasChannelMixed(channel) Then
            SyncStartNextItem()
        End If
    End Sub

    Private Delegate Sub ButtonStatusCallback(bState As Boolean)
    ''' <summary>
    ''' Does nothing at all while tmrEnableButton is running. Otherwise it marshals onto the UI
    ''' thread when needed, and invoke failures are ignored.
    ''' </summary>
    Private Sub btnNextEnable(bState As Boolean)
        'DeckMediaNexItem.enabled should be false when playing a song and disabled in break
        If Not tmrEnableButton.Enabled Then   ' This mightsend false wrongly
            If btnNext.InvokeRequired Then
                Dim d As New ButtonStatusCallback(AddressOf btnNextEnable)
                Try
                    Invoke(d, bState)
                Catch ex As Exception

                End Try
            Else
                btnNext.Enabled = bState
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marshals onto the UI thread when needed; invoke failures are ignored.
    ''' </summary>
    Private Sub btnPlayPauseEnable(bState As Boolean)
        If btnPlay.InvokeRequired Then
            Dim d As New ButtonStatusCallback(AddressOf btnPlayPauseEnable)
            Try
                Invoke(d, bState)
            Catch ex As Exception

            End Try
        Else
            btnPlay.Enabled = bState
        End If
    End Sub

    ''' <summary>
    ''' Marshals onto the UI thread when needed before setting btnStop.Enabled; invoke failures are
    ''' ignored.
    ''' </summary>
    Private Sub btnStopEnable(bState As Boolean)
        If btnNext.InvokeRequired Then
            Dim d As New ButtonStatusCallback(AddressOf btnStopEnable)
            Try
                Invoke(d, bState)
            Catch ex As Exception

            End Try
        Else
            btnStop.Enabled = bState
        End If
    End Sub

    ''' <summary>
    ''' An index of -1 means no slot has been used yet, so there is nothing to fade.
    ''' </summary>
    Private Sub FadeAndPlay()
        If _playerHandleIndex <> -1 Then
            Try
                ' A volume target of -1 fades the channel out over 2000 ms and has BASS stop it
                ' when the slide ends.
                Bass.BASS_ChannelSlideAttribute(_audioChannelHandle(_playerHandleIndex),
                                                BASSAttribute.BASS_ATTRIB_VOL, -1, 2000)
                ' The next item is queued at once, so it starts while the current one is still
                ' fading.
                SyncStartNextItem()
            Catch ex As Exception
                _logger.Error(ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing on any I/O failure instead of throwing. Only a missing name throws, and VB
    ''' string comparison treats Nothing and "" alike, so both are rejected. The caller owns and
    ''' disposes the returned stream.
    ''' </summary>
    Private Function Get_File_Stream(filename As String) As Stream
        _logger.Debug("GetFileStream: Zone {0}, return a stream for {1}", ZoneId, filename)

        If filename = Nothing Then Throw New ArgumentNullException("No filename or an empty filename was specified")

        If Not My.Settings.Buffer_Audio_To_Memory Then
            Try
                _logger.Debug("GetFileStream: Zone {0}, return a filestream for {1}", ZoneId, filename)
                ' FileShare.Read lets other readers open the same file while it plays.
                Return (New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read))
            Catch ex As IOException
                _logger.Error(ex)
                Return Nothing
            Catch ex As ObjectDisposedException
                _logger.Error(ex)
                Return Nothing
            Catch ex As Exception
                _logger.Error(ex)
                Return Nothing
            End Try
        Else

            ' Cache hit: the prefetched bytes are copied out with ToArray, then the cache is
            ' closed and cleared so it serves one request only. A second request for the same file
            ' reads from disk.
            If filename = _cachedFilename Then
                Try
                    _logger.Debug("GetFileStream: Zone {0} already has a cache of the next item, return a memorystream for {1}", ZoneId, filename)
                    Dim newStream As New MemoryStream(_nextItemCache.ToArray)
                    _nextItemCache.Close()
                    _nextItemCache = Nothing
                    ' Empty names throw at the top, so this reset value cannot match a later
                    ' request.
                    _cachedFilename = String.Empty
                    Return newStream
                Catch ex As Exception
                    _logger.Error(ex)
                    Return Nothing
                End Try
            Else
                Try
                    _logger.Debug("GetFileStream: Zone {0} set for caching, but file is not cached, will cache now and return a memorystream for {1}", ZoneId, filename)
                    ' Cache miss: the whole file is read into memory on the calling thread before
                    ' the stream is returned.
                    Return (New MemoryStream(System.IO.File.ReadAllBytes(filename)))
                Catch ex As Exception
                    _logger.Error(ex)
                    Return Nothing
                End Try
            End If
        End If
    End Function

    ''' <summary>
    ''' Threshold is the compressor threshold in dB. If BASS refuses the effect the failure is
    ''' logged and the channel plays uncompressed.
    ''' </summary>
    Private Sub setupFxCompressor(AudioHandle As Integer, Threshold As Double)
        _logger.Debug("Zone {0} creating compressor DSP on handle {1} with a threshold of {2}", ZoneId, AudioHandle, Threshold)

        Dim loCompressor As Integer

        'Check version of ! BassFx
        BassFx.BASS_FX_GetVersion()

        'Set the effect, not that this can be done on a handle channel whether is be a decode, stream or what ever
        loCompressor = Bass.BASS_ChannelSetFX(AudioHandle, BASSFXType.BASS_FX_BFX_COMPRESSOR2, 9)

        If loCompressor <> 0 Then
            Dim lCompressor As New BASS_BFX_COMPRESSOR2

            'Setup the DSP with the parameters that Bass normally uses but calibrated to RMS to EBU compliance figures
            lCompressor.fThreshold = CSng(Threshold)
            ' Attack and release are in milliseconds, and the ratio is 5:1.
            lCompressor.fAttack = 5.0F
            lCompressor.fRelease = 400.0F
            lCompressor.fRatio = 5.0F
            ' Sets fGain to the make-up gain that brings the compressed output back toward 0 dB,
            ' derived from the threshold and ratio.
            lCompressor.Calculate0dBGain()
            _logger.Info("Compressor added with final gain of {0:00.0}dB", lCompressor.fGain)


            'Create the DSP 
            Bass.BASS_FXSetParameters(loCompressor, lCompressor)
        Else
            _logger.Fatal("Zone {2} Unable to initiate Compressor on zone {0}, with error {1}", ZoneId, CommonAudioFunctions.BASS_GetErrorDescription(Bass.BASS_ErrorGetCode), ZoneId)
        End If
    End Sub

    ''' <summary>
    ''' Target is in dB and is converted to linear amplitude. For example, -20 dB gives 10^(-1) =
    ''' 0.1, and -6 dB gives about 0.501. Does nothing when AGC is deactivated.
    ''' </summary>
    Private Sub setupFxAGCGainController(audioHandle As Integer, target As Double)
        'Adds a gain controller that keeps the audio at a target level
        If _zoneSettings.AGC_Aggression <> PlayerSettings.AGC_Agression.Deactivated Then
            Dim loDampAGC As Integer

            'Check version of ! BassFx
            BassFx.BASS_FX_GetVersion()

            Dim lDampAGC As New BASS_BFX_DAMP

            'Set the effect, not that this can be done on a handle channel whether is be a decode, stream or what ever
            loDampAGC = Bass.BASS_ChannelSetFX(audioHandle, BASSFXType.BASS_FX_BFX_DAMP, 10)

            If loDampAGC <> 0 Then
                Dim targetAdjusted As Double

                ' The preset fills the damp rates; an aggression value not listed here keeps the
                ' struct's defaults.
                Select Case _zoneSettings.AGC_Aggression
                    Case PlayerSettings.AGC_Agression.Soft      ' 2.5dB/sec 
                        lDampAGC.Preset_Soft()
                    Case PlayerSettings.AGC_Agression.Medium     '5dB/Sec
                        lDampAGC.Preset_Medium()
                    Case PlayerSettings.AGC_Agression.Hard     '15dB/Sec
                        lDampAGC.Preset_Hard()

                    Case PlayerSettings.AGC_Agression.VeryHard       '25dB/Sec
                        lDampAGC.Preset_Hard()

                End Select

                'Setup the DSP with the parameters that Bass normally uses but calibrated to RMS to EBU compliance figures
                targetAdjusted = 10 ^ (target / 20)
                lDampAGC.fTarget = CSng(targetAdjusted)

                ' DBToLevel(-40, 1.0) gives 0.01 linear. Quieter input is treated as silence and
                ' is not amplified.
                lDampAGC.fQuiet = CSng(Utils.DBToLevel(-40.0R, 1.0R))   ' Anything quieter than -40db we don't care about

                'Create the DSP 
                Bass.BASS_FXSetParameters(loDampAGC, lDampAGC)
                ' Dictionary.Add throws if this channel already has an AGC entry, so the AGC is
                ' added at most once per channel until Sync_Channel_Free removes it.
                _agcHandles.Add(audioHandle, loDampAGC)
            Else
                _logger.Fatal("Zone {2} Unable to initiate AGC on zone {0}, with error {1}", ZoneId, CommonAudioFunctions.BASS_GetErrorDescription(Bass.BASS_ErrorGetCode), ZoneId)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the gain the current item's AGC is applying.
    ''' </summary>
    Private Sub tmrAGC_Tick(sender As Object, e As EventArgs) Handles tmrAGC.Tick
        Dim fxHandle As Integer
        Dim damp As New BASS_BFX_DAMP
        ' Shows a value only when a slot is active, its channel has an AGC, and BASS returns the
        ' parameters. Linear fGain is shown in dB, so 2.0 shows as "6.0dB" and 0.5 as "-6.0dB".
        If _playerHandleIndex >= 0 AndAlso _agcHandles.TryGetValue(_audioChannelHandle(_playerHandleIndex), fxHandle) AndAlso Bass.BASS_FXGetParameters(fxHandle, damp) Then
            LabelGain.Text = String.Format("{0:0.0}dB", 20 * Math.Log10(damp.fGain))
        End If
    End Sub

    ''' <summary>
    ''' A Single argument selects this overload, which applies the value as a linear multiplier. At
    ''' priority 100 it runs before every other effect set in this class.
    ''' </summary>
    Private Sub setFXVolume(AudioHandle As Integer, Volume As Single)
        Dim loVolume As Integer

        'Check version of BassFx
        BassFx.BASS_FX_GetVersion()
        'Set the effect, not that this can be done on a handle channel whether is be a decode, stream or what ever
        loVolume = Bass.BASS_ChannelSetFX(AudioHandle, BASSFXType.BASS_FX_BFX_VOLUME, 100)

        Dim lVolume As New BASS_BFX_VOLUME

        If loVolume <> 0 Then
            lVolume.fVolume = Volume
            Bass.BASS_FXSetParameters(loVolume, lVolume)
        Else
            _logger.Fatal("Zone {2} Unable to initiate volume gain on zone {0}, with error {1}", ZoneId, CommonAudioFunctions.BASS_GetErrorDescription(Bass.BASS_ErrorGetCode), ZoneId)
        End If
    End Sub

    ''' <summary>
    ''' A Double argument selects this overload, which takes a dB offset. DBToLevel turns +6 dB into
    ''' about 1.995 and -6 dB into about 0.501. At priority 8 it runs last.
    ''' </summary>
    Private Sub setFXVolume(audioHandle As Integer, volume As Double)
        _logger.Debug("Zone {0} creating volume DSP on handle {1} with a offset gain of {2}", ZoneId, audioHandle, volume)

        Dim loVolume As Integer

        'Check version of BassFx
        BassFx.BASS_FX_GetVersion()

        loVolume = Bass.BASS_ChannelSetFX(audioHandle, BASSFXType.BASS_FX_BFX_VOLUME, 8)

        Dim lVolume As New BASS_BFX_VOLUME

        If loVolume <> 0 Then
            'Setup the DSP with the parameters that Bass normally uses but calibrated to RMS to EBU compliance figures
            lVolume.fVolume = CType(Utils.DBToLevel(volume, 1.0R), Single)
            Bass.BASS_FXSetParameters(loVolume, lVolume)
        Else
            _logger.Fatal("Zone {2} Unable to initiate volume gain on zone {0}, with error {1}", ZoneId, CommonAudioFunctions.BASS_GetErrorDescription(Bass.BASS_ErrorGetCode), ZoneId)
        End If
    End Sub

    ''' <summary>
    ''' Shared helper that records a play of songId in zoneId through DBRoutines.
    ''' </summary>
    Private Shared Sub LogSongAsPlayed(songId As Guid, zoneId As Guid)
        DBRoutines.LogSongPlayed(songId, zoneId)
    End Sub

    ''' <summary>
    ''' Alternates the two playback slots: -1 (nothing played yet) gives 0, 0 gives 1, and 1 gives
    ''' 0. Any other value falls through to the Integer default, 0.
    ''' </summary>
    Private Function Switch_Handle(currentIndex As Integer) As Integer
        Select Case currentIndex
            Case -1
                Return 0
            Case 0
                Return 1
            Case 1
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' False only when the schedule id is Guid.Empty and no channel has been manually selected. An
    ''' exception is logged and also counts as no schedule.
    ''' </summary>
    Private Function IsThereAnActiveSchedule() As Boolean
        Try
            Return Not (_currentScheduleId.Equals(Guid.Empty) AndAlso _manuallySelectedChannel = Nothing)
        Catch ex As Exception
            _logger.Error(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An empty playlist, or an exception while counting, gives False.
    ''' </summary>
    Private Function IsThereAnythingInThePlaylist() As Boolean
        Try
            Return _playlist.Count <> 0
        Catch ex As Exception
            _logger.Error(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Pops items from the head until one is scheduled and its file resolves. Skipped items are
    ''' discarded, not put back, and every pop increments _countItemsRemoved. For example, with
    ''' [unscheduled A, valid B], A is dropped, B is returned, and the counter rises by 2.
    ''' </summary>
    Private Function GetNextValidPlaylistItem() As WheelSpoke
        'Gets the next valid audio/video WheelSpoke 

        Dim playlistItem As WheelSpoke

        Do                                  ' Keep going around the playlist until either:
            '     a) A readable track is found, or
            '     b) No more tracks are left in the playlist

            Try
                ' Read outside the lock. An empty list is caught here and returns Nothing.
                playlistItem = _playlist(0)
            Catch ex As ArgumentOutOfRangeException
                _logger.Error("Unable to get the top item, it doesn't appear to exist!", ex)
                Return Nothing
            End Try

            SyncLock _playlist
                Try
                    _playlist.RemoveAt(0)
                Catch ex As ArgumentOutOfRangeException
                    _logger.Error(ex)
                End Try

                _countItemsRemoved += 1

            End SyncLock

            ' Resolve the real filename

            playlistItem.AudioFilename = FileLocator.Find_File(playlistItem.AudioFilename)

            ' In a Do...Loop While, Continue Do evaluates the loop condition, so skipping the last
            ' item ends the loop and the function returns Nothing.
            If Not playlistItem.isScheduled OrElse String.IsNullOrEmpty(playlistItem.AudioFilename) Then Continue Do
            Return playlistItem


        Loop While _playlist.Count <> 0

        Return Nothing
    End Function

    ''' <summary>
    ''' Opens the file into the slot only when the slot is empty, so an existing stream is reused.
    ''' BASS reads through the _myStreamCreateUser file procs, which receive the slot index as their
    ''' user value. The stream is decode-only with float samples, so it must be pulled by a mixer or
    ''' read directly. BASS returns 0 when creation fails.
    ''' </summary>
    Private Function GetValidAudioHandle(index As Integer, playlistItem As WheelSpoke) As Integer

        If _fs(index) Is Nothing Then _fs(index) = EncryptionTools.OpenFileStream(playlistItem.AudioFilename)

        ' Create the stream
        If My.Settings.AsyncFileReading Then
            ' When async reading is on, this overload also prescans the file; BASS_ASYNCFILE has
            ' BASS read the file on a background thread.
            Return Bass.BASS_StreamCreateFileUser(
                BASSStreamSystem.STREAMFILE_NOBUFFER, BASSFlag.BASS_STREAM_PRESCAN Or BASSFlag.BASS_SAMPLE_FLOAT Or BASSFlag.BASS_STREAM_DECODE Or BASSFlag.BASS_ASYNCFILE,
                _myStreamCreateUser, New IntPtr(index))
        Else
            Return Bass.BASS_StreamCreateFileUser(BASSStreamSystem.STREAMFILE_NOBUFFER, BASSFlag.BASS_SAMPLE_FLOAT Or BASSFlag.BASS_STREAM_DECODE,
                _myStreamCreateUser, New IntPtr(index))
        End If
    End Function

    ''' <summary>
    ''' Same as the WheelSpoke overload but takes the filename directly and never prescans.
    ''' </summary>
    Private Function GetValidAudioHandle(index As Integer, filename As String) As Integer

        If _fs(index) Is Nothing Then _fs(index) = EncryptionTools.OpenFileStream(filename)

        ' Create the stream
        If My.Settings.AsyncFileReading Then
            Return Bass.BASS_StreamCreateFileUser(BASSStreamSystem.STREAMFILE_NOBUFFER,
                                                  BASSFlag.BASS_SAMPLE_FLOAT Or BASSFlag.BASS_STREAM_DECODE Or BASSFlag.BASS_ASYNCFILE,
                                                  _myStreamCreateUser,
                                                  New IntPtr(index))
        Else
            Return Bass.BASS_StreamCreateFileUser(BASSStreamSystem.STREAMFILE_NOBUFFER,
                                                  BASSFlag.BASS_SAMPLE_FLOAT Or BASSFlag.BASS_STREAM_DECODE,
                                                  _myStreamCreateUser,
                                                  New IntPtr(index))
        End If
    End Function

    ''' <summary>
    ''' Both flags are cleared before the next item is queued, so the queued attempt sees them
    ''' reset.
    ''' </summary>
    Private Sub PlaybackStartError(errorString As String)
        _logger.Error("There was an issue starting playback in zone {0}.  The error returned was: {1}", ZoneId, errorString)
        _logger.Error("  ** Starting thread to try playing the next item in the playlist")

        _inStartPlayback = False
        _haltTimer = False

        ' Start it on another thread to avoid a StackOverflowException which can occur if no items are found
        ' and SchedulerStartNextItem() keeps calling itself.
        SyncStartNextItem()
    End Sub

End Class
End Namespace
