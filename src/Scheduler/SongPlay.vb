' Records one play of a song at a date; the two-argument constructor also stores the Guid's hash,
' which otherwise stays zero.
Namespace Scheduler
Public Class SongPlay

    Public Property SongId As Guid
    Public Property PlayDate As Date
    Public Property SongIdHash As Integer
    Public Sub New()

    End Sub
    Public Sub New(songId As Guid, playDate As Date)
        Me.SongId = songId
        Me.PlayDate = playDate
        Me.SongIdHash = songId.GetHashCode
    End Sub

End Class
End Namespace
