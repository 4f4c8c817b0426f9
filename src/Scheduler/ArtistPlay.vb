' Pairs an artist name with one play time; the empty constructor leaves both unset.
Namespace Scheduler
Public Class ArtistPlay
    Public Property Id As Integer
    Public Property Name As String
    Public Property PlayDate As Date
    Public Sub New(ByVal Name As String, ByVal PlayDate As Date)
        Me.Name = Name
        Me.PlayDate = PlayDate
    End Sub

    Public Sub New()
    End Sub
End Class
End Namespace
