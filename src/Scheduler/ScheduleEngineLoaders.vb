' Loads and caches the data the engine works from. The constructor-time loaders fill the
' attribute, history and characteristic lists and the artist and characteristic arrays.
' InitialDataLoad then builds the channel's song list and the recent playlist, working out the
' average song length and total duration on the way. Song-list building passes the cached lists to
' the connector, sorts the result newest played first and numbers LastPlayed from 1. The channel
' loader copies the four attribute rules and the song and artist rule settings into the engine.
Imports System.IO
Imports NLog

Imports BackgroundMusicSystem.Scheduler.Data

Namespace Scheduler
Partial Public Class ScheduleEngine

    ''' <summary>
    ''' Channel song ids are fetched first because the connector filters the song list with them,
    ''' and the list must exist before the history loader averages its lengths.
    ''' </summary>
    Private Sub InitialDataLoad()

        _logger.Debug("Scheduler: Inital Data Load for zone {0}", ZoneID)

        Get_Songs_In_Channel()

        buildSongList()

        Load48HourHistory()

    End Sub


    ''' <summary>
    ''' Appends the scheduled song to the recent history with the current simulated time, its
    ''' artists and its characteristic ids, so later tracks see it as the most recent play.
    ''' </summary>
    Private Function AddNewPlaylistEvent(songIndex As Integer) As Boolean

        Dim playlistItem As New Playlist With {
            .Datetime = z_time_were_at,
            .Song = _setSongList1(songIndex).songID,
            .Title = _setSongList1(songIndex).songTitle
        }
        playlistItem.Mins = 0 'effectively redundant

        playlistItem.AddArtist(_setSongList1(songIndex).Artists)

        Dim ListOfCharacteristicsIds As List(Of Guid) = _data.GetAllSongCharacteristicsIds(playlistItem.SongHash)
        If ListOfCharacteristicsIds IsNot Nothing Then
            playlistItem.AddAttribute(ListOfCharacteristicsIds)
        End If

        'add it into the list of 48 hour plays
        _x48Hours.AddLast(playlistItem)

    End Function

    Private Sub Load48HourHistory()

        ' With no songs there is nothing to average and the history is not loaded.
        If _setSongList1.Count = 0 Then Exit Sub

        'now for the average song length

        Dim xduration As Double = 0

        For Each item As Song In _setSongList1
            Try
                If item IsNot Nothing Then

                    'tracks shorter than 60 seconds count as 60 seconds
                    If item.songLength > 60 Then
                        ' Tracks under 60 seconds count as 60. For example, lengths 45, 200 and
                        ' 300 total 560 seconds and average 186.67 seconds, or 3.11 minutes.
                        xduration += item.songLength
                    Else
                        xduration += 60
                    End If


                End If
            Catch ex As Exception
                _logger.Error(ex)
            End Try
        Next

        'save the total duration
        xtempd = xduration


        Try
            ' TimeSpan.FromSeconds throws ArgumentException for NaN and OverflowException for
            ' values too large; either way a 3-minute average is used.
            avg_song_length = TimeSpan.FromSeconds(xduration / _setSongList1.Count()).TotalMinutes
        Catch ex As ArgumentException
            _logger.Error(ex, "Unable to set average track duration")
            avg_song_length = 3
        Catch ex As OverflowException
            _logger.Error(ex, "Unable to set average track duration")
            avg_song_length = 3
        End Try

        z_time_were_at = ScheduleBaseDateTime

        Try
            _data.SongAttributes = AllSongAttributes
        Catch ex As Exception
            _logger.Error("Unable to set the song attributes for the playlist history")
        End Try

        Try
            ' Either exception leaves the previous history list in place and skips the additions
            ' below.
            _x48Hours = _data.Get_Recent_Playlist(SONG_HISTORY_DAYS, z_time_were_at)
        Catch ex As ArgumentNullException
            _logger.Error("There were no playlist history items found")
            _logger.Error(ex)
            Exit Sub
        Catch ex As Exception
            _logger.Error("There were no playlist history items found")
            _logger.Error(ex)
            Exit Sub
        End Try


        Try
            For Each hist As Playlist In _x48Hours
                ' Recent plays are appended to the cached song history.
                AllSongHistory.Add(New SongPlay(hist.Song, hist.Datetime))
            Next
        Catch ex As Exception
            _logger.Error("Unable to build the song history array")
        End Try

    End Sub

    Private Sub CacheAllSongAttributes()

        Try
            ' Any failure is logged and the cache stays as it was.
            AllSongAttributes.AddRange(_data.Cache_Song_Attributes)
        Catch ex As Exception
            _logger.Error(ex)
        End Try

    End Sub

    Private Sub CacheAllHistory()
        _logger.Trace("Cache song history from last {0} days", SONG_HISTORY_DAYS)

        Try
            AllSongHistory.AddRange(_data.Cache_History(SONG_HISTORY_DAYS))
        Catch ex As ArgumentNullException
            _logger.Error("There were no history records found for this playout channel")
        End Try

        _logger.Trace("Finished caching history")

    End Sub

    Private Sub Cache_Artist_History()

        Try
            AllArtistHistory.AddRange(_data.Cache_Artist_History(ARTIST_HISTORY_DAYS))
        Catch ex As ArgumentNullException
            _logger.Error("There were no history items for artists")
        End Try

    End Sub

    Private Sub Cache_All_Characteristics()
        Try
            AllCharacteristics.AddRange(_data.Cache_All_Characteristics())
        Catch ex As ArgumentNullException
            _logger.Error("There were no characteristics")
        End Try

        'set the intial size of the xattrib array to the total number of characteristics available

        Dim count = 0
        ' One slot per characteristic, replacing the single starting element.
        Array.Resize(_xattrib, AllCharacteristics.Count)

        For Each category In AllCharacteristics

            ' A duplicate characteristic id makes Add throw ArgumentException, which is not caught
            ' here.
            _dictAttributes.Add(category.Id, count)

            ' The list number becomes Cat, which links the attribute to one of the four channel
            ' rules.
            _xattrib(count).Cat = category.ListNumber
            _xattrib(count).Num = category.Id
            _xattrib(count).Name = category.Name
            _xattrib(count).Tally = 0
            _xattrib(count).WhenPlayed = 5000000
            _xattrib(count).ThisSong = False
            _xattrib(count).OK2Play = True
            _xattrib(count).FeaturesInChannel = False

            Dim xacIndex As Integer = FindOrAddXac(category.Id)
            If Not xacIndex.Equals(-1) Then _xattrib(count).Counter = _xac(xacIndex).Count

            count += 1
        Next

    End Sub

    Private Sub Cache_All_Artists()
        _data.ArtistHistory = AllArtistHistory

        Try
            _xartist = _data.Cache_Artists().ToArray
        Catch ex As Exception
            _logger.Error(ex)
        End Try

        ' The dictionary is filled only when empty; a duplicate name is logged and keeps its first
        ' index.
        If _dictArtists.Count = 0 Then
            For index = 0 To _xartist.GetUpperBound(0)
                Try
                    _dictArtists.Add(_xartist(index).Name, index)
                Catch ex As Exception
                    _logger.Error(ex)
                End Try
            Next
        End If

    End Sub

    Private Function GetCategoryName(categoryId As Guid) As String
        Try
            ' Returns Nothing when no characteristic has this id.
            Return AllCharacteristics.Where(Function(c) c.Id = categoryId).Select(Function(s) s.Name).FirstOrDefault
        Catch ex As ArgumentNullException
            _logger.Error(ex)
            Return String.Empty
        End Try
    End Function


