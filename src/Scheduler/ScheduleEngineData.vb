' Holds the engine's lifecycle and settings. The constructor fills the data caches and the artist
' and characteristic arrays for one zone. Setting ChannelId loads that channel's rules and, if
' songs are already loaded, refreshes and renumbers them. StartScheduling checks the channel and
' the running flag and then starts a thread running Schedule, which loads the song list and
' history on the first run before RunTheScheduler. Dispose clears the lookup dictionaries.
Imports NLog

Namespace Scheduler
Partial Public Class ScheduleEngine

    ''' <summary>
    ''' Ids of songs assigned to the current channel, as returned by the data connector.
    ''' </summary>
    <ThreadStatic>
    Private SongsInChannel As New HashSet(Of Guid)

    ''' <summary>
    ''' Characteristic assignments for all songs, passed to the connector when building lists and
    ''' history.
    ''' </summary>
    <ThreadStatic>
    Private ReadOnly AllSongAttributes As New List(Of SongAttribute)
    ''' <summary>
    ''' Song plays from the cached history, extended by Load48HourHistory and passed to the
    ''' connector by buildSongList.
    ''' </summary>
    <ThreadStatic>
    Private ReadOnly AllSongHistory As New List(Of SongPlay)
    <ThreadStatic>
    Private ReadOnly AllArtistHistory As New List(Of ArtistPlay)
    <ThreadStatic>
    Private ReadOnly AllCharacteristics As New List(Of Database.Models.category)

    ''' <summary>
    ''' True from StartScheduling until RunTheScheduler or a start failure clears it; a second start
    ''' while it is set is refused.
    ''' </summary>
    <ThreadStatic>
    Private bIsScheduling As Boolean = False
    <ThreadStatic>
    Private _channelId As Guid = Guid.Empty

    ''' <summary>
    ''' Start of the simulated clock; Load48HourHistory copies it into z_time_were_at.
    ''' </summary>
    Private _ScheduleBaseDateTime As DateTime

    ''' <summary>
    ''' The connector must know the zone before the cache queries run. Cache_All_Characteristics
    ''' builds the attribute array and its dictionary, and Randomize seeds the Rnd used by
    ''' song-force.
    ''' </summary>
    Public Sub New(zoneIdValue As Guid)
        ZoneID = zoneIdValue
        _logger.Info("Creating scheduler instance for zone {0}", zoneIdValue)

        ConfigureDbConnector()
        CacheAllSongAttributes()
        CacheAllHistory()
        Cache_Artist_History()
        Cache_All_Artists()
        Cache_All_Characteristics()

        Randomize()
    End Sub

    ''' <summary>
    ''' The song list and history are loaded only when the list is still empty, so later runs reuse
    ''' them.
    ''' </summary>
    Private Sub Schedule()
        If Not _setSongList1.Any Then
            InitialDataLoad()
        End If

        _logger.Debug("Started Schedule")
        RunTheScheduler()
    End Sub


    ''' <summary>
    ''' Setting the channel loads its rules. If songs are already loaded, the list is refreshed
    ''' against the new channel, re-sorted newest played first and renumbered.
    ''' </summary>
    Public Property ChannelId As Guid
        Get
            Return _channelId
        End Get
        Set(value As Guid)

            _logger.Debug("Scheduler - channel Id has been set to {0}", value)

            _channelId = value
            _data.ChannelId = _channelId

            LoadSetConfiguration(_channelId)

            If _setSongList1 IsNot Nothing AndAlso _setSongList1.Any Then
                'Get all songs which have already been written into this channel.
                Get_Songs_In_Channel()

                If SongsInChannel IsNot Nothing Then
                    _data.SongsInChannel = SongsInChannel

                    ' The lock is taken on the array held before the refresh, which is then
                    ' replaced.
                    SyncLock _setSongList1
                        _setSongList1 = _data.Refresh_Song_List(_setSongList1.ToList).ToArray
                    End SyncLock

                    If _setSongList1 IsNot Nothing Then

                        'sort the song list and set all the "last played songs" id's from oldest to youngest
                        sortSongArray()

                        For songIdx As Integer = _setSongList1.GetLowerBound(0) To _setSongList1.GetUpperBound(0)
                            ' The most recently played song gets 1 and older songs get larger
                            ' numbers.
                            _setSongList1(songIdx).LastPlayed = (songIdx + 1)
                        Next
                    End If
                End If
            Else
                _logger.Debug("Scheduler: There were no songs to schedule, quitting")
            End If
        End Set
    End Property

    Public Property ScheduleBaseDateTime As Date
        Get
            Return _ScheduleBaseDateTime
        End Get
        Set(value As Date)
            _ScheduleBaseDateTime = value
        End Set
    End Property

    Public Property ZoneID As Guid

    ''' <summary>
    ''' When 0 at load time, buildSongList sets it to the song count minus one.
    ''' </summary>
    Public Property ScheduleCount As Integer
        Get
            Return iNumberOfTracksToSchedule
        End Get
        Set(value As Integer)
            iNumberOfTracksToSchedule = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before scheduling starts, because RunTheScheduler reads the queued ids; a
    ''' Nothing value throws on ToArray.
    ''' </summary>
    Public WriteOnly Property ExistingSongList As List(Of Guid)
        Set(value As List(Of Guid))
            iAlreadyQueuedIDs = value.ToArray()
        End Set
    End Property

