' Stands in for Un4seen Bass.Net's BassMix add-on (mixers and split streams). It makes no sound:
' the mixing is done by the engine in Engine.vb and only timed against the wall clock.
Namespace Un4seen.Bass.AddOn.Mix

    Public NotInheritable Class BassMix

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A mixer never ends: with BASS_MIXER_NONSTOP it gives silence while no source plays,
        ''' without it its position stands still then. A decoding mixer moves on only when pulled.
        ''' </summary>
        Public Shared Function BASS_Mixer_StreamCreate(freq As Integer, chans As Integer, flags As BASSFlag) As Integer
            If freq <= 0 OrElse chans < 1 Then Return Engine.FailHandle(BASSError.BASS_ERROR_FORMAT)
            Return Engine.Add(New Chan With {.Freq = freq, .Chans = chans, .Flags = flags, .IsMixer = True})
        End Function

        Public Shared Function BASS_Mixer_StreamAddChannel(handle As Integer, channel As Integer, flags As BASSFlag) As Boolean
            Return BASS_Mixer_StreamAddChannelEx(handle, channel, flags, 0, 0)
        End Function

        ''' <summary>
        ''' Adds a decoding channel. start: bytes of the mixer's output to wait before it is heard;
        ''' length: bytes of the mixer's output it may give (0 = all), after which it ends.
        ''' BASS_MIXER_PAUSE adds it paused, BASS_STREAM_AUTOFREE frees it when it ends, is stopped
        ''' or its mixer is freed.
        ''' </summary>
        Public Shared Function BASS_Mixer_StreamAddChannelEx(handle As Integer, channel As Integer, flags As BASSFlag, start As Long, length As Long) As Boolean
            SyncLock Engine.Gate
                Dim m = Engine.Find(handle)
                If m Is Nothing Then Return False
                If Not m.IsMixer Then Return Engine.Fail(BASSError.BASS_ERROR_HANDLE)
                Dim s = Engine.Find(channel)
                If s Is Nothing Then Return False
                If Not s.IsDecode Then Return Engine.Fail(BASSError.BASS_ERROR_DECODE)
                If s.Mixer IsNot Nothing OrElse s Is m Then Return Engine.Fail(BASSError.BASS_ERROR_ALREADY)
                s.Mixer = m
                s.MixFlags = flags
                s.MixDelay = Math.Max(0, start) \ m.BytesPerFrame
                s.MixLeft = If(length > 0, length \ m.BytesPerFrame, -1)
                s.MixPaused = (flags And BASSFlag.BASS_MIXER_PAUSE) <> 0
                s.ResampleAcc = 0
                m.Sources.Add(s)
            End SyncLock
            Return Engine.Ok()
        End Function

        ''' <summary>Unpauses a source that was added with BASS_MIXER_PAUSE.</summary>
        Public Shared Function BASS_Mixer_ChannelPlay(handle As Integer) As Boolean
            SyncLock Engine.Gate
                Dim s = Engine.Find(handle)
                If s Is Nothing Then Return False
                If s.Mixer Is Nothing Then Return Engine.Fail(BASSError.BASS_ERROR_HANDLE)
                s.MixPaused = False
                s.Stopped = False
            End SyncLock
            Return Engine.Ok()
        End Function

        Public Shared Function BASS_Mixer_ChannelIsActive(handle As Integer) As BASSActive
            SyncLock Engine.Gate
                Dim s = Engine.Find(handle)
                If s Is Nothing OrElse s.Mixer Is Nothing Then
                    Engine.Fail(BASSError.BASS_ERROR_HANDLE)
                    Return BASSActive.BASS_ACTIVE_STOPPED
                End If
                Engine.Ok()
                If s.Ended OrElse s.Stopped Then Return BASSActive.BASS_ACTIVE_STOPPED
                Return If(s.MixPaused, BASSActive.BASS_ACTIVE_PAUSED, BASSActive.BASS_ACTIVE_PLAYING)
            End SyncLock
        End Function

        Public Shared Function BASS_Mixer_ChannelGetPosition(handle As Integer, mode As BASSMode) As Long
            SyncLock Engine.Gate
                Dim s = Engine.Find(handle)
                If s Is Nothing OrElse s.Mixer Is Nothing Then
                    Engine.Fail(BASSError.BASS_ERROR_HANDLE)
                    Return -1
                End If
                Engine.Ok()
                Return s.Pos * s.BytesPerFrame
            End SyncLock
        End Function

        ''' <summary>A sync on a mixer source, fired as the mixer processes it (see BASS_ChannelSetSync).</summary>
        Public Shared Function BASS_Mixer_ChannelSetSync(handle As Integer, type As BASSSync, param As Long, proc As SYNCPROC, user As IntPtr) As Integer
            SyncLock Engine.Gate
                Dim s = Engine.Find(handle)
                If s Is Nothing Then Return 0
                If s.Mixer Is Nothing Then Return Engine.FailHandle(BASSError.BASS_ERROR_HANDLE)
                Return Engine.AddSync(s, type, param, proc, user)
            End SyncLock
        End Function

        ''' <summary>
        ''' A decoding copy of channel's output: every split of a source gets the same block each
        ''' tick, and all are freed with the source.
        ''' </summary>
        Public Shared Function BASS_Split_StreamCreate(channel As Integer, flags As BASSFlag, chanmap As Integer()) As Integer
            Dim src As Chan
            SyncLock Engine.Gate
                src = Engine.Find(channel)
                If src Is Nothing Then Return 0
                If Not src.IsDecode Then Return Engine.FailHandle(BASSError.BASS_ERROR_DECODE)
            End SyncLock
            Return Engine.Add(New Chan With {.Freq = src.Freq, .Chans = src.Chans, .Flags = flags, .SplitOf = src})
        End Function

        ''' <summary>Lines all splits of a source (or one split) up on the source's next block.</summary>
        Public Shared Function BASS_Split_StreamReset(handle As Integer) As Boolean
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return False
                Dim src = If(c.SplitOf, c)
                src.LastBuf = Nothing
            End SyncLock
            Return Engine.Ok()
        End Function
    End Class

End Namespace
