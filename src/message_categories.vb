''' <summary>
''' A message category row, filled by Dapper from the message_categories table by column name.
''' </summary>
Public Class message_categories

    Public Property Id As Guid
    Public Property Name As String
    Public Property VolumeOffset As Double

End Class
