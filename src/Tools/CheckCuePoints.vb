' Clamps cue markers into usable ranges before they are applied to a track.
Namespace Tools
Friend Module CheckCuePoints

    Public Function CheckStartMarker(marker As Double) As Double
        If marker >= 0 Then
            Return marker
        ElseIf marker < 0 Then
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Invalid markers fall back to max, e.g. with max 180, both -1 and 200 give 180, while 90
    ''' stays 90.
    ''' </summary>
    Public Function CheckMixMarker(marker As Double, max As Double) As Double
        If marker > max Then
            Return max
        ElseIf marker <= 0 Then
            Return max
        Else
            Return marker
        End If
    End Function

End Module
End Namespace
