' Stands in for Un4seen Bass.Net's BassFx add-on: the BFX effects the program sets on channels
' (volume, volume envelope, dynamic amplification, compressor). It makes no sound: the effects
' change the samples the engine computes, which the level meters then measure.
Namespace Un4seen.Bass.AddOn.Fx

    Public NotInheritable Class BassFx
        Private Sub New()
        End Sub

        ''' <summary>The stand-in's version, 1.0 (major in the high byte).</summary>
        Public Shared Function BASS_FX_GetVersion() As Integer
            Engine.Ok()
            Return &H1000000
        End Function
    End Class

    ''' <summary>Linear gain, 1 = unchanged.</summary>
    Public Class BASS_BFX_VOLUME
        Public fVolume As Single = 1
    End Class

    ''' <summary>
    ''' Dynamic amplification: blocks louder than fQuiet are brought toward the peak level fTarget,
    ''' the gain moving at most by the preset's rate (dB per second).
    ''' </summary>
    Public Class BASS_BFX_DAMP
        Public fTarget As Single = 1
        Public fQuiet As Single
        Friend fRate As Single
        ''' <summary>The gain (linear) the effect applies now, as BASS_FXGetParameters reads it.</summary>
        Public fGain As Single = 1

        ' The presets set how fast the gain may move, as the program's comments give them:
        ' soft 2.5 dB/s, medium 5 dB/s, hard 15 dB/s.
        Public Sub Preset_Soft()
            fRate = 2.5F
        End Sub

        Public Sub Preset_Medium()
            fRate = 5
        End Sub

        Public Sub Preset_Hard()
            fRate = 15
        End Sub
    End Class

    ''' <summary>Levels above fThreshold (dB) are reduced by fRatio; fGain (dB) is added after.</summary>
    Public Class BASS_BFX_COMPRESSOR2
        Public fGain As Single
        Public fThreshold As Single
        Public fRatio As Single = 1
        Public fAttack As Single
        Public fRelease As Single

        ''' <summary>The make-up gain that brings a 0 dB input back out at 0 dB.</summary>
        Public Sub Calculate0dBGain()
            fGain = fThreshold / fRatio - fThreshold
        End Sub
    End Class

    Public Structure BASS_BFX_ENV_NODE
        Public pos As Double
        Public val As Single

        Public Sub New(position As Double, value As Single)
            pos = position
            val = value
        End Sub
    End Structure

    ''' <summary>Gain by the channel's position in seconds, linear between the nodes.</summary>
    Public Class BASS_BFX_VOLUME_ENV
        Friend ReadOnly nodes As BASS_BFX_ENV_NODE()

        Public Sub New(ParamArray envNodes As BASS_BFX_ENV_NODE())
            nodes = If(envNodes, New BASS_BFX_ENV_NODE() {})
        End Sub

        Friend Function GainAt(seconds As Double) As Single
            If nodes.Length = 0 Then Return 1
            If seconds <= nodes(0).pos Then Return nodes(0).val
            For i As Integer = 1 To nodes.Length - 1
                If seconds < nodes(i).pos Then
                    Dim a = nodes(i - 1), b = nodes(i)
                    Return CSng(a.val + (b.val - a.val) * (seconds - a.pos) / (b.pos - a.pos))
                End If
            Next
            Return nodes(nodes.Length - 1).val
        End Function
    End Class

    ''' <summary>One effect set on a channel with BASS_ChannelSetFX, and its processing.</summary>
    Friend Class FxUnit
        Public Type As BASSFXType
        Public Params As Object
        Private _dampGain As Double = 1

        Public Function Accepts(par As Object) As Boolean
            Select Case Type
                Case BASSFXType.BASS_FX_BFX_VOLUME : Return TypeOf par Is BASS_BFX_VOLUME
                Case BASSFXType.BASS_FX_BFX_VOLUME_ENV : Return TypeOf par Is BASS_BFX_VOLUME_ENV
                Case BASSFXType.BASS_FX_BFX_DAMP : Return TypeOf par Is BASS_BFX_DAMP
                Case Else : Return TypeOf par Is BASS_BFX_COMPRESSOR2
            End Select
        End Function

        ''' <summary>Gives a DAMP's settings and the gain it applies now.</summary>
        Public Sub CopyTo(par As Object)
            Dim own = TryCast(Params, BASS_BFX_DAMP), damp = TryCast(par, BASS_BFX_DAMP)
            If own Is Nothing OrElse damp Is Nothing Then Return
            damp.fTarget = own.fTarget
            damp.fQuiet = own.fQuiet
            damp.fRate = own.fRate
            damp.fGain = CSng(_dampGain)
        End Sub

        Public Sub Process(buf As Single(), frames As Integer, c As Chan)
            If Params Is Nothing OrElse frames = 0 Then Return
            Dim gain As Double = 1
            Dim peak As Single = 0
            For Each v In buf
                peak = Math.Max(peak, Math.Abs(v))
            Next
            Select Case Type
                Case BASSFXType.BASS_FX_BFX_VOLUME
                    gain = DirectCast(Params, BASS_BFX_VOLUME).fVolume
                Case BASSFXType.BASS_FX_BFX_VOLUME_ENV
                    gain = DirectCast(Params, BASS_BFX_VOLUME_ENV).GainAt(c.Pos / c.Freq)
                Case BASSFXType.BASS_FX_BFX_DAMP
                    Dim p = DirectCast(Params, BASS_BFX_DAMP)
                    If peak > p.fQuiet Then
                        Dim stepDb As Double = p.fRate * frames / c.Freq
                        Dim wantDb As Double = 20 * Math.Log10(p.fTarget / peak)
                        Dim nowDb As Double = 20 * Math.Log10(_dampGain)
                        _dampGain = 10 ^ (Math.Max(nowDb - stepDb, Math.Min(nowDb + stepDb, wantDb)) / 20)
                    End If
                    gain = _dampGain
                Case BASSFXType.BASS_FX_BFX_COMPRESSOR2
                    Dim p = DirectCast(Params, BASS_BFX_COMPRESSOR2)
                    Dim levelDb As Double = 20 * Math.Log10(Math.Max(peak, 0.000001))
                    Dim overDb As Double = Math.Max(0, levelDb - p.fThreshold)
                    gain = 10 ^ ((overDb / Math.Max(p.fRatio, 1) - overDb + p.fGain) / 20)
            End Select
            If gain = 1 Then Return
            For i As Integer = 0 To buf.Length - 1
                buf(i) = CSng(buf(i) * gain)
            Next
        End Sub
    End Class

End Namespace
