Friend Class CommandLineHelper
    Public Shared Function CreateArgs(ByVal commandLine As String) As String()
        Dim arguments As String() = Nothing
        Dim sb As New System.Text.StringBuilder(commandLine)
        Dim isInsideQuote As Boolean = False
        ' Spaces outside double quotes become line feeds. The split then drops empty entries, so
        ' repeated spaces collapse. E.g. play "My Song.mp3" gives play and My Song.mp3.
        For i As Integer = 0 To sb.Length - 1
            If sb(i).Equals(""""c) Then
                isInsideQuote = Not isInsideQuote
            End If

            If sb(i).Equals(" "c) AndAlso Not isInsideQuote Then
                sb(i) = ControlChars.Lf
            End If

        Next
        arguments = sb.ToString().Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        For i As Integer = 0 To arguments.Length - 1
            arguments(i) = ClearQuotes(arguments(i))
        Next

        Return arguments
    End Function

    Private Shared Function ClearQuotes(ByVal stringWithQuotes As String) As String
        Dim quotePos As Integer = stringWithQuotes.IndexOf(""""c)
        If quotePos = -1 Then
            Return stringWithQuotes
        End If
        Dim sb As New System.Text.StringBuilder(stringWithQuotes)
        Dim i As Integer = quotePos
        While i < sb.Length
            If sb(i).Equals(""""c) Then
                If i <> sb.Length - 1 Then
                    If sb(i + 1).Equals(""""c) Then
                        i += 1
                    End If
                End If
                ' This removes the current quote; stepping back makes the loop read the character
                ' that moves into its place next. For a doubled quote the second is removed and the first kept,
                ' e.g. a""b gives a"b.
                sb.Remove(i, 1)
                i -= 1
            End If
            i += 1
        End While
        Return sb.ToString()
    End Function
End Class
