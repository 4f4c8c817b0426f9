' Stand-in for CronEspresso.NETCore (builds cron expressions): the generators the program's schedule
' presets call. Each returns a Quartz cron expression: seconds minutes hours day-of-month month
' day-of-week year.
Namespace CronEspresso.NETCore

    Public Class CronGenerator

        Public Shared Function GenerateDailyCronExpression(timeOfDay As TimeSpan) As String
            Return String.Format("{0} {1} {2} ? * * *", timeOfDay.Seconds, timeOfDay.Minutes, timeOfDay.Hours)
        End Function

        Public Shared Function GenerateMinutesCronExpression(minutes As Integer) As String
            Return String.Format("0 0/{0} * ? * * *", minutes)
        End Function

        Public Shared Function GenerateSetDayCronExpression(timeOfDay As TimeSpan, dayOfWeek As DayOfWeek) As String
            Return String.Format("{0} {1} {2} ? * {3} *", timeOfDay.Seconds, timeOfDay.Minutes, timeOfDay.Hours,
                                 dayOfWeek.ToString().Substring(0, 3).ToUpperInvariant())
        End Function

        ' Quartz numbers the days of the week 1 (Sunday) to 7; "6L" is the last Friday of the month.
        ' The month field "1/n" runs every n months from January.
        Public Shared Function GenerateSetDayMonthlyCronExpression(timeOfDay As TimeSpan, timeOfMonth As Enums.TimeOfMonthToRun,
                                                                   dayOfWeek As DayOfWeek, everyMonths As Integer) As String
            ' The program asks only for the last such weekday of the month (TimeOfMonthToRun.Last).
            Return String.Format("{0} {1} {2} ? 1/{3} {4}L *", timeOfDay.Seconds, timeOfDay.Minutes, timeOfDay.Hours,
                                 everyMonths, CInt(dayOfWeek) + 1)
        End Function

    End Class

End Namespace

Namespace CronEspresso.NETCore.Enums

    Public Enum TimeOfMonthToRun
        Last
    End Enum

End Namespace
