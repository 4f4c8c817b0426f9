' Stands in for Un4seen Bass.Net (the BASS audio engine): its Un4seen.Bass types and the Bass
' class. It makes no sound: channels are decoded, mixed and timed by the engine in Engine.vb
' against the wall clock, and nothing is sent to a sound card.

Namespace Un4seen.Bass

    <Flags>
    Public Enum BASSFlag
        BASS_SAMPLE_FLOAT = 1
        BASS_STREAM_DECODE = 2
        BASS_STREAM_AUTOFREE = 4
        BASS_STREAM_PRESCAN = 8
        BASS_ASYNCFILE = 16
        BASS_MIXER_NONSTOP = 32
        BASS_MIXER_BUFFER = 64
        BASS_MIXER_PAUSE = 128
        BASS_MIXER_DOWNMIX = 256
        BASS_MIXER_NORAMPIN = 512
    End Enum

    Public Enum BASSAttribute
        BASS_ATTRIB_VOL = 1
        BASS_ATTRIB_PAN = 2
    End Enum

    Public Enum BASSSync
        BASS_SYNC_POS = 0
        BASS_SYNC_END = 1
        BASS_SYNC_SLIDE = 2
        BASS_SYNC_STALL = 3
        BASS_SYNC_FREE = 4
        BASS_SYNC_ONETIME = &H10000
        BASS_SYNC_MIXTIME = &H20000
    End Enum

    Public Enum BASSActive
        BASS_ACTIVE_STOPPED = 0
        BASS_ACTIVE_PLAYING = 1
        BASS_ACTIVE_PAUSED = 2
    End Enum

    Public Enum BASSMode
        BASS_POS_BYTES = 0
    End Enum

    Public Enum BASSStreamSystem
        STREAMFILE_NOBUFFER = 0
    End Enum

    Public Enum BASSFXType
        BASS_FX_BFX_VOLUME = 1
        BASS_FX_BFX_DAMP = 2
        BASS_FX_BFX_VOLUME_ENV = 3
        BASS_FX_BFX_COMPRESSOR2 = 4
    End Enum

    Public Enum BASSError
        BASS_OK = 0
        BASS_ERROR_MEM = 1
        BASS_ERROR_FILEOPEN = 2
        BASS_ERROR_HANDLE = 3
        BASS_ERROR_FORMAT = 4
        BASS_ERROR_POSITION = 5
        BASS_ERROR_INIT = 6
        BASS_ERROR_START = 7
        BASS_ERROR_ALREADY = 8
        BASS_ERROR_NOCHAN = 9
        BASS_ERROR_ILLPARAM = 10
        BASS_ERROR_DEVICE = 11
        BASS_ERROR_NOTAVAIL = 12
        BASS_ERROR_DECODE = 13
        BASS_ERROR_FILEFORM = 14
        BASS_ERROR_ENDED = 15
    End Enum

    Public Enum BASSInit
        BASS_DEVICE_DEFAULT = 0
    End Enum

    <Flags>
    Public Enum BASSDeviceInfo
        BASS_DEVICE_ENABLED = 1
        BASS_DEVICE_INPUT = 2
    End Enum

    Public Delegate Sub SYNCPROC(handle As Integer, channel As Integer, data As Integer, user As IntPtr)
    Public Delegate Sub FILECLOSEPROC(user As IntPtr)
    Public Delegate Function FILELENPROC(user As IntPtr) As Long
    Public Delegate Function FILEREADPROC(buffer As IntPtr, length As Integer, user As IntPtr) As Integer
    Public Delegate Function FILESEEKPROC(offset As Long, user As IntPtr) As Boolean

    ''' <summary>The caller's file callbacks; a stream reads its file only through them.</summary>
    Public Class BASS_FILEPROCS
        Friend ReadOnly close As FILECLOSEPROC
        Friend ReadOnly length As FILELENPROC
        Friend ReadOnly read As FILEREADPROC
        Friend ReadOnly seek As FILESEEKPROC

        Public Sub New(closeCallback As FILECLOSEPROC, lengthCallback As FILELENPROC, readCallback As FILEREADPROC, seekCallback As FILESEEKPROC)
            close = closeCallback
            length = lengthCallback
            read = readCallback
            seek = seekCallback
        End Sub
    End Class

    Public Class BASS_CHANNELINFO
        Public freq As Integer
        Public chans As Integer
    End Class

    Public Class BASS_DEVICEINFO
        Public name As String
        Public type As BASSDeviceInfo
        Friend flags As BASSDeviceInfo

        Public ReadOnly Property IsEnabled As Boolean
            Get
                Return (flags And BASSDeviceInfo.BASS_DEVICE_ENABLED) <> 0
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The engine's functions. Every call sets the calling thread's error code (BASS_ErrorGetCode);
    ''' handles are never 0 and never issued twice.
    ''' </summary>
    Public NotInheritable Class Bass

        ' Device 0 plays nothing ("no sound"); device 1 is the machine's one stand-in output.
        Private Shared ReadOnly DeviceNames As String() = {"No sound", "Stand-in output"}

        Private Sub New()
        End Sub

        Public Shared Function BASS_ErrorGetCode() As BASSError
            Return Engine.LastError
        End Function

        Public Shared Function BASS_GetDeviceCount() As Integer
            Engine.Ok()
            Return DeviceNames.Length
        End Function

        Public Shared Function BASS_GetDeviceInfo(device As Integer, info As BASS_DEVICEINFO) As Boolean
            If device < 0 OrElse device >= DeviceNames.Length Then Return Engine.Fail(BASSError.BASS_ERROR_DEVICE)
            info.name = DeviceNames(device)
            info.type = 0
            info.flags = BASSDeviceInfo.BASS_DEVICE_ENABLED
            Return Engine.Ok()
        End Function

        Public Shared Function BASS_Init(device As Integer, freq As Integer, flags As BASSInit, win As IntPtr) As Boolean
            If device = -1 Then device = 1
            If device < 0 OrElse device >= DeviceNames.Length Then Return Engine.Fail(BASSError.BASS_ERROR_DEVICE)
            SyncLock Engine.Gate
                If Not Engine.Devices.Add(device) Then Return Engine.Fail(BASSError.BASS_ERROR_ALREADY)
                Engine.CurrentDevice = device
                Engine.Start()
            End SyncLock
            Return Engine.Ok()
        End Function

        Public Shared Function BASS_SetDevice(device As Integer) As Boolean
            SyncLock Engine.Gate
                If device < 0 OrElse device >= DeviceNames.Length Then Return Engine.Fail(BASSError.BASS_ERROR_DEVICE)
                If Not Engine.Devices.Contains(device) Then Return Engine.Fail(BASSError.BASS_ERROR_INIT)
                Engine.CurrentDevice = device
            End SyncLock
            Return Engine.Ok()
        End Function

        ''' <summary>Frees the current device and every channel on it.</summary>
        Public Shared Function BASS_Free() As Boolean
            SyncLock Engine.Gate
                If Not Engine.Devices.Remove(Engine.CurrentDevice) Then Return Engine.Fail(BASSError.BASS_ERROR_INIT)
                For Each c In Engine.AllChannels()
                    If c.Device = Engine.CurrentDevice Then Engine.Free(c)
                Next
            End SyncLock
            Return Engine.Ok()
        End Function

        Public Shared Function BASS_GetCPU() As Single
            Engine.Ok()
            Return Engine.Cpu
        End Function

        ''' <summary>
        ''' Reads the whole file through the caller's procs (seek to 0, then read until a read gives 0
        ''' or less). A WAV file (PCM 8/16/24/32-bit or 32-bit float) opens; anything else fails with
        ''' BASS_ERROR_FILEFORM, and the close proc is then called at once.
        ''' </summary>
        Public Shared Function BASS_StreamCreateFileUser(system As BASSStreamSystem, flags As BASSFlag, procs As BASS_FILEPROCS, user As IntPtr) As Integer
            If procs Is Nothing Then Return Engine.FailHandle(BASSError.BASS_ERROR_ILLPARAM)
            SyncLock Engine.Gate
                If Not Engine.Devices.Contains(Engine.CurrentDevice) Then Return Engine.FailHandle(BASSError.BASS_ERROR_INIT)
            End SyncLock

            Dim data As Byte()
            Using ms As New IO.MemoryStream()
                Dim size As Long = procs.length(user)
                procs.seek(0, user)
                Dim block(65535) As Byte
                Dim ptr As IntPtr = Marshal.AllocHGlobal(block.Length)
                Try
                    Do
                        Dim got As Integer = procs.read(ptr, block.Length, user)
                        If got <= 0 Then Exit Do
                        Marshal.Copy(ptr, block, 0, got)
                        ms.Write(block, 0, got)
                    Loop Until size > 0 AndAlso ms.Length >= size
                Finally
                    Marshal.FreeHGlobal(ptr)
                End Try
                data = ms.ToArray()
            End Using

            Dim c As New Chan With {.Flags = flags, .Procs = procs, .User = user}
            If Not Engine.ParseWav(data, c) Then
                procs.close(user)
                Return Engine.FailHandle(BASSError.BASS_ERROR_FILEFORM)
            End If
            Return Engine.Add(c)
        End Function

        ''' <summary>Frees a stream or mixer: the close proc runs, then its FREE syncs fire.</summary>
        Public Shared Function BASS_StreamFree(handle As Integer) As Boolean
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return False
                Engine.Free(c)
            End SyncLock
            Return Engine.Ok()
        End Function

        Public Shared Function BASS_ChannelPlay(handle As Integer, restart As Boolean) As Boolean
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return False
                If c.IsDecode Then Return Engine.Fail(BASSError.BASS_ERROR_DECODE)
                If restart Then
                    c.Pos = 0
                    c.Ended = False
                End If
                c.Stopped = False
                c.Playing = True
            End SyncLock
            Return Engine.Ok()
        End Function

        Public Shared Function BASS_ChannelStop(handle As Integer) As Boolean
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return False
                Engine.StopChannel(c)
            End SyncLock
            Return Engine.Ok()
        End Function

        ''' <summary>While locked (True), the engine does not process any channel.</summary>
        Public Shared Function BASS_ChannelLock(handle As Integer, lock As Boolean) As Boolean
            SyncLock Engine.Gate
                If Engine.Find(handle) Is Nothing Then Return False
            End SyncLock
            If lock Then
                Threading.Monitor.Enter(Engine.Gate)
            ElseIf Threading.Monitor.IsEntered(Engine.Gate) Then
                Threading.Monitor.Exit(Engine.Gate)
            End If
            Return Engine.Ok()
        End Function

        ''' <summary>
        ''' A decoding channel is PLAYING until it ends or is stopped (a NONSTOP mixer never ends); a
        ''' played channel is PLAYING while it plays. A freed handle gives STOPPED.
        ''' </summary>
        Public Shared Function BASS_ChannelIsActive(handle As Integer) As BASSActive
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return BASSActive.BASS_ACTIVE_STOPPED
                Engine.Ok()
                If c.Stopped OrElse c.Ended Then Return BASSActive.BASS_ACTIVE_STOPPED
                If c.IsDecode OrElse c.Playing Then Return BASSActive.BASS_ACTIVE_PLAYING
                Return BASSActive.BASS_ACTIVE_STOPPED
            End SyncLock
        End Function

        Public Shared Function BASS_ChannelGetInfo(handle As Integer) As BASS_CHANNELINFO
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return Nothing
                Engine.Ok()
                Return New BASS_CHANNELINFO With {.freq = c.Freq, .chans = c.Chans}
            End SyncLock
        End Function

        Public Shared Function BASS_ChannelSetDevice(handle As Integer, device As Integer) As Boolean
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return False
                If Not Engine.Devices.Contains(device) Then Return Engine.Fail(BASSError.BASS_ERROR_INIT)
                c.Device = device
            End SyncLock
            Return Engine.Ok()
        End Function

        Public Shared Function BASS_ChannelGetLength(handle As Integer) As Long
            Return BASS_ChannelGetLength(handle, BASSMode.BASS_POS_BYTES)
        End Function

        ''' <summary>Length in bytes of the channel's own format; -1 for a mixer or split stream.</summary>
        Public Shared Function BASS_ChannelGetLength(handle As Integer, mode As BASSMode) As Long
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return -1
                If c.Frames < 0 Then
                    Engine.Fail(BASSError.BASS_ERROR_NOTAVAIL)
                    Return -1
                End If
                Engine.Ok()
                Return c.Frames * c.BytesPerFrame
            End SyncLock
        End Function

        ''' <summary>Bytes decoded so far (a stream) or produced so far (a mixer).</summary>
        Public Shared Function BASS_ChannelGetPosition(handle As Integer) As Long
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return -1
                Engine.Ok()
                Return c.Pos * c.BytesPerFrame
            End SyncLock
        End Function

        Public Shared Function BASS_ChannelSetPosition(handle As Integer, seconds As Double) As Boolean
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return False
                Dim frame As Long = CLng(Math.Floor(seconds * c.Freq))
                If frame < 0 OrElse (c.Frames >= 0 AndAlso frame >= c.Frames) Then Return Engine.Fail(BASSError.BASS_ERROR_POSITION)
                c.Pos = frame
                c.Ended = False
            End SyncLock
            Return Engine.Ok()
        End Function

        Public Shared Function BASS_ChannelBytes2Seconds(handle As Integer, pos As Long) As Double
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing OrElse pos < 0 Then Return -1
                Engine.Ok()
                Return (pos \ c.BytesPerFrame) / c.Freq
            End SyncLock
        End Function

        Public Shared Function BASS_ChannelSeconds2Bytes(handle As Integer, pos As Double) As Long
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return -1
                Engine.Ok()
                Return CLng(Math.Round(pos * c.Freq)) * c.BytesPerFrame
            End SyncLock
        End Function

        ''' <summary>Setting an attribute ends any slide of it.</summary>
        Public Shared Function BASS_ChannelSetAttribute(handle As Integer, attrib As BASSAttribute, value As Single) As Boolean
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return False
                c.Slides.RemoveAll(Function(s) s.Attrib = attrib)
                Engine.SetAttribute(c, attrib, value)
            End SyncLock
            Return Engine.Ok()
        End Function

        Public Shared Function BASS_ChannelGetAttribute(handle As Integer, attrib As BASSAttribute, ByRef value As Single) As Boolean
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return False
                value = If(attrib = BASSAttribute.BASS_ATTRIB_PAN, c.Pan, c.Vol)
            End SyncLock
            Return Engine.Ok()
        End Function

        ''' <summary>
        ''' The value moves from the current one to the target over time (ms) of wall time, whether
        ''' or not the channel plays. A VOL slide to -1 ends at 0 and then stops the channel (which
        ''' frees it when it is AUTOFREE). SLIDE syncs fire when the slide ends.
        ''' </summary>
        Public Shared Function BASS_ChannelSlideAttribute(handle As Integer, attrib As BASSAttribute, value As Single, time As Integer) As Boolean
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return False
                c.Slides.RemoveAll(Function(s) s.Attrib = attrib)
                Dim from As Single = If(attrib = BASSAttribute.BASS_ATTRIB_PAN, c.Pan, c.Vol)
                c.Slides.Add(New Slide With {.Attrib = attrib, .From = from, .Target = value, .Duration = Math.Max(0, time) / 1000.0})
            End SyncLock
            Return Engine.Ok()
        End Function

        ''' <summary>
        ''' END fires when a stream reaches its end, POS when the channel's position passes param
        ''' (bytes), FREE when it is freed, SLIDE when an attribute slide ends. STALL never fires:
        ''' the stand-in has the whole file in memory, so a channel never runs short of data.
        ''' </summary>
        Public Shared Function BASS_ChannelSetSync(handle As Integer, type As BASSSync, param As Long, proc As SYNCPROC, user As IntPtr) As Integer
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return 0
                Return Engine.AddSync(c, type, param, proc, user)
            End SyncLock
        End Function

        Public Shared Function BASS_ChannelRemoveSync(handle As Integer, sync As Integer) As Boolean
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return False
                If c.Syncs.RemoveAll(Function(s) s.Id = sync) = 0 Then Return Engine.Fail(BASSError.BASS_ERROR_HANDLE)
            End SyncLock
            Return Engine.Ok()
        End Function

        Public Shared Function BASS_ChannelSetFX(handle As Integer, type As BASSFXType, priority As Integer) As Integer
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return 0
                Dim fx As New AddOn.Fx.FxUnit With {.Type = type}
                Return Engine.AddDsp(c, priority, AddressOf fx.Process, fx)
            End SyncLock
        End Function

        ''' <summary>par must be the parameter class of the effect's type (BASS_BFX_VOLUME ...).</summary>
        Public Shared Function BASS_FXSetParameters(handle As Integer, par As Object) As Boolean
            SyncLock Engine.Gate
                Dim fx = Engine.FindFx(handle)
                If fx Is Nothing Then Return Engine.Fail(BASSError.BASS_ERROR_HANDLE)
                If Not fx.Accepts(par) Then Return Engine.Fail(BASSError.BASS_ERROR_ILLPARAM)
                fx.Params = par
            End SyncLock
            Return Engine.Ok()
        End Function

        ''' <summary>Reads an effect's parameters into par, the class of its type (only DAMP is read).</summary>
        Public Shared Function BASS_FXGetParameters(handle As Integer, par As Object) As Boolean
            SyncLock Engine.Gate
                Dim fx = Engine.FindFx(handle)
                If fx Is Nothing Then Return Engine.Fail(BASSError.BASS_ERROR_HANDLE)
                If Not fx.Accepts(par) Then Return Engine.Fail(BASSError.BASS_ERROR_ILLPARAM)
                fx.CopyTo(par)
            End SyncLock
            Return Engine.Ok()
        End Function

        ''' <summary>
        ''' Decodes up to length bytes of 32-bit float samples from a decoding channel, with its
        ''' DSP/FX applied, and moves its position on. Gives the bytes written, or -1 with
        ''' BASS_ERROR_ENDED at the end.
        ''' </summary>
        Public Shared Function BASS_ChannelGetData(handle As Integer, buffer As Single(), length As Integer) As Integer
            SyncLock Engine.Gate
                Dim c = Engine.Find(handle)
                If c Is Nothing Then Return -1
                If Not c.IsDecode Then
                    Engine.Fail(BASSError.BASS_ERROR_NOTAVAIL)
                    Return -1
                End If
                Dim frames As Long = Math.Min(length \ 4, buffer.Length) \ c.Chans
                If c.Frames >= 0 Then frames = Math.Min(frames, c.Frames - c.Pos)
                If c.Ended OrElse frames <= 0 Then
                    Engine.Fail(BASSError.BASS_ERROR_ENDED)
                    Return -1
                End If
                Dim data = Engine.Render(c, CInt(frames))
                Array.Copy(data, buffer, data.Length)
                Engine.Ok()
                Return data.Length * 4
            End SyncLock
        End Function
    End Class

End Namespace
