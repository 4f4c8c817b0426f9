' Stands in for Un4seen Bass.Net's Utils class: time formatting, dB conversion, the open-file
' filter, and cue-point and normalisation analysis computed from a WAV file's samples. It makes no
' sound.

Namespace Un4seen.Bass

    Public NotInheritable Class Utils

        Private Sub New()
        End Sub

        ''' <summary>"HHMMSS" gives hh:mm:ss, "MMSS" mm:ss, "MMSSF" mm:ss.f (tenths cut off).</summary>
        Public Shared Function FixTimespan(seconds As Double, format As String) As String
            Dim t = TimeSpan.FromSeconds(Math.Max(0, seconds))
            Select Case format
                Case "MMSS"
                    Return $"{Math.Floor(t.TotalMinutes):00}:{t.Seconds:00}"
                Case "MMSSF"
                    Return $"{Math.Floor(t.TotalMinutes):00}:{t.Seconds:00}.{t.Milliseconds \ 100}"
                Case Else
                    Return $"{Math.Floor(t.TotalHours):00}:{t.Minutes:00}:{t.Seconds:00}"
            End Select
        End Function

        Public Shared Function DBToLevel(dB As Double, maxLevel As Double) As Double
            Return maxLevel * 10 ^ (dB / 20)
        End Function

        ''' <summary>An open-file dialog filter for the formats the engine decodes (WAV only).</summary>
        Public Shared Function BASSAddOnGetSupportedFileFilter(plugins As Dictionary(Of Integer, String), allFormatName As String) As String
            Return $"{allFormatName}|*.wav|WAVE Audio|*.wav"
        End Function

        ''' <summary>
        ''' Scans a decoding stream's samples in 10 ms windows, reading blockSize seconds at a time,
        ''' without moving its position. cueInPos (seconds) is where the first window's peak reaches
        ''' dBIn, cueOutPos where the last window whose peak reaches dBOut ends; the start and the
        ''' end when no window does. findZeroCrossing 1 moves both outward to the nearest zero
        ''' crossing within a window, 2 inward. False (cues unchanged) for a handle with no samples.
        ''' </summary>
        Public Shared Function DetectCuePoints(stream As Integer, blockSize As Single, ByRef cueInPos As Double, ByRef cueOutPos As Double, dBIn As Double, dBOut As Double, findZeroCrossing As Integer) As Boolean
            Dim info = Bass.BASS_ChannelGetInfo(stream)
            Dim frames As Long = Engine.FrameCount(stream)
            If info Is Nothing OrElse frames < 0 Then Return False

            Dim window As Integer = Math.Max(1, info.freq \ 100)
            Dim levelIn = DBToLevel(dBIn, 1), levelOut = DBToLevel(dBOut, 1)
            Dim first As Long = -1, last As Long = -1
            For Each block In Blocks(stream, blockSize, 0, frames, window)
                Dim n As Integer = block.Value.Length \ info.chans
                For w As Integer = 0 To n - 1 Step window
                    Dim level = Peak(block.Value, w * info.chans, Math.Min(w + window, n) * info.chans)
                    If first < 0 AndAlso level >= levelIn Then first = block.Key + w
                    If level >= levelOut Then last = block.Key + Math.Min(w + window, n)
                Next
            Next
            If first < 0 Then first = 0
            If last < 0 Then last = frames
            If findZeroCrossing <> 0 Then
                first = ZeroCrossing(stream, first, If(findZeroCrossing = 1, -1, 1), window, info.chans)
                last = ZeroCrossing(stream, last, If(findZeroCrossing = 1, 1, -1), window, info.chans)
            End If
            cueInPos = first / info.freq
            cueOutPos = last / info.freq
            Return True
        End Function

        Public Shared Function DetectCuePoints(filename As String, blockSize As Single, ByRef cueInPos As Double, ByRef cueOutPos As Double, dBIn As Double, dBOut As Double, findZeroCrossing As Integer) As Boolean
            Dim stream = OpenFile(filename)
            If stream = 0 Then Return False
            Try
                Return DetectCuePoints(stream, blockSize, cueInPos, cueOutPos, dBIn, dBOut, findZeroCrossing)
            Finally
                Bass.BASS_StreamFree(stream)
            End Try
        End Function

        ''' <summary>
        ''' The linear gain that brings the file's highest sample between startpos and endpos
        ''' (seconds; endpos at or before startpos means to the end) to full scale; peak gets that
        ''' sample's level (0..1). A file that can't be read, or holds only silence, gives 1.
        ''' </summary>
        Public Shared Function GetNormalizationGain(filename As String, blockSize As Single, startpos As Double, endpos As Double, ByRef peak As Single) As Single
            peak = 0
            Dim stream = OpenFile(filename)
            If stream = 0 Then Return 1
            Try
                Dim info = Bass.BASS_ChannelGetInfo(stream)
                Dim frames As Long = Engine.FrameCount(stream)
                Dim first As Long = Math.Min(frames, CLng(Math.Max(0, startpos) * info.freq))
                Dim last As Long = If(endpos > startpos, Math.Min(frames, CLng(endpos * info.freq)), frames)
                For Each block In Blocks(stream, blockSize, first, last, 1)
                    peak = Math.Max(peak, Utils.Peak(block.Value, 0, block.Value.Length))
                Next
            Finally
                Bass.BASS_StreamFree(stream)
            End Try
            Return If(peak > 0, 1 / peak, 1)
        End Function

        ''' <summary>The samples of frames [first, last) in blocks of blockSize seconds, keyed by start frame.</summary>
        Private Shared Iterator Function Blocks(stream As Integer, blockSize As Single, first As Long, last As Long, align As Integer) As IEnumerable(Of KeyValuePair(Of Long, Single()))
            Dim freq = Bass.BASS_ChannelGetInfo(stream).freq
            Dim size As Integer = Math.Max(align, CInt(blockSize * freq) \ align * align)
            For start As Long = first To last - 1 Step size
                Yield New KeyValuePair(Of Long, Single())(start, Engine.PeekFrames(stream, start, CInt(Math.Min(size, last - start))))
            Next
        End Function

        Private Shared Function Peak(buf As Single(), from As Integer, [to] As Integer) As Single
            Dim p As Single = 0
            For i As Integer = from To [to] - 1
                p = Math.Max(p, Math.Abs(buf(i)))
            Next
            Return p
        End Function

        ''' <summary>The nearest frame from frame in direction dir (within range) where the first channel crosses zero.</summary>
        Private Shared Function ZeroCrossing(stream As Integer, frame As Long, dir As Integer, range As Integer, chans As Integer) As Long
            Dim start As Long = Math.Max(0, frame - range)
            Dim buf = Engine.PeekFrames(stream, start, 2 * range + 1)
            Dim n As Integer = buf.Length \ chans
            Dim i As Integer = CInt(frame - start)
            While i > 0 AndAlso i < n AndAlso Math.Abs(i - (frame - start)) <= range
                If buf(i * chans) = 0 OrElse Math.Sign(buf(i * chans)) <> Math.Sign(buf((i - 1) * chans)) Then Return start + i
                i += dir
            End While
            Return frame
        End Function

        ''' <summary>Opens a file as a decoding stream (read as it is on disk); 0 if it can't be.</summary>
        Private Shared Function OpenFile(filename As String) As Integer
            Dim fs As FileStream
            Try
                fs = New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException
                Return Engine.FailHandle(BASSError.BASS_ERROR_FILEOPEN)
            End Try
            Dim procs As New BASS_FILEPROCS(
                Sub(user) fs.Dispose(),
                Function(user) fs.Length,
                Function(buffer, length, user)
                    Dim bytes(length - 1) As Byte
                    Dim got = fs.Read(bytes, 0, length)
                    Marshal.Copy(bytes, 0, buffer, got)
                    Return got
                End Function,
                Function(offset, user)
                    fs.Position = offset
                    Return True
                End Function)
            Return Bass.BASS_StreamCreateFileUser(BASSStreamSystem.STREAMFILE_NOBUFFER, BASSFlag.BASS_STREAM_DECODE Or BASSFlag.BASS_SAMPLE_FLOAT, procs, IntPtr.Zero)
        End Function
    End Class

End Namespace
