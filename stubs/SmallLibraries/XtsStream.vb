' Stand-in for Rebex.Security's XtsStream (Rebex Security library): a read/write/seekable stream that
' encrypts everything written to the stream under it with XTS-AES (IEEE 1619) and decrypts what is read.
' Data units are 512-byte sectors numbered from 0 (the sector index is the tweak). The two AES-256 keys
' come from the password by PBKDF2 (Rfc2898DeriveBytes). The stream under it keeps the plain length:
' a short last sector uses ciphertext stealing, and a last sector under 16 bytes (which XTS can't
' encrypt) is XORed with the AES of its tweak.

Namespace Rebex.Security

    ''' <summary>
    ''' Keeps its own position apart from the inner stream's position and works one 512-byte sector
    ''' at a time. Read decrypts each sector it touches through ReadSector and copies out the wanted
    ''' slice. Write decrypts the sector first unless the write starts at the sector and covers all
    ''' its stored bytes; it then patches in the new bytes, re-encrypts the sector and writes it
    ''' back at the sector's offset. Transform derives the sector's tweak and builds one mask per
    ''' 16-byte block plus one spare, and CryptBlocks applies mask, AES, mask. Length is the inner
    ''' stream's length, so reads stop there, and SetLength always throws NotSupportedException.
    ''' </summary>
    Public Class XtsStream
        Inherits Stream

        Private Const SectorSize As Integer = 512
        Private Shared ReadOnly KeySalt As Byte() = Encoding.ASCII.GetBytes("XtsStream sector keys")

        Private ReadOnly _inner As Stream
        Private ReadOnly _dataEncryptor As ICryptoTransform
        Private ReadOnly _dataDecryptor As ICryptoTransform
        Private ReadOnly _tweakEncryptor As ICryptoTransform
        Private _position As Long

        Public Sub New(stream As Stream, password As String)
            _inner = stream
            Dim keys As Byte()
            Using derive As New Rfc2898DeriveBytes(password, KeySalt, 10000)
                keys = derive.GetBytes(64)
            End Using
            Dim dataKey = New Byte(31) {}
            Dim tweakKey = New Byte(31) {}
            Buffer.BlockCopy(keys, 0, dataKey, 0, 32)
            Buffer.BlockCopy(keys, 32, tweakKey, 0, 32)
            _dataEncryptor = CreateAes(dataKey).CreateEncryptor()
            _dataDecryptor = CreateAes(dataKey).CreateDecryptor()
            _tweakEncryptor = CreateAes(tweakKey).CreateEncryptor()
        End Sub

        Private Shared Function CreateAes(key As Byte()) As Aes
            Dim cipher = Aes.Create()
            cipher.Mode = CipherMode.ECB
            cipher.Padding = PaddingMode.None
            cipher.Key = key
            Return cipher
        End Function

        Public Overrides ReadOnly Property CanRead As Boolean
            Get
                Return _inner.CanRead
            End Get
        End Property

        Public Overrides ReadOnly Property CanSeek As Boolean
            Get
                Return _inner.CanSeek
            End Get
        End Property

        Public Overrides ReadOnly Property CanWrite As Boolean
            Get
                Return _inner.CanWrite
            End Get
        End Property

        Public Overrides ReadOnly Property Length As Long
            Get
                Return _inner.Length
            End Get
        End Property

        Public Overrides Property Position As Long
            Get
                Return _position
            End Get
            Set(value As Long)
                _position = value
            End Set
        End Property

        Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
            Select Case origin
                Case SeekOrigin.Begin
                    _position = offset
                Case SeekOrigin.Current
                    _position += offset
                Case SeekOrigin.End
                    _position = Length + offset
            End Select
            Return _position
        End Function

        Public Overrides Sub SetLength(value As Long)
            Throw New NotSupportedException()
        End Sub

        Public Overrides Sub Flush()
            _inner.Flush()
        End Sub

        Public Overrides Function Read(buffer As Byte(), offset As Integer, count As Integer) As Integer
            Dim total As Integer = 0
            count = CInt(Math.Max(0, Math.Min(count, Length - _position)))
            While count > 0
                Dim sector As Long = _position \ SectorSize
                Dim inSector As Integer = CInt(_position Mod SectorSize)
                Dim plain = ReadSector(sector)
                Dim n = Math.Min(count, plain.Length - inSector)
                System.Buffer.BlockCopy(plain, inSector, buffer, offset, n)
                _position += n : offset += n : count -= n : total += n
            End While
            Return total
        End Function

        Public Overrides Sub Write(buffer As Byte(), offset As Integer, count As Integer)
            ' Writing past the end first fills the gap with zeros, as a file stream does.
            If _position > Length Then
                Dim target = _position
                _position = Length
                Write(New Byte(CInt(target - _position) - 1) {}, 0, CInt(target - _position))
            End If
            While count > 0
                Dim sector As Long = _position \ SectorSize
                Dim inSector As Integer = CInt(_position Mod SectorSize)
                Dim n = Math.Min(count, SectorSize - inSector)
                Dim stored = CInt(Math.Max(0, Math.Min(SectorSize, Length - sector * SectorSize)))
                Dim plain As Byte()
                If inSector = 0 AndAlso n >= stored Then
                    plain = New Byte(n - 1) {}
                Else
                    plain = ReadSector(sector)
                    If plain.Length < inSector + n Then Array.Resize(plain, inSector + n)
                End If
                System.Buffer.BlockCopy(buffer, offset, plain, inSector, n)
                _inner.Position = sector * SectorSize
                Dim cipher = Transform(plain, sector, True)
                _inner.Write(cipher, 0, cipher.Length)
                _position += n : offset += n : count -= n
            End While
        End Sub

        Private Function ReadSector(sector As Long) As Byte()
            Dim size = CInt(Math.Max(0, Math.Min(SectorSize, Length - sector * SectorSize)))
            Dim data = New Byte(size - 1) {}
            _inner.Position = sector * SectorSize
            Dim done As Integer = 0
            While done < size
                Dim n = _inner.Read(data, done, size - done)
                If n <= 0 Then Throw New EndOfStreamException()
                done += n
            End While
            Return Transform(data, sector, False)
        End Function

        ' One data unit of XTS: block j is AES(P xor T*a^j) xor T*a^j with T = AES(tweak key, sector).
        Private Function Transform(data As Byte(), sector As Long, encrypt As Boolean) As Byte()
            Dim tweak = New Byte(15) {}
            BitConverter.GetBytes(sector).CopyTo(tweak, 0)
            _tweakEncryptor.TransformBlock(tweak, 0, 16, tweak, 0)
            Dim result = CType(data.Clone(), Byte())
            Dim blocks = data.Length \ 16
            Dim tail = data.Length Mod 16
            If blocks = 0 Then
                Dim pad = New Byte(15) {}
                _dataEncryptor.TransformBlock(tweak, 0, 16, pad, 0)
                For i = 0 To tail - 1
                    result(i) = result(i) Xor pad(i)
                Next
                Return result
            End If
            ' Masks for every block, plus one more for ciphertext stealing.
            Dim masks = New Byte((blocks + 1) * 16 - 1) {}
            For j = 0 To blocks
                System.Buffer.BlockCopy(tweak, 0, masks, j * 16, 16)
                MultiplyByAlpha(tweak)
            Next
            ' With a tail, the last full block is done after the tail is stolen into it.
            Dim whole = If(tail = 0, blocks, blocks - 1)
            If whole > 0 Then CryptBlocks(result, 0, whole, masks, 0, encrypt)
            If tail > 0 Then
                Dim last = whole * 16
                ' Encryption: last full block under mask j, then the stolen block under mask j+1.
                ' Decryption takes the masks the other way round.
                Dim first = If(encrypt, whole, whole + 1)
                Dim second = If(encrypt, whole + 1, whole)
                Dim block = New Byte(15) {}
                System.Buffer.BlockCopy(result, last, block, 0, 16)
                CryptBlocks(block, 0, 1, masks, first * 16, encrypt)
                Dim stolen = New Byte(15) {}
                System.Buffer.BlockCopy(result, last + 16, stolen, 0, tail)
                System.Buffer.BlockCopy(block, tail, stolen, tail, 16 - tail)
                System.Buffer.BlockCopy(block, 0, result, last + 16, tail)
                CryptBlocks(stolen, 0, 1, masks, second * 16, encrypt)
                System.Buffer.BlockCopy(stolen, 0, result, last, 16)
            End If
            Return result
        End Function

        Private Sub CryptBlocks(data As Byte(), start As Integer, count As Integer, masks As Byte(), maskStart As Integer, encrypt As Boolean)
            Dim size = count * 16
            For i = 0 To size - 1
                data(start + i) = data(start + i) Xor masks(maskStart + i)
            Next
            Dim transform = If(encrypt, _dataEncryptor, _dataDecryptor)
            transform.TransformBlock(data, start, size, data, start)
            For i = 0 To size - 1
                data(start + i) = data(start + i) Xor masks(maskStart + i)
            Next
        End Sub

        ' Multiplication by the primitive element of GF(2^128), little-endian as XTS defines it.
        Private Shared Sub MultiplyByAlpha(tweak As Byte())
            Dim carry As Integer = 0
            For i = 0 To 15
                Dim nextCarry = tweak(i) >> 7
                tweak(i) = CByte(((CInt(tweak(i)) << 1) And &HFF) Or carry)
                carry = nextCarry
            Next
            If carry <> 0 Then tweak(0) = tweak(0) Xor CByte(&H87)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                _inner.Dispose()
                _dataEncryptor.Dispose()
                _dataDecryptor.Dispose()
                _tweakEncryptor.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
