' Song holds one song's scheduling record: its artist names, categories and play dates, plus
' scores, timing and flags that are set from outside. Artists go into a set so repeats are
' dropped, categories go into a list, and play dates go into a list that is locked while it is
' changed, sorted or copied. The History and dateLastPlayed getters both sort that list newest
' first in place before reading it, and setting songID keeps songIDHash in step.
Namespace Scheduler
Public Class Song
    ''' <summary>
    ''' A set, so a name added twice is stored once; the Artists and songArtist getters hand out
    ''' copies.
    ''' </summary>
    Private ReadOnly _songArtist As New HashSet(Of String)
    Private _iSongcategory As New List(Of Characteristic)
    Private _History As New List(Of Date)

    Public Sub AddHistory(Play As Date)
        SyncLock _History
            _History.Add(Play)
        End SyncLock
    End Sub
    Public Sub AddHistory(Play As List(Of Date))
        SyncLock _History
            If Not Is_Null_Or_Nothing(Play) Then _History.AddRange(Play)
        End SyncLock
    End Sub
    ''' <summary>
    ''' The overloads taking DBNull accept a null database value and change nothing.
    ''' </summary>
    Public Sub AddHistory(Play As DBNull)
    End Sub
    Public Sub AddCategory(Category As Characteristic)
        ' Only this single-item overload checks for a category already present; the list overload
        ' appends every item.
        If Not _iSongcategory.Contains(Category) Then _iSongcategory.Add(Category)
    End Sub
    Public Sub AddCategory(Category As List(Of Characteristic))
        If Not Is_Null_Or_Nothing(Category) Then _iSongcategory.AddRange(Category)
    End Sub
    Public Sub AddCategory(Category As DBNull)
    End Sub
    Public Sub AddArtist(Name As String)
        ' Length converts to Boolean here, so an empty name (length 0) is skipped.
        If Name.Length AndAlso Not _songArtist.Contains(Name) Then _songArtist.Add(Name)
    End Sub
    Public Sub AddArtist(Name As DBNull)
    End Sub
    Public Sub AddArtist(Name As List(Of String))
        For Each s In Name
            _songArtist.Add(s)
        Next
    End Sub

    Public ReadOnly Property Artists As List(Of String)
        Get
            Return _songArtist.ToList
        End Get
    End Property

    ''' <summary>
    ''' The list is sorted descending under the lock, so plays on 1 Jan, 5 Mar and 2 Feb come back
    ''' as 5 Mar, 2 Feb, 1 Jan; the array returned is a copy.
    ''' </summary>
    Public ReadOnly Property History As Date()
        Get
            Try
                SyncLock _History
                    _History.Sort(Function(a, b) b.CompareTo(a))
                End SyncLock
            Catch ex As Exception
            End Try
            SyncLock _History
                Return _History.ToArray
            End SyncLock
        End Get
    End Property

    Public Property endTime As Integer

    Public Property startTime As Integer

    Public Property songLength As Double

    Public Property songScore As Double


    Public Property MinsAgoLastPlayed As Double

    ''' <summary>
    ''' Returns the newest play after the same descending sort, or 1 January 1970 when no play is
    ''' recorded.
    ''' </summary>
    Public ReadOnly Property dateLastPlayed As Date
        Get
            SyncLock _History
                _History.Sort(Function(a, b) b.CompareTo(a))
                If _History.Count > 0 Then
                    Return _History(0)
                Else
                    Return New Date(1970, 1, 1)
                End If
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property iSongCategory As Characteristic()
        Get
            Try
                SyncLock _iSongcategory
                    Return _iSongcategory.ToArray
                End SyncLock
            Catch ex As Exception
                Return {}
            End Try
        End Get
    End Property

    Public Property LastPlayed As Double

    Public Property Priority As Integer

    Public Property YestSong As Integer

    Public Property OK2Play As Boolean

    Public Property FeaturesInChannel As Boolean

    Public ReadOnly Property songArtist As String()
        Get
            Return _songArtist.ToArray
        End Get
    End Property

    ''' <summary>
    ''' Artist names are joined with a slash, so two artists A and B give a string such as A/B.
    ''' </summary>
    Public ReadOnly Property AllArtistString As String
        Get
            If _songArtist.Count > 0 Then
                Return String.Join("/", _songArtist.ToArray)
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public Property songID As Guid
        Get
            Return _songID
        End Get
        Set(value As Guid)
            ' Setting the Guid also recomputes songIDHash from it; assigning songIDHash directly
            ' afterwards can make the two disagree.
            _songID = value
            songIDHash = value.GetHashCode
        End Set
    End Property

    Public Property songIDHash As Integer
        Get
            Return _songIDHash
        End Get
        Set(value As Integer)
            _songIDHash = value
        End Set
    End Property

    Public Property songTitle As String
        Get
            Return _songTitle
        End Get
        Set(value As String)
            _songTitle = value
        End Set
    End Property

    Private _songID As Guid
    Private _songIDHash As Integer
    Private _songTitle As String

End Class
End Namespace
