' Stands in for Microsoft SQL Server: a TDS 7.4 server on 127.0.0.1 that keeps its data in a SQLite
' file. Usage: SqlServer <port> <sqlite-file> (port 0 picks a free port; the line printed names it).

Module Program
    Private _dbPath As String

    Function Main(args As String()) As Integer
        If args.Length <> 2 Then
            Console.Error.WriteLine("usage: SqlServer <port> <sqlite-file>")
            Return 2
        End If
        _dbPath = Path.GetFullPath(args(1))
        Engine.PrepareFile(_dbPath)
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine($"listening on 127.0.0.1:{DirectCast(listener.LocalEndpoint, IPEndPoint).Port}")
        Console.Out.Flush()
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            t.Start()
        Loop
    End Function

    ''' <summary>One client connection, request by request, until it closes.</summary>
    Private Sub Serve(client As TcpClient)
        Try
            Using client
                Using engine As New Engine(_dbPath)
                    client.NoDelay = True
                    Dim channel As New TdsChannel(client.GetStream())
                    Do
                        Dim msg = channel.Receive()
                        If msg Is Nothing Then Exit Do
                        If msg.Type = TdsChannel.Prelogin Then
                            channel.Send(PreloginReply())
                            Continue Do
                        End If
                        Dim w As New TdsWriter
                        engine.Out = w
                        Dim loginPacketSize = 0
                        Try
                            ' status 0x08: reset a pooled connection before this request
                            If (msg.Status And 8) <> 0 Then engine.Reset()
                            Dim r As New TdsReader(msg.Data)
                            Select Case msg.Type
                                Case TdsChannel.Login7
                                    loginPacketSize = Login(r, w)
                                Case TdsChannel.SqlBatch
                                    r.SkipAllHeaders()
                                    engine.RunBatch(r.Text((msg.Data.Length - r.Pos) \ 2))
                                Case TdsChannel.Rpc
                                    Rpc(r, engine)
                                Case TdsChannel.TransactionManager
                                    r.SkipAllHeaders()
                                    Select Case r.U16()
                                        Case 5 : engine.Begin()
                                        Case 7 : engine.Commit()
                                        Case 8 : engine.Rollback()
                                    End Select
                                    w.Done(TdsWriter.TokDone, TdsWriter.DoneFinal, 0, 0)
                                Case TdsChannel.Attention
                                    w.Done(TdsWriter.TokDone, TdsWriter.DoneAttention, 0, 0)
                            End Select
                        Catch ex As Exception When Not TypeOf ex Is IOException
                            Console.Error.WriteLine(ex)
                            w = New TdsWriter
                            w.Error(If(TypeOf ex Is SqlError, DirectCast(ex, SqlError).Number, 50000), ex.Message, "", 1)
                            w.Done(TdsWriter.TokDone, TdsWriter.DoneError, 0, 0)
                        End Try
                        channel.Send(w.Finish())
                        If loginPacketSize > 0 Then channel.PacketSize = loginPacketSize
                    Loop
                End Using
            End Using
        Catch ex As Exception
            ' the client went away (or sent something unreadable): only this connection ends
        End Try
    End Sub

    ''' <summary>Version 16.0; encryption not supported, so no TLS; no instance name; no MARS.</summary>
    Private Function PreloginReply() As Byte()
        Return {0, 0, 21, 0, 6,
                1, 0, 27, 0, 1,
                2, 0, 28, 0, 1,
                4, 0, 29, 0, 1,
                &HFF,
                16, 0, 0, 0, 0, 0,
                2,
                0,
                0}
    End Function

    ''' <summary>Any login is accepted. Answers with the database named in the login, the collation,
    ''' the language, LOGINACK for TDS 7.4 and the client's packet size; returns that size.</summary>
    Private Function Login(r As TdsReader, w As TdsWriter) As Integer
        r.Pos = 8
        Dim packetSize = Math.Max(512, Math.Min(32767, r.I32()))
        r.Pos = 68
        Dim databaseOffset = r.U16(), databaseLength = r.U16()
        r.Pos = databaseOffset
        Dim database = r.Text(databaseLength)
        w.EnvChange(1, If(database = "", "master", database), "master")
        w.EnvChangeBytes(7, TdsWriter.Collation, {})
        w.EnvChange(2, "us_english", "")
        w.LoginAck()
        w.EnvChange(4, packetSize.ToString(), "4096")
        w.Done(TdsWriter.TokDone, TdsWriter.DoneFinal, 0, 0)
        Return packetSize
    End Function

    ''' <summary>An RPC: sp_executesql (procedure id 10 or by name) or a stored procedure by name.</summary>
    Private Sub Rpc(r As TdsReader, engine As Engine)
        r.SkipAllHeaders()
        Dim nameLength = r.U16()
        Dim name = If(nameLength = &HFFFF, If(r.U16() = 10, "sp_executesql", ""), r.Text(nameLength))
        r.U16() ' option flags
        Dim params As New List(Of KeyValuePair(Of String, Object))
        While Not r.AtEnd
            Dim paramName = r.Text(r.U8())
            r.U8() ' status flags
            params.Add(New KeyValuePair(Of String, Object)(paramName, r.TypedValue()))
        End While
        If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            engine.ExecuteSql(Convert.ToString(params(0).Value), params.Skip(2).ToList())
        Else
            engine.ExecuteProcedure(name.Split("."c).Last().Trim("["c, "]"c), params)
        End If
    End Sub
End Module
