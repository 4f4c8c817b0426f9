' Holds one artist's scheduling figures and the times it was played, with the times read back
' newest first.
Imports BackgroundMusicSystem.Tools

Namespace Scheduler
Public Class Artist
    Public Sub New()
    End Sub
    Public Sub New(ByVal name As String, ByVal featuresInChannel As Boolean, ByVal tally As Integer, ByVal whenPlayed As Double, ByVal history As List(Of Date))
        Me.Name = name
        Me.FeaturesInChannel = featuresInChannel
        Me.Tally = tally
        Me.WhenPlayed = whenPlayed
        Me.AddHistory(history)
    End Sub

    Private ReadOnly _History As New List(Of Date)
    ''' <summary>
    ''' A single play is added only when that exact time is not already held; the list overload
    ''' below appends every entry as given.
    ''' </summary>
    Public Sub AddHistory(ByVal Play As Date)
        If Not _History.Contains(Play) Then
            _History.Add(Play)
        End If
    End Sub
    Public Sub AddHistory(ByVal Play As List(Of Date))
        If Not Is_Null_Or_Nothing(Play) Then
            _History.AddRange(Play)
        End If
    End Sub
    Public ReadOnly Property History() As Date()
        Get
            ' The stored list is sorted in place, newest first, and a copy is returned, so plays
            ' at 09:00, 11:00 and 10:00 read back as 11:00, 10:00, 09:00.
            _History.Sort(Function(a, b) b.CompareTo(a))
            Return _History.ToArray
        End Get
    End Property
    Public Property ArtistHash() As Integer
    Public Property FeaturesInChannel As Boolean = False
    Public Property OK2Play As Boolean = False
    Public Property WhenPlayed As Double
    Public Property YestArtist As Integer
    Public Property Tally As Integer
    Public Property Name As String
    Public Property Score As Double
    Public Property Id As Integer
End Class
       
End Namespace
