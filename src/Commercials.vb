''' <summary>
''' Stores one commercial's scheduling limits and last play time. MinutesUntilNextPlay subtracts the
''' minutes elapsed since LastPlayDate from TargetMinutesBetweenPlays: a target of 60 and a play 45
''' minutes ago gives 15, and a negative result means the gap has already passed.
''' </summary>
Public Class Commercials
    Public Property Id As Guid

    Public Property StartTime As TimeSpan

    Public Property ValidTime As TimeSpan

    Public Property PlaysPerDay As Integer

    Public Property MinimumSeperationMinutes As Integer

    Public Property MaximumPlaysTotal As Integer

    Public Property LastPlayDate As Date

    Public Property TargetMinutesBetweenPlays As Integer

    Public Function MinutesUntilNextPlay(ByVal fromDate As Date) As Integer

        Return Convert.ToInt32(TargetMinutesBetweenPlays - (fromDate - LastPlayDate).TotalMinutes)

    End Function
End Class
