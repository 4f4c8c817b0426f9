' Finds cue-in and cue-out positions in an audio file by feeding it to BASS through custom file
' callbacks. DetectCuePoints opens one shared stream, passes BASS the four procs, and BASS then
' pulls data through them while the BASS Utils helper scans the decoded audio. Every byte is
' bit-inverted before BASS sees it. Calls must not overlap, since each callback ignores its user
' pointer and uses the same module-level stream.
Imports System.IO
Imports System.Runtime.InteropServices
Imports NLog
Imports Un4seen.Bass

Module CuePoints
    ' local vars
    Private _fs As FileStream = Nothing ' the currently opened file

    Private ReadOnly _logger As Logger = LogManager.GetLogger("CuePointDetector")

    ' user file procs
    Private Sub MyFileProcUserClose(user As IntPtr)
        If _fs IsNot Nothing Then
            _fs.Close()
            _fs = Nothing
        End If
    End Sub

    Private Function MyFileProcUserLength(user As IntPtr) As Long
        If _fs Is Nothing Then
            Return -1
        End If
        Return _fs.Length
    End Function

    Private Function MyFileProcUserRead(buffer As IntPtr, length As Integer, user As IntPtr) As Integer
        If _fs Is Nothing Then
            Return -1
        End If
        Try
            Dim bytes = New Byte(length - 1) {}
            Dim bytesRead As Integer = _fs.Read(bytes, 0, length)
            Dim bits As BitArray = New BitArray(bytes)
            ' Inverts every bit of the whole buffer, e.g. 0x0F becomes 0xF0, but only the first
            ' bytesRead bytes are copied to BASS.
            bits.Not().CopyTo(bytes, 0)
            Marshal.Copy(bytes, 0, buffer, bytesRead)
            Return bytesRead
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Private Function MyFileProcUserSeek(offset As Long, user As IntPtr) As Boolean
        If _fs Is Nothing Then
            Return False
        End If
        Try
            _fs.Seek(offset, SeekOrigin.Begin)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' use the file "stream" with BASS
    ''' </summary>
    ''' <param name="filename"></param>
    Public Function DetectCuePoints(filename As String, ByRef cueInPos As Double, ByRef cueOutPos As Double) As Boolean
        _logger.Debug("DetectCuePoints for {0} started", filename)
        Dim fileProcs = New BASS_FILEPROCS(AddressOf MyFileProcUserClose, AddressOf MyFileProcUserLength,
                                           AddressOf MyFileProcUserRead, AddressOf MyFileProcUserSeek)
        If _fs Is Nothing Then
            _fs = New FileStream(filename, FileMode.Open, FileAccess.Read)
        End If

        ' Must follow opening _fs, because BASS calls the length and read procs while it creates
        ' the stream; a result of 0 means BASS could not open it.
        Dim stream = Bass.BASS_StreamCreateFileUser(BASSStreamSystem.STREAMFILE_NOBUFFER,
                                                    BASSFlag.BASS_SAMPLE_FLOAT Or BASSFlag.BASS_STREAM_AUTOFREE Or BASSFlag.BASS_STREAM_DECODE Or BASSFlag.BASS_ASYNCFILE, fileProcs, IntPtr.Zero)

        If stream <> 0 Then
            Utils.DetectCuePoints(stream, 1, cueInPos, cueOutPos, My.Settings.studioIntroDB, My.Settings.studioOutroDB, 2)
            _logger.Debug("DetectCuePoints for {0} has found the start marker at {1} and mix marker at {2}", filename, cueInPos, cueOutPos)
            Bass.BASS_StreamFree(stream)
            ' Closing resets _fs to Nothing, so the next call opens its own file.
            MyFileProcUserClose(IntPtr.Zero)
            Return True
        End If

        _logger.Debug("DetectCuePoints for {0} - unable to open audio file", filename)
        MyFileProcUserClose(IntPtr.Zero)

        Return False
    End Function
End Module
