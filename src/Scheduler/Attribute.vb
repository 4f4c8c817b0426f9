' Carries one scheduling attribute's counters and flags; a new instance starts with Tally at zero,
' OK2Play true, and ThisSong and FeaturesInChannel false.
Namespace Scheduler
Public Class Attribute
    Public Property Cat As Integer
    Public Property Num As Integer
    Public Property Name As String
    Public Property Score As Integer
    Public Property ignore_throughout As Boolean
    Public Property ignore_temp As Boolean
    Public Property WhenPlayed As Integer
    Public Property Tally As Integer = 0
    Public Property max As Integer
    Public Property Counter As Integer
    Public Property ThisSong As Boolean = False
    Public Property FeaturesInChannel As Boolean = False
    Public Property OK2Play As Boolean = True

End Class
End Namespace
