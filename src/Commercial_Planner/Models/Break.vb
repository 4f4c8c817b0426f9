' Holds one commercial break: its date, hour, number, name and the list of content ids.
Namespace Commercial_Planner.Models
Public Class Break

    Public Property BreakDate As Date

    Public Property Hour As Integer

    Public Property Number As Integer

    Public Property Name As String

    Public Property Contents As List(Of Guid)

End Class
End Namespace
