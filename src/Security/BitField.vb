Namespace Security

    ''' <summary>
    ''' A set of on/off bits held in one Integer, e.g. a user's permission rights.
    ''' </summary>
    Public Class BitField

        Public Enum Flag
            Clear = 0
        End Enum

        Public Property Mask As Integer

        Public Sub New(initial As Flag)
            Mask = initial
        End Sub

        ''' <summary>
        ''' True when at least one of the given bits is on.
        ''' </summary>
        Public Function AnyOn(bits As Integer) As Boolean
            Return (Mask And bits) <> 0
        End Function

        Public Sub SetOn(bits As Integer)
            Mask = Mask Or bits
        End Sub

        Public Sub SetOff(bits As Integer)
            Mask = Mask And Not bits
        End Sub

    End Class

End Namespace
