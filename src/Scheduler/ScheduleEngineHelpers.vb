' Holds two IComparer classes that order work items by Score and songs by dateLastPlayed, used by
' Array.Sort in the work-list builder and in sortSongArray. Desc swaps the operands so larger
' values come first; any order value other than Asc or Desc falls back to ascending.
Namespace Scheduler
Partial Public Class ScheduleEngine

    Public Class WorkComparer
        Implements IComparer


        ''' <summary>
        ''' Stored as the enum's integer value and compared against the enum members.
        ''' </summary>
        Private ReadOnly _sortOrder As Integer

        Public Sub New(ByVal sortOrder As enuSortOrder)
            _sortOrder = sortOrder
        End Sub


        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim first, second As Work

            first = CType(x, Work)
            second = CType(y, Work)

            Dim result As Integer

            If _sortOrder = enuSortOrder.Asc Then

                result = first.Score.CompareTo(second.Score)

            ElseIf _sortOrder = enuSortOrder.Desc Then

                ' Comparing second to first reverses the order, so the highest score sorts first.
                result = second.Score.CompareTo(first.Score)

            Else

                result = first.Score.CompareTo(second.Score)

            End If


            Return result

        End Function


    End Class

    Public Class SongComparer
        Implements IComparer


        Private ReadOnly _sortOrder As Integer

        Public Sub New(ByVal sortOrder As enuSortOrder)
            _sortOrder = sortOrder
        End Sub


        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim first, second As Song

            first = CType(x, Song)
            second = CType(y, Song)

            Dim result As Integer

            If _sortOrder = enuSortOrder.Asc Then

                result = first.dateLastPlayed.CompareTo(second.dateLastPlayed)

            ElseIf _sortOrder = enuSortOrder.Desc Then

                ' Descending puts the most recently played song first.
                result = second.dateLastPlayed.CompareTo(first.dateLastPlayed)

            Else

                'just sort on the date by default
                result = first.dateLastPlayed.CompareTo(second.dateLastPlayed)

            End If

            Return result

        End Function


    End Class

    Public Enum enuSortOrder
        Asc = 0
        Desc = 1
    End Enum

End Class
End Namespace
