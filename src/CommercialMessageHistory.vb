''' <summary>
''' Plain record linking two Guids, Id and Zone, to a play timestamp.
''' </summary>
Public Class CommercialMessageHistory
    Public Property Id As Guid
    Public Property Zone As Guid
    Public Property PlayDate As DateTime
End Class
