' Monitors a BASS output mixer that feeds an ASIO or WASAPI device and shows its health on a form.
' Each timerRefresh tick runs CheckProgress on a worker task and waits up to one second for it. It
' paints the form red on timeout and green otherwise, then calls ShowStatus to fill the labels.
' CheckProgress and ShowStatus share _lastPosition: the first moves it forward only while playback
' advances, and the second displays it as running time.
Imports NLog
Imports Un4seen.Bass
Imports Un4seen.BassAsio
Imports Un4seen.BassWasapi

Public Class AsioDevice

    ReadOnly _logger As Logger = LogManager.GetLogger("ASIO Handler")

    Public Property OutputMixerId As Integer

    Public Property DeviceIndex As Integer

    Public Property DeviceType As OutputType

    ''' <summary>
    ''' Mixer position in seconds at the last check that saw progress. It starts at 0, so a mixer
    ''' still at 0 on the first check counts as stalled.
    ''' </summary>
    Private _lastPosition As Double = 0

    Public Enum OutputType
        ASIO
        WASAPI
    End Enum

    Private Function CheckProgress() As Boolean

        ' 0 means no mixer is assigned, so the check fails without calling BASS.
        If OutputMixerId = 0 Then
            Return False
        End If

        Dim sequencePosition = Bass.BASS_ChannelBytes2Seconds(OutputMixerId, Bass.BASS_ChannelGetPosition(OutputMixerId))

        _logger.Debug("DeviceCheck: device has been playing for {0}", Utils.FixTimespan(sequencePosition, "HHMMSS"))
        ' An exact match with the previous value means the mixer has not moved since the last
        ' tick. For example, 42.5 followed by 42.5 returns False and leaves _lastPosition at 42.5.
        If sequencePosition.Equals(_lastPosition) Then
            _logger.Debug("DeviceCheck: The last known position was {0}, now it's {1}, this shows the device is not progressing!", Utils.FixTimespan(_lastPosition, "HHMMSS"), Utils.FixTimespan(sequencePosition, "HHMMSS"))
            _logger.Debug("DeviceCheck: Current output mixer state is: {0}", Bass.BASS_ChannelIsActive(OutputMixerId))
            _logger.Debug("DeviceCheck: ASIO LastError: {0}", BassAsio.BASS_ASIO_ErrorGetCode())
            Return False
        End If
        _logger.Debug("DeviceCheck: Check status of device {0} - OK!", DeviceIndex)
        _lastPosition = sequencePosition
        Return True
    End Function

    Private Sub ShowStatus()

        Dim info = Bass.BASS_ChannelGetInfo(OutputMixerId)

        Dim deviceName = String.Empty
        Dim cpuTime As Single = 0

        Select Case DeviceType

            Case OutputType.ASIO
                deviceName = BassAsio.BASS_ASIO_GetDeviceInfo(DeviceIndex).name
                cpuTime = BassAsio.BASS_ASIO_GetCPU()
            Case OutputType.WASAPI
                deviceName = BassWasapi.BASS_WASAPI_GetDeviceInfo(DeviceIndex).name
                cpuTime = BassWasapi.BASS_WASAPI_GetCPU()

        End Select

        ' Without channel info, only the device name and CPU time are shown, and LabelOnlineFor
        ' keeps its previous text.
        If info IsNot Nothing Then
            labelDeviceName.Text = $"Device: {DeviceIndex} / {deviceName}, {info.chans} output channels running at {info.freq}. Device CPU time {cpuTime:0.00}%"
            LabelOnlineFor.Text = Utils.FixTimespan(_lastPosition, "HHMMSS")
        Else
            labelDeviceName.Text = $"Device: {DeviceIndex}/{deviceName} does not have an active sample rate mixer. Device CPU time {cpuTime:0.00}%"
        End If

    End Sub

    Private Sub AsioDevice_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub timerRefresh_Tick(sender As Object, e As EventArgs) Handles timerRefresh.Tick

        _logger.Debug("DeviceCheck: Check status of device {0} - started", DeviceIndex)

        Dim checkTask As Task(Of Boolean) = Task.Run(Function() CheckProgress())

        ' Blocks the UI thread for at most 1000 ms. Only the timeout decides the colour, not the
        ' Boolean that CheckProgress returns, and a task still running keeps going after the wait
        ' ends.
        If Not checkTask.Wait(TimeSpan.FromMilliseconds(1000)) Then
            BackColor = Color.Red
            ForeColor = Color.White
            _logger.Debug("DeviceCheck: Check status of device {0} - had a timeout!!!", DeviceIndex)
        Else
            BackColor = Color.LawnGreen
            ForeColor = Color.Black
            _logger.Debug("DeviceCheck: Check status of device {0} - ended", DeviceIndex)
        End If

        ShowStatus()


    End Sub
End Class
