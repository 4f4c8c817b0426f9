''' <summary>
''' Plain data holder that exposes public fields rather than properties and has no behaviour.
''' </summary>
Public Class Mixin
    Public id As Guid
    Public name As String
    Public fk_channel_id As Guid
    Public interval As Integer
End Class
