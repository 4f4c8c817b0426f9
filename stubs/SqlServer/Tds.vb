' Stands in for Microsoft SQL Server: the TDS 7.4 wire format that System.Data.SqlClient speaks
' (packets, response tokens, typed column values and typed RPC parameter values).

''' <summary>One TDS message read from the client: its packet type, the status of its first packet and
''' its payload (all packets joined).</summary>
Friend Class TdsMessage
    Public Type As Byte
    Public Status As Byte
    Public Data As Byte()
End Class

''' <summary>Packet framing over the client's socket.</summary>
Friend Class TdsChannel
    Public Const Prelogin As Byte = &H12, Login7 As Byte = &H10, SqlBatch As Byte = 1, Rpc As Byte = 3,
                 Attention As Byte = 6, TransactionManager As Byte = &HE, Reply As Byte = 4

    Private ReadOnly _stream As NetworkStream
    Public PacketSize As Integer = 4096

    Sub New(stream As NetworkStream)
        _stream = stream
    End Sub

    ''' <summary>Reads packets up to the one marked end-of-message; Nothing when the client has gone.</summary>
    Function Receive() As TdsMessage
        Dim msg As TdsMessage = Nothing
        Dim data As New MemoryStream
        Do
            Dim header = ReadExactly(8)
            If header Is Nothing Then Return Nothing
            Dim length = header(2) * 256 + header(3)
            Dim body = ReadExactly(length - 8)
            If body Is Nothing Then Return Nothing
            If msg Is Nothing Then msg = New TdsMessage With {.Type = header(0), .Status = header(1)}
            data.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Exit Do
        Loop
        msg.Data = data.ToArray()
        Return msg
    End Function

    Private Function ReadExactly(count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim done = 0
        While done < count
            Dim n = _stream.Read(buffer, done, count - done)
            If n <= 0 Then Return Nothing
            done += n
        End While
        Return buffer
    End Function

    ''' <summary>Sends a payload as reply packets no bigger than the negotiated packet size.</summary>
    Sub Send(payload As Byte())
        Dim offset = 0, packetId = 1
        Do
            Dim chunk = Math.Min(PacketSize - 8, payload.Length - offset)
            Dim last = offset + chunk >= payload.Length
            Dim packet(chunk + 7) As Byte
            packet(0) = Reply
            packet(1) = CByte(If(last, 1, 0))
            packet(2) = CByte((chunk + 8) >> 8)
            packet(3) = CByte((chunk + 8) And &HFF)
            ' Bytes 4-5 (the SPID) and byte 7 stay 0 in every reply packet, while SQL Server puts
            ' the session's process id in the SPID field.
            packet(6) = CByte(packetId And &HFF)
            Array.Copy(payload, offset, packet, 8, chunk)
            _stream.Write(packet, 0, packet.Length)
            offset += chunk
            packetId += 1
            If last Then Exit Do
        Loop
    End Sub
End Class

''' <summary>Wire types of result columns, chosen from the declared column types.</summary>
Friend Enum ColKind
    Guid
    Bit
    TinyInt
    SmallInt
    Int
    BigInt
    Real
    Float
    DateTime
    NVarChar
    VarBinary
End Enum

Friend Class ResultColumn
    Public Name As String
    Public Kind As ColKind
    ''' <summary>Sent as nvarchar(max)/varbinary(max) (PLP) because a value is longer than 4000 characters.</summary>
    Public Plp As Boolean
End Class

''' <summary>Builds the token stream of one reply.</summary>
Friend Class TdsWriter
    Public Const DoneFinal As Integer = 0, DoneMore As Integer = 1, DoneError As Integer = 2, DoneCount As Integer = &H10,
                 DoneAttention As Integer = &H20
    Public Const TokDone As Byte = &HFD, TokDoneProc As Byte = &HFE, TokDoneInProc As Byte = &HFF
    Public Const CmdSelect As Integer = &HC1, CmdInsert As Integer = &HC3, CmdDelete As Integer = &HC4, CmdUpdate As Integer = &HC5
    ''' <summary>Latin1_General, case-insensitive (LCID 1033, sort order 52), as SQL Server's default.</summary>
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Public Shared ServerName As String = "SqlServerStandIn"

    Private ReadOnly _buf As New MemoryStream
    Private _lastDone As Integer = -1

    Sub B(v As Integer)
        _buf.WriteByte(CByte(v And &HFF))
    End Sub

    Sub U16(v As Integer)
        B(v) : B(v >> 8)
    End Sub

    Sub Bytes(data As Byte())
        _buf.Write(data, 0, data.Length)
    End Sub

    Sub I32(v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Sub I64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Sub BVarChar(s As String)
        B(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Sub UsVarChar(s As String)
        U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>The reply with the last DONE token's MORE bit cleared (a DONE is added if none was written).</summary>
    Function Finish() As Byte()
        If _lastDone < 0 Then Done(TokDone, DoneFinal, 0, 0)
        Dim data = _buf.ToArray()
        data(_lastDone) = CByte(data(_lastDone) And Not DoneMore)
        Return data
    End Function

    Sub Done(token As Byte, status As Integer, curCmd As Integer, count As Long)
        B(token)
        _lastDone = CInt(_buf.Position)
        U16(status) : U16(curCmd) : I64(count)
    End Sub

    Sub ReturnStatus(value As Integer)
        B(&H79) : I32(value)
    End Sub

    Sub [Error](number As Integer, message As String, procName As String, line As Integer)
        If message.Length > 4000 Then message = message.Substring(0, 4000)
        B(&HAA)
        U16(4 + 1 + 1 + 2 + message.Length * 2 + 1 + ServerName.Length * 2 + 1 + procName.Length * 2 + 4)
        ' Every error is sent with state 1 and severity 16 whatever its number, while SQL Server
        ' uses each error's own state and severity.
        I32(number) : B(1) : B(16)
        UsVarChar(message) : BVarChar(ServerName) : BVarChar(procName) : I32(line)
    End Sub

    Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        B(&HE3) : U16(1 + 1 + newValue.Length * 2 + 1 + oldValue.Length * 2)
        B(type) : BVarChar(newValue) : BVarChar(oldValue)
    End Sub

    Sub EnvChangeBytes(type As Integer, newValue As Byte(), oldValue As Byte())
        B(&HE3) : U16(1 + 1 + newValue.Length + 1 + oldValue.Length)
        B(type) : B(newValue.Length) : Bytes(newValue) : B(oldValue.Length) : Bytes(oldValue)
    End Sub

    Sub LoginAck()
        Dim program = "Microsoft SQL Server"
        B(&HAD) : U16(1 + 4 + 1 + program.Length * 2 + 4)
        B(1) : Bytes({&H74, 0, 0, 4}) : BVarChar(program) : Bytes({16, 0, 0, 0})
    End Sub

    Sub ColMetadata(cols As List(Of ResultColumn))
        B(&H81) : U16(cols.Count)
        For Each c In cols
            ' Every column is described as nullable with user type 0 whatever its declaration,
            ' while SQL Server reports the column's real nullability and identity flags.
            I32(0) : U16(1) ' user type, flags: nullable
            Select Case c.Kind
                Case ColKind.Guid : B(&H24) : B(16)
                Case ColKind.Bit : B(&H68) : B(1)
                Case ColKind.TinyInt : B(&H26) : B(1)
                Case ColKind.SmallInt : B(&H26) : B(2)
                Case ColKind.Int : B(&H26) : B(4)
                Case ColKind.BigInt : B(&H26) : B(8)
                Case ColKind.Real : B(&H6D) : B(4)
                Case ColKind.Float : B(&H6D) : B(8)
                Case ColKind.DateTime : B(&H6F) : B(8)
                Case ColKind.NVarChar : B(&HE7) : U16(If(c.Plp, &HFFFF, 8000)) : Bytes(Collation)
                Case ColKind.VarBinary : B(&HA5) : U16(If(c.Plp, &HFFFF, 8000))
            End Select
            BVarChar(If(c.Name.Length > 128, c.Name.Substring(0, 128), c.Name))
        Next
    End Sub

    ''' <summary>A ROW token; values are as SQLite returned them (Long, Double, String, Byte() or Nothing).</summary>
    Sub Row(cols As List(Of ResultColumn), values As Object())
        B(&HD1)
        For i = 0 To cols.Count - 1
            Dim c = cols(i), v = values(i)
            Dim data = If(v Is Nothing, Nothing, Encode(c.Kind, v))
            Select Case c.Kind
                Case ColKind.NVarChar, ColKind.VarBinary
                    If c.Plp Then
                        If data Is Nothing Then
                            I64(-1)
                        Else
                            I64(data.Length)
                            If data.Length > 0 Then I32(data.Length) : Bytes(data)
                            I32(0)
                        End If
                    ElseIf data Is Nothing Then
                        U16(&HFFFF)
                    Else
                        U16(data.Length) : Bytes(data)
                    End If
                Case Else
                    If data Is Nothing Then
                        B(0)
                    Else
                        B(data.Length) : Bytes(data)
                    End If
            End Select
        Next
    End Sub

    ''' <summary>The wire bytes of one value (Nothing for a value the column's type can't hold).</summary>
    Shared Function Encode(kind As ColKind, v As Object) As Byte()
        Select Case kind
            Case ColKind.Guid
                If TypeOf v Is Byte() AndAlso DirectCast(v, Byte()).Length = 16 Then Return DirectCast(v, Byte())
                Dim g As Guid
                If Guid.TryParse(Convert.ToString(v, CultureInfo.InvariantCulture), g) Then Return g.ToByteArray()
                Return Nothing
            Case ColKind.Bit
                Return {CByte(If(ToNumber(v) <> 0, 1, 0))}
            Case ColKind.TinyInt
                Return {CByte(CLng(Math.Truncate(ToNumber(v))) And &HFF)}
            Case ColKind.SmallInt
                Return BitConverter.GetBytes(CShort(Math.Truncate(ToNumber(v))))
            Case ColKind.Int
                Return BitConverter.GetBytes(CInt(Math.Truncate(ToNumber(v))))
            Case ColKind.BigInt
                Return BitConverter.GetBytes(CLng(Math.Truncate(ToNumber(v))))
            Case ColKind.Real
                Return BitConverter.GetBytes(CSng(ToNumber(v)))
            Case ColKind.Float
                Return BitConverter.GetBytes(ToNumber(v))
            Case ColKind.DateTime
                Dim d As DateTime
                If Not DateTime.TryParse(Convert.ToString(v, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return Nothing
                Dim days = CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays)
                Dim ticks = CLng(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))
                If ticks >= 25920000 Then days += 1 : ticks = 0
                Dim data(7) As Byte
                BitConverter.GetBytes(days).CopyTo(data, 0)
                BitConverter.GetBytes(CUInt(ticks)).CopyTo(data, 4)
                Return data
            Case ColKind.NVarChar
                Return Encoding.Unicode.GetBytes(AsText(v))
            Case Else
                Return If(TypeOf v Is Byte(), DirectCast(v, Byte()), Encoding.Unicode.GetBytes(AsText(v)))
        End Select
    End Function

    ''' <summary>Text as SQL Server would show it; a stored Guid reads back in its canonical form.</summary>
    Shared Function AsText(v As Object) As String
        If TypeOf v Is Byte() Then
            Dim b = DirectCast(v, Byte())
            If b.Length = 16 Then Return New Guid(b).ToString()
            Return Convert.ToBase64String(b)
        End If
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ToNumber(v As Object) As Double
        If TypeOf v Is String Then
            Dim s = DirectCast(v, String), d As Double, b As Boolean
            If Boolean.TryParse(s, b) Then Return If(b, 1, 0)
            ' Text that is neither a Boolean nor a number becomes 0 here, while SQL Server fails
            ' such a conversion with an error.
            Return If(Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d), d, 0)
        End If
        Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
    End Function
