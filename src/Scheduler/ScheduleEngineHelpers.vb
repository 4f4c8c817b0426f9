Namespace Scheduler
Partial Public Class ScheduleEngine

    ''' <summary>
    ''' Sorts Work items by Score. Desc (1) gives highest first; any other value sorts ascending.
    ''' </summary>
    Public Class WorkComparer
        Implements IComparer


        Private ReadOnly lngCompType As Integer

        Public Sub New(ByVal xlngCompType As enuSortOrder)
            lngCompType = CType(xlngCompType, Integer)
        End Sub


        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim xfat, yfat As Work

            xfat = CType(x, Work)
            yfat = CType(y, Work)

            Dim lngResult As Integer

            If lngCompType = 0 Then

                lngResult = xfat.Score.CompareTo(yfat.Score)

            ElseIf lngCompType = 1 Then

                lngResult = yfat.Score.CompareTo(xfat.Score)

            Else

                lngResult = xfat.Score.CompareTo(yfat.Score)

            End If


            Return lngResult

        End Function


    End Class

    ''' <summary>
    ''' Sorts songs by dateLastPlayed. Desc puts the most recently played first, which the
    ''' LastPlayed numbering and the history matching rely on.
    ''' </summary>
    Public Class SongComparer
        Implements IComparer


        Private ReadOnly lngCompType As Integer

        Public Sub New(ByVal xlngCompType As enuSortOrder)
            lngCompType = CType(xlngCompType, Integer)
        End Sub


        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim xfat, yfat As Song

            xfat = CType(x, Song)
            yfat = CType(y, Song)

            Dim lngResult As Integer

            If lngCompType = 0 Then

                lngResult = xfat.dateLastPlayed.CompareTo(yfat.dateLastPlayed)

            ElseIf lngCompType = 1 Then

                lngResult = yfat.dateLastPlayed.CompareTo(xfat.dateLastPlayed)

            Else

                'just sort on the date by default
                lngResult = xfat.dateLastPlayed.CompareTo(yfat.dateLastPlayed)

            End If

            Return lngResult

        End Function


    End Class

    Public Enum enuSortOrder
        Asc = 0
        Desc = 1
    End Enum

End Class
End Namespace
