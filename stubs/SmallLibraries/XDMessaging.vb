' Stand-in for XDMessaging (messages between programs on one machine on named channels): the listener
' side the program uses. Transport: one UDP datagram to 127.0.0.1 per message, at the port of its
' channel, 45000 + (sum of the channel name's UTF-8 bytes) Mod 1000 ("updater" 45757, "api" 45314,
' "scanner" 45746); the datagram is UTF-8 text: the channel name, a line feed, then the message.
' Another program sends, e.g. from bash:  printf 'updater\nStarted' >/dev/udp/127.0.0.1/45757
' One process receives a port (every listener in it that registered the channel gets the message);
' a port another process holds is not heard. HighPerformanceUI raises MessageReceived through the
' SynchronizationContext of the thread that made the listener (the UI thread when a form makes it).

Namespace XDMessaging

    Public Enum XDTransportMode
        HighPerformanceUI
    End Enum

    Public Class XDMessagingClient

        Public ReadOnly Property Listeners As New XDListeners

    End Class

    Public Class XDListeners

        Public Function GetListenerForMode(mode As XDTransportMode) As IXDListener
            Return New UdpListener(SynchronizationContext.Current)
        End Function

    End Class

    Public Interface IXDListener
        Event MessageReceived As EventHandler(Of XDMessageEventArgs)
        Sub RegisterChannel(channelName As String)
    End Interface

    Public Class XDMessageEventArgs
        Inherits EventArgs

        Public ReadOnly Property DataGram As DataGram

        Public Sub New(dataGram As DataGram)
            Me.DataGram = dataGram
        End Sub

    End Class

    Public Class DataGram

        Public ReadOnly Property Channel As String
        Public ReadOnly Property Message As String

        Public Sub New(channel As String, message As String)
            Me.Channel = channel
            Me.Message = message
        End Sub

    End Class

    Friend Class UdpListener
        Implements IXDListener

        Private Shared ReadOnly _ports As New Dictionary(Of Integer, List(Of KeyValuePair(Of String, UdpListener)))
        Private ReadOnly _context As SynchronizationContext

        Public Event MessageReceived As EventHandler(Of XDMessageEventArgs) Implements IXDListener.MessageReceived

        Public Sub New(context As SynchronizationContext)
            _context = context
        End Sub

        Public Sub RegisterChannel(channelName As String) Implements IXDListener.RegisterChannel
            Dim port = 45000 + Encoding.UTF8.GetBytes(channelName).Sum(Function(b) CInt(b)) Mod 1000
            SyncLock _ports
                Dim subscribers As List(Of KeyValuePair(Of String, UdpListener)) = Nothing
                If Not _ports.TryGetValue(port, subscribers) Then
                    Dim socket As UdpClient
                    Try
                        socket = New UdpClient(New IPEndPoint(IPAddress.Loopback, port))
                    Catch ex As SocketException
                        Trace.TraceWarning("XDMessaging: channel {0} not heard, port {1} is in use", channelName, port)
                        Return
                    End Try
                    subscribers = New List(Of KeyValuePair(Of String, UdpListener))
                    _ports(port) = subscribers
                    Dim receiver As New Thread(Sub() Receive(socket, subscribers)) With {.IsBackground = True, .Name = "XDMessaging " & port}
                    receiver.Start()
                End If
                subscribers.Add(New KeyValuePair(Of String, UdpListener)(channelName, Me))
            End SyncLock
        End Sub

        Private Shared Sub Receive(socket As UdpClient, subscribers As List(Of KeyValuePair(Of String, UdpListener)))
            Dim sender As IPEndPoint = Nothing
            Do
                Dim text As String
                Try
                    text = Encoding.UTF8.GetString(socket.Receive(sender))
                Catch ex As SocketException
                    Continue Do
                End Try
                Dim split = text.IndexOf(ControlChars.Lf)
                If split < 0 Then Continue Do
                Dim gram As New DataGram(text.Substring(0, split), text.Substring(split + 1))
                Dim listeners As List(Of UdpListener)
                SyncLock _ports
                    listeners = subscribers.Where(Function(s) s.Key = gram.Channel).Select(Function(s) s.Value).ToList()
                End SyncLock
                For Each listener In listeners
                    listener.Deliver(gram)
                Next
            Loop
        End Sub

        Private Sub Deliver(gram As DataGram)
            If _context Is Nothing Then
                RaiseEvent MessageReceived(Me, New XDMessageEventArgs(gram))
            Else
                _context.Post(Sub(state) RaiseEvent MessageReceived(Me, New XDMessageEventArgs(gram)), Nothing)
            End If
        End Sub

    End Class

End Namespace
