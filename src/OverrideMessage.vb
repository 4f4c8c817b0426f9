Public Class OverrideMessage
    Public Property MessageDate As DateTime
    Public Property OriginComputer As String
    Public Enum OverrideAction
        StartPlayback
        EndPlayback
    End Enum

    Public Property Action As OverrideAction

    Public Property channelId As Guid

    ''' <summary>
    ''' Zones are listed by Guid, the same key as the zones Id column.
    ''' </summary>
    Public Property ZonesToPlay As List(Of Guid)


End Class
