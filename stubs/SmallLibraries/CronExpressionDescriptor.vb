' Stand-in for CronExpressionDescriptor (turns a cron expression into English): GetDescription for the
' Quartz expressions of the update schedule (seconds minutes hours day-of-month month day-of-week
' [year]). Times, steps, weekdays, "nL" (last weekday of the month), "n#k", "L" and month steps read as
' sentences; any other field is named as written.

Namespace CronExpressionDescriptor

    Public Class ExpressionDescriptor

        Private Shared ReadOnly DayNames As String() = {"SUN", "MON", "TUE", "WED", "THU", "FRI", "SAT"}
        Private Shared ReadOnly MonthNames As String() = {"JAN", "FEB", "MAR", "APR", "MAY", "JUN", "JUL", "AUG", "SEP", "OCT", "NOV", "DEC"}
        Private Shared ReadOnly Ordinals As String() = {"first", "second", "third", "fourth", "fifth"}

        ''' <summary>
        ''' The text is always English in this stub, whereas the library picks its language from the
        ''' current UI culture unless its options say otherwise.
        ''' </summary>
        Public Shared Function GetDescription(expression As String) As String
            Dim fields = expression.Trim().ToUpperInvariant().Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If fields.Length = 5 Then fields = {"0"}.Concat(fields).ToArray()
            ' An expression of fewer than five fields fails here with an IndexOutOfRangeException,
            ' whereas the library reports too few parts with a FormatException.
            Dim second = fields(0), minute = fields(1), hour = fields(2)
            Dim dayOfMonth = fields(3), month = fields(4), dayOfWeek = fields(5)
            Dim number As Integer
            Dim text As String

            If IsNumber(second) AndAlso IsNumber(minute) AndAlso IsNumber(hour) Then
                Dim time = New DateTime(2000, 1, 1, CInt(hour), CInt(minute), CInt(second))
                text = "At " & time.ToString(If(CInt(second) = 0, "hh:mm tt", "hh:mm:ss tt"), CultureInfo.InvariantCulture)
            ElseIf IsNumber(second) AndAlso hour = "*" AndAlso minute = "*" Then
                text = "Every minute"
            ElseIf IsNumber(second) AndAlso hour = "*" AndAlso IsStep(minute, "0", number) Then
                text = String.Format("Every {0} minutes", number)
            ElseIf IsNumber(second) AndAlso IsNumber(minute) AndAlso hour = "*" Then
                text = String.Format("At {0} minutes past the hour", minute)
            ElseIf IsNumber(second) AndAlso minute = "0" AndAlso IsStep(hour, "0", number) Then
                text = String.Format("Every {0} hours", number)
            ElseIf IsNumber(second) AndAlso IsNumber(minute) AndAlso IsStep(hour, "0", number) Then
                text = String.Format("At {0} minutes past the hour, every {1} hours", minute, number)
            Else
                ' Other second, minute and hour patterns, such as ranges or lists, are echoed as
                ' written here, whereas the library turns those into sentences too.
                text = String.Format("At second {0}, minute {1}, hour {2}", second, minute, hour)
            End If

            If dayOfWeek.EndsWith("L") AndAlso dayOfWeek.Length > 1 Then
                text &= String.Format(", on the last {0} of the month", DayName(dayOfWeek.TrimEnd("L"c)))
            ElseIf dayOfWeek.Contains("#") Then
                Dim parts = dayOfWeek.Split("#"c)
                text &= String.Format(", on the {0} {1} of the month", Ordinals(CInt(parts(1)) - 1), DayName(parts(0)))
            ElseIf dayOfWeek.Contains("-") Then
                Dim parts = dayOfWeek.Split("-"c)
                text &= String.Format(", {0} through {1}", DayName(parts(0)), DayName(parts(1)))
            ElseIf dayOfWeek <> "*" AndAlso dayOfWeek <> "?" Then
                Dim days = dayOfWeek.Split(","c).Select(Function(d) DayName(d)).ToArray()
                text &= ", only on " & JoinWithAnd(days)
            End If

            If dayOfMonth = "L" Then
                text &= ", on the last day of the month"
            ElseIf IsNumber(dayOfMonth) Then
                text &= String.Format(", on day {0} of the month", dayOfMonth)
            ElseIf IsStep(dayOfMonth, "1", number) Then
                text &= If(number = 1, "", String.Format(", every {0} days", number))
            ElseIf dayOfMonth <> "*" AndAlso dayOfMonth <> "?" Then
                text &= String.Format(", on days {0} of the month", dayOfMonth)
            End If

            If IsStep(month, "1", number) Then
                text &= If(number = 1, "", String.Format(", every {0} months", number))
            ElseIf month <> "*" Then
                Dim months = month.Split(","c).Select(Function(m) MonthName(m)).ToArray()
                text &= ", only in " & JoinWithAnd(months)
            End If

            If fields.Length > 6 AndAlso fields(6) <> "*" Then
                text &= ", in " & fields(6)
            End If

            Return text
        End Function

        Private Shared Function IsNumber(field As String) As Boolean
            Dim value As Integer
            Return Integer.TryParse(field, value)
        End Function

        ' "0/15" or "*/15" (minutes), "1/3" (months): every so many from the field's first value.
        Private Shared Function IsStep(field As String, first As String, ByRef stepSize As Integer) As Boolean
            Dim parts = field.Split("/"c)
            Return parts.Length = 2 AndAlso (parts(0) = "*" OrElse parts(0) = first) AndAlso Integer.TryParse(parts(1), stepSize)
        End Function

        ' Quartz numbers the days 1 (Sunday) to 7 (Saturday) or names them SUN..SAT.
        Private Shared Function DayName(field As String) As String
            Dim index = Array.IndexOf(DayNames, field)
            Dim number As Integer
            If index < 0 AndAlso Integer.TryParse(field, number) AndAlso number >= 1 AndAlso number <= 7 Then index = number - 1
            Return If(index < 0, field, CultureInfo.InvariantCulture.DateTimeFormat.DayNames(index))
        End Function

        Private Shared Function MonthName(field As String) As String
            Dim index = Array.IndexOf(MonthNames, field)
            Dim number As Integer
            If index < 0 AndAlso Integer.TryParse(field, number) AndAlso number >= 1 AndAlso number <= 12 Then index = number - 1
            Return If(index < 0, field, CultureInfo.InvariantCulture.DateTimeFormat.MonthNames(index))
        End Function

        Private Shared Function JoinWithAnd(items As String()) As String
            If items.Length = 1 Then Return items(0)
            Return String.Join(", ", items.Take(items.Length - 1)) & " and " & items.Last()
        End Function

    End Class

End Namespace
