Namespace Scheduler.Data
''' <summary>
''' The schedule engine's reads from the database: songs, their characteristics, the channel's
''' songs and the zone's play history. ConnectionString and ZoneId must be set before any read;
''' ChannelId, SongsInChannel, SongAttributes, SongHistory and ArtistHistory are handed in by the
''' engine before the song list is built.
''' </summary>
Public Class Connector

    Private ReadOnly _logger As Logger = LogManager.GetLogger("ScheduleEngine Data")

    Public Property ConnectionString As String
    Public Property ZoneId As Guid
    Public Property ChannelId As Guid

    Public Property SongsInChannel As New HashSet(Of Guid)
    Public Property SongAttributes As New List(Of SongAttribute)
    Public Property SongHistory As New List(Of SongPlay)
    Public Property ArtistHistory As New List(Of ArtistPlay)

    ''' <summary>
    ''' Every song's characteristics, with the list number (1 to 4) that picks the channel's rule
    ''' slot. A characteristic outside any list gets 0, which no rule applies to.
    ''' </summary>
    Public Function Cache_Song_Attributes() As List(Of SongAttribute)
        Dim result As New List(Of SongAttribute)
        Using cn As New SqlConnection(ConnectionString)
            Using cm As New SqlCommand("SELECT song_characteristics.fk_song_Id, song_characteristics.fk_characteristic_Id,
                                               characteristics.Name, characteristic_lists.ListNumber
                                        FROM song_characteristics
                                        JOIN characteristics ON song_characteristics.fk_characteristic_Id = characteristics.Id
                                        LEFT JOIN characteristic_lists ON characteristics.fk_characteristic_list_Id = characteristic_lists.Id", cn)
                cn.Open()
                Using reader = cm.ExecuteReader
                    While reader.Read
                        ' The four-argument constructor is used because it is the one that fills
                        ' SongHash, which GetAllSongCharacteristicsIds matches on.
                        result.Add(New SongAttribute(If(reader.IsDBNull(2), String.Empty, reader.GetString(2)),
                                                     If(reader.IsDBNull(3), 0, reader.GetInt32(3)),
                                                     reader.GetGuid(1),
                                                     reader.GetGuid(0)))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' This zone's song plays over the last days, oldest first.
    ''' </summary>
    Public Function Cache_History(days As Integer) As List(Of SongPlay)
        Using cn As New SqlConnection(ConnectionString)
            Return cn.Query(Of SongPlay)("SELECT fk_song_id AS SongId, playdate AS PlayDate FROM song_history
                                          WHERE fk_zone_id = @zoneId AND playdate >= @since ORDER BY playdate ASC",
                                         New With {.zoneId = ZoneId, .since = Now.AddDays(-days)}) _
                     .Select(Function(p) New SongPlay(p.SongId, p.PlayDate)).ToList
        End Using
    End Function

    ''' <summary>
    ''' One entry for each artist of each song played in this zone over the last days.
    ''' </summary>
    Public Function Cache_Artist_History(days As Integer) As List(Of ArtistPlay)
        Dim result As New List(Of ArtistPlay)
        For Each play In Select_Plays(Now.AddDays(-days), Now)
            result.AddRange(ArtistsOf(play).Select(Function(a) New ArtistPlay(a, play.playdate)))
        Next
        Return result
    End Function

    Public Function Cache_All_Characteristics() As List(Of Database.Models.category)
        Using cn As New SqlConnection(ConnectionString)
            ' A characteristic outside any list has a NULL ListNumber, which leaves 0.
            Return cn.Query(Of Database.Models.category)("SELECT characteristics.Id, characteristics.Name, characteristic_lists.ListNumber
                                                          FROM characteristics
                                                          LEFT JOIN characteristic_lists ON characteristics.fk_characteristic_list_Id = characteristic_lists.Id
                                                          ORDER BY characteristics.Name").ToList
        End Using
    End Function

    ''' <summary>
    ''' Every artist named on a song, each once, with its plays from ArtistHistory. A new artist
    ''' starts as long unplayed, the same way the engine adds one it has not met before.
    ''' </summary>
    Public Function Cache_Artists() As List(Of Artist)
        Dim names As New List(Of String)
        Using cn As New SqlConnection(ConnectionString)
            For Each s In cn.Query(Of Database.Model.song)("SELECT Artist1, Artist2, Artist3 FROM songs")
                names.AddRange(ArtistsOf(s))
            Next
        End Using

        Dim result As New List(Of Artist)
        For Each name In names.Distinct
            Dim history = ArtistHistory.Where(Function(a) a.Name = name).Select(Function(a) a.PlayDate).ToList
            result.Add(New Artist(name, False, 0, 5000000, history) With {.OK2Play = True, .ArtistHash = name.GetHashCode})
        Next
        Return result
    End Function

    Public Function Get_Songs_In_Channel(channelId As Guid) As HashSet(Of Guid)
        Using cn As New SqlConnection(ConnectionString)
            Return New HashSet(Of Guid)(cn.Query(Of Guid)("SELECT fk_song_id FROM channel_songs WHERE fk_channel_id = @channelId",
                                                           New With {channelId}))
        End Using
    End Function

    ''' <summary>
    ''' Every song in the library, with its artists, characteristics (from SongAttributes) and plays
    ''' (from SongHistory). FeaturesInChannel is set only for songs of SongsInChannel that may play
    ''' now.
    ''' </summary>
    Public Function Build_Song_List() As List(Of Song)
        Dim result As New List(Of Song)
        Dim now_ As Date = Now

        For Each row In Select_Songs()
            Dim item As New Song With {
                .songID = row.Id,
                .songTitle = If(row.Title, String.Empty),
                .songLength = row.CueMarkerMix - row.CueMarkerStart,
                .Priority = Math.Max(0, Math.Min(49, row.Priority)),
                .FeaturesInChannel = SongsInChannel.Contains(row.Id) AndAlso IsValidAt(row, now_)
            }
            item.AddArtist(ArtistsOf(row))
            item.AddCategory(SongAttributes.Where(Function(a) a.SongID = row.Id).Select(Function(a) New Characteristic(a.AttributeList, a.CategoryID, a.CategoryName)).ToList)
            item.AddHistory(SongHistory.Where(Function(p) p.SongId = row.Id).Select(Function(p) p.PlayDate).ToList)
            result.Add(item)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Sets FeaturesInChannel again on songs already built, for a new channel or a later time.
    ''' </summary>
    Public Function Refresh_Song_List(songs As List(Of Song)) As List(Of Song)
        Dim now_ As Date = Now
        Dim validNow As New HashSet(Of Guid)(Select_Songs().Where(Function(s) IsValidAt(s, now_)).Select(Function(s) s.Id))

        For Each item In songs
            item.FeaturesInChannel = SongsInChannel.Contains(item.songID) AndAlso validNow.Contains(item.songID)
        Next
        Return songs
    End Function

    ''' <summary>
    ''' This zone's plays in the days before atTime, oldest first, each with its song's title,
    ''' artists and characteristics and the minutes between the play and atTime.
    ''' </summary>
    Public Function Get_Recent_Playlist(days As Integer, atTime As Date) As LinkedList(Of Playlist)
        Dim result As New LinkedList(Of Playlist)
        For Each play In Select_Plays(atTime.AddDays(-days), atTime)
            Dim item As New Playlist With {.Datetime = play.playdate, .Song = play.Id, .Title = If(play.Title, String.Empty),
                                           .Mins = (atTime - play.playdate).TotalMinutes}
            item.AddArtist(ArtistsOf(play))
            item.AddAttribute(GetAllSongCharacteristicsIds(item.SongHash))
            result.AddLast(item)
        Next
        Return result
    End Function

    Public Function GetAllSongCharacteristicsIds(songHash As Integer) As List(Of Guid)
        Return SongAttributes.Where(Function(a) a.SongHash = songHash).Select(Function(a) a.CategoryID).ToList
    End Function

    ''' <summary>
    ''' This zone's plays between two times, oldest first, each with its song's title and artists.
    ''' </summary>
    Private Function Select_Plays(since As Date, atTime As Date) As List(Of PlayRow)
        Using cn As New SqlConnection(ConnectionString)
            Return cn.Query(Of PlayRow)("SELECT songs.Id, songs.Title, songs.Artist1, songs.Artist2, songs.Artist3, song_history.playdate
                                         FROM song_history
                                         JOIN songs ON song_history.fk_song_id = songs.Id
                                         WHERE song_history.fk_zone_id = @zoneId AND song_history.playdate >= @since AND song_history.playdate <= @atTime
                                         ORDER BY song_history.playdate ASC",
                                        New With {.zoneId = ZoneId, since, atTime}).ToList
        End Using
    End Function

    Private Function Select_Songs() As List(Of Database.Model.song)
        Using cn As New SqlConnection(ConnectionString)
            Return cn.Query(Of Database.Model.song)("SELECT Id, Title, Artist1, Artist2, Artist3, CueMarkerStart, CueMarkerMix, Priority,
                                                            commenceDate, expireDate, Monday, Tuesday, Wednesday, Thursday, Friday, Saturday, Sunday,
                                                            todStart, todEnd, seasonalDateStart, seasonalDateEnd FROM songs").ToList
        End Using
    End Function

    ''' <summary>
    ''' The song's weekday flag, time of day (HHmm), season (MMdd) and commence and expire dates
    ''' must all allow atTime. A NULL date leaves the year at 1 and sets no limit.
    ''' </summary>
    Private Shared Function IsValidAt(s As Database.Model.song, atTime As Date) As Boolean
        Dim days = {s.Sunday, s.Monday, s.Tuesday, s.Wednesday, s.Thursday, s.Friday, s.Saturday}
        Dim hhmm As Integer = atTime.Hour * 100 + atTime.Minute
        Dim mmdd As Integer = atTime.Month * 100 + atTime.Day

        Return days(atTime.DayOfWeek) AndAlso
               s.todStart <= hhmm AndAlso hhmm <= s.todEnd AndAlso
               s.seasonalDateStart <= mmdd AndAlso mmdd <= s.seasonalDateEnd AndAlso
               (s.commenceDate.Year = 1 OrElse s.commenceDate <= atTime) AndAlso
               (s.expireDate.Year = 1 OrElse s.expireDate >= atTime)
    End Function

    Private Shared Function ArtistsOf(s As Database.Model.song) As List(Of String)
        Return {s.Artist1, s.Artist2, s.Artist3}.Where(Function(a) Not String.IsNullOrEmpty(a)).ToList
    End Function

    Private Class PlayRow
        Inherits Database.Model.song
        Public Property playdate As Date
    End Class

End Class
End Namespace
