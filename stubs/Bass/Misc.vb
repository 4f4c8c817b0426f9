' Stands in for Un4seen Bass.Net's managed DSP helpers (Un4seen.Bass.Misc). It makes no sound:
' the DSPs work on the samples the engine computes for a channel.

Namespace Un4seen.Bass.Misc

    ''' <summary>
    ''' Measures the peak level of each channel of the samples passing through, and every
    ''' UpdateTime seconds of audio raises Notification: on the handler's own UI thread when the
    ''' handler belongs to a control, otherwise on the engine's callback thread.
    ''' </summary>
    Public Class DSP_PeakLevelMeter
        Private ReadOnly _channel As Integer
        Private ReadOnly _priority As Integer
        Private _dsp As Integer
        Private _peakL As Single
        Private _peakR As Single
        Private _seconds As Double
        Private _pending As IAsyncResult

        Public Property UpdateTime As Single = 0.05F
        Public Property CalcRMS As Boolean
        Public Property LevelL_dBV As Double = Double.NegativeInfinity
        Public Property LevelR_dBV As Double = Double.NegativeInfinity

        Public Event Notification As EventHandler

        Public Sub New(channel As Integer, priority As Integer)
            _channel = channel
            _priority = priority
        End Sub

        Public Function Start() As Boolean
            SyncLock Engine.Gate
                Dim c = Engine.Find(_channel)
                If c Is Nothing OrElse _dsp <> 0 Then Return False
                _dsp = Engine.AddDsp(c, _priority, AddressOf Measure)
            End SyncLock
            Return True
        End Function

        Public Function [Stop]() As Boolean
            Engine.RemoveDsp(_channel, _dsp)
            _dsp = 0
            Return True
        End Function

        Private Sub Measure(buf As Single(), frames As Integer, c As Chan)
            For i As Integer = 0 To frames - 1
                Dim l As Single = Math.Abs(buf(i * c.Chans))
                Dim r As Single = If(c.Chans > 1, Math.Abs(buf(i * c.Chans + 1)), l)
                If l > _peakL Then _peakL = l
                If r > _peakR Then _peakR = r
            Next
            _seconds += frames / c.Freq
            If _seconds < UpdateTime Then Return
            LevelL_dBV = 20 * Math.Log10(_peakL)
            LevelR_dBV = 20 * Math.Log10(_peakR)
            _peakL = 0
            _peakR = 0
            _seconds = 0
            Engine.Post(AddressOf Notify)
        End Sub

        Private Sub Notify()
            Dim handlers = NotificationEvent
            If handlers Is Nothing Then Return
            For Each handler As EventHandler In handlers.GetInvocationList()
                Dim ui = TryCast(handler.Target, ISynchronizeInvoke)
                Try
                    If ui IsNot Nothing AndAlso ui.InvokeRequired Then
                        ' A busy UI thread gets the next reading only once it has shown this one.
                        If _pending Is Nothing OrElse _pending.IsCompleted Then _pending = ui.BeginInvoke(handler, New Object() {Me, EventArgs.Empty})
                    Else
                        handler(Me, EventArgs.Empty)
                    End If
                Catch ex As InvalidOperationException
                    ' The window is gone: it takes no more readings.
                End Try
            Next
        End Sub
    End Class

    ''' <summary>Multiplies the channel's samples by Gain (linear, 1 = unchanged).</summary>
    Public Class DSP_Gain
        Private _channel As Integer
        Private _dsp As Integer

        Public Property ChannelHandle As Integer
        Public Property Gain As Double = 1

        ''' <summary>Applies the gain to ChannelHandle, leaving the channel it was on before.</summary>
        Public Function Start() As Boolean
            If _dsp <> 0 Then Engine.RemoveDsp(_channel, _dsp)
            _dsp = 0
            SyncLock Engine.Gate
                Dim c = Engine.Find(ChannelHandle)
                If c Is Nothing Then Return False
                _channel = ChannelHandle
                _dsp = Engine.AddDsp(c, 0, AddressOf Apply)
            End SyncLock
            Return True
        End Function

        Private Sub Apply(buf As Single(), frames As Integer, c As Chan)
            For i As Integer = 0 To buf.Length - 1
                buf(i) = CSng(buf(i) * Gain)
            Next
        End Sub
    End Class

    ''' <summary>The program makes these but never starts them, so no processing is needed.</summary>
    Public Class DSP_Mono
    End Class

End Namespace
