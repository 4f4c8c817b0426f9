''' <summary>
''' A zone's name and id, filled by Dapper from the Zones table by column name.
''' </summary>
Public Class SimpleZone

    Public Property ID As Guid
    Public Property Name As String

End Class
