''' <summary>
''' Starts and closes the audio engine, and holds what the zone players, the outputs and the
''' override player share: the engine's sample rate and each zone's output mixer.
''' </summary>
Module CommonAudioFunctions
    Private ReadOnly _logger As Logger = LogManager.GetLogger("AudioEngine")

    ''' <summary>
    ''' The rate the zone mixers run at, from My.Settings.EngineSampleRate.
    ''' </summary>
    Public SampleRate As Integer

    ''' <summary>
    ''' Set once an ASIO device has been started.
    ''' </summary>
    Public IsUsingAsio As Boolean = False

    ''' <summary>
    ''' Each zone player's output mixer, indexed by its zone number minus this machine's first
    ''' zone. The override player adds its copies of the override audio to these.
    ''' </summary>
    Public ZoneMixerHandle() As Integer

    ''' <summary>
    ''' Device 0 is the no-sound device. It plays nothing, but once it is initialised the decoding
    ''' streams and mixers can be made that the ASIO and WASAPI outputs then pull.
    ''' </summary>
    Public Sub Init_Audio_Engine()
        If Not Bass.BASS_Init(0, CInt(My.Settings.EngineSampleRate), BASSInit.BASS_DEVICE_DEFAULT, IntPtr.Zero) Then
            _logger.Error("AudioEngine: Unable to start the audio engine, error {0}", BASS_GetErrorDescription(Bass.BASS_ErrorGetCode()))
        End If

        ReDim ZoneMixerHandle(Machine_Get_End_Zone() - Machine_Get_Start_Zone())

        SetBASSConfigParams()
    End Sub

    ''' <summary>
    ''' Takes the engine settings over; players made after this use them.
    ''' </summary>
    Public Sub SetBASSConfigParams()
        SampleRate = CInt(My.Settings.EngineSampleRate)
        _logger.Info("AudioEngine: zone mixers run at {0} Hz", SampleRate)
    End Sub

    ''' <summary>
    ''' Resets the ASIO outputs, frees each output device's mixer and the device, then the engine.
    ''' </summary>
    Public Sub CloseAllAudioDevices()
        ASIO_Output.Reset_Outputs_ASIO()
        IsUsingAsio = False

        For Each device In DefaultOutput.OutputMixers.Keys
            Bass.BASS_StreamFree(DefaultOutput.OutputMixers(device))
            Bass.BASS_SetDevice(device)
            Bass.BASS_Free()
        Next
        DefaultOutput.OutputMixers.Clear()

        Bass.BASS_SetDevice(0)
        Bass.BASS_Free()
    End Sub

    ''' <summary>
    ''' The text for an engine error code, for the logs.
    ''' </summary>
    Public Function BASS_GetErrorDescription(errorCode As Integer) As String
        Select Case CType(errorCode, BASSError)
            Case BASSError.BASS_OK
                Return "No error"
            Case BASSError.BASS_ERROR_MEM
                Return "Out of memory"
            Case BASSError.BASS_ERROR_FILEOPEN
                Return "The file could not be opened"
            Case BASSError.BASS_ERROR_HANDLE
                Return "Invalid handle"
            Case BASSError.BASS_ERROR_FORMAT
                Return "Unsupported sample format"
            Case BASSError.BASS_ERROR_POSITION
                Return "Invalid position"
            Case BASSError.BASS_ERROR_INIT
                Return "The audio engine or device has not been initialised"
            Case BASSError.BASS_ERROR_START
                Return "The device has not been started"
            Case BASSError.BASS_ERROR_ALREADY
                Return "Already initialised, playing or in use"
            Case BASSError.BASS_ERROR_NOCHAN
                Return "No channel is enabled on the device"
            Case BASSError.BASS_ERROR_ILLPARAM
                Return "An illegal parameter was given"
            Case BASSError.BASS_ERROR_DEVICE
                Return "Invalid device number"
            Case BASSError.BASS_ERROR_NOTAVAIL
                Return "Not available"
            Case BASSError.BASS_ERROR_DECODE
                Return "The channel is a decoding channel"
            Case BASSError.BASS_ERROR_FILEFORM
                Return "Unsupported file format"
            Case BASSError.BASS_ERROR_ENDED
                Return "The channel has ended"
            Case Else
                Return $"Unknown error {errorCode}"
        End Select
    End Function
End Module