#Region " channel configuration rules"

    'properties to allow the station operator to set the rules for this channel

    Public Property Rule_LastPlaySong_Active As Boolean
        Get
            Return _lastPlaySongRuleOn
        End Get
        Set(value As Boolean)
            _lastPlaySongRuleOn = value
        End Set
    End Property

    Public Property Rule_LastPlaySong_Days As Integer
        Get
            Return _lastPlaySongRuleDays
        End Get
        Set(value As Integer)
            _lastPlaySongRuleDays = value
        End Set
    End Property

    Public Property Rule_LastPlaySong_Minutes As Integer
        Get
            Return z_last_play_song_rule_mins
        End Get
        Set(value As Integer)
            z_last_play_song_rule_mins = value
        End Set
    End Property

    Public Property Rule_YesterdayArtist_On As Boolean
        Get
            Return z_yesterday_artist_rule_on
        End Get
        Set(value As Boolean)
            z_yesterday_artist_rule_on = value
        End Set
    End Property

    Public Property Rule_YesterdayArtist_Minutes As Integer
        Get
            Return z_yesterday_artist_rule_mins
        End Get
        Set(value As Integer)
            z_yesterday_artist_rule_mins = value
        End Set
    End Property

    Public Property Rule_YesterdaySong_On As Boolean
        Get
            Return z_yesterday_song_rule_on
        End Get
        Set(value As Boolean)
            z_yesterday_song_rule_on = value
        End Set
    End Property

    Public Property Rule_YesterdaySong_Minutes As Integer
        Get
            Return z_yesterday_song_rule_mins
        End Get
        Set(value As Integer)
            z_yesterday_song_rule_mins = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Refuses to run without a channel or while a run is in progress, each with its own error
    ''' code, then runs Schedule on a new foreground thread. A foreground thread keeps the process
    ''' alive until scheduling ends.
    ''' </summary>
    Public Sub StartScheduling()

        'if the scheduler is started without a channel id then raise an error to the UI
        'otherwise start a thread to run the scheduling loop
        If _channelId.Equals(Guid.Empty) Then
            _logger.Fatal("Scheduler started, but no channel was passed by the calling application")
            RaiseEvent SchedulingError(1, "No channel has been selected")
            bIsScheduling = False
            RaiseEvent SchedulingFinished()
            Exit Sub
        End If

        If bIsScheduling Then
            _logger.Fatal("Unable to schedule because the scheduler is already running")

            RaiseEvent SchedulingError(4, "Already scheduling")
            RaiseEvent SchedulingFinished()
            Exit Sub
        End If

        bIsScheduling = True
        RaiseEvent SchedulingStarted()

        _runningThread = New Threading.Thread(New Threading.ThreadStart(AddressOf Schedule)) With {
            .Priority = Threading.ThreadPriority.Normal,
            .IsBackground = False
        }

        Try
            _runningThread.Start()
        Catch ex As Exception
            _logger.Error(ex)
            RaiseEvent SchedulingError(25, "Could not start thread")
            RaiseEvent SchedulingFinished()
            bIsScheduling = False
        End Try

    End Sub

    ''' <summary>
    ''' Standard dispose pattern; the finalizer call is suppressed because nothing here needs it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only the lookup dictionaries are cleared; the arrays they index are left as they are.
        If Not Me.disposedValue Then
            If disposing Then
                _dictArtists.Clear()
                _dictTitles.Clear()
                _dictAttributes.Clear()
                _dictXAC.Clear()
            End If

        End If
        Me.disposedValue = True
    End Sub

End Class
End Namespace
