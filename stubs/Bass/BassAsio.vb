' Stands in for Un4seen Bass.Net's BassAsio and BassWasapi add-ons: one stand-in ASIO device with a
' stereo pair of outputs, and one WASAPI device. It makes no sound: a started ASIO device pulls the
' BASS channels enabled on its outputs at wall-clock speed and drops the samples.

Namespace Un4seen.BassAsio

    Public Delegate Sub ASIONOTIFYPROC(notify As BASSASIONotify, user As IntPtr)

    Public Enum BASSASIOInit
        BASS_ASIO_THREAD = 1
    End Enum

    Public Enum BASSASIOFormat
        BASS_ASIO_FORMAT_FLOAT = 1
    End Enum

    Public Enum BASSASIOReset
        BASS_ASIO_RESET_JOIN = 1
    End Enum

    Public Enum BASSASIONotify
        BASS_ASIO_NOTIFY_RATE = 1
        BASS_ASIO_NOTIFY_RESET = 2
    End Enum

    Public Class BASS_ASIO_DEVICEINFO
        Public name As String
        Public driver As String
    End Class

    Public Class BASS_ASIO_INFO
        Public bufpref As Integer
        Public outputs As Integer
    End Class

    Public Class BASS_ASIO_CHANNELINFO
        Public name As String
    End Class

    Public NotInheritable Class BassAsio
        Private Const Outputs As Integer = 2
        Private Shared ReadOnly Rates As Double() = {44100, 48000, 88200, 96000}
        Private Shared _init As Boolean
        Private Shared _started As Boolean
        Private Shared _rate As Double = 48000
        ' Output channel -> the BASS channel it plays.
        Private Shared ReadOnly Enabled As New Dictionary(Of Integer, Integer)
        ' The stand-in device never resets or changes rate by itself, so it never notifies.
        Private Shared _notify As ASIONOTIFYPROC
        <ThreadStatic> Private Shared _error As BASSError

        Private Sub New()
        End Sub

        Private Shared Function Result(code As BASSError) As Boolean
            _error = code
            Return code = BASSError.BASS_OK
        End Function

        Public Shared Function BASS_ASIO_ErrorGetCode() As BASSError
            Return _error
        End Function

        ''' <summary>
        ''' Always reports one device, unlike BassAsio, which counts the ASIO drivers installed on
        ''' the system.
        ''' </summary>
        Public Shared Function BASS_ASIO_GetDeviceCount() As Integer
            Return 1
        End Function

        Public Shared Function BASS_ASIO_GetDeviceInfo(device As Integer) As BASS_ASIO_DEVICEINFO
            If device <> 0 Then
                Result(BASSError.BASS_ERROR_DEVICE)
                Return Nothing
            End If
            Result(BASSError.BASS_OK)
            Return New BASS_ASIO_DEVICEINFO With {.name = "Stand-in ASIO device", .driver = "standin-asio"}
        End Function

        ''' <summary>
        ''' The flags are ignored here, so BASS_ASIO_THREAD changes nothing; in BassAsio it runs the
        ''' driver on a dedicated thread.
        ''' </summary>
        Public Shared Function BASS_ASIO_Init(device As Integer, flags As BASSASIOInit) As Boolean
            SyncLock Enabled
                If device <> 0 Then Return Result(BASSError.BASS_ERROR_DEVICE)
                If _init Then Return Result(BASSError.BASS_ERROR_ALREADY)
                _init = True
                Engine.Start()
            End SyncLock
            Return Result(BASSError.BASS_OK)
        End Function

        ''' <summary>False (BASS_ERROR_INIT) while the device is not initialised.</summary>
        Public Shared Function BASS_ASIO_SetDevice(device As Integer) As Boolean
            If device <> 0 Then Return Result(BASSError.BASS_ERROR_DEVICE)
            Return Result(If(_init, BASSError.BASS_OK, BASSError.BASS_ERROR_INIT))
        End Function

        Public Shared Function BASS_ASIO_Free() As Boolean
            SyncLock Enabled
                If Not _init Then Return Result(BASSError.BASS_ERROR_INIT)
                BASS_ASIO_Stop()
                Enabled.Clear()
                _notify = Nothing
                _init = False
            End SyncLock
            Return Result(BASSError.BASS_OK)
        End Function

        ''' <summary>Starts pulling the enabled channels; BASS_ERROR_NOCHAN when none is enabled.</summary>
        Public Shared Function BASS_ASIO_Start(buflen As Integer, threads As Integer) As Boolean
            ' buflen and threads are ignored here, whereas BassAsio uses buflen as the buffer
            ' length (0 for the device's preferred length) and threads to set how many processing
            ' threads to use.
            SyncLock Enabled
                If Not _init Then Return Result(BASSError.BASS_ERROR_INIT)
                If _started Then Return Result(BASSError.BASS_ERROR_ALREADY)
                If Enabled.Count = 0 Then Return Result(BASSError.BASS_ERROR_NOCHAN)
                _started = True
                For Each handle In Enabled.Values
                    Engine.SetPulled(handle, True)
                Next
            End SyncLock
            Return Result(BASSError.BASS_OK)
        End Function

        Public Shared Function BASS_ASIO_Stop() As Boolean
            SyncLock Enabled
                If Not _init Then Return Result(BASSError.BASS_ERROR_INIT)
                If Not _started Then Return Result(BASSError.BASS_ERROR_START)
                _started = False
                For Each handle In Enabled.Values
                    Engine.SetPulled(handle, False)
                Next
            End SyncLock
            Return Result(BASSError.BASS_OK)
        End Function

        Public Shared Function BASS_ASIO_GetInfo() As BASS_ASIO_INFO
            If Not Result(If(_init, BASSError.BASS_OK, BASSError.BASS_ERROR_INIT)) Then Return Nothing
            Return New BASS_ASIO_INFO With {.bufpref = 512, .outputs = Outputs}
        End Function

        Public Shared Function BASS_ASIO_GetRate() As Double
            If Not Result(If(_init, BASSError.BASS_OK, BASSError.BASS_ERROR_INIT)) Then Return -1
            Return _rate
        End Function

        Public Shared Function BASS_ASIO_CheckRate(rate As Double) As Boolean
            If Not _init Then Return Result(BASSError.BASS_ERROR_INIT)
            Return Result(If(Rates.Contains(rate), BASSError.BASS_OK, BASSError.BASS_ERROR_FORMAT))
        End Function

        Public Shared Function BASS_ASIO_SetRate(rate As Double) As Boolean
            If Not BASS_ASIO_CheckRate(rate) Then Return False
            _rate = rate
            Return True
        End Function

        ''' <summary>The outputs take 32-bit float.</summary>
        Public Shared Function BASS_ASIO_ChannelSetFormat(input As Boolean, channel As Integer, format As BASSASIOFormat) As Boolean
            If Not _init Then Return Result(BASSError.BASS_ERROR_INIT)
            If input OrElse channel < 0 OrElse channel >= Outputs Then Return Result(BASSError.BASS_ERROR_ILLPARAM)
            Return Result(If(format = BASSASIOFormat.BASS_ASIO_FORMAT_FLOAT, BASSError.BASS_OK, BASSError.BASS_ERROR_FORMAT))
        End Function

        ''' <summary>Plays a decoding BASS channel on an output (join: and the outputs after it).</summary>
        Public Shared Function BASS_ASIO_ChannelEnableBASS(input As Boolean, channel As Integer, handle As Integer, join As Boolean) As Boolean
            SyncLock Enabled
                If Not _init Then Return Result(BASSError.BASS_ERROR_INIT)
                If input OrElse channel < 0 OrElse channel >= Outputs Then Return Result(BASSError.BASS_ERROR_ILLPARAM)
                If Bass.Bass.BASS_ChannelGetInfo(handle) Is Nothing Then Return Result(BASSError.BASS_ERROR_HANDLE)
                ' join is ignored, so only this one output gets the channel; in BassAsio a true
                ' join also joins the next outputs to match the BASS channel's channel count, so a
                ' stereo channel plays on both outputs.
                Enabled(channel) = handle
                If _started Then Engine.SetPulled(handle, True)
            End SyncLock
            Return Result(BASSError.BASS_OK)
        End Function

        ''' <summary>channel -1 resets every output.</summary>
        Public Shared Function BASS_ASIO_ChannelReset(input As Boolean, channel As Integer, flags As BASSASIOReset) As Boolean
            SyncLock Enabled
                If Not _init Then Return Result(BASSError.BASS_ERROR_INIT)
                ' The flags and input are ignored and a matching output is always disabled,
                ' whereas BassAsio resets only what the flags name, so BASS_ASIO_RESET_JOIN alone
                ' would leave the output enabled there.
                For Each output In Enabled.Keys.ToArray()
                    If channel = -1 OrElse output = channel Then
                        Engine.SetPulled(Enabled(output), False)
                        Enabled.Remove(output)
                    End If
                Next
            End SyncLock
            Return Result(BASSError.BASS_OK)
        End Function

        Public Shared Function BASS_ASIO_ChannelGetInfo(input As Boolean, channel As Integer) As BASS_ASIO_CHANNELINFO
            If input OrElse channel < 0 OrElse channel >= Outputs Then
                Result(BASSError.BASS_ERROR_ILLPARAM)
                Return Nothing
            End If
            Result(BASSError.BASS_OK)
            Return New BASS_ASIO_CHANNELINFO With {.name = If(channel = 0, "Left", "Right")}
        End Function

        Public Shared Function BASS_ASIO_SetNotify(proc As ASIONOTIFYPROC, user As IntPtr) As Boolean
            If Not _init Then Return Result(BASSError.BASS_ERROR_INIT)
            _notify = proc
            Return Result(BASSError.BASS_OK)
        End Function

        Public Shared Function BASS_ASIO_GetCPU() As Single
            Return Engine.Cpu
        End Function

        ''' <summary>The stand-in driver has no control panel.</summary>
        Public Shared Function BASS_ASIO_ControlPanel() As Boolean
            If Not _init Then Return Result(BASSError.BASS_ERROR_INIT)
            Return Result(BASSError.BASS_ERROR_NOTAVAIL)
        End Function
    End Class

End Namespace

Namespace Un4seen.BassWasapi

    Public Class BASS_WASAPI_DEVICEINFO
        Public name As String
    End Class

    Public NotInheritable Class BassWasapi
        Private Sub New()
        End Sub

        Public Shared Function BASS_WASAPI_GetDeviceInfo(device As Integer) As BASS_WASAPI_DEVICEINFO
            If device <> 0 Then Return Nothing
            Return New BASS_WASAPI_DEVICEINFO With {.name = "Stand-in output"}
        End Function

        Public Shared Function BASS_WASAPI_GetCPU() As Single
            Return Engine.Cpu
        End Function
    End Class

End Namespace
