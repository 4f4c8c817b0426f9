' Stores a category number, a Guid and a name together, filled either through the full constructor
' or by setting each property.
Namespace Scheduler

    Public Class Characteristic

        Public Property Cat As Integer
        Public Property Num As Guid
        Public Property Name As String

        ''' <summary>
        ''' Leaves every property at its type's default value.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ByVal Cat As Integer, ByVal Num As Guid, ByVal Name As String)
            ' Me is needed because the parameters have the same names as the properties and would
            ' otherwise hide them.
            Me.Cat = Cat
            Me.Num = Num
            Me.Name = Name
        End Sub

    End Class

End Namespace
