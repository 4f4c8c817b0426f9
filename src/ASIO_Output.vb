Imports NLog
Imports Un4seen.Bass
Imports Un4seen.BassAsio

Module ASIO_Output

    Private ReadOnly Logger As Logger = LogManager.GetLogger("ASIO Handler")

    ' Mixer functions
    Public AsioOutputMixers As New Dictionary(Of Integer, Integer)
    Private AsioDevicesInit As New List(Of Integer)

    ' Declare the callback
    Private _asionotifyproc As ASIONOTIFYPROC = Nothing

    ' Handle unpredictced ASIO resets in device firmwares
    Private Sub Reset_ASIO_Device(state As Object)
        ' The work item state is the device number boxed by ASIO_Notify, so it converts straight
        ' back to an Integer.
        Dim device As Integer = Convert.ToInt32(state)

        Logger.Debug("Reset_ASIO_Device {0}", device)

        ' Reinit device after shutdown
        BassAsio.BASS_ASIO_SetDevice(device)

        ' Stops the device
        BassAsio.BASS_ASIO_Stop()

        ' Starts it again: the device stays initialised with its enabled channels, as
        ' AsioDevicesInit says, so the output plays on
        StartASIOOutput(device)
    End Sub

    ' Callback for an ASIO Device error
    Private Sub ASIO_Notify(notify As BASSASIONotify, user As IntPtr)
        ' The user pointer carries the device number given to BASS_ASIO_SetNotify in
        ' StartASIOOutput, so one shared callback can tell devices apart.
        Dim device As Integer = user.ToInt32()

        Select Case notify
            Case BASSASIONotify.BASS_ASIO_NOTIFY_RATE
                Logger.Error("ASIO RATE NOTIFY Received")

                ' samplerate has changed .. you can get the new samplerate via BASS_ASIO_GetRate
            Case BASSASIONotify.BASS_ASIO_NOTIFY_RESET
                Logger.Error("ASIO RESET NOTIFY Received")

                ' devices have to be reset .. most easy way would be to call BassAsio.BASS_ASIO_Stop();BassAsio.BASS_ASIO_Start(0);
                ' NOTE: Beginning with BASS.NET 2.4.8.6 this point is called as thread from the unmanaged bassasio.dll to the managed
                ' Callback function and is NO LONGER called in the main/GUI thread. You have to define a new Method, where you
                ' Then get called and InvokeIt there in the GUI Thread or let it run in a different Thread
                System.Threading.ThreadPool.QueueUserWorkItem(AddressOf Reset_ASIO_Device, device)

        End Select
    End Sub

    Public Function EnableASIOOutputChannel(device As Integer, channelHandle As Integer, outputOffset As Integer) As Boolean
        Logger.Debug(String.Format("Device {0}, with offset {1} should play channel {2}", device, outputOffset, channelHandle))

        ' Init the device if needed
        If Not AsioDevicesInit.Contains(device) AndAlso Not InitASIODevice(device) Then
            Return False
        End If

        ' Done with initialising the device, tell the API to load the device
        BassAsio.BASS_ASIO_SetDevice(device)

        ' Add the ASIO Channel to the device mixer stream
        If Not BassAsio.BASS_ASIO_ChannelEnableBASS(False, outputOffset, channelHandle, True) Then
            Logger.Error("ASIO unable to enable the output channels, error {0}", BassAsio.BASS_ASIO_ErrorGetCode())
            Return False
        End If


        Return True
    End Function

    Public Function GetDeviceDefaultSamplerate(device As Integer) As Double
        ' Init the device if needed
        If Not AsioDevicesInit.Contains(device) AndAlso Not InitASIODevice(device) Then
            ' Nothing becomes 0 here, so a caller gets 0 when the device cannot be initialised.
            Return Nothing
        End If

        ' Done with initialising the device, tell the API to load the device
        BassAsio.BASS_ASIO_SetDevice(device)

        ' On a first init this is the rate InitASIODevice just set: SampleRate if the driver
        ' accepts it, otherwise the driver's own rate.
        Return BassAsio.BASS_ASIO_GetRate
    End Function

    Public Function CheckDeviceSamplerate(device As Integer, samplerate As Double) As Boolean
        ' Init the device if needed
        If Not AsioDevicesInit.Contains(device) AndAlso Not InitASIODevice(device) Then
            ' Nothing becomes False, so a failed init looks the same as an unsupported rate.
            Return Nothing
        End If

        ' Done with initialising the device, tell the API to load the device
        BassAsio.BASS_ASIO_SetDevice(device)

        Return BassAsio.BASS_ASIO_CheckRate(samplerate)
    End Function

    Public Function CheckDeviceSupportsFloatingPt(device As Integer) As Boolean
        ' Init the device if needed
        If Not AsioDevicesInit.Contains(device) AndAlso Not InitASIODevice(device) Then
            Return Nothing
        End If

        ' Done with initialising the device, tell the API to load the device
        BassAsio.BASS_ASIO_SetDevice(device)

        Return BassAsio.BASS_ASIO_ChannelSetFormat(False, 0, BASSASIOFormat.BASS_ASIO_FORMAT_FLOAT)  ' Pretend to set the format, the device will return whether the driver supports it instead
    End Function

    ''' <summary>
    ''' This starts every device in AsioDevicesInit, including ones only initialised by the sample
    ''' rate or format checks.
    ''' </summary>
    Public Sub StartEnabledASIODevices()
        ' Go through the list of devices that has had audio output enabled on them and start them up
        For Each item In AsioDevicesInit
            StartASIOOutput(item)
        Next
    End Sub

    Private Function StartASIOOutput(device As Integer)
        ' Done with initialising the device, tell the API to load the device
        BassAsio.BASS_ASIO_SetDevice(device)

        ' Check if the device is currently started or not and start it if needed
        Dim devinfo As BASS_ASIO_INFO = BassAsio.BASS_ASIO_GetInfo()
        Logger.Info(String.Format("ASIO starting for device {0}, with bufferlength of {1}", device, devinfo.bufpref))

        ' bufpref is the buffer length the driver reports as preferred.
        If Not BassAsio.BASS_ASIO_Start(devinfo.bufpref, 8) Then
            ' Failed to start the device
            Logger.Error("ASIO unable to start the device, error {0}", BassAsio.BASS_ASIO_ErrorGetCode())
            Return False
        End If

        ' Set the callback in case the device throws a Reset or something goes wrong
        If _asionotifyproc Is Nothing Then
            ' The delegate is kept in a module field so it stays referenced while the unmanaged
            ' library can still call it.
            _asionotifyproc = AddressOf ASIO_Notify
        End If
        If Not BassAsio.BASS_ASIO_SetNotify(_asionotifyproc, New IntPtr(device)) Then
            Logger.Debug("Unable to set the ASIO Notification Callback for device {0}, error {1}", device, BASS_GetErrorDescription(Bass.BASS_ErrorGetCode()))
        End If

        ' Set the ASIO checker variable so that other things have the chance of knowing that ASIO is used (this is checked in settings)
        IsUsingAsio = True

        Return True
    End Function

    Private Function InitASIODevice(device As Integer) As Boolean
        Dim deviceRate As Integer = SampleRate

        Dim ASIODeviceinfo As BASS_ASIO_DEVICEINFO = BassAsio.BASS_ASIO_GetDeviceInfo(device)

        ' Init the ASIO Device
        Logger.Debug("ASIO: device {0}, init device with name: {1}, driver: {2}", device, ASIODeviceinfo.name, ASIODeviceinfo.driver)
        ' BASS_ASIO_THREAD runs the driver on a thread of its own, which lets later calls come
        ' from other threads.
        If Not BassAsio.BASS_ASIO_Init(device, BASSASIOInit.BASS_ASIO_THREAD) Then
            Logger.Error("ASIO: device {0}, unable to Init ASIO device with name: {1}, error is: {2}", device, ASIODeviceinfo.name, BassAsio.BASS_ASIO_ErrorGetCode)
            Return False
        End If

        ' Check if the given samplerate is supported
        If Not BassAsio.BASS_ASIO_CheckRate(deviceRate) Then
            ' No it's not .. use the device default
            deviceRate = BassAsio.BASS_ASIO_GetRate()
            Logger.Error("ASIO: device {0}, does not support samplerate {1}, using device default {2}", device, SampleRate, deviceRate)
        End If
        BassAsio.BASS_ASIO_SetRate(deviceRate)
        ' The Contains check keeps the list free of duplicates, so each device is started and
        ' freed once.
        If Not AsioDevicesInit.Contains(device) Then AsioDevicesInit.Add(device)

        Return True
    End Function

    Public Sub Reset_Outputs_ASIO()
        For Each devid In AsioDevicesInit
            BassAsio.BASS_ASIO_SetDevice(devid)
            ' Reset the output(s)
            BassAsio.BASS_ASIO_ChannelReset(False, -1, BASSASIOReset.BASS_ASIO_RESET_JOIN)

            ' Stop the device
            BassAsio.BASS_ASIO_Stop()

            ' Free the device
            BassAsio.BASS_ASIO_Free()
        Next

        ' Clearing the list makes the next EnableASIOOutputChannel initialise the device again
        ' from scratch.
        AsioDevicesInit.Clear()

    End Sub

End Module
