''' <summary>
''' A record pairing a WorkTypes kind (attribute, artist, title or priority) with a score and an
''' identifying name, number or Guid. Each constructor fills Type and Score plus a different subset
''' of Name, Number and Id, and the fields it skips keep their defaults of Nothing, zero or
''' Guid.Empty. The (type, score, number, name) and (type, score, name, id) overloads are told apart
''' by their argument types and order.
''' </summary>
Public Class Work
    Public Enum WorkTypes
        Attribute = 0
        Artist = 1
        Title = 2
        Priority = 3
    End Enum

    Public Property Type As WorkTypes

    Public Property Score As Double

    Public Property Name As String

    Public Property Number As Integer

    Public Property Id As Guid

    Public Sub New(type As WorkTypes,
                   score As Double,
                   name As String,
                   number As Integer,
                   id As Guid)
        Me.Type = type
        Me.Score = score
        Me.Name = name
        Me.Number = number
        Me.Id = id
    End Sub

    Public Sub New(type As WorkTypes,
                   score As Double,
                   number As Integer)
        Me.Type = type
        Me.Score = score
        Me.Number = number
    End Sub
    
    Public Sub New(type As WorkTypes,
                   score As Double,
                   name As String,
                   id As Guid)
        Me.Type = type
        Me.Score = score
        Me.Name = name
        Me.Id = id
    End Sub    

    Public Sub New(type As WorkTypes,
                   score As Double,
                   number As Integer,
                   name As String)
        Me.Type = type
        Me.Score = score
        Me.Name = name
        Me.Number = number
    End Sub

End Class
