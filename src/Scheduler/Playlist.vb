' Gathers the details of one playlist entry: artist names, attribute Guids, a Datetime, a Title, a
' Mins value, and a song Guid with its hash. Artists and attributes go in through the AddArtist
' and AddAttribute overloads and come out only as array copies. Setting Song also sets SongHash,
' so the two agree unless SongHash is assigned directly afterwards.
Namespace Scheduler
'Future Use Caching
Public Class Playlist
    Private _artist As New List(Of String)
    Private _attrib As New List(Of Guid)
    Private _Datetime As Date
    Private _song As Guid
    Private _SongHash As Integer
    Private _Title As String
    Private _Mins As Double

    ''' <summary>
    ''' Takes a database null in place of a name and adds nothing, so a DBNull field value passed in
    ''' is ignored.
    ''' </summary>
    Public Sub AddArtist(Name As DBNull)
    End Sub

    Public Sub AddArtist(Name As String)
        ' Skips empty names and names already held, so adding "A" twice leaves one entry.
        If Name.Length <> 0 AndAlso Not _artist.Contains(Name) Then _artist.Add(Name)
    End Sub

    Public Sub AddArtist(Name As List(Of String))
        ' Locks the list while appending every given name as it is, without checking for empty or
        ' duplicate names.
        SyncLock _artist
            _artist.AddRange(Name)
        End SyncLock
    End Sub

    Public Sub AddAttribute(Attribute As Guid)
        ' Adds the Guid only if it is not already held.
        If Not _attrib.Contains(Attribute) Then _attrib.Add(Attribute)
    End Sub

    Public Sub AddAttribute(Attribute As List(Of Guid))
        SyncLock _attrib
            ' Appends all given Guids, including any the list already holds.
            _attrib.AddRange(Attribute)
        End SyncLock
    End Sub

    Public Sub AddAttribute(Attribute As HashSet(Of Guid))
        SyncLock _attrib
            _attrib.AddRange(Attribute)
        End SyncLock
    End Sub

    Public ReadOnly Property attrib As Guid()
        Get
            ' Builds a new array on each call, so changing it leaves the held list untouched.
            Return _attrib.ToArray
        End Get
    End Property

    Public ReadOnly Property artist As String()
        Get
            Return _artist.ToArray
        End Get
    End Property

    Public Property Datetime As Date
        Get
            Return _Datetime
        End Get
        Set(value As Date)
            _Datetime = value
        End Set
    End Property

    Public Property Song As Guid
        Get
            Return _song
        End Get
        Set(value As Guid)
            _song = value
            ' Derives SongHash from the new Guid's GetHashCode, so equal Guids give equal hashes.
            SongHash = value.GetHashCode
        End Set
    End Property

    Public Property SongHash As Integer
        Get
            Return _SongHash
        End Get
        Set(value As Integer)
            _SongHash = value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
        End Set
    End Property

    Public Property Mins() As Double
        Get
            Return _Mins
        End Get
        Set(value As Double)
            _Mins = value
        End Set
    End Property

End Class
End Namespace
