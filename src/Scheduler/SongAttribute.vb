' Links a song to a category with an integer attribute value; the full constructor also stores
' each Guid's hash code.
Namespace Scheduler
Public Class SongAttribute

    Public Property CategoryName As String

    Public Property AttributeList As Integer

    Public Property CategoryID As Guid

    Public Property SongID As Guid

    Public ReadOnly Property SongHash As Integer

    Public ReadOnly Property CategoryHash As Integer

    Public Sub New()
    End Sub

    Public Sub New(CategoryName As String,
                   AttributeList As Integer,
                   CategoryID As Guid,
                   SongID As Guid)
        Me.CategoryName = CategoryName
        Me.AttributeList = AttributeList
        Me.CategoryID = CategoryID
        Me.SongID = SongID
        ' The hashes are read-only and set only here, so the parameterless constructor leaves both
        ' at zero.
        _SongHash = Me.SongID.GetHashCode
        _CategoryHash = Me.CategoryID.GetHashCode
    End Sub

End Class
End Namespace
