Imports NLog
Imports Un4seen.Bass
Imports Un4seen.Bass.AddOn.Mix

Module DefaultOutput
    Private _logger As Logger = LogManager.GetLogger("WASAPI Handler")

    Public OutputMixers As New Dictionary(Of Integer, Integer)

    ' This initiates the output device
    Public Function Init_Output(device As Integer, windowHandle As IntPtr) As Boolean
        ' Check if a device exists
        Dim devicecount As Integer = Bass.BASS_GetDeviceCount()
        ' With no devices at all, nothing below can be initialised.
        If devicecount = 0 Then
            ' No devices is present, cannot use this system, return false (fix for broken or missing drivers)
            _logger.Info("AudioEngine: Tried to initiate device {0}, but no devices exist", device)
            Return False
        End If

        ' First check if the device is a no-device, we have to init it so that the mixers can use it, but we cannot start playback on it
        If device = 0 Then
            _logger.Info("AudioEngine: Cannot init device 0, this is a nosound device and therefore not usable for real playback")
            Return False
        ElseIf device >= devicecount Then
            _logger.Info("AudioEngine: The device number ({0}) is too high, there aren't that many devices", device)
            Return False
        End If

        ' Start output
        If Not OutputMixers.ContainsKey(device) Then
            _logger.Info("AudioEngine: WASAPI Output on device {0} is being started", device)

            ' Setup the mixer output device
            ' Init the Bass_Mixer output device
            If Not Bass.BASS_Init(device, 44100, BASSInit.BASS_DEVICE_DEFAULT, windowHandle) Then
                _logger.Error("AudioEngine: Unable to start output device {0}, error {1}", device, Bass.BASS_ErrorGetCode)
                Return False
            End If

            ' Create a mixer handle for this device
            Dim mixerchan As Integer = BassMix.BASS_Mixer_StreamCreate(44100, 2, BASSFlag.BASS_SAMPLE_FLOAT Or BASSFlag.BASS_MIXER_NONSTOP) ' We want the mixer to stay started at all time (when the mixer is empty it stops, this prevents that by always making sounds (silence))
            If mixerchan = 0 Then
                _logger.Error("AudioEngine: Unable to create output mixer for device {0}, error {1}", device, Bass.BASS_ErrorGetCode)
                Return False
            End If
            ' Link it to the correct device
            If Not Bass.BASS_ChannelSetDevice(mixerchan, device) Then
                ' Error codes other than FORMAT and MEM fall through, and the mixer is still
                ' started.
                Select Case Bass.BASS_ErrorGetCode
                    Case BASSError.BASS_ERROR_ALREADY ' This is a special error occuring when Bass_Init is called (not _Start obviously) and same device is used on both loggers. Bass saves this state and auto fixes when using _Start, so ignore it in this connection as it's only an report
                        ' We can safely ignore this error
                    Case BASSError.BASS_ERROR_FORMAT
                        _logger.Error("AudioEngine: Unable to set the output device to device {0}, error {1}", device, Bass.BASS_ErrorGetCode)
                        Return False
                    Case BASSError.BASS_ERROR_MEM
                        _logger.Error("AudioEngine: Unable to set the output device to device {0}, error {1}", device, Bass.BASS_ErrorGetCode)
                        Return False
                End Select
            End If

            ' Start the output mixer
            If Not Bass.BASS_ChannelPlay(mixerchan, True) Then
                _logger.Error("AudioEngine: Unable to start the output mixer for device {0}, error {1}", device, Bass.BASS_ErrorGetCode)
                Return False
            End If
            ' Save it in the list of outputmixers
            Try
                ' Dictionary.Add throws if the key already exists. That case is treated as the
                ' device already having a mixer.
                OutputMixers.Add(device, mixerchan)
            Catch ex As Exception
                _logger.Error(ex)
                Return True ' Send back OK as there is already a mixer
            End Try
        End If
        ' Return that an output device was indeed started
        Return True
    End Function

End Module
