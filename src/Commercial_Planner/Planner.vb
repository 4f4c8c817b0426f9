' Groups a zone id, a commercial category id and a list of Break records, with GetNextBreak typed
' to return content ids as a List(Of Guid).
Imports BackgroundMusicSystem.Commercial_Planner.Models

Namespace Commercial_Planner
Public Class Planner

    Public Property CommercialBreaks As List(Of Break)

    Public Property ZoneId As Guid

    Public Property CommercialCategoryId As Guid

    Public Function GetNextBreak() As List(Of Guid)

    End Function

    Private Sub PlanCommercialBreaks()

    End Sub

End Class
End Namespace