End Class

''' <summary>Reads the fields of a client message (little-endian) and RPC parameter values.</summary>
Friend Class TdsReader
    Public Pos As Integer
    Private ReadOnly _d As Byte()

    Sub New(data As Byte())
        _d = data
    End Sub

    ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= _d.Length
        End Get
    End Property

    Function U8() As Integer
        Pos += 1
        Return _d(Pos - 1)
    End Function

    Function U16() As Integer
        Pos += 2
        Return _d(Pos - 2) Or (CInt(_d(Pos - 1)) << 8)
    End Function

    Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(_d, Pos - 4)
    End Function

    Function Take(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(_d, Pos, b, 0, n)
        Pos += n
        Return b
    End Function

    Function Text(chars As Integer) As String
        Return Encoding.Unicode.GetString(Take(chars * 2))
    End Function

    Sub SkipAllHeaders()
        Dim total = I32()
        ' All headers, the transaction descriptor included, are skipped unread, while SQL Server
        ' uses the descriptor to tie the request to its transaction.
        Pos += total - 4
    End Sub

    ''' <summary>Reads a TYPE_INFO and the value after it. Values come back as SQLite will store them:
    ''' DBNull, Long (integers and bit), Double (real, float, decimal, money), String (text and dates in
    ''' the stored date format), Byte() (uniqueidentifier in .NET Guid byte order, varbinary).</summary>
    Function TypedValue() As Object
        Dim type = U8()
        Select Case type
            Case &H26, &H68, &H6D, &H6F, &H6E, &H24 ' intn bitn fltn datetimn moneyn guid
                U8()
                Dim len = U8()
                If len = 0 Then Return DBNull.Value
                Dim b = Take(len)
                Select Case type
                    Case &H26
                        Select Case len
                            Case 1 : Return CLng(b(0))
                            Case 2 : Return CLng(BitConverter.ToInt16(b, 0))
                            Case 4 : Return CLng(BitConverter.ToInt32(b, 0))
                            Case Else : Return BitConverter.ToInt64(b, 0)
                        End Select
                    Case &H68 : Return CLng(If(b(0) <> 0, 1, 0))
                    Case &H6D : Return If(len = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case &H6F
                        If len = 4 Then Return Sql.FormatDate(New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2)))
                        Return Sql.FormatDate(New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3)))
                    Case &H6E
                        If len = 4 Then Return BitConverter.ToInt32(b, 0) / 10000.0
                        Return ((CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000.0
                    Case Else : Return b
                End Select
            Case &H6A, &H6C ' decimaln numericn
                U8() : U8()
                Dim scale = U8(), len = U8()
                If len = 0 Then Return DBNull.Value
                Dim sign = U8()
                Dim magnitude = New BigInteger(Take(len - 1), isUnsigned:=True)
                ' Decimal and numeric, like money above, become a Double, so values beyond about
                ' 15 significant digits lose precision that SQL Server's exact types keep.
                Return If(sign = 1, 1, -1) * CDbl(magnitude) / Math.Pow(10, scale)
            Case &H28 ' date
                Dim len = U8()
                If len = 0 Then Return DBNull.Value
                Return Sql.FormatDate(New DateTime(1, 1, 1).AddDays(UInt(3)))
            Case &H29, &H2A, &H2B ' time datetime2 datetimeoffset
                Dim scale = U8(), len = U8()
                If len = 0 Then Return DBNull.Value
                Dim timeLen = If(scale <= 2, 3, If(scale <= 4, 4, 5))
                Dim time = New TimeSpan(UInt(timeLen) * CLng(Math.Pow(10, 7 - scale)))
                If type = &H29 Then Return Sql.FormatDate(New DateTime(1900, 1, 1) + time)
                Dim d = New DateTime(1, 1, 1).AddDays(UInt(3)) + time
                ' The offset is added to the UTC value and then dropped, so the stored text is
                ' local time with no offset, unlike SQL Server's datetimeoffset.
                If type = &H2B Then d = d.AddMinutes(CShort(U16()))
                Return Sql.FormatDate(d)
            Case &HE7, &HA7, &HEF, &HAF, &HA5, &HAD ' nvarchar varchar nchar char varbinary binary
                Dim maxLen = U16()
                If type <> &HA5 AndAlso type <> &HAD Then Take(5)
                Dim data As Byte()
                If maxLen = &HFFFF Then
                    data = Plp()
                Else
                    Dim len = U16()
                    data = If(len = &HFFFF, Nothing, Take(len))
                End If
                Return Decode(type, data)
            Case &H63, &H23, &H22 ' ntext text image
                I32()
                If type <> &H22 Then Take(5)
                Dim len = I32()
                Return Decode(type, If(len = -1, Nothing, Take(len)))
        End Select
        ' Other parameter types, such as xml, sql_variant or table-valued parameters, fail here
        ' with error 8016, while SQL Server accepts them.
        Throw New SqlError(8016, $"The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Type 0x{type:X2} is not supported.")
    End Function

    Private Function UInt(bytes As Integer) As Long
        Dim v As Long = 0
        For i = 0 To bytes - 1
            v = v Or (CLng(U8()) << (8 * i))
        Next
        Return v
    End Function

    Private Function Plp() As Byte()
        Dim total = BitConverter.ToInt64(Take(8), 0)
        If total = -1 Then Return Nothing
        Dim data As New MemoryStream
        Do
            Dim chunk = I32()
            If chunk = 0 Then Exit Do
            data.Write(Take(chunk), 0, chunk)
        Loop
        Return data.ToArray()
    End Function

    Private Shared Function Decode(type As Integer, data As Byte()) As Object
        If data Is Nothing Then Return DBNull.Value
        Select Case type
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(data)
            ' varchar, char and text are decoded as Latin-1 whatever collation the five skipped
            ' bytes name, while SQL Server uses that collation's code page.
            Case &HA7, &HAF, &H23 : Return Encoding.Latin1.GetString(data)
            Case Else : Return data
        End Select
    End Function
End Class

''' <summary>An error reported to the client as an ERROR token (SqlException on its side).</summary>
Friend Class SqlError
    Inherits Exception

    Public ReadOnly Number As Integer

    Sub New(number As Integer, message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class