#Region "Caching"

    ''' <summary>
    ''' Replaces each lookup dictionary with one read from a JSON file in the application data
    ''' folder, if that file exists. The indexes read must match the arrays they point into.
    ''' </summary>
    Private Sub Load_Caches()

        'load the lookup dictionaries from the cache files in the application data folder

        Dim filePath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "artist_cache.json")
        If File.Exists(filePath) Then _dictArtists = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Integer))(File.ReadAllText(filePath))


        filePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "title_cache.json")
        If File.Exists(filePath) Then
            _dictTitles = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Integer))(File.ReadAllText(filePath))
        End If

        filePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "characteristic_cache.json")
        If File.Exists(filePath) Then
            _dictAttributes = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of Guid, Integer))(File.ReadAllText(filePath))
        End If

        filePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "xac_cache.json")
        If File.Exists(filePath) Then
            _dictXAC = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of Guid, Integer))(File.ReadAllText(filePath))
        End If

    End Sub

#End Region

    Private Sub sortSongArray()
        ' Newest played first, so position 0 is the most recently played song.
        Dim songComparer = New SongComparer(enuSortOrder.Desc)

        Try
            Array.Sort(_setSongList1, songComparer)
        Catch ex As Exception
            _logger.Error(ex)
        End Try
    End Sub

    Private Sub Get_Songs_In_Channel()
        'Get all songs which have already been written into this channel.

        If SongsInChannel Is Nothing Then Exit Sub

        ' Cleared before the query, so a failed query leaves the set empty.
        SongsInChannel.Clear()

        Try
            SyncLock SongsInChannel
                SongsInChannel = _data.Get_Songs_In_Channel(_channelId)
            End SyncLock

        Catch ex As Exception
            _logger.Error("No songs found in channel")
        End Try

    End Sub

    Private Sub buildSongList()
        RaiseEvent SchedulingMessage("Finding songs")

        Try
            _data.SongHistory = AllSongHistory
        Catch ex As Exception
            _logger.Error("Unable to pass song history to build the song list")
        End Try

        Try
            _data.SongsInChannel = SongsInChannel
        Catch ex As Exception
            _logger.Error("Unable to pass the list of songs to build the song list")
        End Try

        Try
            _data.SongAttributes = AllSongAttributes
        Catch ex As Exception
            _logger.Error("Unable to pass the list of charactersitics to build the song list")
        End Try

        Try
            ' Failures here are logged, and the list keeps its previous value.
            _setSongList1 = _data.Build_Song_List().ToArray()

            _logger.Debug("There were {0} songs found In the database, And {1} are valid For this channel", _setSongList1.Count(), SongsInChannel.Count)

            'sort the song list and set all the "last played songs" id's from oldest to youngest
            sortSongArray()

            For songIdx As Integer = _setSongList1.GetLowerBound(0) To _setSongList1.GetUpperBound(0)
                _setSongList1(songIdx).LastPlayed = (songIdx + 1)
            Next

            ' Defaults the track count to one less than the number of songs.
            If iNumberOfTracksToSchedule = 0 Then iNumberOfTracksToSchedule = _setSongList1.Count() - 1

        Catch ex As Exception
            _logger.Error("Song list was returned as empty")
        End Try


    End Sub

    Private Sub LoadSetConfiguration(channelId As Guid)
        ' A missing channel leaves the current rule settings unchanged.
        Dim channel_ As channel = DBRoutines.Select_Channel(channelId)
        If channel_ IsNot Nothing Then

            ' Slot n - 1 holds rule n, matching the attribute's Cat - 1 used in the checks.
            bRuleForce(0) = channel_.setAttrib_1_breakable
            bRuleForce(1) = channel_.setAttrib_2_breakable
            bRuleForce(2) = channel_.setAttrib_3_breakable
            bRuleForce(3) = channel_.setAttrib_4_breakable

            iRuleAmount(0) = channel_.setAttrib_1_amount
            iRuleAmount(1) = channel_.setAttrib_2_amount
            iRuleAmount(2) = channel_.setAttrib_3_amount
            iRuleAmount(3) = channel_.setAttrib_4_amount

            Rule_YesterdaySong_On = channel_.yesterday_song_rule_on
            Rule_YesterdayArtist_On = channel_.yesterday_artist_rule_on
            Rule_LastPlaySong_Active = channel_.last_play_song_rule_on

            Rule_YesterdayArtist_Minutes = channel_.yesterday_artist_rule_mins
            Rule_YesterdaySong_Minutes = channel_.yesterday_song_rule_mins

            Rule_LastPlaySong_Days = channel_.last_play_song_rule_days
            Rule_LastPlaySong_Minutes = channel_.last_play_song_rule_mins

        End If
    End Sub

    Private Sub ConfigureDbConnector()
        ' The connection string comes from the application settings.
        _data.ConnectionString = My.Settings.Database_Connection_String
        _data.ZoneId = ZoneID
    End Sub

End Class
End Namespace
