''' <summary>
''' Shows one AsioDevice control for each distinct device number of each output type inside
''' FlowLayoutDevices. AddOutputDevice records numbers in a separate list per type, so a repeated
''' number of the same type adds nothing, while the same number under the other type adds a second
''' control.
''' </summary>
Public Class AsioMonitor
    Enum OutputType
        ASIO
        WASAPI
    End Enum

    Private _devicesASIO As New List(Of Integer)
    Private _devicesWASAPI As New List(Of Integer)


    Public Sub AddOutputDevice(ByVal DeviceType As OutputType, DeviceNumber As Integer, OutputMixer As Integer)
        If DeviceType = OutputType.ASIO Then
            If Not _devicesASIO.Contains(DeviceNumber) Then
                _devicesASIO.Add(DeviceNumber)
            Else
                Return
            End If
        End If

        If DeviceType = OutputType.WASAPI Then
            If Not _devicesWASAPI.Contains(DeviceNumber) Then
                _devicesWASAPI.Add(DeviceNumber)
            Else
                Return
            End If
        End If

        Dim device As New AsioDevice
        device.DeviceIndex = DeviceNumber
        ' The enum conversion maps by underlying value, so ASIO passes 0 and WASAPI passes 1.
        device.DeviceType = CType(DeviceType, AsioDevice.OutputType)
        device.OutputMixerId = OutputMixer

        ' Width is set once from the panel's current client width and does not follow later
        ' resizes.
        device.Width = FlowLayoutDevices.ClientSize.Width - 3

        FlowLayoutDevices.Controls.Add(device)

    End Sub

    Private Sub AsioMonitor_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
