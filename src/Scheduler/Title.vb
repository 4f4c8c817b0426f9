' A plain data record for a title with its tally, score, play timing and flags; nothing here
' computes or checks values.
Namespace Scheduler
Public Class Title

    Public Property Name As String

    Public Property Tally As Integer

    Public Property Score As Double

    Public Property WhenPlayed As Double

    Public Property OK2Play As Boolean

    Public Property Highestp As Integer

    Public Property FeaturesInChannel As Boolean

    Public Property NameHash As Integer

End Class

End Namespace
