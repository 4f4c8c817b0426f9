' Data holder for what is currently playing: type, title, artist and remaining duration.
Namespace Server.Models
<CLSCompliant(True)>
Public Class NowPlaying

    Public Property Type As String

    Public Property Title As String

    Public Property Artist As String
    Public Property RemainingDuration As Double

End Class
End Namespace
