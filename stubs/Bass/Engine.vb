' Stands in for the BASS audio engine behind Bass.Net: the channel table, the clock that moves
' playing channels on with wall time, mixing, DSP/FX, syncs and WAV decoding. It makes no sound:
' what the outputs pull is computed and then dropped.

Namespace Un4seen.Bass

    Friend Delegate Sub DspProc(buffer As Single(), frames As Integer, c As Chan)

    Friend Class DspEntry
        Public Id As Integer
        Public Priority As Integer
        Public Proc As DspProc
        Public Fx As AddOn.Fx.FxUnit
    End Class

    Friend Class SyncEntry
        Public Id As Integer
        Public Type As BASSSync
        Public OneTime As Boolean
        Public Param As Long
        Public Proc As SYNCPROC
        Public User As IntPtr
    End Class

    Friend Class Slide
        Public Attrib As BASSAttribute
        Public From As Single
        Public Target As Single
        Public Duration As Double
        Public Elapsed As Double
    End Class

    ''' <summary>One stream, mixer or split stream.</summary>
    Friend Class Chan
        Public Handle As Integer
        Public Device As Integer
        Public Flags As BASSFlag
        Public Freq As Integer
        Public Chans As Integer
        ' A file stream's PCM data (its WAV "data" chunk) and sample format.
        Public Data As Byte()
        Public DataOffset As Integer
        Public Bits As Integer
        Public FloatData As Boolean
        ''' <summary>Length in frames; -1 for mixers and split streams, which never end.</summary>
        Public Frames As Long = -1
        Public Procs As BASS_FILEPROCS
        Public User As IntPtr
        ''' <summary>Position in frames.</summary>
        Public Pos As Long
        Public Ended As Boolean
        Public Stopped As Boolean
        Public Playing As Boolean
        Public Freed As Boolean
        Public Vol As Single = 1
        Public Pan As Single
        Public ReadOnly Slides As New List(Of Slide)
        Public ReadOnly Syncs As New List(Of SyncEntry)
        Public ReadOnly Dsps As New List(Of DspEntry)
        Public IsMixer As Boolean
        Public ReadOnly Sources As New List(Of Chan)
        ' As a mixer source: its mixer, the flags it was added with, the mixer frames still to
        ' wait before it is heard, the mixer frames it may still give (-1 = no limit), paused.
        Public Mixer As Chan
        Public MixFlags As BASSFlag
        Public MixDelay As Long
        Public MixLeft As Long = -1
        Public MixPaused As Boolean
        Public ResampleAcc As Double
        ' A split stream's source, and a source's last block, which every split of it shares.
        Public SplitOf As Chan
        Public LastTick As Long = -1
        Public LastBuf As Single()
        ' Fractional frames owed by the clock to a channel pulled by an output.
        Public Pending As Double

        Public ReadOnly Property IsDecode As Boolean
            Get
                Return (Flags And BASSFlag.BASS_STREAM_DECODE) <> 0
            End Get
        End Property

        Public ReadOnly Property BytesPerFrame As Integer
            Get
                Return Chans * If((Flags And BASSFlag.BASS_SAMPLE_FLOAT) <> 0, 4, 2)
            End Get
        End Property

        ''' <summary>Decodes frames [start, start+count) of the file's data to floats.</summary>
        Public Sub Decode(start As Long, count As Integer, buf As Single())
            Dim bps As Integer = Bits \ 8
            Dim p As Long = DataOffset + start * Chans * bps
            For i As Integer = 0 To count * Chans - 1
                Dim q As Integer = CInt(p)
                Select Case Bits
                    Case 8
                        buf(i) = (Data(q) - 128) / 128.0F
                    Case 16
                        buf(i) = BitConverter.ToInt16(Data, q) / 32768.0F
                    Case 24
                        buf(i) = ((CInt(Data(q + 2)) << 24 Or CInt(Data(q + 1)) << 16 Or CInt(Data(q)) << 8) >> 8) / 8388608.0F
                    Case Else
                        buf(i) = If(FloatData, BitConverter.ToSingle(Data, q), CSng(BitConverter.ToInt32(Data, q) / 2147483648.0))
                End Select
                p += bps
            Next
        End Sub
    End Class

    ''' <summary>
    ''' The engine. Every 10 ms its clock thread gives each output the frames of the wall time that
    ''' has passed: a played channel (BASS_ChannelPlay) and a channel enabled on a started ASIO
    ''' device pull their sources, mixers pull theirs, split streams pull their source once per
    ''' tick. Syncs and DSP notifications are run in order on one background thread, never on the
    ''' caller's thread.
    ''' </summary>
    Friend NotInheritable Class Engine
        Friend Shared ReadOnly Gate As New Object
        Friend Shared ReadOnly Devices As New HashSet(Of Integer)
        Friend Shared CurrentDevice As Integer = -1
        Friend Shared Cpu As Single
        Private Shared ReadOnly Channels As New Dictionary(Of Integer, Chan)
        Private Shared ReadOnly Fxs As New Dictionary(Of Integer, AddOn.Fx.FxUnit)
        Private Shared ReadOnly Pulled As New HashSet(Of Integer)
        Private Shared ReadOnly Callbacks As New BlockingCollection(Of Action)
        Private Shared _nextHandle As Integer = &H10000
        Private Shared _tick As Long
        Private Shared _clock As Thread
        <ThreadStatic> Private Shared _error As BASSError

        Private Sub New()
        End Sub

        Friend Shared ReadOnly Property LastError As BASSError
            Get
                Return _error
            End Get
        End Property

        Friend Shared Function Ok() As Boolean
            _error = BASSError.BASS_OK
            Return True
        End Function

        Friend Shared Function Fail(code As BASSError) As Boolean
            _error = code
            Return False
        End Function

        Friend Shared Function FailHandle(code As BASSError) As Integer
            _error = code
            Return 0
        End Function

        Friend Shared Function NewHandle() As Integer
            Return Interlocked.Increment(_nextHandle)
        End Function

        ''' <summary>The live channel with this handle, or Nothing with BASS_ERROR_HANDLE.</summary>
        Friend Shared Function Find(handle As Integer) As Chan
            Dim c As Chan = Nothing
            If Not Channels.TryGetValue(handle, c) Then Fail(BASSError.BASS_ERROR_HANDLE)
            Return c
        End Function

        Friend Shared Function FindFx(handle As Integer) As AddOn.Fx.FxUnit
            Dim fx As AddOn.Fx.FxUnit = Nothing
            Fxs.TryGetValue(handle, fx)
            Return fx
        End Function

        Friend Shared Function AllChannels() As Chan()
            Return Channels.Values.ToArray()
        End Function

        ''' <summary>Registers a new channel on the current device and gives its handle.</summary>
        Friend Shared Function Add(c As Chan) As Integer
            SyncLock Gate
                If Not Devices.Contains(CurrentDevice) Then
                    If c.Procs IsNot Nothing Then c.Procs.close(c.User)
                    Return FailHandle(BASSError.BASS_ERROR_INIT)
                End If
                c.Handle = NewHandle()
                c.Device = CurrentDevice
                Channels.Add(c.Handle, c)
                Ok()
                Return c.Handle
            End SyncLock
        End Function

        Friend Shared Sub Start()
            If _clock IsNot Nothing Then Return
            _clock = New Thread(AddressOf ClockLoop) With {.IsBackground = True, .Name = "Audio engine clock"}
            _clock.Start()
            Dim runner As New Thread(AddressOf CallbackLoop) With {.IsBackground = True, .Name = "Audio engine syncs"}
            runner.Start()
        End Sub

        ''' <summary>Runs a callback (sync or notification) on the engine's callback thread.</summary>
        Friend Shared Sub Post(callback As Action)
            Callbacks.Add(callback)
        End Sub

        Private Shared Sub CallbackLoop()
            For Each callback In Callbacks.GetConsumingEnumerable()
                Try
                    callback()
                Catch
                    ' A failing callback must not stop the ones after it.
                End Try
            Next
        End Sub

        Private Shared Sub ClockLoop()
            Dim wall = Stopwatch.StartNew()
            Dim last As Double = 0
            Do
                Thread.Sleep(10)
                Dim now As Double = wall.Elapsed.TotalSeconds
                Dim dt As Double = now - last
                last = now
                SyncLock Gate
                    _tick += 1
                    For Each c In Channels.Values.ToArray()
                        If c.Freed Then Continue For
                        AdvanceSlides(c, dt)
                        If c.Freed Then Continue For
                        If (c.Playing AndAlso Not c.IsDecode) OrElse Pulled.Contains(c.Handle) Then
                            c.Pending += dt * c.Freq
                            Dim n As Integer = CInt(Math.Floor(c.Pending))
                            c.Pending -= n
                            If n > 0 Then Render(c, n)
                        End If
                    Next
                End SyncLock
                ' Share of the wall time spent computing audio, in percent.
                Cpu = CSng(Cpu * 0.9 + 10 * (wall.Elapsed.TotalSeconds - now) / Math.Max(dt, 0.001))
            Loop
        End Sub

        ''' <summary>An ASIO output pulls (or stops pulling) a decoding channel.</summary>
        Friend Shared Sub SetPulled(handle As Integer, pulled As Boolean)
            SyncLock Gate
                If pulled Then
                    Engine.Pulled.Add(handle)
                Else
                    Engine.Pulled.Remove(handle)
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Produces the channel's next frames (zeros past a stream's end or while stopped), runs its
        ''' DSP/FX, applies its own volume and pan, moves its position on and fires the POS and END
        ''' syncs it passes.
        ''' </summary>
        Friend Shared Function Render(c As Chan, n As Integer) As Single()
            Dim buf(n * c.Chans - 1) As Single
            If c.Stopped OrElse c.Ended OrElse c.Freed Then Return buf
            Dim got As Integer = n
            If c.SplitOf IsNot Nothing Then
                Dim src = c.SplitOf
                If src.LastTick <> _tick OrElse src.LastBuf Is Nothing OrElse src.LastBuf.Length < buf.Length Then
                    src.LastBuf = Render(src, n)
                    src.LastTick = _tick
                End If
                Array.Copy(src.LastBuf, buf, buf.Length)
            ElseIf c.IsMixer Then
                If Not MixSources(c, buf, n) AndAlso (c.Flags And BASSFlag.BASS_MIXER_NONSTOP) = 0 Then Return buf
            Else
                got = CInt(Math.Min(n, c.Frames - c.Pos))
                c.Decode(c.Pos, got, buf)
            End If

            For Each d In c.Dsps.OrderByDescending(Function(x) x.Priority).ToArray()
                d.Proc(buf, n, c)
            Next
            If c.Vol <> 1 OrElse c.Pan <> 0 Then
                ' Pan moves a stereo channel's balance: -1 only left, 1 only right.
                Dim left As Single = c.Vol * If(c.Chans > 1, Math.Min(1, 1 - c.Pan), 1)
                Dim right As Single = c.Vol * Math.Min(1, 1 + c.Pan)
                For i As Integer = 0 To buf.Length - 1
                    buf(i) *= If(i Mod c.Chans = 1, right, left)
                Next
            End If

            Dim before As Long = c.Pos * c.BytesPerFrame
            c.Pos += got
            Dim after As Long = c.Pos * c.BytesPerFrame
            For Each s In c.Syncs.ToArray()
                If s.Type = BASSSync.BASS_SYNC_POS AndAlso s.Param >= before AndAlso s.Param < after Then Fire(c, s, 0)
            Next
            If c.Frames >= 0 AndAlso c.Pos >= c.Frames Then EndChannel(c)
            Return buf
        End Function

        ''' <summary>
        ''' Adds each playing source's frames into the mixer's block, after its start delay and
        ''' within its length, resampled by nearest frame and mapped to the mixer's channels.
        ''' Gives whether any source is still active.
        ''' </summary>
        Private Shared Function MixSources(m As Chan, buf As Single(), n As Integer) As Boolean
            Dim active As Boolean = False
            For Each s In m.Sources.ToArray()
                If s.Freed OrElse s.MixPaused OrElse s.Stopped OrElse s.Ended Then Continue For
                active = True
                Dim skip As Integer = CInt(Math.Min(s.MixDelay, n))
                s.MixDelay -= skip
                Dim want As Integer = n - skip
                If s.MixLeft >= 0 Then want = CInt(Math.Min(want, s.MixLeft))
                If want > 0 Then
                    s.ResampleAcc += want * CDbl(s.Freq) / m.Freq
                    Dim sn As Integer = CInt(Math.Floor(s.ResampleAcc))
                    s.ResampleAcc -= sn
                    Dim sb = Render(s, sn)
                    If sn > 0 Then
                        For i As Integer = 0 To want - 1
                            Dim f As Integer = CInt(CLng(i) * sn \ want) * s.Chans
                            For ch As Integer = 0 To m.Chans - 1
                                Dim v As Single
                                If s.Chans = m.Chans Then
                                    v = sb(f + ch)
                                ElseIf m.Chans = 1 Then
                                    For k As Integer = 0 To s.Chans - 1
                                        v += sb(f + k) / s.Chans
                                    Next
                                Else
                                    v = sb(f + ch Mod s.Chans)
                                End If
                                buf((skip + i) * m.Chans + ch) += v
                            Next
                        Next
                    End If
                End If
                If s.MixLeft >= 0 Then
                    s.MixLeft -= want
                    If s.MixLeft = 0 AndAlso Not s.Freed Then EndChannel(s)
                End If
            Next
            Return active
        End Function

        ''' <summary>
        ''' A stream reached its end: END syncs fire; a mixer source added (or made) AUTOFREE and
        ''' a played AUTOFREE stream are freed, a played stream stops.
        ''' </summary>
        Private Shared Sub EndChannel(c As Chan)
            If c.Ended Then Return
            c.Ended = True
            For Each s In c.Syncs.ToArray()
                If s.Type = BASSSync.BASS_SYNC_END Then Fire(c, s, 0)
            Next
            Dim autoFree As Boolean = ((c.Flags Or c.MixFlags) And BASSFlag.BASS_STREAM_AUTOFREE) <> 0
            If autoFree AndAlso (c.Mixer IsNot Nothing OrElse Not c.IsDecode) Then
                Free(c)
            Else
                c.Playing = False
            End If
        End Sub

        ''' <summary>Stops a channel; an AUTOFREE mixer source or played stream is freed.</summary>
        Friend Shared Sub StopChannel(c As Chan)
            Dim autoFree As Boolean = ((c.Flags Or c.MixFlags) And BASSFlag.BASS_STREAM_AUTOFREE) <> 0
            If autoFree AndAlso (c.Mixer IsNot Nothing OrElse Not c.IsDecode) Then
                Free(c)
            Else
                c.Playing = False
                c.Stopped = True
            End If
        End Sub

        ''' <summary>
        ''' Frees a channel with its split streams and its AUTOFREE sources, takes it out of its
        ''' mixer, calls its file close proc, then fires its FREE syncs.
        ''' </summary>
        Friend Shared Sub Free(c As Chan)
            If c.Freed Then Return
            c.Freed = True
            Channels.Remove(c.Handle)
            Pulled.Remove(c.Handle)
            For Each d In c.Dsps
                If d.Fx IsNot Nothing Then Fxs.Remove(d.Id)
            Next
            For Each s In Channels.Values.Where(Function(x) x.SplitOf Is c).ToArray()
                Free(s)
            Next
            For Each s In c.Sources.ToArray()
                s.Mixer = Nothing
                If (s.MixFlags And BASSFlag.BASS_STREAM_AUTOFREE) <> 0 Then Free(s)
            Next
            c.Sources.Clear()
            If c.Mixer IsNot Nothing Then c.Mixer.Sources.Remove(c)
            If c.Procs IsNot Nothing Then c.Procs.close(c.User)
            For Each s In c.Syncs.ToArray()
                If s.Type = BASSSync.BASS_SYNC_FREE Then Fire(c, s, 0)
            Next
            c.Syncs.Clear()
        End Sub

        Friend Shared Function AddSync(c As Chan, type As BASSSync, param As Long, proc As SYNCPROC, user As IntPtr) As Integer
            Dim s As New SyncEntry With {
                .Id = NewHandle(),
                .Type = type And Not (BASSSync.BASS_SYNC_ONETIME Or BASSSync.BASS_SYNC_MIXTIME),
                .OneTime = (type And BASSSync.BASS_SYNC_ONETIME) <> 0,
                .Param = param, .Proc = proc, .User = user}
            c.Syncs.Add(s)
            Ok()
            Return s.Id
        End Function

        Private Shared Sub Fire(c As Chan, s As SyncEntry, data As Integer)
            If s.OneTime Then c.Syncs.Remove(s)
            Dim channel As Integer = c.Handle
            Post(Sub() s.Proc(s.Id, channel, data, s.User))
        End Sub

        Friend Shared Function AddDsp(c As Chan, priority As Integer, proc As DspProc, Optional fx As AddOn.Fx.FxUnit = Nothing) As Integer
            Dim d As New DspEntry With {.Id = NewHandle(), .Priority = priority, .Proc = proc, .Fx = fx}
            c.Dsps.Add(d)
            If fx IsNot Nothing Then Fxs.Add(d.Id, fx)
            Ok()
            Return d.Id
        End Function

        Friend Shared Sub RemoveDsp(handle As Integer, id As Integer)
            SyncLock Gate
                Dim c As Chan = Nothing
                If Channels.TryGetValue(handle, c) Then c.Dsps.RemoveAll(Function(d) d.Id = id)
            End SyncLock
        End Sub

        Friend Shared Sub SetAttribute(c As Chan, attrib As BASSAttribute, value As Single)
            If attrib = BASSAttribute.BASS_ATTRIB_PAN Then
                c.Pan = Math.Max(-1, Math.Min(1, value))
            Else
                c.Vol = Math.Max(0, value)
            End If
        End Sub

        ''' <summary>Moves the channel's attribute slides on by dt seconds of wall time.</summary>
        Private Shared Sub AdvanceSlides(c As Chan, dt As Double)
            For Each s In c.Slides.ToArray()
                s.Elapsed += dt
                Dim target As Single = If(s.Target < 0 AndAlso s.Attrib = BASSAttribute.BASS_ATTRIB_VOL, 0, s.Target)
                Dim part As Double = If(s.Duration <= 0, 1, Math.Min(1, s.Elapsed / s.Duration))
                SetAttribute(c, s.Attrib, CSng(s.From + (target - s.From) * part))
                If part >= 1 Then
                    c.Slides.Remove(s)
                    For Each sync In c.Syncs.ToArray()
                        If sync.Type = BASSSync.BASS_SYNC_SLIDE Then Fire(c, sync, s.Attrib)
                    Next
                    If s.Target < 0 AndAlso s.Attrib = BASSAttribute.BASS_ATTRIB_VOL Then StopChannel(c)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Reads a RIFF/WAVE file: PCM 8/16/24/32-bit or 32-bit float, plain or extensible. Anything
        ''' else is not a format this engine decodes.
        ''' </summary>
        Friend Shared Function ParseWav(b As Byte(), c As Chan) As Boolean
            Dim ascii = Text.Encoding.ASCII
            If b.Length < 12 OrElse ascii.GetString(b, 0, 4) <> "RIFF" OrElse ascii.GetString(b, 8, 4) <> "WAVE" Then Return False
            Dim tag As Integer = 0
            Dim dataLength As Long = -1
            Dim p As Long = 12
            While p + 8 <= b.Length
                Dim id As String = ascii.GetString(b, CInt(p), 4)
                Dim size As Long = BitConverter.ToUInt32(b, CInt(p) + 4)
                Dim body As Integer = CInt(p) + 8
                If id = "fmt " AndAlso size >= 16 AndAlso body + 16 <= b.Length Then
                    tag = BitConverter.ToUInt16(b, body)
                    c.Chans = BitConverter.ToUInt16(b, body + 2)
                    c.Freq = BitConverter.ToInt32(b, body + 4)
                    c.Bits = BitConverter.ToUInt16(b, body + 14)
                    If tag = &HFFFE AndAlso size >= 26 AndAlso body + 26 <= b.Length Then tag = BitConverter.ToUInt16(b, body + 24)
                ElseIf id = "data" Then
                    c.DataOffset = body
                    dataLength = Math.Min(size, b.Length - body)
                End If
                p = body + size + (size And 1)
            End While
            c.FloatData = (tag = 3)
            Dim pcm As Boolean = (tag = 1 AndAlso (c.Bits = 8 OrElse c.Bits = 16 OrElse c.Bits = 24 OrElse c.Bits = 32)) OrElse
                                 (tag = 3 AndAlso c.Bits = 32)
            If Not pcm OrElse c.Chans < 1 OrElse c.Freq <= 0 OrElse dataLength < 0 Then Return False
            c.Data = b
            c.Frames = dataLength \ (c.Chans * c.Bits \ 8)
            Return True
        End Function

        ''' <summary>A stream's length in frames; -1 for a mixer, split stream or bad handle.</summary>
        Friend Shared Function FrameCount(handle As Integer) As Long
            SyncLock Gate
                Dim c = Find(handle)
                Return If(c Is Nothing, -1, c.Frames)
            End SyncLock
        End Function

        ''' <summary>A stream's decoded samples, without moving its position or running its DSP.</summary>
        Friend Shared Function PeekFrames(handle As Integer, start As Long, count As Integer) As Single()
            SyncLock Gate
                Dim c = Find(handle)
                If c Is Nothing OrElse c.Data Is Nothing Then Return Nothing
                count = CInt(Math.Max(0, Math.Min(count, c.Frames - start)))
                Dim buf(count * c.Chans - 1) As Single
                c.Decode(start, count, buf)
                Return buf
            End SyncLock
        End Function
    End Class

End Namespace
