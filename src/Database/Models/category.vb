Namespace Database.Models
    ''' <summary>
    ''' Plain data holder with three settable properties and no logic.
    ''' </summary>
    Public Class category
        Public Property Id As Guid
        Public Property ListNumber As Integer
        Public Property Name As String
    End Class

End Namespace
