' Holds one schedule row: a required zone link plus nullable channel and wheel links, read back
' ordered by startminute.
Namespace Database.Model
    Public Class Schedule
        Public Property Id As Guid
        Public Property Name As String
        Public Property ChannelName As String
        Public Property fk_zone_Id As Guid
        Public Property fk_channel_Id As Guid?
        Public Property fk_wheel_Id As Guid?
        Public Property dow As Integer
        Public Property startminute As Integer
    End Class
End Namespace
