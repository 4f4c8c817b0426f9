' Runs one audio zone inside a WinForms user control: it builds the zone's output mixer and routes
' it to an ASIO or WASAPI device, starts a background scheduling thread, and drives the progress,
' position and peak meter displays from timers. Playback can be stopped or restarted from the UI
' or through the public API methods. A manual override sets an expiry time for a chosen playlist.
' Audio files reach BASS either through user file procedures indexed into a shared stream array or
' as whole byte arrays. Init must run before the timers do useful work, and Disposed shuts the
' timers, scheduler and mixer down.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Dapper
Imports FileHelpers
Imports Infragistics.Win.UltraWinProgressBar
Imports Newtonsoft.Json
Imports NLog
Imports Quartz
Imports TenTec.Windows.iGridLib
Imports Un4seen.Bass
Imports Un4seen.Bass.AddOn.Enc
Imports Un4seen.Bass.AddOn.Mix
Imports Un4seen.Bass.AddOn.Sfx
Imports Un4seen.Bass.AddOn.Tags
Imports Un4seen.Bass.AddOn.Vst
Imports Un4seen.Bass.Misc

Namespace Zone_Player
Partial Public Class ZonePlayer
    Inherits UserControl

    ''' <summary>
    ''' Shows the scheduling progress bar and records the fallback music channel, then wakes the
    ''' scheduling thread so it can fill the playlist.
    ''' </summary>
    Private Sub FillEmptySchedule(defaultMusicChannelId As Guid)

        ' show the scheduling bar
        TableLayoutPanel1.RowStyles(4).Height = 20
        UltraProgressScheduling.Visible = True

        'reset
        UltraProgressScheduling.Maximum = _playlist.Count
        ' The bar's maximum is the playlist length at this moment, so progress counts items
        ' against that snapshot.
        UltraProgressScheduling.Value = 0

        _defaultSchedulingChannelId = defaultMusicChannelId

        ' The wait handle is signalled only when the scheduler is idle; if signalling fails, the
        ' error is logged and the scheduler stays asleep until its own timing wakes it.
        If Not _schedulerRunning Then
            Try
                _schedulerSleep.Set()
            Catch ex As Exception
                _logger.Error(ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Empties the playlist so the scheduler refills it from the manually chosen channel, and sets
    ''' the time until which that choice holds.
    ''' </summary>
    Private Sub ManualTimeSet(minutes As Integer)
        _logger.Info("Manual Override: Zone {0}, User has overridden playlist for {1} minutes", ZoneId, minutes)
        _playlist.Clear()
        ' AddMinutes throws if the result falls outside the DateTime range; the expiry then keeps
        ' its previous value, which the set list click resets to Date.MinValue.
        Try
            _manuallySelectedExpiry = DateTime.Now.AddMinutes(minutes)
            _logger.Debug("Manual Override: Zone {0}, manually selected playlist will run until {1}", ZoneId, _manuallySelectedExpiry)
        Catch ex As ArgumentOutOfRangeException
            _logger.Error(ex)
        End Try
        ' The time chooser closes whether or not the expiry could be set.
        PopupTimeChooser.Close()
    End Sub

    Private Sub Button_15Minutes_Click(sender As Object, e As EventArgs) Handles Button_15Minutes.Click, Button15Minutes.Click
        ManualTimeSet(15)
    End Sub

    Private Sub Button_30Minutes_Click(sender As Object, e As EventArgs) Handles Button_30Minutes.Click, Button30Minutes.Click
        ManualTimeSet(30)
    End Sub

    Private Sub Button_60Minutes_Click(sender As Object, e As EventArgs) Handles Button_60Minutes.Click, Button1Hour.Click
        ManualTimeSet(60)
    End Sub

    Private Sub Button_ChangeUntilNextSchedule_Click(sender As Object, e As EventArgs) Handles Button_ChangeUntilNextSchedule.Click
        ' 720 minutes keeps the manual choice for twelve hours from now.
        ManualTimeSet(720)
    End Sub

    ''' <summary>
    ''' The Set button beside the date editor keeps the chosen playlist until the chosen date and
    ''' time.
    ''' </summary>
    Private Sub UltraDateTimeChannelEnd_EditorButtonClick(sender As Object, e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles UltraDateTimeChannelEnd.EditorButtonClick
        ' The gap to the chosen date is rounded to whole minutes; for example, a target 90.6
        ' minutes ahead becomes 91. A date already past gives a negative count, so the expiry
        ' lands in the past.
        ManualTimeSet(CInt((UltraDateTimeChannelEnd.DateTime - DateTime.Now).TotalMinutes))
    End Sub

    ''' <summary>
    ''' Releases both deck channels and the zone's output mixer, so the zone makes no sound until
    ''' its output is built again; the display then shows a stopped state.
    ''' </summary>
    Public Sub Stop_Player_Immediately()

        ' stop the current playback (some fade out DSP effect would be preferrable, instead of just stopping if someone does not like this)
        If _audioChannelHandle(0) <> 0 Then Bass.BASS_StreamFree(_audioChannelHandle(0))
        If _audioChannelHandle(1) <> 0 Then Bass.BASS_StreamFree(_audioChannelHandle(1))
        ' Freeing the mixer also stops the device routing and peak meter that read from it.
        Bass.BASS_StreamFree(_outputMixerHandle)

        UpdateProgressBarPosition(0)
        UpdateProgressBarText("WARNING: Output stopped")
        UpdatePositionLabel(Utils.FixTimespan(0, "MMSSF"))

        ' Reset status controls
        btnPlayPauseEnable(True)
        btnNextEnable(False)
        btnStopEnable(False)
    End Sub

    ''' <summary>
    ''' Stops whatever the API has tracked in the current handle list, leaving the mixer in place.
    ''' </summary>
    Public Sub API_StopPlayer()
        ' The handles are copied and the shared list cleared first, so the loop frees a private
        ' copy and the list is already empty when each stream is released.
        Dim handlesToFree As New List(Of Integer)
        handlesToFree.AddRange(_currentHandles)
        _currentHandles.Clear()
        For Each item In handlesToFree
            Bass.BASS_StreamFree(item)
        Next

        UpdateProgressBarPosition(0)
        UpdateProgressBarText("WARNING: Output stopped via API")
        UpdatePositionLabel(Utils.FixTimespan(0, "MMSSF"))

        ' Reset status controls
        btnPlayPauseEnable(True)
        btnNextEnable(False)
        btnStopEnable(False)
    End Sub

    ''' <summary>
    ''' Clears the forced stop flag that StopPlayback sets, then starts the next item right away.
    ''' </summary>
    Public Sub API_StartPlayer()
        _stopForced = False
        _logger.Info("API user has started playback for zone {0}", ZoneId)

        ' start an item now
        SyncStartNextItem()
    End Sub

    ''' <summary>
    ''' The log records the title shown on the progress bar as the item being skipped.
    ''' </summary>
    Public Sub API_Next()
        _logger.Info("API user has activated the next command '{0}' from zone {1}", ProgressBarAudio.Text, ZoneId)

        ' Next stays disabled until tmrEnableButton ticks once, which limits how fast skips can be
        ' requested.
        btnNextEnable(False)

        ' delay the re-enabling of the button
        tmrEnableButton.Enabled = True

        ' The tracked handles are cleared before the crossfade so FadeAndPlay starts from an empty
        ' list.
        _currentHandles.Clear()
        FadeAndPlay()
    End Sub

    ''' <summary>
    ''' Shuts the zone down in order: timers first so no tick runs on freed handles, then the
    ''' scheduler, then the VST effect and the mixer.
    ''' </summary>
    Private Sub ZonePlayer_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        _logger.Debug("Disposing zone {0}", ZoneId)

        ' stop time scale timer
        tmrSchedule.Enabled = False
        tmrUpdateDisplay.Enabled = False
        tmrExactMessagePlayer.Enabled = False
        tmrReloadExactList.Enabled = False

        _currentHandles.Clear()
        _playlist.Clear()
        ' Setting the quit flag and then signalling the wait handle lets a sleeping scheduler wake
        ' up and see the flag.
        _quitScheduler = True
        _schedulerSleep.Set()
        ' The abort flag is set only while the thread state is Running; a thread that is waiting
        ' or already stopped does not get it.
        If _scheduleThread IsNot Nothing AndAlso _scheduleThread.ThreadState = ThreadState.Running Then
            _threadAbort = True
        End If

        ' Clean up VST plugin
        If _vstHandle <> 0 Then BassVst.BASS_VST_ChannelRemoveDSP(_outputMixerHandle, _vstHandle)

        ' Clean up the player
        Bass.BASS_StreamFree(_outputMixerHandle)
    End Sub

    ''' <summary>
    ''' Nothing runs in the designer. Otherwise the layout fills the control, the playlist grid gets
    ''' its columns, and the start delay is set before the exact message timers begin.
    ''' </summary>
    Private Sub ZonePlayer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DesignMode Then Return

        TableLayoutPanel1.Dock = DockStyle.Fill

        configurePlaylistGrid()
        SetInitialDelay()

        ' An unnamed thread has a Name of Nothing, which VB treats as equal to String.Empty. A
        ' thread can be named only once, so a failed rename is swallowed.
        If Thread.CurrentThread.Name = String.Empty Then
            Try
                Thread.CurrentThread.Name = $"Thread Zone Player {ZoneId}"
            Catch
            End Try
        End If

        tmrExactMessagePlayer.Enabled = True
        tmrReloadExactList.Enabled = True
    End Sub

    ''' <summary>
    ''' Staggers each zone's scheduling so zones do not all start together; tmrSchedule_Tick does
    ''' nothing until _blockedUntil has passed.
    ''' </summary>
    Private Sub SetInitialDelay()
        'to stop all the threads starting at the same time
        ' delay start by 10 seconds per zone number

        Dim offset = _zoneSettings.Zone_Number

        ' Zone 1 starts at once, and zone 3 waits (3 - 1) * 10 = 20 seconds.
        _initialScheduleDelay = (offset - 1) * 10
        _blockedUntil = Now.AddSeconds(_initialScheduleDelay)
        _logger.Info("Zone {0} has an intital delay of {1} seconds", ZoneId, _initialScheduleDelay)
    End Sub

    ''' <summary>
    ''' A true argument fades both deck channels to silence over 3000 ms while an override plays;
    ''' false clears the halt and starts the next item.
    ''' </summary>
    Private Sub FadeMasterMixer(bFadeOut As Boolean)
        Try
            If bFadeOut Then
                ' Fade out
                ' also prevent the timer_Tick event from doing anything
                _logger.Info("Zone {0}, FadeMasterMixer:: Begin Fade", ZoneId)
                ' The halt flag is set before the slide begins, so timer code that checks it stops
                ' acting while the fade runs.
                _halt = True
                Bass.BASS_ChannelSlideAttribute(_audioChannelHandle(0), BASSAttribute.BASS_ATTRIB_VOL, 0, 3000)
                Bass.BASS_ChannelSlideAttribute(_audioChannelHandle(1), BASSAttribute.BASS_ATTRIB_VOL, 0, 3000)
                UpdateProgressBarText("INFO: Override player active!")
            Else
                _logger.Info("Zone {0}, FadeMasterMixer:: End Fade", ZoneId)
                ' Resuming clears the tracked handles, then starts a fresh item rather than going
                ' back to the faded ones.
                _halt = False
                UpdateProgressBarText("")
                ' resume normal playing
                _currentHandles.Clear()
                SyncStartNextItem()
            End If
        Catch Ex As Exception
            _logger.Info("ZonePlayer Error, FadeMasterMixer, " & Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Picking a set stores its channel as the manual choice and opens the time chooser, where
    ''' ManualTimeSet sets how long it lasts.
    ''' </summary>
    Private Sub iGridSetList_CellClick(sender As Object, e As iGCellClickEventArgs) Handles iGridSetList.CellClick
        Try
            ' Column 0 is the hidden Id column from configureSetGrid; an empty cell falls back to
            ' a default Guid instead of throwing on the cast.
            Dim channel_id = If(CType(iGridSetList.Cells(e.RowIndex, 0).Value, Guid?), New Guid())
            lblSetTitle.Text = CType(iGridSetList.Cells(e.RowIndex, 1).Value, String)

            PopupSetList.Close()

            ' clear the old selected time
            _manuallySelectedExpiry = Date.MinValue
            ' The expiry is reset before the new channel is stored, so the previous override's
            ' time cannot carry over to this choice.
            _manuallySelectedChannel = channel_id

            ' The chooser opens only if it is not already showing, so repeated clicks do not
            ' reposition it.
            If Not PopupTimeChooser.IsDisplayed Then
                PopupTimeChooser.PreferredDropDownSize = New Size(400, 400)
                PopupTimeChooser.Show()
            End If
        Catch ex As Exception
            _logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the shared WASAPI device for this zone's endpoint and plugs the given channel into the
    ''' device-wide mixer kept for that endpoint.
    ''' </summary>
    Private Function Init_WASAPI_Output(channel As Integer) As Boolean

        _logger.Debug("Setting up zone {0} output to use a WASAPI device", ZoneId)

        ' initiaize the WASAPI device
        Dim outputStarted = DefaultOutput.Init_Output(_zoneSettings.Endpoint_Device, _playerHwnd)

        ' The device must start first, because its mixer entry is looked up only after Init_Output
        ' succeeds.
        If Not outputStarted Then
            _logger.Error("Unable to init the WASAPI output")
            Return False
        Else
            Dim WasapiMixer = 0
            Try
                ' A failed lookup for the endpoint is logged and reported as False.
                WasapiMixer = DefaultOutput.OutputMixers.Item(_zoneSettings.Endpoint_Device)
            Catch ex As Exception
                _logger.Error(ex)
                Return False
            End Try

            ' With BASS_MIXER_DOWNMIX, a stereo zone feeding a mono device mixer, or the reverse,
            ' is matched to the device mixer's channel count.
            Dim bResult = BassMix.BASS_Mixer_StreamAddChannel(WasapiMixer, channel, BASSFlag.BASS_MIXER_DOWNMIX)
            If Not bResult Then
                _logger.Error("Error adding mixing channel to WASAPI mixer, error: {0}", BASS_GetErrorDescription(Bass.BASS_ErrorGetCode()))
                Return False
            End If

            Return True
        End If

    End Function

    Private Function Init_ASIO_Output(channel As Integer) As Boolean

        _logger.Debug("Setting up zone {0} output to use a ASIO device, with routing flags {1}", ZoneId, _zoneSettings.Flags)

        ' Routing to the ASIO channels follows the zone's Flags setting, and the result of that
        ' call is returned unchanged.
        Return ASIO_Output.EnableASIOOutputChannel(_zoneSettings.Endpoint_Device, channel, _zoneSettings.Flags)

    End Function

    Public Property ZoneId As Guid

    ''' <summary>
    ''' Builds the whole zone in order: settings, set grid, audio syncs, output mixer and device,
    ''' then the scheduler thread and the timers. Missing settings stop it before any audio object
    ''' exists.
    ''' </summary>
    Private Sub InitPlayer()
        If DesignMode Then Return

        If Not LoadSettings() Then
            _logger.Error("Zone {0}, no settings were found, the player is not initialised", ZoneId)
            Return
        End If

        _logger.Info($"Zone {_zoneSettings.Zone_Number}, Initialize player")

        lblChannelInfo.Text = _zoneSettings.Name

        Me.configureSetGrid()

        ' The syncs are set up before the output so they are ready before anything can play.
        InitAudioSyncs()

        ' Do not start playing a channel yet!
        _playerHandleIndex = -1
        ' _playerHandleIndex is -1 here, and the display timer indexes arrays with it, so this
        ' halt flag must stay set until a real deck index exists.
        _haltTimer = True

        UpdateProgressBarText(String.Empty)

        ' create a new blank mixer
        ' We want the mixer to run even though it is silent so it can act as the master clock for all the slave channels
        _playerHwnd = Me.Handle

        ' The window handle must be stored before this call, because WASAPI output setup passes
        ' _playerHwnd to the device.
        InitAudioOutput()

        ' As a background thread the scheduler does not keep the process alive, and below normal
        ' priority keeps it behind the UI and audio work.
        _scheduleThread = New Thread(AddressOf Me.ThreadedScheduler) With {
                .IsBackground = True,
                .Priority = ThreadPriority.BelowNormal,
                .Name = $"Zone {_zoneSettings.Zone_Number} Scheduling Thread"
            }
        Try
            _scheduleThread.Start()
        Catch ex As Exception
            _logger.Error(ex)
        End Try

        ' Enable player controls
        btnStop.Enabled = True

        ' The display timer starts now but returns at once while _haltTimer is set.
        tmrUpdateDisplay.Enabled = True
        tmrSchedule.Enabled = True
        IsActive = True
    End Sub

    ''' <summary>
    ''' Creates the zone's decoding output mixer at the configured rate, changing rate and sample
    ''' format when an ASIO device needs it, then attaches it to the device and the peak meter.
    ''' </summary>
    Private Sub InitAudioOutput()

        ' The file procedure delegates are kept in a field so the garbage collector does not
        ' collect them while native BASS code still calls them.
        _myStreamCreateUser = New BASS_FILEPROCS(AddressOf MyFileProcUserClose,
                                                 AddressOf MyFileProcUserLength,
                                                 AddressOf MyFileProcUserRead,
                                                 AddressOf MyFileProcUserSeek)

        _logger.Info($"Zone: {_zoneSettings.Zone_Number}, initialize audio output")

        Dim channel_count = 2
        If _zoneSettings.Mono Then channel_count = 1

        Dim sr = Convert.ToDouble(SampleRate)
        ' NONSTOP keeps the mixer producing silence when it has no inputs, so it can serve as the
        ' master clock. DECODE makes it a source that the device output pulls from, not something
        ' that plays by itself.
        Dim flags As BASSFlag = BASSFlag.BASS_MIXER_NONSTOP Or BASSFlag.BASS_STREAM_DECODE Or _
             BASSFlag.BASS_SAMPLE_FLOAT

        If _zoneSettings.Endpoint_Type = PlayerSettings.SoundcardType.ASIO Then ' currently only supports the master ASIO channel
            ' For ASIO, an unsupported rate is replaced by the device's default rate, so the mixer
            ' always runs at a rate the device accepts.
            Dim rateSupported = ASIO_Output.CheckDeviceSamplerate(_zoneSettings.Endpoint_Device, sr)

            If Not rateSupported Then
                ' change the SR
                sr = ASIO_Output.GetDeviceDefaultSamplerate(_zoneSettings.Endpoint_Device)
            End If

            Dim floatSupported = ASIO_Output.CheckDeviceSupportsFloatingPt(_zoneSettings.Endpoint_Device)

            ' Without float support, SAMPLE_FLOAT is left out and the mixer produces integer
            ' samples.
            If Not floatSupported Then
                ' change the output mixer
                flags = BASSFlag.BASS_MIXER_NONSTOP Or BASSFlag.BASS_STREAM_DECODE
            End If
        End If

        ' create our output mixer
        _outputMixerHandle = BassMix.BASS_Mixer_StreamCreate(Convert.ToInt32(sr), channel_count, flags)
        ' A zero handle means creation failed; the method returns before routing, panning or
        ' metering touch it.
        If _outputMixerHandle = 0 Then
            _logger.Error("Unable to create zone player output mixer, error: {0}", BASS_GetErrorDescription(Bass.BASS_ErrorGetCode()))
            Return
        End If
        _logger.Debug("Zone: {0}, output mixer: {1}, Freq: {2}, Chans: {3}", _zoneSettings.Zone_Number, _outputMixerHandle, SampleRate, channel_count)

        ' The shared table is indexed relative to this machine's first zone; for example, with a
        ' start zone of 5, zone 7 is stored in slot 2.
        ZoneMixerHandle(_zoneSettings.Zone_Number - Machine_Get_Start_Zone()) = _outputMixerHandle

        ' Panning is applied only to stereo output, and only when it is not zero.
        If Not _zoneSettings.Mono Then
            If Not _zoneSettings.Panning.Equals(0) Then
                ' set the panning, apply to the master output channel
                Bass.BASS_ChannelSetAttribute(_outputMixerHandle, BASSAttribute.BASS_ATTRIB_PAN, _zoneSettings.Panning)
            End If
        End If


        ' Any other endpoint type leaves the mixer unrouted to a device.
        Select Case _zoneSettings.Endpoint_Type
            Case PlayerSettings.SoundcardType.ASIO
                Init_ASIO_Output(_outputMixerHandle)
            Case PlayerSettings.SoundcardType.WASAPI
                Init_WASAPI_Output(_outputMixerHandle)
        End Select

        ' The meter reads levels from the output mixer and reports every 0.06 seconds as peak
        ' values, not RMS.
        _dspPeakLevelMeter = New DSP_PeakLevelMeter(_outputMixerHandle, 1) With {.UpdateTime = 0.06F, .CalcRMS = False}
        _dspPeakLevelMeter.Start()
    End Sub

    ''' <summary>
    ''' Copies the left and right dBV levels into the meter controls each time the meter reports.
    ''' </summary>
    Private Sub _dspPeakLevelMeter_Notification(sender As Object, e As EventArgs) Handles _dspPeakLevelMeter.Notification
        PeakMeterLeft.ValueDB = _dspPeakLevelMeter.LevelL_dBV
        PeakMeterRight.ValueDB = _dspPeakLevelMeter.LevelR_dBV
    End Sub

    ''' <summary>
    ''' Splits the meter panel evenly between the channels, falling back to two when settings are
    ''' not loaded yet.
    ''' </summary>
    Private Sub panelVUs_SizeChanged(sender As Object, e As EventArgs) Handles panelVUs.SizeChanged
        Dim channels = 2

        If _zoneSettings IsNot Nothing Then
            If _zoneSettings.Mono Then
                channels = 1
            End If
        End If

        ' A 301-pixel panel in stereo gives CInt(150.5), which rounds to the even value 150, so
        ' each meter is 150 wide and the right one starts at x = 150.
        Dim newsize As New Size(CInt(panelVUs.Width / channels), panelVUs.Height)

        Select Case channels
            Case 2
                PeakMeterLeft.Size = newsize
                PeakMeterLeft.Left = 0
                PeakMeterLeft.Top = 0

                PeakMeterRight.Size = newsize
                PeakMeterRight.Left = newsize.Width
                PeakMeterRight.Top = 0

                PeakMeterLeft.Visible = True
                PeakMeterRight.Visible = True

            Case 1
                PeakMeterLeft.Size = newsize
                PeakMeterLeft.Top = 0
                PeakMeterLeft.Left = 0

                PeakMeterRight.Visible = False
        End Select

    End Sub

    ''' <summary>
    ''' Asks for confirmation before stopping. Unlike Stop_Player_Immediately, it frees only the two
    ''' deck channels, so the output mixer and device keep running silently.
    ''' </summary>
    Private Sub StopPlayback()

        Dim answer = MessageBox.Show(Me, $"Stop audio on zone '{_zoneSettings.Name} ({_zoneSettings.Name})'?", "Stop zone?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

        If answer = DialogResult.Yes Then
            ' The forced stop flag stays set until API_StartPlayer clears it, and halting the
            ' timer stops updates to the position display.
            _stopForced = True
            _haltTimer = True

            ' stop the current playback (some fade out DSP effect would be preferable, instead of just stopping if someone does not like this)
            If _audioChannelHandle(0) <> 0 Then Bass.BASS_StreamFree(_audioChannelHandle(0))
            If _audioChannelHandle(1) <> 0 Then Bass.BASS_StreamFree(_audioChannelHandle(1))

            UpdateProgressBarPosition(0)
            UpdateProgressBarText("WARNING: Output stopped by user")
            UpdatePositionLabel(Utils.FixTimespan(0, "MMSSF"))

            'Reset status controls
            btnPlayPauseEnable(True)
            btnNextEnable(False)
            btnStopEnable(False)
        End If

    End Sub

    ''' <summary>
    ''' A one-shot delay: the timer turns itself off, then enables Next again after API_Next
    ''' disabled it.
    ''' </summary>
    Private Sub tmrEnableButton_Tick(sender As Object, e As EventArgs) Handles tmrEnableButton.Tick
        tmrEnableButton.Enabled = False
        btnNextEnable(True)
    End Sub

    Private Sub tmrSchedule_Tick(sender As Object, e As EventArgs) Handles tmrSchedule.Tick
        ' Timed events are checked only after the per-zone start delay from SetInitialDelay has
        ' passed.
        If Now > _blockedUntil Then
            CheckTimedEvents()
        End If
    End Sub

    Private Sub tmrUpdateDisplay_Tick(sender As Object, e As EventArgs) Handles tmrUpdateDisplay.Tick

        ' This return also guards the index: while _playerHandleIndex is -1, the array reads below
        ' would throw.
        If _haltTimer Then Exit Sub

        ' Get the current playing channel status
        If BassMix.BASS_Mixer_ChannelIsActive(_audioChannelHandle(_playerHandleIndex)) = BASSActive.BASS_ACTIVE_PLAYING Then

            ' get the playback position
            Dim pos = BassMix.BASS_Mixer_ChannelGetPosition(_audioChannelHandle(_playerHandleIndex), BASSMode.BASS_POS_BYTES)
            Dim PosSec = Bass.BASS_ChannelBytes2Seconds(_audioChannelHandle(_playerHandleIndex), pos)
            UpdateProgressBarPosition(PosSec)

            'update total time
            Dim remaining = (_mixPosition(_playerHandleIndex) - Bass.BASS_ChannelBytes2Seconds(_audioChannelHandle(_playerHandleIndex), pos))

            ' The remaining time is the deck's mix point in seconds minus its current position; a
            ' mix point of 180 s at 30 s shows 150 s. Zero or below leaves the label unchanged.
            If remaining > 0 Then
                UpdatePositionLabel(Utils.FixTimespan(remaining, "MMSS"))
            End If


        End If
    End Sub

    ''' <summary>
    ''' Returns False when no settings exist for ZoneId, which InitPlayer treats as a reason to stop
    ''' setting up.
    ''' </summary>
    Private Function LoadSettings() As Boolean

        _zoneSettings = Get_Zone_Settings(ZoneId)

        If IsNothing(_zoneSettings) Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' The user pointer is an index into _fs; closing disposes that stream and clears the slot, so
    ''' later reads see an empty entry.
    ''' </summary>
    Private Sub MyFileProcUserClose(user As IntPtr)

        ' Check incoming file pointer if it is valid
        If _fs(user.ToInt32) IsNot Nothing Then
            ' close the file stream
            _fs(user.ToInt32).Close()
            _fs(user.ToInt32).Dispose()
            _fs(user.ToInt32) = Nothing
        End If

    End Sub

    ''' <summary>
    ''' An empty slot or any failure reports a length of 0 to BASS.
    ''' </summary>
    Private Function MyFileProcUserLength(user As IntPtr) As Long

        ' Check incoming file pointer if it is valid
        If _fs(user.ToInt32) Is Nothing Then Return 0

        Try
            Return _fs(user.ToInt32).Length
        Catch ex As IOException
            _logger.Fatal(ex, "The filestream returned an exception")
            Return 0
        Catch ex As NotSupportedException
            _logger.Fatal(ex, "The file stream did not support CanSeek")
            Return 0
        Catch ex As Exception
            _logger.Fatal(ex)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Reads up to length bytes from the indexed stream into a managed buffer, applies the bit
    ''' inversion below when the setting matches, and copies the bytes read into BASS's native
    ''' buffer.
    ''' </summary>
    Private Function MyFileProcUserRead(buffer As IntPtr, length As Integer, user As IntPtr) As Integer

        Dim iBytesRead = 0
        Dim data(length - 1) As Byte

        ' Check incoming file pointer if it is valid
        If _fs(user.ToInt32) Is Nothing Then
            Return 0
        End If

        ' Each failure is logged and returns 0, which BASS treats as the end of data.
        Try
            iBytesRead = _fs(user.ToInt32).Read(data, 0, length)
        Catch ex As ArgumentNullException
            _logger.Fatal(ex, "The byte array was null, unable to read")
            Return 0
        Catch ex As ArgumentOutOfRangeException
            _logger.Fatal(ex, "Argument is out of range, offset ({0}) or count ({1}) is negative", 0, length)
            Return 0
        Catch ex As ArgumentException
            _logger.Fatal(ex, "Arguement exception, the offset ({0}) and count ({1}) describe an invalid range in the byte array", 0, length)
            Return 0
        Catch ex As ObjectDisposedException
            _logger.Fatal(ex, "The file object has been disposed")
            Return 0
        Catch ex As NotSupportedException
            _logger.Fatal(ex, "The stream does not support reading")
            Return 0
        Catch ex As IOException
            _logger.Fatal(ex, "An I/O error has occurred, unable to read the file")
            Return 0
        End Try

        If My.Settings.EncryptionType = AudioEncryptionType.None Then
            Dim ba As New BitArray(data)
            ba = ba.Not()
            ba.CopyTo(data, 0)
        End If

        Try
            ' Only the bytes actually read are copied, even when fewer than length came back.
            Marshal.Copy(data, 0, buffer, iBytesRead)
            Return iBytesRead
        Catch ex As ArgumentOutOfRangeException
            _logger.Fatal(ex, "(Marshal.Copy) Argument is out of range, startIndex ({0}) or length ({1}) is negative", 0, iBytesRead)
            Return 0
        Catch ex As ArgumentNullException
            _logger.Fatal(ex, "(Marshal.Copy) Source, startIndex, destination or length is null")
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Seeks from the start of the indexed stream; an empty slot or any exception returns False.
    ''' </summary>
    Private Function MyFileProcUserSeek(offset As Long, user As IntPtr) As Boolean

        ' check incoming file pointer
        If _fs(user.ToInt32) Is Nothing Then Return False

        Try
            _fs(user.ToInt32).Seek(offset, SeekOrigin.Begin)
            Return True
        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Loads a whole file into memory, optionally inverting every bit; inverting twice gives the
    ''' original bytes back, so the same step both encodes and decodes.
    ''' </summary>
    Private Function DecodeFileToByteArray(filename As String, decrypt As Boolean) As Byte()

        ' decrypt a file and return a byte array to use as the bassstream

        If Not decrypt Then
            ' not encrypted
            Using fsSource As New FileStream(filename, FileMode.Open, FileAccess.Read)
                ' The unencrypted path copies the file unchanged.
                Using memory As New MemoryStream
                    fsSource.CopyTo(memory)
                    Return memory.ToArray
                End Using
            End Using

        Else

            Using fsSource As New FileStream(filename, FileMode.Open, FileAccess.Read)
                Using memory As New MemoryStream

                    ' read only 16kb buffer size
                    Dim buffer(16384) As Byte
                    Dim byteCount As Integer

                    ' to reach or not to reach
                    Dim position As Long = 0
                    Dim maxlen As Long = fsSource.Length

                    ' The loop runs until the bytes counted reach the file length, reading 4096
                    ' bytes at a time into the larger buffer.
                    While position < maxlen
                        byteCount = fsSource.Read(buffer, 0, 4096)

                        ' we can use a bitarray to simplify the encryption/decryption functions by basing them on XOR for the individual bytes
                        Dim ba As New BitArray(buffer)
                        ' The whole buffer is inverted, but only the first byteCount bytes are
                        ' written, so leftover bytes from an earlier chunk do not reach the
                        ' output.
                        ba = ba.Not()
                        ba.CopyTo(buffer, 0)

                        memory.Write(buffer, 0, byteCount)
                        position += byteCount
                    End While

                    Return memory.ToArray()

                End Using
            End Using
        End If

    End Function

    ''' <summary>
    ''' Public entry point that does the full zone setup; ZoneId must be set before the call so the
    ''' settings can be found.
    ''' </summary>
    Public Sub Init()
        InitPlayer()
    End Sub


    Public Property IsActive As Boolean

    ''' <summary>
    ''' Builds the set list as a hidden Id column followed by Name and Count columns; CellClick
    ''' relies on Id being column 0 and Name column 1.
    ''' </summary>
    Private Sub configureSetGrid()

        ' The columns are cleared first, so calling this again rebuilds the same three columns.
        iGridSetList.Cols.Clear()
        With iGridSetList.Cols.Add("Id", "")
            .Key = "ID"
            .Visible = False
        End With

        With iGridSetList.Cols.Add("Name", "Name")
            .Width = 300
            .CellStyle.TypeFlags = iGCellTypeFlags.NoTextEdit
            .CellStyle.TextAlign = iGContentAlignment.MiddleLeft
        End With

        With iGridSetList.Cols.Add("Count", "Track Count")
            .Width = 100
            .CellStyle.TypeFlags = iGCellTypeFlags.NoTextEdit
            .CellStyle.TextAlign = iGContentAlignment.MiddleRight
        End With

        With iGridSetList
            .SelectionMode = iGSelectionMode.One
            .ReadOnly = True
            .DefaultRow.Height = .GetPreferredRowHeight(True, False)
            .Header.Visible = False
            .RowMode = True
            .GridLines.Mode = iGGridLinesMode.Horizontal
            .HScrollBar.Visibility = iGScrollBarVisibility.Hide
        End With

    End Sub

    ''' <summary>
    ''' Columns are added without clearing first, so this runs once, from the Load handler; a second
    ''' call would add duplicate columns.
    ''' </summary>
    Private Sub configurePlaylistGrid()

        With IGridPlaylist.Cols.Add("Type", "Type")
            .Width = 30
            .CellStyle.TypeFlags = iGCellTypeFlags.NoTextEdit
            .CellStyle.TextAlign = iGContentAlignment.MiddleLeft
            .CellStyle.ImageAlign = iGContentAlignment.MiddleLeft
        End With

        With IGridPlaylist.Cols.Add("Title", "Title")
            .Visible = True
            .Width = 100
            .CellStyle.TypeFlags = iGCellTypeFlags.NoTextEdit
            .CellStyle.TextAlign = iGContentAlignment.MiddleLeft
        End With

        With IGridPlaylist.Cols.Add("Artists", "Artists")
            .Width = 100
            .CellStyle.TypeFlags = iGCellTypeFlags.NoTextEdit
            .CellStyle.TextAlign = iGContentAlignment.MiddleLeft
        End With

        ' The Type column shows pictures from ImageList1, and row height is measured with images
        ' included.
        With IGridPlaylist
            .ImageList = ImageList1
            .SelectionMode = iGSelectionMode.One
            .ReadOnly = True
            .DefaultRow.Height = .GetPreferredRowHeight(True, True)
            .RowMode = True
            .GridLines.Mode = iGGridLinesMode.Horizontal
            .GridLines.Horizontal.DashStyle = DashStyle.Dash
            .HScrollBar.Visibility = iGScrollBarVisibility.Hide


        End With

    End Sub

End Class
End Namespace
