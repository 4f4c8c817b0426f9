Imports System.IO.Ports
Imports NLog

Public Class RS232Interface

    Dim Logger As Logger = LogManager.GetLogger("RS232")

    Private WithEvents Connection As SerialPort
    ''' <summary>
    ''' The value only takes effect on the next OpenSerialPort call, which builds the port name from
    ''' it: Port = 3 opens "COM3".
    ''' </summary>
    Public WriteOnly Property Port As Int32

        Set(value As Int32)
            _Port = value
        End Set

    End Property

    ' COM port number; the first port unless Port is set
    Private _Port As Int32 = 1

    Public Sub New()

    End Sub

    Private Function DoSerialPortsExist() As Boolean

        Dim Found As Boolean = False

        ' Logs every port name and reports whether any exists. It does not check that the chosen
        ' COM number is among them, so Open can still throw.
        For Each Port As String In SerialPort.GetPortNames()
            Logger.Info(Port)
            Found = True
        Next

        Return Found

    End Function

    Private Sub OpenSerialPort()

        Logger.Info("OpeningSerialPort")

        Connection = New SerialPort("COM" & _Port)
        Connection.BaudRate = 9600
        Connection.Parity = Parity.None
        Connection.DataBits = 8
        Connection.StopBits = StopBits.One
        ' CRLF is used both by WriteLine below and by ReadLine in the DataReceived handler.
        Connection.NewLine = vbCrLf

        Logger.Info("Attempting to open connection")
        Connection.Open()


        Connection.WriteLine("Some text here written by BMS")

    End Sub


    Public Sub Start()
        If DoSerialPortsExist() Then
            OpenSerialPort()
        End If
    End Sub

    Private Sub Connection_DataReceived(sender As Object, e As SerialDataReceivedEventArgs) Handles Connection.DataReceived

        ' Runs on the SerialPort event thread. ReadLine blocks until a CRLF-terminated line has
        ' arrived.
        Logger.Info("Data Received " & e.EventType.ToString & " :: " & Connection.ReadLine())

    End Sub

End Class
