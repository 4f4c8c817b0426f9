' Identifies an artist by Guid and name, with a play history.
Option Strict On

Namespace newScheduler.Models
<CLSCompliant(True)>
Public Class Artist
    Public Property Id As Guid
    Public Property Name As String

    Public Property History As List(Of Date)

End Class
End Namespace
