' Picks songs for a channel one track at a time. For each artist, title, priority value and
' characteristic it keeps a count of songs since that item last played (WhenPlayed), and compares
' it with the item's usual interval, which is the total priority tally divided by the item's own
' tally. RunTheScheduler seeds these counts once through SetUpBaseArrays. For each track it then
' uses a queued id, a fixed choice for one- or two-song channels, or SchedulingMainLoop, which
' relaxes strictness and rules until a song passes. Success_So_UpdateArrays then advances every
' count and the simulated clock. All methods share instance fields and scratch counters, so call
' order matters.
Imports BackgroundMusicSystem.Scheduler.Data
Imports NLog

Namespace Scheduler
Partial Public Class ScheduleEngine
    Implements IDisposable

    ''' <summary>
    ''' Number of days of play history asked of the data connector when the recent playlist and the
    ''' song history cache are loaded.
    ''' </summary>
    Private Const SONG_HISTORY_DAYS As Integer = 7
    ''' <summary>
    ''' Number of days of artist history asked of the data connector by Cache_Artist_History.
    ''' </summary>
    Private Const ARTIST_HISTORY_DAYS As Integer = 7
    ''' <summary>
    ''' Minutes in a day; the yesterday rules, the any-day rule and the 48-hour gap all turn day
    ''' counts into minutes with it.
    ''' </summary>
    Private Const ONE_DAY As Integer = 1440

    ''' <summary>
    ''' Maps an artist name to its index in _xartist. Cache_All_Artists fills it at construction and
    ''' FindOrAddArtist keeps it aligned with the array as new names appear.
    ''' </summary>
    <ThreadStatic>
    Private _dictArtists As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Maps a title to its slot in _xtitle; _titleCount gives the next free slot.
    ''' </summary>
    <ThreadStatic>
    Private _dictTitles As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Maps a characteristic id to its index in _xattrib; Cache_All_Characteristics seeds it and
    ''' FindOrAddAttrib extends it.
    ''' </summary>
    <ThreadStatic>
    Private _dictAttributes As New Dictionary(Of Guid, Integer)

    ''' <summary>
    ''' Maps a characteristic id to its run-length record in _xac.
    ''' </summary>
    <ThreadStatic>
    Private _dictXAC As New Dictionary(Of Guid, Integer)

    Private ReadOnly _logger As Logger = LogManager.GetLogger("ScheduleEngine")
    ''' <summary>
    ''' Source of song lists, history and characteristic ids; ChannelId, SongsInChannel,
    ''' SongAttributes and the history lists are pushed into it before it is queried.
    ''' </summary>
    Private ReadOnly _data As New Data.Connector
    ''' <summary>
    ''' The thread started by StartScheduling, which runs Schedule.
    ''' </summary>
    Private _runningThread As Threading.Thread


#Region "base scheduling variables"

    'the scheduling work is split into a number of chunks:
    '-the base arrays are set up and the songs are analysed based on what is already in the channel
    '      and what has been played recently
    '-then the worklist is built so that we know what our targets are, sorted highest score first
    '-song-force occurs every now and again and helps to make sure that songs do not overrun
    '-finally, tracks are selected one at a time

    'data structures representing an attribute (characteristic) and its play count
    Private Structure ATTRIB
        ''' <summary>
        ''' Set by Schedule_Work_List_Builder to WhenPlayed minus the usual interval; positive means
        ''' the attribute is overdue.
        ''' </summary>
        Dim Score As Integer
        ''' <summary>
        ''' List number of the characteristic. Cat - 1 indexes the four rule arrays, and 0 means no
        ''' rule applies to it.
        ''' </summary>
        Dim Cat As Integer
        ''' <summary>
        ''' Characteristic id; the key used in _dictAttributes and _dictXAC.
        ''' </summary>
        Dim Num As Guid
        Dim Name As String
        ''' <summary>
        ''' Reset to True on every pass of SchedulingMainLoop, then False once Counter reaches the
        ''' rule amount for its list.
        ''' </summary>
        Dim OK2Play As Boolean
        ''' <summary>
        ''' Set by SetUpBaseArrays when the attribute carries more than half of the total tally.
        ''' Such attributes are left out of the work list and of the characteristic checks.
        ''' </summary>
        Dim ignore_throughout As Boolean
        ''' <summary>
        ''' Set by Check_IsCharacteristicOK2Play when the scaled interval is under 3. It stays set
        ''' until Reset_Ignore_Flags runs at the start of the next SchedulingMainLoop.
        ''' </summary>
        Dim ignore_temp As Boolean
        ''' <summary>
        ''' Songs since a song with this attribute last played. It is lowered to the smallest
        ''' LastPlayed of its songs at set-up and ends at 1 after such a song is scheduled.
        ''' </summary>
        Dim WhenPlayed As Double
        ''' <summary>
        ''' Sum of the priorities of the channel songs that carry this attribute.
        ''' </summary>
        Dim Tally As Integer
        ''' <summary>
        ''' Song-force blocks a song on this attribute only when this is above zero and Counter has
        ''' reached it.
        ''' </summary>
        Dim max As Integer
        ''' <summary>
        ''' Length of the current run of consecutive plays carrying this attribute, copied from
        ''' _xac.
        ''' </summary>
        Dim Counter As Integer
        Dim ThisSong As Boolean
        Dim FeaturesInChannel As Boolean
    End Structure
    ''' <summary>
    ''' Run length of consecutive scheduled songs carrying a characteristic. Success_So_UpdateArrays
    ''' adds one when the new song has it and resets it to 0 when it does not.
    ''' </summary>
    Private Structure ATTRIBCOUNT
        Dim Num As Guid
        Dim Count As Integer
    End Structure
    ''' <summary>
    ''' Known artists, indexed through _dictArtists, each with its own WhenPlayed, Tally and OK2Play
    ''' state.
    ''' </summary>
    <ThreadStatic>
    Private _xartist() As Artist = New Artist() {}
    ''' <summary>
    ''' The main song list. Once loaded it is sorted by date last played, newest first, and each
    ''' song's LastPlayed is set to its position plus one.
    ''' </summary>
    <ThreadStatic>
    Private _setSongList1() As Song = New Song() {}
    ''' <summary>
    ''' Starts with one element; Cache_All_Characteristics resizes it to one slot per known
    ''' characteristic.
    ''' </summary>
    <ThreadStatic>
    Private _xattrib() As ATTRIB = New ATTRIB(0) {}
    <ThreadStatic>
    Private _xtitle() As Title = New Title() {}
    ''' <summary>
    ''' One slot per priority value 0 to 49, so a song's Priority is used directly as the index.
    ''' </summary>
    <ThreadStatic>
    Private _xpriority() As Priority = New Priority() {}
    ''' <summary>
    ''' Work list built by Schedule_Work_List_Builder and sorted by score, highest first.
    ''' </summary>
    <ThreadStatic>
    Private _xwork() As Work = New Work() {}
    <ThreadStatic>
    Private _xac() As ATTRIBCOUNT = New ATTRIBCOUNT(0) {}
    ''' <summary>
    ''' Recent playlist history, oldest first. AddNewPlaylistEvent appends each new play at the end,
    ''' so Last is the most recent item.
    ''' </summary>
    <ThreadStatic>
    Private _x48Hours As New LinkedList(Of Playlist)
    ''' <summary>
    ''' Ids set through ExistingSongList; they fill the first slots of a run before any new song is
    ''' chosen.
    ''' </summary>
    <ThreadStatic>
    Private iAlreadyQueuedIDs() As Guid

    ''' <summary>
    ''' Minutes since the most recent history item, divided by the average seconds per song (see
    ''' Calculate_48hour_diff).
    ''' </summary>
    <ThreadStatic>
    Private xSongGap As Double
    ''' <summary>
    ''' The 48-hour span divided the same way, raised to at least xSongGap.
    ''' </summary>
    <ThreadStatic>
    Private xsongGapAt48H As Double

    'regularly used variables for loop counters, etc
    Private iNumberOfTracksToSchedule As Integer
    ''' <summary>
    ''' Loop counters shared by many methods. A method that calls another that also uses them, such
    ''' as song_force_handling with xb_iterator, loses their values.
    ''' </summary>
    <ThreadStatic>
    Private xa, xb_iterator, xc As Integer
    <ThreadStatic>
    Private xd As Double
    <ThreadStatic>
    Private xe As Integer
    <ThreadStatic>
    Private xf As Double
    <ThreadStatic>
    Private xg, xl1, xl2 As Integer
    <ThreadStatic>
    Private xm, xk As Double
    <ThreadStatic>
    Private xq As Integer
    ''' <summary>
    ''' Average track length in minutes from Load48HourHistory. Dividing a minute count by it turns
    ''' the minutes into a number of songs.
    ''' </summary>
    <ThreadStatic>
    Private avg_song_length As Double 'length of the average track for this channel
    ''' <summary>
    ''' RunTheScheduler sets these to the count of channel songs and the indexes of the last and
    ''' second-to-last channel songs in list order.
    ''' </summary>
    <ThreadStatic>
    Private songs_in_channel, song_in_Ch1, song_in_Ch2 As Integer 'how many songs in this channel are active, and which song(s)

    ''' <summary>
    ''' When nonzero, song-force traces its full candidate list.
    ''' </summary>
    Private ReadOnly z_log As UInteger = 1 '1=yes, generate log, 0=no, don't

    'two ways of calculating the history of artists, titles and attributes:
    '1=look back in time through the last 48hours worth of history
    '2=number of tracks played on a per channel basis
    Private ReadOnly z_hist_method As UInteger = 2

    ''' <summary>
    ''' Strictness percentage, starting at 99 and lowered by SchedulingMainLoop. Intervals and time
    ''' windows are multiplied by xloop3 * 0.01, so lower values let songs back in sooner.
    ''' </summary>
    <ThreadStatic>
    Private xloop3 As Integer
    ''' <summary>
    ''' Upper bounds cached before loops; shared by several methods.
    ''' </summary>
    <ThreadStatic>
    Private Limit1 As Integer
    <ThreadStatic>
    Private Limit2 As Integer
    ''' <summary>
    ''' True while the current track slot is filled from iAlreadyQueuedIDs rather than by a search.
    ''' </summary>
    <ThreadStatic>
    Private bAlreadyQueued As Boolean 'indicates that the song in iAlreadyQueuedIDs has already been scheduled.

#End Region

#Region " channel configuration rules"

    ''' <summary>
    ''' Index in _setSongList1 of the chosen song. Each selection path sets it before returning
    ''' True, and RunTheScheduler reads it.
    ''' </summary>
    <ThreadStatic>
    Private xsuccess As Integer

    ''' <summary>
    ''' The simulated clock. It starts at ScheduleBaseDateTime and moves forward by each scheduled
    ''' song's length, so all "minutes ago" values refer to when the track will actually play.
    ''' </summary>
    <ThreadStatic>
    Private z_time_were_at As Date  'the time we are simulating to be at for the scheduled track

    ''' <summary>
    ''' Any-day rule switch; Setup_Rules turns it off for small song lists.
    ''' </summary>
    Private _lastPlaySongRuleOn As Boolean = True
    ''' <summary>
    ''' Number of past days the any-day rule checks; clamped by Setup_Rules to 40 and to about a
    ''' third of the list.
    ''' </summary>
    Private _lastPlaySongRuleDays As Integer = 18
    ''' <summary>
    ''' Half-width in minutes of the any-day window around the same time on earlier days.
    ''' </summary>
    Private z_last_play_song_rule_mins As Integer = 240
    ''' <summary>
    ''' Percentage scale on the any-day window. RelaxLastPlayRules can lower it, and
    ''' SchedulingMainLoop resets it to 100 for each track.
    ''' </summary>
    Private z_last_play_song_rule_multiplyer As Double = 100
    ''' <summary>
    ''' Percentage threshold used when relaxing the any-day rule; clamped to 1..50.
    ''' </summary>
    Private z_last_play_song_rule_PERCENT As Integer = 20

    ''' <summary>
    ''' Yesterday-artist rule settings: switch, window minutes, percentage scale (reset to 100 per
    ''' track and only lowered) and threshold percentage.
    ''' </summary>
    Private z_yesterday_artist_rule_on As Boolean = True
    Private z_yesterday_artist_rule_mins As Integer = 30
    Private z_yesterday_artist_rule_multiplyer As Double = 100
    Private z_yesterday_artist_rule_PERCENT As Integer = 10

    ''' <summary>
    ''' Yesterday-song rule settings, laid out the same way as the yesterday-artist ones.
    ''' </summary>
    Private z_yesterday_song_rule_on As Boolean = True
    Private z_yesterday_song_rule_mins As Integer = 60
    Private z_yesterday_song_rule_multiplyer As Double = 100
    Private z_yesterday_song_rule_PERCENT As Integer = 15

    ''' <summary>
    ''' Scratch window in minutes, recomputed before each yesterday comparison.
    ''' </summary>
    Private z_base_time_difference As Double

    '<song-force> settings
    Private ReadOnly _songforce As Boolean = True
    ''' <summary>
    ''' Strength of song-force: the force multiple never drops below this value / 100.
    ''' </summary>
    Private _sforce_effect As Integer = 30  '0 to 100
    ''' <summary>
    ''' Song-force start and end points, as multiples of a song's usual interval. A song becomes a
    ''' candidate once it is overdue by (start - 1) intervals.
    ''' </summary>
    Private _sforce_start As Double = 1.5
    Private _sforce_end As Double = 4       'must always be at least 1.2 x start
    ''' <summary>
    ''' Clamped to 1..20 and then reversed in Setup_Rules; after that it is the range of the random
    ''' draw that gates song-force.
    ''' </summary>
    Private _sforce_power As Integer = 15  '1 to 20
    ''' <summary>
    ''' One song-force candidate: its song index, how many usual intervals it is overdue (rounded),
    ''' and the factor applied to its separation tests.
    ''' </summary>
    Private Structure SFTYPE
        Dim songIndex As Integer
        Dim score As Integer
        Dim multiple As Double
    End Structure
    Private _sf_songs As SFTYPE() = New SFTYPE(0) {}
    ''' <summary>
    ''' Counts tracks scheduled since the last forced song. Success_So_UpdateArrays increments it
    ''' and song-force needs it to be at least 5.
    ''' </summary>
    Private _sf_spacer As Integer = 0  'at least 5 tracks have to be played before a song could be song-forced in.
    ''' <summary>
    ''' Usual interval of the item being tested: the total tally divided by its priority or tally.
    ''' </summary>
    Private _sf_usual_interval As Integer
    ''' <summary>
    ''' Pass counter and running totals for the priority-capping loop in SetUpBaseArrays.
    ''' </summary>
    Private x_pass As Integer
    Private x_highest_found As Integer
    Private x_highest_allowed As Integer
    Private x_tally As Integer

    Private xtempi As Integer
    ''' <summary>
    ''' After Load48HourHistory this holds the channel's total duration in seconds, which
    ''' Setup_Rules and Calculate_48hour_diff read. The OK-to-play checks later reuse it as scratch,
    ''' so those two must run before them.
    ''' </summary>
    Private xtempd As Double = 1 'temp value, used in sorting and in the OK to play calculations
    Private xtempe As Double

    ''' <summary>
    ''' Indexes of the songs that passed CheckOK2Play_ForSong. Schedule_Work_List_Builder reorders
    ''' them by song score, highest first.
    ''' </summary>
    Private xsslorder() As Integer

    ''' <summary>
    ''' Per attribute rule (list number 1-4): whether the rule is applied on this pass.
    ''' SchedulingMainLoop resets it and then turns rules off one by one as it relaxes.
    ''' </summary>
    <ThreadStatic>
    Private ReadOnly bRuleThisTime As Boolean() = New Boolean(3) {}
    ''' <summary>
    ''' Per attribute rule: loaded from the channel's breakable flags, inverted in SetUpBaseArrays,
    ''' and copied into bRuleBreakable on each outer pass.
    ''' </summary>
    <ThreadStatic>
    Private ReadOnly bRuleForce As Boolean() = New Boolean(3) {}
    ''' <summary>
    ''' Per attribute rule: whether the main loop may switch it off, and whether song-force may
    ''' ignore its max count.
    ''' </summary>
    <ThreadStatic>
    Private ReadOnly bRuleBreakable As Boolean() = New Boolean(3) {}
    ''' <summary>
    ''' Per attribute rule: the number of consecutive plays that blocks an attribute (Counter &gt;=
    ''' amount). An amount of 0 disables the rule.
    ''' </summary>
    <ThreadStatic>
    Private ReadOnly iRuleAmount As Integer() = New Integer(3) {}
#End Region

#Region " adjust according to rules"

    ''' <summary>
    ''' Returns the artist's index, appending a new entry when the name is unknown. The array grows
    ''' by one each time, so the new index is the old length (12 known artists give index 12) and
    ''' the dictionary and array stay aligned. It returns -1 on an empty name or a failed step, and
    ''' every caller skips -1.
    ''' </summary>
    Private Function FindOrAddArtist(name As String) As Integer
        If String.IsNullOrEmpty(name) Then Return -1
        Dim result As Integer

        Try
            If _dictArtists.TryGetValue(name, result) Then
                Return result
            End If
        Catch e As ArgumentNullException
            _logger.Error(e)
            Return -1
        End Try

        Try
            Array.Resize(_xartist, _xartist.GetLength(0) + 1)
        Catch e As ArgumentOutOfRangeException
            _logger.Error(e)
            Return -1
        End Try

        Dim newIndex As Integer
        Try
            newIndex = _xartist.GetUpperBound(0)
        Catch e As IndexOutOfRangeException
            _logger.Error(e)
            Return -1
        End Try

        Try
            _dictArtists.Add(name, newIndex)
        Catch e As ArgumentNullException
            _logger.Error(e)
        Catch e As ArgumentException
            _logger.Error(e)
        End Try

        ' WhenPlayed starts far above any real play count, so the minimum comparisons in
        ' SetUpBaseArrays replace it with the first smaller value seen.
        _xartist(newIndex) = New Artist With {
                .Name = name,
                .Tally = 0,
                .WhenPlayed = _setSongList1.GetLength(0) + 5000000,
                .FeaturesInChannel = False,
                .OK2Play = True,
                .ArtistHash = name.GetHashCode()
                }

        Return newIndex
    End Function

    Private _titleCount As Integer = 0 ' the number of unique titles found so far.

    ''' <summary>
    ''' Like FindOrAddArtist, but slots are counted by _titleCount and the array only grows when
    ''' that count reaches its length. A Nothing title makes TryGetValue throw, which is caught and
    ''' gives -1.
    ''' </summary>
    Private Function FindOrAddTitle(name As String) As Integer
        Dim result, newIndex As Integer

        Try
            If _dictTitles.TryGetValue(name, result) Then
                Return result
            End If
        Catch e As ArgumentNullException
            _logger.Error(e)
            Return -1
        End Try

        Try
            ' The name is registered first, so a later failure still leaves the dictionary
            ' pointing at slot _titleCount.
            _dictTitles.Add(name, _titleCount)
        Catch e As Exception
            _logger.Error(e)
            Return -1
        End Try

        Try
            If _titleCount >= _xtitle.GetLength(0) Then
                Array.Resize(_xtitle, _xtitle.GetLength(0) + 1)
            End If
        Catch e As Exception
            _logger.Error(e)
            Return -1
        End Try

        _xtitle(_titleCount) = New Title With {
                   .Name = name,
                   .Tally = 0,
                   .WhenPlayed = _setSongList1.GetLength(0) + 5000000,
                   .Highestp = 0,
                    .FeaturesInChannel = False,
                    .NameHash = name.GetHashCode(),
                    .OK2Play = True
                }

        ' Return the slot just filled, then advance the counter so the next new title takes the
        ' following slot.
        newIndex = _titleCount
        _titleCount += 1
        Return newIndex
    End Function

    ''' <summary>
    ''' Returns the run-length record for a characteristic id, creating one with Count 0 at the end
    ''' of _xac when the id is unknown.
    ''' </summary>
    Private Function FindOrAddXac(inputIndex As Guid) As Integer
        Dim result, newIndex As Integer

        Try
            If _dictXAC.TryGetValue(inputIndex, result) Then
                Return result
            End If
        Catch e As ArgumentNullException
            _logger.Error(e)
            Return -1
        End Try

        Try
            Array.Resize(_xac, _xac.GetLength(0) + 1)
        Catch e As ArgumentOutOfRangeException
            _logger.Error(e)
            Return -1
        End Try

        newIndex = _xac.GetUpperBound(0)
        _dictXAC.Add(inputIndex, newIndex)
        _xac(newIndex).Num = inputIndex
        _xac(newIndex).Count = 0

        Return newIndex

    End Function

    ''' <summary>
    ''' Cat is not set here, so a newly added attribute keeps Cat 0 and no list rule applies to it
    ''' until SetUpBaseArrays copies the list number from a song's category.
    ''' </summary>
    Private Function FindOrAddAttrib(attribNo As Guid) As Integer

        'finds the requested attribute in the list of attributes.  if not there, it is added

        Dim result, newIndex, xac_index As Integer

        Try
            If _dictAttributes.TryGetValue(attribNo, result) Then
                Return result
            End If
        Catch e As Exception
            _logger.Error(e)
            Return -1
        End Try

        _logger.Trace("Attribute not found, adding it now")

        Try
            Array.Resize(_xattrib, _xattrib.GetLength(0) + 1)
        Catch e As ArgumentOutOfRangeException
            _logger.Error(e)
            Return -1
        End Try

        newIndex = _xattrib.GetUpperBound(0)
        _logger.Trace("Adding attribute to index {0}", newIndex)
        _dictAttributes.Add(attribNo, newIndex)
        _xattrib(newIndex).Num = attribNo
        _xattrib(newIndex).Name = GetCategoryName(attribNo)
        _xattrib(newIndex).Tally = 0
        _xattrib(newIndex).WhenPlayed = _setSongList1.GetLength(0) + 5000000
        _xattrib(newIndex).ThisSong = False
        _xattrib(newIndex).OK2Play = True
        _xattrib(newIndex).FeaturesInChannel = False

        ' Links the attribute to its run-length record so Counter starts at the current run for
        ' this id.
        xac_index = FindOrAddXac(attribNo) 'this adds the count detail relating to the attribute so we can do the rules
        If Not xac_index.Equals(-1) Then
            _xattrib(newIndex).Counter = _xac(xac_index).Count
        End If

        Return newIndex

    End Function

#End Region

#Region " first time"


    ''' <summary>
    ''' Clears the in-channel flags so SetUpBaseArrays can rebuild them from the current song list,
    ''' and makes sure the priority array has 50 slots.
    ''' </summary>
    Private Sub ClearArrayStructures()


        For Each item In _xartist
            item.FeaturesInChannel = False
        Next

        For Each item In _xtitle
            item.FeaturesInChannel = False
        Next

        ' An indexed loop because ATTRIB is a structure; changing a For Each copy would leave the
        ' array unchanged.
        For attribIndex As Integer = 0 To _xattrib.GetUpperBound(0)
            _xattrib(attribIndex).FeaturesInChannel = False
        Next

        Try
            'setup the priority array, 50 entries as 0 to 49
            Array.Resize(_xpriority, 50)
        Catch e As Exception
            _logger.Error(e)
        End Try


    End Sub

    ''' <summary>
    ''' Seeds every counter the search reads. In order, it sets up the rules, jiggles priorities,
    ''' works out history gaps, caps dominant priorities, sets each song's LastPlayed from history,
    ''' tallies artists, titles and priorities, takes each group's WhenPlayed as the smallest
    ''' LastPlayed among its songs, and marks attributes that carry more than half the tally.
    ''' </summary>
    Private Sub SetUpBaseArrays()

        'sets up the songlist, artist, title, priority and characteristic arrays

        _logger.Trace("+Entering SetUpBaseArrays")

        ClearArrayStructures()

        ' With no songs every counter stays as cleared and the method returns before the rules are
        ' set up.
        If _setSongList1 Is Nothing OrElse Not _setSongList1.Any Then Exit Sub

        'work out the bounds for the main song-list array
        Dim xlbound2 As Integer = _setSongList1.GetLowerBound(0)
        Dim xubound As Integer = _setSongList1.GetUpperBound(0)
        ' Setup_Rules and Calculate_48hour_diff below read xtempd as the total channel duration,
        ' so this method must run before any OK-to-play check reuses xtempd.
        Dim xlength As Integer = _setSongList1.GetLength(0)

        'set up the rules that the scheduler will use
        Setup_Rules()

        'slight jiggle on the priorities to bring a slightly more human element
        Jiggle_Priorities()

        'how many minutes is it from right now since any song from the past 48 hours was played?
        Calculate_48hour_diff()

        'flip whether each of the four attribute rules may be broken
        bRuleForce(0) = Not bRuleForce(0)
        ' RunTheScheduler copied these values into bRuleThisTime before this call. Each call to
        ' this method inverts all four again, so later values depend on how many times it has run
        ' since LoadSetConfiguration.
        bRuleForce(1) = Not bRuleForce(1)
        bRuleForce(2) = Not bRuleForce(2)
        bRuleForce(3) = Not bRuleForce(3)

        xc = 0

        ' The capping loop repeats because lowering the top priorities lowers the tally, and with
        ' it the cap. For example, twenty songs at 5 plus one at 30 give a tally of 130, a cap of
        ' 13 and 30 -> 13. Then the tally is 113, the cap is CInt(11.3) = 11 and 13 -> 11. Then
        ' the tally is 111, the cap stays 11 and the loop stops because the highest priority no
        ' longer exceeds the cap.
        x_pass = 0 'the pass of the highest priority analysis

        Do
            x_highest_found = 0
            x_tally = 0
            x_pass += 1

            'total up the priorities of all the tracks currently allowed in the channel and find the highest priority
            For Each item As Song In _setSongList1
                If item.FeaturesInChannel Then
                    x_tally += item.Priority
                    If item.Priority > x_highest_found Then x_highest_found = item.Priority
                End If
            Next item

            'the highest priority allowed is 10% of the tally, between 1 and 49
            x_highest_allowed = CInt(x_tally / 10)
            ' CInt rounds half to even, so a tally of 25 gives 2, not 3.
            If x_highest_allowed < 1 Then x_highest_allowed = 1
            If x_highest_allowed > 49 Then x_highest_allowed = 49

            _logger.Trace("Tally={0}, Highest allowed ={1}, Highest Found={2}", x_tally, x_highest_allowed, x_highest_found)

            'if the highest priority we find is higher than the limit then the higher priorities are reduced
            If x_highest_allowed < x_highest_found Then
                _logger.Trace("** Priority being limited to:{0}", x_highest_allowed)
                For Each item As Song In _setSongList1
                    If item.FeaturesInChannel AndAlso item.Priority > x_highest_allowed Then
                        item.Priority = x_highest_allowed
                        _logger.Trace("  song:{0} [{1}/{2}] priority limited to {3}", item, item.AllArtistString, item.songTitle, item.Priority)
                    End If
                Next
            End If

        Loop Until x_highest_allowed = 1 OrElse ((x_highest_found - 1) < x_highest_allowed) OrElse x_pass = 1000

        'total up all the tracks that are currently allowed in the channel
        x_tally = 0

        ' The tally is recomputed after capping; from here on x_tally is the sum of the final
        ' priorities of the channel's songs and is the numerator of every usual interval.
        For Each item As Song In _setSongList1
            If item.FeaturesInChannel Then
                x_tally += item.Priority
            End If
        Next item

        _logger.Trace(" Total of SONGS after PRIORITY's taken into account IS: {0}", x_tally)

        ' Each priority bucket starts above the song count so the minimum comparisons below bring
        ' it down to the most recent play in that bucket.
        For priority As Integer = 0 To 49
            _xpriority(priority) = New Priority With {.WhenPlayed = xlength + 50000}
        Next

        xa = 0
        xf = 0
        xq = 0 'reset the total song plays for this channel

        ' Returns how many list entries, from the top, were matched to history, so the fill below
        ' starts at the first unmatched song.
        xa = SetUpBaseArrays_48Hours()

        'apply the last song played for this channel to the starting point
        xd = (_x48Hours.Count + 1) + xSongGap
        ' Unmatched songs start after all history items, and never closer than the 48-hour gap.
        ' For example, 30 history items with a gap of 2 give 33, but a 48-hour gap of 40 raises
        ' this to 40.
        If xd < xsongGapAt48H Then xd = xsongGapAt48H

        'xa now contains the count of tracks matched from the history, fill in the rest of the song list
        If xlength > xa Then
            _logger.Trace(String.Format("lets fill in the rest...., from element {0} to {1}", xa, xubound))

            ' Each remaining song gets the running value (raised to its own minutes-ago in songs
            ' when that is larger), and the value then grows by one, so later songs in the list
            ' count as played longer ago.
            For xb As Integer = xa To xubound
                Dim songMinsAgo As Double = _setSongList1(xb).MinsAgoLastPlayed / avg_song_length
                If songMinsAgo > xd Then xd = songMinsAgo

                _setSongList1(xb).LastPlayed = xd
                ' With history method 2, LastPlayed is replaced by a running play count that
                ' continues from SetUpBaseArrays_48Hours, so it simply follows list order.
                If z_hist_method = 2 Then
                    xq += 1 'keep track of the total number of song plays for this channel
                    _setSongList1(xb).LastPlayed = xq
                End If

                ' The priority bucket keeps the smallest LastPlayed among its songs, i.e. its most
                ' recent play.
                If _xpriority(_setSongList1(xb).Priority).WhenPlayed > _setSongList1(xb).LastPlayed Then
                    _xpriority(_setSongList1(xb).Priority).WhenPlayed = _setSongList1(xb).LastPlayed
                End If
                xd += 1
            Next xb
        End If

        ' Adds song priorities to artist, title and priority tallies before any score divides by
        ' those tallies.
        SetUpBaseArrays_Artists_and_Titles()

        xf = 0

        ' This block runs only when z_hist_method is 1; with its initial value of 2 the
        ' history-based artist timing is skipped.
        If z_hist_method = 1 AndAlso _x48Hours.Any Then
            'determines which artists have already been played recently and are therefore to be avoided

            For xa = _x48Hours.Count - 1 To 0 Step -1
                For xb_iterator = _x48Hours(xa).artist.GetLowerBound(0) To _x48Hours(xa).artist.GetUpperBound(0)

                    Dim artistIndex As Integer = FindOrAddArtist(_x48Hours(xa).artist(xb_iterator))
                    xd = (_x48Hours.Count - 1 - xa + 1) + xSongGap

                    Dim historyMins As Double = _x48Hours(xa).Mins / avg_song_length

                    'set waiting time to be the larger of the two values
                    If xd > xf Then xf = xd
                    If historyMins > xf Then xf = historyMins

                    If artistIndex <> -1 Then
                        If _xartist(artistIndex).WhenPlayed > xf Then _xartist(artistIndex).WhenPlayed = xf
                    End If
                    _logger.Trace(String.Format("... artist  {0}  at index {1} has a whenplayed of {2}", _xartist(artistIndex).Name, artistIndex, _xartist(artistIndex).WhenPlayed))
                Next xb_iterator
            Next xa

        End If

        _logger.Trace("Checking song artist indexes")

        ' Each artist's WhenPlayed becomes the smallest LastPlayed among its songs; an artist on
        ' songs with LastPlayed 7 and 19 ends at 7.
        For songIdx As Integer = xlbound2 To xubound
            For Each item In _setSongList1(songIdx).songArtist
                Dim artistIndex As Integer = FindOrAddArtist(item)
                If artistIndex <> -1 Then
                    If _xartist(artistIndex).WhenPlayed > _setSongList1(songIdx).LastPlayed Then _xartist(artistIndex).WhenPlayed = _setSongList1(songIdx).LastPlayed
                End If
            Next
        Next

        _logger.Trace("Checking song title indexes")

        xf = 0

        Dim tx() As Playlist

        ' A snapshot array of the history so positions can be used as bounds.
        tx = _x48Hours.ToArray

        ' Like the artist block above, this runs only with history method 1.
        If z_hist_method = 1 AndAlso _x48Hours.Any Then
            For xa = tx.GetUpperBound(0) To 0 Step -1

                If _x48Hours(xa).Title.Length Then
                    Dim index As Integer = FindOrAddTitle(_x48Hours(xa).Title)

                    xd = (tx.GetUpperBound(0) - xa + 1) + xSongGap

                    Dim titleMins As Double = _x48Hours(xa).Mins / avg_song_length

                    'set waiting time to be the larger of the two values
                    If xd > xf Then xf = xd
                    If titleMins > xf Then xf = titleMins

                    If index <> -1 Then
                        If _xtitle(index).WhenPlayed > xf Then _xtitle(index).WhenPlayed = xf
                    End If

                    _logger.Trace(String.Format("... title {0} at index {1} has a whenplayed of {2}", _xtitle(index).Name, index, _xtitle(index).WhenPlayed))

                End If
            Next
        End If

        ' Each title's WhenPlayed becomes the smallest LastPlayed among songs with that title; an
        ' empty title is skipped, because a length of zero counts as False.
        For xa = xlbound2 To xubound

            If _setSongList1(xa).songTitle.Length Then
                Dim index As Integer = FindOrAddTitle(_setSongList1(xa).songTitle)
                If index <> -1 Then
                    If _xtitle(index).WhenPlayed > _setSongList1(xa).LastPlayed Then _xtitle(index).WhenPlayed = _setSongList1(xa).LastPlayed
                End If

                _logger.Trace(String.Format("... title {0} at index {1} has a whenplayed of {2}", _xtitle(index).Name, index, _xtitle(index).WhenPlayed))

            End If
        Next

        _logger.Trace("Checking song charactersitic indexes")

        For songIdx As Integer = xlbound2 To xubound
            _logger.Trace(String.Format(".... checking song at index {0}", xa))

            ' Each characteristic on a song gets its Cat, its in-channel flag, its tally (channel
            ' songs only), its current run count, and the smallest LastPlayed among its songs.
            If _setSongList1(songIdx).iSongCategory.Any Then
                For xb As Integer = 0 To _setSongList1(songIdx).iSongCategory.GetUpperBound(0)
                    If (_setSongList1(songIdx).iSongCategory(xb) IsNot Nothing) Then

                        Dim attribIndex As Integer = FindOrAddAttrib(_setSongList1(songIdx).iSongCategory(xb).Num)
                        If attribIndex <> -1 Then
                            _xattrib(attribIndex).Cat = _setSongList1(songIdx).iSongCategory(xb).Cat
                            _xattrib(attribIndex).FeaturesInChannel = _setSongList1(songIdx).FeaturesInChannel

                            ' Only channel songs add to the tally, so an attribute seen only on
                            ' songs outside the channel keeps a tally of 0.
                            If _setSongList1(songIdx).FeaturesInChannel Then _xattrib(attribIndex).Tally += _setSongList1(songIdx).Priority

                            Dim xacIndex As Integer = FindOrAddXac(_setSongList1(songIdx).iSongCategory(xb).Num)
                            If xacIndex <> -1 Then
                                _xattrib(attribIndex).Counter = _xac(xacIndex).Count
                            End If

                            If _xattrib(attribIndex).WhenPlayed > _setSongList1(songIdx).LastPlayed Then
                                _xattrib(attribIndex).WhenPlayed = _setSongList1(songIdx).LastPlayed
                            End If
                        End If
                    End If
                Next
            End If
        Next

        _logger.Trace("Checking playlist characteristic indexes")

        ' -1 means the history-based attribute count below did not run.
        xe = -1

        ' With history method 1, attributes played within the last 20 history items get a
        ' WhenPlayed equal to their distance from the end, plus the song gap.
        If z_hist_method = 1 AndAlso _x48Hours.Any Then
            'only the last 20 items of the history are considered

            If tx.GetUpperBound(0) > 20 Then
                xc = tx.GetUpperBound(0) - 20
            Else
                xc = 0
            End If

            For xa = tx.GetUpperBound(0) To xc Step -1
                If _x48Hours(xa).attrib.GetLength(0) > 0 Then
                    For xb As Integer = 0 To _x48Hours(xa).attrib.GetUpperBound(0)

                        Dim attribIndex As Integer = FindOrAddAttrib(_x48Hours(xa).attrib(xb))

                        If attribIndex <> -1 And _xattrib(attribIndex).WhenPlayed > (tx.GetUpperBound(0) - xa + 1) + xSongGap Then
                            _xattrib(attribIndex).WhenPlayed = (tx.GetUpperBound(0) - xa + 1) + xSongGap
                        End If
                        xd += 1
                    Next xb
                End If
            Next xa

            ' Only when the latest history item is under 6 minutes old does it count attributes
            ' back through recent history, flagging each attribute whose count matches the number
            ' of items looked at.
            If _x48Hours.Last.Value.Mins < 6 Then
                'count the attributes down the most recent history until an attribute has reached its count
                xe = tx.GetUpperBound(0)
                xd = tx.GetUpperBound(0) - 20
                If xd < 0 Then xd = 0
                xa = 0
                xg = 0

                Do

                    'look down for single item
                    If xe = tx.GetUpperBound(0) AndAlso UBound(_x48Hours(xe).attrib, 1) = 0 Then
                        xg = 1
                    End If

                    If xg = 0 Then
                        Limit1 = UBound(_x48Hours(xe).attrib, 1)
                        For xb_iterator = 0 To Limit1
                            Dim attribIndex As Integer = FindOrAddAttrib(_x48Hours(xe).attrib(xb_iterator))

                            'only add to the counter if the attribute is not already labelled "this song"
                            If attribIndex >= -1 Then
                                If Not _xattrib(attribIndex).ThisSong Then _xattrib(attribIndex).Counter += 1
                            End If

                        Next xb_iterator

                        'check if the count on each attribute has now reached the number of items looked at
                        xg = 1
                        Limit2 = UBound(_xattrib, 1)
                        For xc = 0 To Limit2
                            If Not _xattrib(xc).ThisSong AndAlso _xattrib(xc).Counter = xa Then
                                _xattrib(xc).ThisSong = True
                            End If
                            If Not _xattrib(xc).ThisSong AndAlso _xattrib(xc).Counter > xa Then
                                xg = 0
                            End If
                        Next xc
                    End If
                    xe -= 1
                    xa += 1
                Loop Until xe = xd OrElse xg = 1
            End If

        End If

        'any attribute which has a tally higher than half the total tally is ignored throughout
        Limit1 = UBound(_xattrib, 1)
        ' An attribute on songs carrying more than half the total tally would block most of the
        ' list, so it is ignored throughout. For example, with x_tally 200, a tally of 120 is over
        ' 100 and is ignored.
        For xc = 0 To Limit1
            If _xattrib(xc).Tally > x_tally / 2 Then
                _xattrib(xc).ignore_throughout = True
            End If
        Next

    End Sub


    ''' <summary>
    ''' Walks the history newest first and matches each item against the song at a pointer that
    ''' starts at the top of the newest-first list. Each match sets that song's LastPlayed and moves
    ''' the pointer on, while a history item that does not match the current song is skipped. The
    ''' returned count tells SetUpBaseArrays where unmatched songs begin.
    ''' </summary>
    Private Function SetUpBaseArrays_48Hours() As Integer

        'set up the known songs in the song list to the last known time they played

        Dim xmo_pointer As Integer = 0

        If Not _x48Hours Is Nothing AndAlso _x48Hours.Any Then

            For Each item As Playlist In Enumerable.Reverse(_x48Hours.ToArray)
                ' The pointer stops one short of the list length, so the last song in the list is
                ' never matched here.
                If xmo_pointer < _setSongList1.Length - 1 AndAlso item.SongHash = _setSongList1(xmo_pointer).songIDHash Then

                    xe = Convert.ToInt32(item.Mins / avg_song_length)
                    xd = (_x48Hours.Count - xb_iterator) + xSongGap

                    'set waiting time to be the larger of the two values
                    If xe > xf Then xf = xe
                    If xd > xf Then xf = xd

                    ' xf only grows in this loop, so matched songs get non-decreasing values; with
                    ' method 2 they are simply numbered 1, 2, 3 in match order.
                    _setSongList1(xmo_pointer).LastPlayed = xf
                    If z_hist_method = 2 Then
                        xq += 1 'keep track of the total number of song plays for this channel
                        _setSongList1(xmo_pointer).LastPlayed = xq
                    End If

                    ' Keeps the most recent play per priority bucket, as in SetUpBaseArrays.
                    If _xpriority(_setSongList1(xmo_pointer).Priority).WhenPlayed > _setSongList1(xmo_pointer).LastPlayed Then
                        _xpriority(_setSongList1(xmo_pointer).Priority).WhenPlayed = _setSongList1(xmo_pointer).LastPlayed
                    End If
                    xmo_pointer += 1
                End If
            Next
        End If

        Return xmo_pointer
    End Function

    ''' <summary>
    ''' Adds each song's priority to the tally of its artists, its title and its priority bucket,
    ''' and copies the song's in-channel flag onto each. Every song overwrites the flag, so the
    ''' value kept is that of the last such song in list order.
    ''' </summary>
    Private Sub SetUpBaseArrays_Artists_and_Titles()

        For songIdx As Integer = _setSongList1.GetLowerBound(0) To _setSongList1.GetUpperBound(0)
            For Each item In _setSongList1(songIdx).songArtist
                Dim artistIndex As Integer = FindOrAddArtist(item)
                If artistIndex <> -1 Then
                    _xartist(artistIndex).Tally += _setSongList1(songIdx).Priority
                    _xartist(artistIndex).FeaturesInChannel = _setSongList1(songIdx).FeaturesInChannel
                End If
            Next

            If _setSongList1(songIdx).songTitle.Length Then

                Dim titleIndex As Integer = FindOrAddTitle(_setSongList1(songIdx).songTitle)
                If titleIndex <> -1 Then
                    _xtitle(titleIndex).Tally += _setSongList1(songIdx).Priority
                    _xtitle(titleIndex).FeaturesInChannel = _setSongList1(songIdx).FeaturesInChannel
                End If
            End If

            ' The bucket index is the song's priority, so the bucket's tally is its value times
            ' the number of songs in it; for example, four songs at priority 5 give 20.
            _xpriority(_setSongList1(songIdx).Priority).Tally += _setSongList1(songIdx).Priority
            _xpriority(_setSongList1(songIdx).Priority).FeaturesInChannel = _setSongList1(songIdx).FeaturesInChannel

        Next songIdx
    End Sub

    Private Sub Setup_Rules()

        'if there are fewer than 20 songs, the rules are turned off

        If UBound(_setSongList1, 1) < 20 Then
            ' UBound below 20 means 20 or fewer songs, and then the any-day and both yesterday
            ' rules are off.
            _lastPlaySongRuleOn = False
            z_yesterday_artist_rule_on = False
            z_yesterday_song_rule_on = False
        End If

        'check time is not bigger than 720 or 12 hours.
        If z_last_play_song_rule_mins > 720 Then z_last_play_song_rule_mins = 720

        'check days limit for song repeat
        If _lastPlaySongRuleDays > 40 Then _lastPlaySongRuleDays = 40

        'check percentages to a maximum of 50% and never less than 1%
        If z_last_play_song_rule_PERCENT > 50 Then z_last_play_song_rule_PERCENT = 50
        ' Each rule percentage is held between 1 and 50, so the relax formulas that divide by it
        ' work on a bounded value.
        If z_last_play_song_rule_PERCENT < 1 Then z_last_play_song_rule_PERCENT = 1

        If z_yesterday_artist_rule_PERCENT > 50 Then z_yesterday_artist_rule_PERCENT = 50
        If z_yesterday_artist_rule_PERCENT < 1 Then z_yesterday_artist_rule_PERCENT = 1

        If z_yesterday_song_rule_PERCENT > 50 Then z_yesterday_song_rule_PERCENT = 50
        If z_yesterday_song_rule_PERCENT < 1 Then z_yesterday_song_rule_PERCENT = 1

        'the last play minutes can't be more than the total time in the playlist divided by 6.
        If Not Double.IsNegativeInfinity(xtempd) Then
            ' xtempd is the channel's total duration from Load48HourHistory. For example, 1200
            ' gives 1200 / 6 + 0.5 = 200.5, and Convert.ToInt32 rounds half to even, giving 200,
            ' so a window of 240 is cut to 200.
            If z_last_play_song_rule_mins > Convert.ToSingle(xtempd / 6 + 0.5) Then z_last_play_song_rule_mins = Convert.ToInt32(xtempd / 6 + 0.5)
        End If

        'the last play days can't be more than a third of the songs in the list
        If _lastPlaySongRuleDays > Convert.ToSingle(UBound(_setSongList1, 1) / 3 + 0.5) Then
            ' For example, 30 songs give UBound 29, then 29 / 3 + 0.5 = 10.17, so a setting of 18
            ' days becomes 10.
            _lastPlaySongRuleDays = Convert.ToInt32(UBound(_setSongList1, 1) / 3 + 0.5)
        End If

        'the minimum is 0, and the rule is turned off at that point.
        If _lastPlaySongRuleDays < 0 Then
            ' A negative day count turns the any-day rule off.
            _lastPlaySongRuleDays = 0
            _lastPlaySongRuleOn = False
        End If

        If z_last_play_song_rule_mins < 0 Then
            z_last_play_song_rule_mins = 0
            z_yesterday_artist_rule_on = False
        End If

        'the maximum for the yesterday artist minutes is 1400
        If z_yesterday_artist_rule_mins > 1400 Then z_yesterday_artist_rule_mins = 1400

        If Not Double.IsNegativeInfinity(xtempd) Then
            ' The artist window is capped at the total duration over 7, the song windows at the
            ' total over 6.
            If z_yesterday_artist_rule_mins > Convert.ToSingle((xtempd / 7) + 0.5) Then z_yesterday_artist_rule_mins = Convert.ToInt32(xtempd / 7 + 0.5)
        End If

        If z_yesterday_artist_rule_mins < 0 Then
            z_yesterday_artist_rule_mins = 0
            z_yesterday_artist_rule_on = False
        End If


        If z_yesterday_song_rule_mins > 1400 Then z_yesterday_song_rule_mins = 1400

        If Not Double.IsNegativeInfinity(xtempd) Then
            If z_yesterday_song_rule_mins > Convert.ToSingle((xtempd / 6) + 0.5) Then z_yesterday_song_rule_mins = Convert.ToInt32(xtempd / 6 + 0.5)
        End If

        If z_yesterday_song_rule_mins < 0 Then
            z_yesterday_song_rule_mins = 0
            z_yesterday_song_rule_on = False
        End If


        'check the song-force values.

        If _songforce Then
            ' Song-force settings are held within their documented ranges before use.
            If _sforce_effect > 100 Then _sforce_effect = 100
            If _sforce_effect < 0 Then _sforce_effect = 0

            'check the limits on the start and end scale.
            If _sforce_start < 1 Then _sforce_start = 1
            ' For example, a start of 1.5 forces the end to at least 1.8, so the divisor (end -
            ' start) in the force multiple is never zero.
            If _sforce_end < _sforce_start * 1.2 Then _sforce_end = _sforce_start * 1.2

            If _sforce_power < 1 Then _sforce_power = 1
            ' After clamping, the value is reversed (21 - power), so a setting of 15 becomes 6,
            ' which song_force_handling uses as the range of its random draw.
            If _sforce_power > 20 Then _sforce_power = 20

            'reverse the power so that 20 will become "1" and 1 will be "20"
            _sforce_power = 21 - _sforce_power
        End If

    End Sub

    ''' <summary>
    ''' Sets each song's minutes since it last played, relative to the simulated time, and capped at
    ''' 70000. For channel songs it clamps the priority to 0..49 and randomly nudges it by one.
    ''' </summary>
    Private Sub Jiggle_Priorities()

        ' A new Random per call, seeded from the clock.
        Dim random As New System.Random

        For Each item As Song In _setSongList1
            item.MinsAgoLastPlayed = Convert.ToInt32((z_time_were_at - item.dateLastPlayed).TotalMinutes)

            If item.MinsAgoLastPlayed > 70000 Then item.MinsAgoLastPlayed = 70000


            If item.FeaturesInChannel Then
                If item.Priority < 0 Then item.Priority = 0
                If item.Priority > 49 Then item.Priority = 49

                'now jiggle the priority value, but only for the song's record in the main song-list array
                Select Case random.Next(1, 12)
                    ' random.Next(1, 12) returns 1 to 11, so each song has about a 1-in-11 chance
                    ' of going up one and the same chance of going down one. A priority of 1 is
                    ' never lowered to 0.
                    Case 2
                        If item.Priority < 49 Then item.Priority += 1
                    Case 3
                        If item.Priority > 1 Then item.Priority -= 1
                End Select
            End If
        Next

    End Sub

    Private Sub Calculate_48hour_diff()
        'how many mins is it now since each song in the play list was actually played

        If Not _x48Hours Is Nothing Then

            ' Each history item's Mins is minutes before the simulated time;
            ' Success_So_UpdateArrays later adds each scheduled song's length to keep them
            ' current.
            For Each item As Playlist In _x48Hours
                item.Mins = (z_time_were_at - item.Datetime).TotalMinutes
            Next

            ' xtempd divided by the song count is the average seconds per song. For example, 36000
            ' over 200 songs gives 180; a last play 90 minutes ago gives a gap of 0.5, and the
            ' 48-hour gap is 2880 / 180 = 16.
            If _setSongList1.Any AndAlso _x48Hours.Any Then
                'the gap in songs since the last history item
                xSongGap = _x48Hours.Last.Value.Mins / (xtempd / _setSongList1.GetLength(0))

                'the gap in songs for 48 hours
                xsongGapAt48H = (2 * ONE_DAY) / (xtempd / _setSongList1.GetLength(0))

            End If

            ' The 48-hour gap is never smaller than the gap since the last play.
            If xSongGap > xsongGapAt48H Then xsongGapAt48H = xSongGap

        End If

    End Sub

#End Region

#Region "work list"

    'the work list holds the priorities, attributes, artists and titles in play, sorted by score

    Private Sub Schedule_Work_List_Builder()

        ' Builds the work list from priority buckets, attributes, artists and titles, each scored
        ' as WhenPlayed minus the usual interval (x_tally / tally). For example, x_tally 200 and
        ' an artist tally of 10 give an interval of 20; played 25 songs ago the artist scores 5,
        ' played 12 ago it scores -8. It sorts the list highest first, then scores and reorders
        ' the candidate songs in xsslorder the same way.
        Dim worklist As List(Of Work) = New List(Of Work)

        _logger.Trace("Schedule the worl list")

        'high priority's first...
        Dim r As Integer
        For r = 0 To 49
            ' Only buckets with songs in the channel are added. Their score was already set by
            ' SetOKBase_Priority, and Number holds the priority value.
            If _xpriority(r) IsNot Nothing AndAlso _xpriority(r).Tally > 0 AndAlso _xpriority(r).FeaturesInChannel Then
                worklist.Add(New Work(Work.WorkTypes.Priority, _xpriority(r).Score, r))
            End If
        Next

        'song attributes.
        Limit1 = _xattrib.GetUpperBound(0)
        For attribIndex As Integer = 0 To Limit1
            ' Attributes are matched later by their Id, so both name and id are stored.
            If Not _xattrib(attribIndex).ignore_throughout AndAlso _xattrib(attribIndex).FeaturesInChannel Then
                _xattrib(attribIndex).Score = Convert.ToInt32((_xattrib(attribIndex).WhenPlayed - x_tally / _xattrib(attribIndex).Tally))
                worklist.Add(New Work(Work.WorkTypes.Attribute, _xattrib(attribIndex).Score, _xattrib(attribIndex).Name, _xattrib(attribIndex).Num))
            End If
        Next

        Limit1 = _xartist.GetUpperBound(0)

        For artistIndex As Integer = 0 To Limit1
            'record only those artists which feature in this channel

            If _xartist(artistIndex).FeaturesInChannel Then
                'artist attraction score
                _xartist(artistIndex).Score = _xartist(artistIndex).WhenPlayed - (x_tally / _xartist(artistIndex).Tally)
                ' Artist entries carry the array index as Number and the name for matching against
                ' songs.
                worklist.Add(New Work(Work.WorkTypes.Artist, _xartist(artistIndex).Score, artistIndex, _xartist(artistIndex).Name))
                _logger.Trace("artist {0}:[{1}]: xtally={2}, artist tally={3}, wh/played={4}, score={5:0.00}", artistIndex, _xartist(artistIndex).Name, x_tally, _xartist(artistIndex).Tally, _xartist(artistIndex).WhenPlayed, _xartist(artistIndex).Score)
            End If
        Next

        Limit1 = _xtitle.GetUpperBound(0)

        For titleIndex As Integer = 0 To Limit1
            'record only those titles which feature in this channel
            If _xtitle(titleIndex).FeaturesInChannel Then
                ' Title entries follow the same score rule as artists.
                _xtitle(titleIndex).Score = _xtitle(titleIndex).WhenPlayed - (x_tally / _xtitle(titleIndex).Tally)
                worklist.Add(New Work(Work.WorkTypes.Title, _xtitle(titleIndex).Score, titleIndex, _xtitle(titleIndex).Name))
                _logger.Trace("title {0}:[{1}]: xtally={2}, title tally={3}, wh/played={4}, score={5:0.00}", titleIndex, _xtitle(titleIndex).Name, x_tally, _xtitle(titleIndex).Tally, _xtitle(titleIndex).WhenPlayed, _xtitle(titleIndex).Score)
            End If
        Next

        If worklist.Any Then
            ' SchedulingMainLoop checks that the list has entries before using it.
            _xwork = worklist.ToArray()
        Else
            'Something has gone badly wrong here
            ReDim _xwork(-1)
            ' An empty list leaves _xwork empty; SchedulingMainLoop sees length 0 and gives up on
            ' this track.
            Exit Sub
        End If
        _logger.Trace("There are now {0} items in the work list", _xwork.Length)

        Dim workComparer As WorkComparer
        workComparer = New WorkComparer(enuSortOrder.Desc)
        Try
            ' WorkComparer with Desc puts the most overdue item first.
            Array.Sort(_xwork, workComparer)
        Catch ex As Exception
            _logger.Fatal(ex)
        End Try

        xb_iterator = 1
        xd = 0
        Dim z_total As Integer = _xwork.GetUpperBound(0)
        ' The trace below shows at most the top ten items.
        If z_total > 9 Then z_total = 9


        If _logger.IsTraceEnabled Then
            'display the top of the work list
            _logger.Trace("%%%%%%%%      Top {0} in xwork list is as follows.....", z_total + 1)
            For workIndex As Integer = 0 To z_total
                If _xwork(workIndex).Type = Work.WorkTypes.Artist Then
                    _logger.Trace(" % {0} A/Artist, Score:{1:0.00}, Artist:{2}, (last played={3})", workIndex, _xwork(workIndex).Score, _xwork(workIndex).Name, _xartist(_xwork(workIndex).Number).WhenPlayed)
                End If
                If _xwork(workIndex).Type = Work.WorkTypes.Title Then
                    _logger.Trace(" % {0} T/Title, Score:{1:0.00}, Title:{2}, (last played={3})", workIndex, _xwork(workIndex).Score, _xwork(workIndex).Name, _xtitle(_xwork(workIndex).Number).WhenPlayed)
                End If
                If _xwork(workIndex).Type = Work.WorkTypes.Priority Then
                    _logger.Trace(" % {0} P/Priority, Score:{1:0.00}, priority {2}", workIndex, _xwork(workIndex).Score, _xwork(workIndex).Number)
                End If
                If _xwork(workIndex).Type = Work.WorkTypes.Attribute Then
                    _logger.Trace(" % {0} R/Attrib, Score:{1:0.00}, Attrib {2}/{3}", workIndex, _xwork(workIndex).Score, _xwork(workIndex).Number, _xwork(workIndex).Name)
                End If
            Next
            _logger.Trace("There are {0} items in the xsslorder array, the upper bound is {1}", xsslorder.GetLength(0), xsslorder.GetUpperBound(0))
        End If

        'assign scores to the songs in the xsslorder array so that it can be re-sorted in order of importance

        If xsslorder IsNot Nothing AndAlso xsslorder.Any Then
            ' A song's score is LastPlayed minus its usual interval: x_tally 200 and priority 10
            ' give 20, so a song 26 plays ago scores 6 and is overdue.
            Dim XL As Integer = xsslorder.GetLowerBound(0)
            Dim xu As Integer = xsslorder.GetUpperBound(0)
            Dim xsi As Integer

            For xsi = XL To xu
                If _setSongList1(xsslorder(xsi)).FeaturesInChannel Then
                    _setSongList1(xsslorder(xsi)).songScore = _setSongList1(xsslorder(xsi)).LastPlayed - (x_tally / _setSongList1(xsslorder(xsi)).Priority)
                Else
                    ' Songs outside the channel sort to the end.
                    _setSongList1(xsslorder(xsi)).songScore = Integer.MinValue
                End If
            Next
        End If

        ' This step is reached only from the Case Else branch of SchedulingMainLoop, so there are
        ' at least two songs to compare.
        If xsslorder.Length > 0 Then

            _logger.Trace("Doing the sort thing in schedule_work_list_builder")

            'bubble sort the xsslorder array on the song score so that the highest score is first

            xb_iterator = 0 'number of items already sorted
            ' Each pass walks from the end toward the front, carrying the higher score forward,
            ' and xb_iterator fixes one more leading position per pass. For example, [1, 5, 3]
            ' becomes [5, 1, 3] after the first pass and [5, 3, 1] after the second; the loop ends
            ' once a pass makes no swap or the sorted count reaches the last index.
            Dim lastIndex As Integer = xsslorder.GetUpperBound(0)
            Do
                xa = xsslorder.GetUpperBound(0)
                xc = 0

                Do
                    ' The decrement comes first, so the first comparison is between the last two
                    ' entries.
                    xa -= 1
                    'if the next song scores higher, flip them so that the highest is first
                    If _setSongList1(xsslorder(xa + 1)).songScore > _setSongList1(xsslorder(xa)).songScore Then
                        xtempi = xsslorder(xa + 1)
                        xsslorder(xa + 1) = xsslorder(xa)
                        xsslorder(xa) = xtempi
                        xc = 1 'changes were made.
                    End If
                Loop Until xa <= xb_iterator

                xb_iterator += 1
            Loop Until xc = 0 OrElse xb_iterator = lastIndex

        End If

    End Sub


#End Region


#Region "set ok 2 plays etc"
    ''' <summary>
    ''' Recomputes the group-level OK2Play flags at the current strictness: priority buckets, titles
    ''' and artists. It counts how many channel songs and artists played close to this time
    ''' yesterday and, when that share is above the rule's percentage, lowers the yesterday
    ''' multipliers so fewer songs are blocked.
    ''' </summary>
    Private Sub SetOK2PlaysBaseSettings()

        ' xd counts passing titles and the tallies of passing priority buckets.
        xd = 0

        SetOKBase_Priority()

        SetOKBase_Title()

        'number of yesterday songs
        z_base_time_difference = Convert.ToSingle((z_yesterday_song_rule_mins + 1) * (xloop3 * 0.01))
        ' The yesterday-song window is (minutes + 1) * strictness; at 60 minutes and xloop3 99 it
        ' is 60.39 minutes.
        xl1 = 0

        Dim total_valid_songs_now As Integer = 0
        Dim total_songs As Integer = 0
        Dim total_artists_now As Integer

        For Each item As Song In _setSongList1
            total_songs += 1

            ' Starts at the largest value, so a song with no history is never counted as near this
            ' time yesterday.
            item.YestSong = Integer.MaxValue

            If item.FeaturesInChannel Then
                total_valid_songs_now += 1
            End If

            ' Songs outside the channel can never be OK to play.
            If item.OK2Play AndAlso Not item.FeaturesInChannel Then
                item.OK2Play = False
            End If

            For Each PastDate As Date In item.History

                ' Distance in minutes between a past play and exactly one day before the simulated
                ' time. Plays 1380 and 1500 minutes ago both give 60, and a play 30 minutes ago
                ' gives 1410.
                Dim minsFromOneDayAgo As Integer = Convert.ToInt32((z_time_were_at - PastDate).TotalMinutes)

                If minsFromOneDayAgo < ONE_DAY Then
                    minsFromOneDayAgo = ONE_DAY - minsFromOneDayAgo
                Else
                    minsFromOneDayAgo -= ONE_DAY
                End If

                ' The closest past play is the one that counts.
                If minsFromOneDayAgo < item.YestSong Then item.YestSong = minsFromOneDayAgo
            Next

            If item.FeaturesInChannel AndAlso z_base_time_difference > item.YestSong Then
                xl1 += 1
            End If
        Next

        ' For example, 40 of 200 channel songs inside the window is 20%, over a 15% limit, so xm =
        ' 15 / 20 * 100 = 75 and the multiplier drops to 75 if it was higher. The multiplier only
        ' falls until SchedulingMainLoop resets it.
        If z_yesterday_song_rule_on AndAlso ((xl1 / total_valid_songs_now) * 100) > z_yesterday_song_rule_PERCENT Then
            xm = (z_yesterday_song_rule_PERCENT / ((xl1 / total_valid_songs_now) * 100)) * 100
            If z_yesterday_song_rule_multiplyer > xm Then z_yesterday_song_rule_multiplyer = xm
        End If

        'number of yesterday artists
        total_artists_now = 0

        ' The same count is repeated for artists with the yesterday-artist window.
        z_base_time_difference = Convert.ToSingle((z_yesterday_artist_rule_mins + 1) * (xloop3 * 0.01))
        xl1 = 0

        If Not _xartist Is Nothing Then
            total_songs = 0
            For Each item As Artist In _xartist

                total_songs += 1

                item.YestArtist = Integer.MaxValue

                If item.FeaturesInChannel Then
                    item.OK2Play = True
                    total_artists_now += 1
                    If item.Tally > 0 Then
                        ' These flags are set again by SetOKBase_Artist at the end, which decides
                        ' the final artist state.
                        xtempd = item.WhenPlayed - ((x_tally / item.Tally) * (xloop3 * 0.01))
                        'here, xtempd is how much time is left.
                        If xtempd < 0 Then
                            item.OK2Play = False
                        End If
                    End If
                Else
                    item.OK2Play = False
                End If

                For Each PastDate As Date In item.History

                    Dim minsFromOneDayAgo As Integer = Convert.ToInt32((z_time_were_at - PastDate).TotalMinutes)

                    If minsFromOneDayAgo < ONE_DAY Then
                        minsFromOneDayAgo = ONE_DAY - minsFromOneDayAgo
                    Else
                        minsFromOneDayAgo -= ONE_DAY
                    End If
                    If minsFromOneDayAgo < item.YestArtist Then item.YestArtist = minsFromOneDayAgo
                Next

                If item.FeaturesInChannel AndAlso z_base_time_difference > item.YestArtist Then
                    xl1 += 1
                End If
            Next
        End If

        'set the multiplyer value
        If z_yesterday_artist_rule_on AndAlso ((xl1 / total_artists_now) * 100) > z_yesterday_artist_rule_PERCENT Then
            ' The artist multiplier follows the same formula as the song one.
            xm = (z_yesterday_artist_rule_PERCENT / ((xl1 / total_artists_now) * 100)) * 100
            If z_yesterday_artist_rule_multiplyer > xm Then z_yesterday_artist_rule_multiplyer = xm
        End If

        ' xg is reset before SetOKBase_Artist counts the artists that pass.
        xg = 0
        xl1 = 0
        SetOKBase_Artist()
    End Sub

    ''' <summary>
    ''' An artist in the channel is OK unless its WhenPlayed is below its usual interval scaled by
    ''' strictness. For example, x_tally 300 and a tally of 15 give an interval of 20: at xloop3 99
    ''' the limit is 19.8, so an artist 18 plays ago is rejected, while at 84 the limit is 16.8 and
    ''' it passes.
    ''' </summary>
    Private Sub SetOKBase_Artist()

        If _xartist Is Nothing Then
            _logger.Trace("!!!!!!!!!!!!!!!!! xartist was null !!!!!!!!!!!!!!!!!!")
            Exit Sub
        End If

        Dim total_artists = 0
        'which of the current artists in the array are okay to play and which are not
        For Each item As Artist In _xartist
            ' Every artist starts as not OK, so artists outside the channel stay blocked.
            item.OK2Play = False

            If item.FeaturesInChannel Then
                total_artists += 1
                item.OK2Play = True
                ' An artist with a tally of 0 is OK whenever it is in the channel.
                If item.Tally > 0 Then
                    'xtempd is the amount of time left from now for this artist to come into play
                    xtempd = item.WhenPlayed - ((x_tally / item.Tally) * (xloop3 * 0.01))

                    If xtempd < 0 Then
                        _logger.Trace(String.Format("      REJECTED, artist {0} has played too recently, {1}", item.Name, xtempd))
                        item.OK2Play = False
                    Else
                        _logger.Trace(String.Format("      PASSED, artist {0} has played too recently, {1}", item.Name, xtempd))
                    End If
                End If
                If item.OK2Play Then
                    xg += 1
                End If
            End If
        Next
    End Sub

    Private Sub SetOKBase_Title()

        Dim total_titles = 0
        'which of the current titles in the array are okay to play and which are not
        For Each item As Title In _xtitle
            ' Titles outside the channel are never OK; titles with a tally of 0 keep the
            ' in-channel value.
            total_titles += 1
            item.OK2Play = item.FeaturesInChannel

            ' The same interval test as for artists, with xd counting passing titles.
            If item.Tally > 0 AndAlso item.OK2Play Then
                'xtempd is the amount of time left from now for this title to come into play
                xtempd = item.WhenPlayed - ((x_tally / item.Tally) * (xloop3 * 0.01))

                If xtempd < 0 Then
                    _logger.Trace(String.Format("      REJECTED, title {0} has played too recently, {1}", item.Name, xtempd))
                    item.OK2Play = False
                Else
                    _logger.Trace(String.Format("      PASSED, title {0} has not played too recently, {1}", item.Name, xtempd))
                End If

                If item.OK2Play Then
                    xd += 1
                End If
            End If
        Next
    End Sub

    Private Sub SetOKBase_Priority()
        ' Priority values are gated as buckets. A bucket with no tally is never OK, and a bucket
        ' with more than 45% of the total tally is always OK. Any other bucket gets a score and is
        ' blocked only when its scaled interval is above 2.15 and the score is negative.
        For Each item As Priority In _xpriority

            item.OK2Play = True
            If item.Tally = 0 Then
                item.OK2Play = False
            End If

            If item.Tally > 0 AndAlso (item.Tally / x_tally) <= 0.45 Then
                'this priority's tracks are at most 45% of the overall tally

                xk = 0.75
                ' xk shrinks the interval further as strictness drops: 0.75 at 91 and above, 0.6
                ' down to 81, 0.5, 0.4, 0.28, 0.15, and 0 below 36, where every bucket with a
                ' tally passes.
                If xloop3 < 91 Then xk = 0.6
                If xloop3 < 81 Then xk = 0.5
                If xloop3 < 71 Then xk = 0.4
                If xloop3 < 61 Then xk = 0.28
                If xloop3 < 51 Then xk = 0.15
                If xloop3 < 36 Then xk = 0.0

                ' The scaled interval is subtracted from WhenPlayed. For example, x_tally 200 and
                ' a bucket tally of 20 give 10; at 99 that is 9.9 * 0.75 = 7.425, so WhenPlayed 5
                ' scores Convert.ToInt32(-2.425) = -2 and the bucket is blocked.
                item.Score = Convert.ToInt32((item.WhenPlayed - ((x_tally / item.Tally) * (xloop3 * 0.01)) * (xk)))

                If ((x_tally / item.Tally) * (xloop3 * 0.01)) * (xk) <= 2.15 Then
                    item.OK2Play = True
                End If

                If ((x_tally / item.Tally) * (xloop3 * 0.01)) * (xk) > 2.15 AndAlso item.Score < 0 Then
                    item.OK2Play = False
                End If
            End If

            ' xd adds up the tally of every bucket still allowed.
            If item.OK2Play Then
                xd += item.Tally
            End If
        Next

    End Sub

#End Region

#Region "SCHEDULING ROUTINES"

    ''' <summary>
    ''' A song fails if any of its artists is not OK. An unknown artist name is added on the spot
    ''' with OK2Play True and so does not block.
    ''' </summary>
    Private Function Check_IsArtistOK2Play(index As Integer) As Boolean
        If _setSongList1(index).songArtist.GetLength(0) > 0 Then
            For Each cArtist As String In _setSongList1(index).Artists
                Dim ArtistIndex As Integer = FindOrAddArtist(cArtist)
                If ArtistIndex <> -1 Then
                    If Not _xartist(ArtistIndex).OK2Play Then Return False
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' A song with an empty title, or a title that cannot be looked up, passes.
    ''' </summary>
    Private Function Check_IsTitleOK2Play(index As Integer) As Boolean
        If Not _setSongList1(index).songTitle.Equals(String.Empty) Then
            Dim titleIndex As Integer = FindOrAddTitle(_setSongList1(index).songTitle)
            If titleIndex > -1 Then Return _xtitle(titleIndex).OK2Play
        End If
        Return True
    End Function

    ''' <summary>
    ''' Each characteristic not ignored must be OK (run count below the rule amount) and must have
    ''' waited its scaled interval. For example, x_tally 300 and an attribute tally of 60 give 5 *
    ''' 0.99 = 4.95, so WhenPlayed 4 blocks the song. A tally of 120 gives 2.475, under 3, so the
    ''' attribute is marked ignore_temp and skipped from then on.
    ''' </summary>
    Private Function Check_IsCharacteristicOK2Play(index As Integer) As Boolean
        'checks all of the characteristics for a song.

        If _setSongList1(index).iSongCategory.GetLength(0) > 0 Then
            For categoryIndex As Integer = _setSongList1(index).iSongCategory.GetLowerBound(0) To _setSongList1(index).iSongCategory.GetUpperBound(0)
                Dim AttribIndex As Integer = FindOrAddAttrib(_setSongList1(index).iSongCategory(categoryIndex).Num)
                If AttribIndex > -1 Then
                    If Not _xattrib(AttribIndex).ignore_temp AndAlso Not _xattrib(AttribIndex).ignore_throughout Then
                        If Not _xattrib(AttribIndex).OK2Play Then 'the number in play has already exceeded the counter rule limit
                            Return False
                        Else
                            xtempe = (x_tally / _xattrib(AttribIndex).Tally) * (xloop3 * 0.01)

                            If xtempe < 3 Then
                                ' ignore_temp lasts until the next SchedulingMainLoop, so after
                                ' one song sets it the attribute stops blocking every later song
                                ' and every relaxed pass for this track.
                                _xattrib(AttribIndex).ignore_temp = True
                            Else
                                'xtempd is the amount of time left from now for this attribute to come into play
                                xtempd = _xattrib(AttribIndex).WhenPlayed - xtempe

                                If xtempd < 0 Then
                                    Return False
                                End If

                            End If

                        End If
                    End If
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' The window is (minutes + 1) * strictness * multiplier. For example, 60 minutes, 99 and 75
    ''' give 61 * 0.99 * 0.75 = 45.29, so a song whose YestSong is 30 is blocked.
    ''' </summary>
    Public Function SetOK_CheckRule_YesterdaySongRule(index As Integer) As Boolean
        'check that this song did not play around this time yesterday

        If z_yesterday_song_rule_on Then
            If (z_yesterday_song_rule_mins + 1) * (xloop3 * 0.01) * (z_yesterday_song_rule_multiplyer * 0.01) > _setSongList1(index).YestSong Then
                Return False
            End If
        End If
        Return True
    End Function

    Public Function SetOK_CheckRule_YesterdayArtistRule(index As Integer) As Boolean
        'check that none of the artists of this song played around this time yesterday

        If z_yesterday_artist_rule_on AndAlso _setSongList1(index).songArtist.GetLength(0) > 0 Then

            ' Assigning to an Integer rounds the window to a whole number of minutes.
            Dim window As Integer = ((z_yesterday_artist_rule_mins + 1) * (xloop3 * 0.01) * (z_yesterday_artist_rule_multiplyer * 0.01))

            For Each item As String In _setSongList1(index).Artists
                ' Artists are matched by name against the whole artist array, and every entry with
                ' that name is checked.
                For Each knownArtist As Artist In _xartist
                    If item.Equals(knownArtist.Name) Then
                        ' Blocks only when strictly inside the window; the song rule blocks when
                        ' the window is larger than YestSong.
                        If knownArtist.YestArtist < window Then
                            Return False
                        End If
                    End If
                Next
            Next
        End If

        Return True

    End Function

    ''' <summary>
    ''' For each day back d from 1, the song is blocked if it played within window minutes of d *
    ''' 1440 minutes ago. The window shrinks with each day, and checking stops after the last day or
    ''' once the window is under 2 minutes.
    ''' </summary>
    Public Function SetOK_CheckRule_AnySongPlayRule(index As Integer) As Boolean
        'checks through the last days whether the song played around this time on any of those days

        If _lastPlaySongRuleOn AndAlso _setSongList1(index).History.GetLength(0) > 0 Then
            ' For example, with 18 days, 240 minutes, multiplier 100 and xloop3 99, day 1 has
            ' leeway 1 and a window of 241 * 0.99 = 238.59, so a past play between about 1202 and
            ' 1678 minutes ago blocks the song. Day 2 uses leeway 17/18, and so on.
            Dim daysBack As Integer = 0
            Dim window As Double
            Do
                daysBack += 1 'the day being checked, incrementing from 1 to the total number of days in this test.

                Dim dayMinutesAgo As Integer = daysBack * ONE_DAY

                'the leeway reduces for each day further back
                Dim leeway As Double = ((_lastPlaySongRuleDays - (daysBack - 1)) / _lastPlaySongRuleDays) * (z_last_play_song_rule_multiplyer * 0.01)

                window = (z_last_play_song_rule_mins + 1) * leeway * (xloop3 * 0.01) * (z_last_play_song_rule_multiplyer * 0.01)

                Dim lowerLimit As Double = dayMinutesAgo - window
                Dim upperLimit As Double = dayMinutesAgo + window

                For Each PastDate As Date In _setSongList1(index).History
                    'how many minutes ago the track played.
                    Dim minutesAgo As Double = (z_time_were_at - PastDate).TotalMinutes

                    ' The one-minute margins on each side narrow the window slightly so plays
                    ' right at its edge do not block.
                    If (minutesAgo - 1) > lowerLimit AndAlso (minutesAgo + 1) < upperLimit Then
                        Return False
                    End If
                Next

            Loop Until daysBack = _lastPlaySongRuleDays OrElse window < 2

        End If

        Return True
    End Function

    ''' <summary>
    ''' Looks for an overdue song that matches the work item and is OK to play, walking xsslorder
    ''' from the highest song score. xd tracks the last overdue position, so each loop stops at the
    ''' first song with a score of 0 or less. For example, scores [8, 3, -1] check positions 0 and 1
    ''' and stop at 2. A match sets xsuccess to the song's list index.
    ''' </summary>
    Private Function Try2Schedule_from_WorkList_Overdue_Songs(Index As Integer) As Boolean

        'find an overdue song which fits this work list item and is ok to play

        If _xwork(Index).Type = Work.WorkTypes.Priority Then
            _logger.Trace("SchedFromOverdue with index {0} ({3:0.00}) which is type {1}, {2}.", Index, _xwork(Index).Type, _xwork(Index).Number, _xwork(Index).Score)
        Else
            _logger.Trace("SchedFromOverdue with index {0} ({3:0.00}) which is type {1}, {2}.", Index, _xwork(Index).Type, _xwork(Index).Name, _xwork(Index).Score)
        End If

        ' Starts at -1, so if the first song is not overdue the loop stops after it.
        xd = -1  'indicates we have not found an overdue song yet
        Dim xh As Integer

        If _xwork(Index).Type = Work.WorkTypes.Attribute Then
            ' Attribute work items are matched by characteristic id.
            Dim attribIndex As Integer = FindOrAddAttrib(_xwork(Index).Id)
            If attribIndex = -1 Then
                _logger.Trace(">>> error trap: attrib number {0} not found <<<", _xwork(Index).Number)
                Return False
            End If

            ' An attribute whose run count has reached its rule amount cannot pick a song.
            If Not _xattrib(attribIndex).OK2Play Then
                _logger.Trace(">>> attrib {0} is not ok to play..", _xattrib(attribIndex).Name)
                Return False
            End If
            _logger.Trace(">>> attrib {0} is ok to play..", _xattrib(attribIndex).Name)


            xb_iterator = -1
            Do
                xb_iterator += 1

                Try

                    ' Being overdue alone moves xd on, even when the song itself is not OK, so the
                    ' walk continues past it.
                    If _setSongList1(xsslorder(xb_iterator)).songScore > 0 Then
                        xd = xb_iterator 'indicates we have found an overdue song
                        If _setSongList1(xsslorder(xb_iterator)).FeaturesInChannel AndAlso _setSongList1(xsslorder(xb_iterator)).OK2Play Then
                            xc = -1
                            Do
                                xc += 1
                                ' A song with no characteristics throws here; the catch below logs
                                ' it and the walk moves to the next song.
                                If _setSongList1(xsslorder(xb_iterator)).iSongCategory(xc).Num = _xwork(Index).Id Then
                                    xsuccess = xsslorder(xb_iterator)
                                    _logger.Trace(" * * * * *   success !!!!!!!!!!!!!!!!!!")
                                    _logger.Trace("     song {0} with this attrib is ok to play [{1}/{2}]", xb_iterator, _setSongList1(xsslorder(xb_iterator)).AllArtistString, _setSongList1(xsslorder(xb_iterator)).songTitle)
                                    Return True
                                End If
                            Loop Until xc = UBound(_setSongList1(xsslorder(xb_iterator)).iSongCategory, 1)
                        End If
                    End If

                Catch ex As Exception
                    _logger.Debug("Overdue Songs -> Song found without any characteristics!")
                End Try

            Loop Until xb_iterator = UBound(xsslorder, 1) OrElse xb_iterator <> xd
            _logger.Trace("     No song found with this attrib which is OVERDUE and ok2play down to {0}....", xd)
        End If


        'now look to see if there is any overdue song by this artist which can play
        If _xwork(Index).Type = Work.WorkTypes.Artist Then
            xb_iterator = -1
            Do
                xb_iterator += 1
                ' Artist items match any of the song's artists by exact name.
                If _setSongList1(xsslorder(xb_iterator)).songScore > 0 Then
                    xd = xb_iterator
                    If _setSongList1(xsslorder(xb_iterator)).FeaturesInChannel AndAlso _setSongList1(xsslorder(xb_iterator)).OK2Play Then
                        For xh = 0 To UBound(_setSongList1(xsslorder(xb_iterator)).songArtist, 1)
                            'check down the artists
                            If _setSongList1(xsslorder(xb_iterator)).songArtist(xh) = _xwork(Index).Name Then
                                xsuccess = xsslorder(xb_iterator)
                                _logger.Trace(" * * * * *   success !!!!!!!!!!!!!!!!!!")
                                _logger.Trace("    song {0} with this artist is ok to play [{1}/{2}]", xb_iterator, _setSongList1(xsslorder(xb_iterator)).AllArtistString, _setSongList1(xsslorder(xb_iterator)).songTitle)
                                Return True
                            End If
                        Next
                    End If
                End If

            Loop Until xb_iterator = UBound(xsslorder, 1) OrElse xb_iterator <> xd
            _logger.Trace("     No song found with this artist which is OVERDUE and ok2play down to {0}....", xd)
        End If

        'then a title
        If _xwork(Index).Type = Work.WorkTypes.Title Then
            ' Title items match the song title exactly.
            xb_iterator = -1
            Do
                xb_iterator += 1
                If _setSongList1(xsslorder(xb_iterator)).songScore > 0 Then
                    xd = xb_iterator
                    If _setSongList1(xsslorder(xb_iterator)).FeaturesInChannel AndAlso _setSongList1(xsslorder(xb_iterator)).OK2Play AndAlso _setSongList1(xsslorder(xb_iterator)).songTitle.Equals(_xwork(Index).Name) Then
                        xsuccess = xsslorder(xb_iterator)
                        _logger.Trace(" * * * * *   success !!!!!!!!!!!!!!!!!!")
                        _logger.Trace("    song {0} with this title is ok to play [{1}/{2}]", xb_iterator, _setSongList1(xsslorder(xb_iterator)).AllArtistString, _setSongList1(xsslorder(xb_iterator)).songTitle)
                        Return True
                    End If
                End If

            Loop Until xb_iterator = UBound(xsslorder, 1) OrElse xb_iterator <> xd
            _logger.Trace("     No song found with this title which is OVERDUE and ok2play down to {0}....", xd)
        End If

        'then a priority
        If _xwork(Index).Type = Work.WorkTypes.Priority Then
            ' Priority items match songs whose priority equals the bucket value held in Number.
            xb_iterator = -1
            Do
                xb_iterator += 1
                If _setSongList1(xsslorder(xb_iterator)).songScore > 0 Then
                    xd = xb_iterator 'this track is indicated as being overdue...
                    If _setSongList1(xsslorder(xb_iterator)).FeaturesInChannel AndAlso _setSongList1(xsslorder(xb_iterator)).OK2Play AndAlso _setSongList1(xsslorder(xb_iterator)).Priority = _xwork(Index).Number Then
                        _logger.Trace(" * * * * *   success !!!!!!!!!!!!!!!!!!")
                        _logger.Trace("    Find song {0} with this priority which is ok to play [{1}/{2}]", xb_iterator, _setSongList1(xsslorder(xb_iterator)).AllArtistString, _setSongList1(xsslorder(xb_iterator)).songTitle)
                        xsuccess = xsslorder(xb_iterator)
                        Return True
                    End If
                End If
            Loop Until xb_iterator = UBound(xsslorder, 1) OrElse xb_iterator <> xd
            _logger.Trace("     No song found with this priority which is OVERDUE and ok2play down to {0}....", xd)
        End If

        Return False
    End Function

    ''' <summary>
    ''' The fallback after the overdue pass. It walks the whole sorted candidate list and takes the
    ''' first song, whatever its score, that is OK and matches the work item, setting xsuccess.
    ''' </summary>
    Private Function Try2Schedule_from_WorkList_AnyScore_(Index As Integer) As Boolean
        _logger.Trace("SchedFromAnyScore with index {0} ({3:0.00}) which is type {1}, {2}.", Index, _xwork(Index).Type, _xwork(Index).Name, _xwork(Index).Score)

        Dim xh As Integer

        'finds the first song which fits this work list item and is ok to play, no matter its score

        If _xwork(Index).Type = Work.WorkTypes.Attribute Then
            ' Unknown or blocked attributes end the search for this item.
            Dim attribIndex As Integer = FindOrAddAttrib(_xwork(Index).Id)

            If attribIndex = -1 Then
                Return False
            End If

            If Not _xattrib(attribIndex).OK2Play Then
                Return False
            End If

            ' Candidates are already in score order, so the first match is the best-scoring one.
            For songPos As Integer = xsslorder.GetLowerBound(0) To xsslorder.GetUpperBound(0)
                If _setSongList1(xsslorder(songPos)).FeaturesInChannel AndAlso
                   _setSongList1(xsslorder(songPos)).OK2Play Then

                    Limit1 = UBound(_setSongList1(xsslorder(songPos)).iSongCategory, 1)
                    For xh = 0 To Limit1
                        If _setSongList1(xsslorder(songPos)).iSongCategory(xh).Num = _xwork(Index).Id Then
                            xsuccess = xsslorder(songPos)
                            _logger.Trace(" * * * * *   success !!!!!!!!!!!!!!!!!!")
                            _logger.Trace("     song {0} with this attrib is ok to play [{1}/{2}]", songPos, _setSongList1(xsslorder(songPos)).AllArtistString, _setSongList1(xsslorder(songPos)).songTitle)

                            Return True
                        End If
                    Next
                End If

            Next

            _logger.Trace("     No song found with this attrib which is ok2play down to {0}....", UBound(xsslorder, 1))
        End If


        'now look to see if there is any song by this artist which can play
        If _xwork(Index).Type = Work.WorkTypes.Artist Then
            ' Same artist match as in the overdue pass, without the score limit.
            For songPos As Integer = xsslorder.GetLowerBound(0) To xsslorder.GetUpperBound(0)

                If _setSongList1(xsslorder(songPos)).FeaturesInChannel AndAlso _setSongList1(xsslorder(songPos)).OK2Play Then
                    For xh = 0 To UBound(_setSongList1(xsslorder(songPos)).songArtist, 1)
                        'check down the artists
                        If _setSongList1(xsslorder(songPos)).songArtist(xh) = _xwork(Index).Name Then
                            xsuccess = xsslorder(songPos)
                            _logger.Trace(" * * * * *   success !!!!!!!!!!!!!!!!!!")
                            _logger.Trace("     song {0} with this artist is ok to play [{1}/{2}]", songPos, _setSongList1(xsslorder(songPos)).AllArtistString, _setSongList1(xsslorder(songPos)).songTitle)
                            Return True
                        End If
                    Next
                End If
            Next
            _logger.Trace("     No song found with this artist which is ok2play down to {0}....", UBound(xsslorder, 1))
        End If

        'then a title
        If _xwork(Index).Type = Work.WorkTypes.Title Then
            ' Same title match as in the overdue pass, without the score limit.
            For songPos As Integer = xsslorder.GetLowerBound(0) To xsslorder.GetUpperBound(0)
                If _setSongList1(xsslorder(songPos)).FeaturesInChannel AndAlso _setSongList1(xsslorder(songPos)).OK2Play AndAlso _setSongList1(xsslorder(songPos)).songTitle = _xwork(Index).Name Then
                    xsuccess = xsslorder(songPos)
                    _logger.Trace(" * * * * *   success !!!!!!!!!!!!!!!!!!")
                    _logger.Trace("     song {0} with this title is ok to play [{1}/{2}]", songPos, _setSongList1(xsslorder(songPos)).AllArtistString, _setSongList1(xsslorder(songPos)).songTitle)
                    Return True
                End If
            Next
            _logger.Trace("     No song found with this title which is ok2play down to {0}....", xsslorder.GetUpperBound(0))
        End If

        'then a priority
        If _xwork(Index).Type = Work.WorkTypes.Priority Then
            ' Same priority match as in the overdue pass, without the score limit.
            For songPos As Integer = xsslorder.GetLowerBound(0) To xsslorder.GetUpperBound(0)
                If _setSongList1(xsslorder(songPos)).FeaturesInChannel AndAlso _setSongList1(xsslorder(songPos)).OK2Play AndAlso _setSongList1(xsslorder(songPos)).Priority = _xwork(Index).Number Then
                    xsuccess = xsslorder(songPos)
                    _logger.Trace(" * * * * *   success !!!!!!!!!!!!!!!!!!")
                    _logger.Trace("     song {0} with this priority is ok to play [{1}/{2}]", songPos, _setSongList1(xsslorder(songPos)).AllArtistString, _setSongList1(xsslorder(songPos)).songTitle)
                    Return True
                End If
            Next
            _logger.Trace("     No song found with this priority which is ok2play down to {0}....", UBound(xsslorder, 1))
        End If
        Return False
    End Function


    ''' <summary>
    ''' Forces in a song that has gone well past its usual interval when at least 5 tracks have
    ''' passed since the last forced song and a random draw allows it. Candidates are sorted by how
    ''' many intervals they are overdue. Each must then pass artist, title, attribute-count and
    ''' yesterday tests, where the separation windows are scaled down by its force multiple. The
    ''' first one that passes becomes xsuccess and resets the spacer.
    ''' </summary>
    Private Function song_force_handling() As Boolean
        'song-force forces in a song which would otherwise go overdue.
        'if the gap since the last forced song is too small, or the random selection says no, then exit.

        If _sf_spacer < 5 Then
            _logger.Trace("..........no song-force this time as too soon after last time")
            Return False
        End If

        'the lower the power, the more often song-force fires
        xb_iterator = CInt(Rnd() * _sforce_power)
        ' Rnd gives [0, 1) and CInt rounds, so the draw is 1 only for values from 0.5 up to 1.5.
        ' With a reversed power of 6 that is about one time in six.
        _logger.Trace("+ entering Song-Force handling section with randomiser {0} from {1} chosen.", xb_iterator, _sforce_power)

        If xb_iterator <> 1 Then
            _logger.Trace("..........no song-force this time: random selection said NO!")
            Return False
        End If

        _logger.Trace("..........song-force activated if required this time")

        ' The candidate array is rebuilt from scratch on each firing.
        ReDim _sf_songs(-1)  'clear the forced song array
        xa = -1

        For xc = _setSongList1.GetLowerBound(0) To _setSongList1.GetUpperBound(0)
            If _setSongList1(xc).FeaturesInChannel Then
                _sf_usual_interval = CInt(x_tally / _setSongList1(xc).Priority)
                ' This overwrites songScore for every channel song; Schedule_Work_List_Builder
                ' recomputes it before the work-list search reads it.
                _setSongList1(xc).songScore = _setSongList1(xc).LastPlayed - _sf_usual_interval
                _logger.Trace("Song{0} [{1}] lastplayed is {2}, usual interval is {3}", xc, _setSongList1(xc).AllArtistString, _setSongList1(xc).LastPlayed, _sf_usual_interval)
                xtempd = (_sf_usual_interval) * (_sforce_start - 1)
                _logger.Trace("Song{0} [{1}] usual score {2} greater than _sf_start {3}??", xc, _setSongList1(xc).AllArtistString, _setSongList1(xc).songScore, xtempd)
                ' For example, x_tally 400 and priority 10 give an interval of 40. With start 1.5
                ' the threshold is 20, so LastPlayed 70 gives a score of 30 and the song is a
                ' candidate.
                If _setSongList1(xc).songScore > xtempd Then
                    xa += 1
                    ReDim Preserve _sf_songs(xa)
                    'record the song number
                    _sf_songs(xa).songIndex = xc

                    'the amount the song is overdue as a ratio to the usual interval
                    _sf_songs(xa).score = CInt(_setSongList1(xc).songScore / _sf_usual_interval)

                    ' The multiple falls linearly from 1 as the song moves from the start point
                    ' toward the end point. In the example above, with effect 30 and end 4: 1 -
                    ' 0.7 * ((30 - 20) / (2.5 * 40)) = 0.93.
                    _sf_songs(xa).multiple = 1 - ((100 - _sforce_effect) / 100) * ((_setSongList1(xc).songScore - ((_sforce_start - 1) * _sf_usual_interval)) / ((_sforce_end - _sforce_start) * _sf_usual_interval))

                    'the multiple can't drop below the force effect
                    If _sf_songs(xa).multiple < _sforce_effect / 100 Then
                        ' Past the end point the multiple would keep falling, so it is held at the
                        ' effect value; with effect 30 it never goes below 0.3.
                        _sf_songs(xa).multiple = _sforce_effect / 100
                    End If

                    _logger.Trace("sf_song score={0:0.000}, sf_song multiple={1:0.000}", _sf_songs(xa).score, _sf_songs(xa).multiple)
                End If
            End If
        Next

        ' if xa = -1 then there were no songs which fell into the overdue zone.
        If xa = -1 Then
            ' No song is overdue enough, so the normal search runs instead.
            _logger.Trace("..........no songs require the services of <song-force> this time! ")
            Return False
        End If


        'now sort the song-force array so that the highest value is at the top.
        Do
            ' The score, songIndex and multiple fields are swapped together so each entry stays whole.
            ' Swaps happen only on a strictly higher score, so ties keep their order.
            xb_iterator = 0
            ' The inner pass runs from the end to the front, so the highest score rises to the
            ' top.
            For xc = UBound(_sf_songs, 1) - 1 To 0 Step -1
                If _sf_songs(xc + 1).score > _sf_songs(xc).score Then
                    xtempi = _sf_songs(xc + 1).score
                    _sf_songs(xc + 1).score = _sf_songs(xc).score
                    _sf_songs(xc).score = xtempi
                    xtempi = _sf_songs(xc + 1).songIndex
                    _sf_songs(xc + 1).songIndex = _sf_songs(xc).songIndex
                    _sf_songs(xc).songIndex = xtempi
                    xtempd = _sf_songs(xc + 1).multiple
                    _sf_songs(xc + 1).multiple = _sf_songs(xc).multiple
                    _sf_songs(xc).multiple = xtempd
                    xb_iterator = 1
                End If
            Next xc
        Loop Until xb_iterator = 0

        If z_log Then
            _logger.Trace("#### Number of songs found by SongFORCE: {0}", UBound(_sf_songs, 1) + 1)
            For xc = 0 To UBound(_sf_songs, 1)
                _logger.Trace("#### _sf_songs entry {0}/{1}[{2}/{3}]: sf score:{4} ord score:{5}", xc + 1, _sf_songs(xc).songIndex, _setSongList1(_sf_songs(xc).songIndex).AllArtistString, _setSongList1(_sf_songs(xc).songIndex).songTitle, Int(_sf_songs(xc).score * 100) / 100, Int(_setSongList1(_sf_songs(xc).songIndex).songScore * 100) / 100)
            Next
        End If

        'go down the array of songs, highest first, until one passes all the song-force tests
        xa = -1
        ' xa walks the candidates in sorted order; xf = 0 after all tests means the current
        ' candidate is forced in.
        Do
            xa += 1
            xf = 0 ' xf=1 blocks the song coming in.
            xe = 0
            'go down the artists...
            For artistPos As Integer = 0 To UBound(_setSongList1(_sf_songs(xa).songIndex).songArtist, 1)
                Dim xu As Integer = FindOrAddArtist(_setSongList1(_sf_songs(xa).songIndex).songArtist(artistPos))
                ' The artist's usual interval from the total tally; the test below shrinks it by
                ' the song's multiple. For example, a tally of 20 gives 20 * 0.93 = 18.6, so an
                ' artist played 15 songs ago fails.
                _sf_usual_interval = CInt(x_tally / _xartist(xu).Tally)

                'the usual interval multiplied by the overdue factor
                xtempd = _xartist(xu).WhenPlayed - (_sf_usual_interval * _sf_songs(xa).multiple)

                _logger.Trace("{0} w/played={1}, usual int={2}, mple={3:0.000}, so new int={4:0.000}", _xartist(xu).Name, _xartist(xu).WhenPlayed, _sf_usual_interval, _sf_songs(xa).multiple, _sf_usual_interval * _sf_songs(xa).multiple)

                _logger.Trace("checking artist {0} [{1}] of song {2}:index {3}, new normal score(+ve oktoplay,-ve not):{4:0.000}", artistPos, _xartist(xu).Name, _setSongList1(_sf_songs(xa).songIndex).songTitle, xu, xtempd)
                ' xe keeps the 1-based position of the last failing artist for the log message.
                If xtempd < 0 Then
                    'song with this artist cannot be forced in
                    xe = artistPos + 1
                End If
            Next artistPos

            If xe > 0 Then
                _logger.Trace("song {0}/{1} fails song-force on artist separation for at least {2}.", _setSongList1(_sf_songs(xa).songIndex).AllArtistString, _setSongList1(_sf_songs(xa).songIndex).songTitle, _setSongList1(_sf_songs(xa).songIndex).songArtist(xe - 1))
                xf = 1
            End If

            'title
            If xf = 0 Then
                _logger.Trace("xf={0}.  that was artist, now moving on to titles", xf)
                ' The title gets the same scaled-interval test as the artists.
                Dim titleIndex As Integer = FindOrAddTitle(_setSongList1(_sf_songs(xa).songIndex).songTitle)
                _sf_usual_interval = CInt(x_tally / _xtitle(titleIndex).Tally)
                xtempd = _xtitle(titleIndex).WhenPlayed - (_sf_usual_interval * _sf_songs(xa).multiple)
                _logger.Trace("{0} w/played={1}, usual int={2}, mple={3:0.000}, so new int={4}", _xtitle(titleIndex).Name, _xtitle(titleIndex).WhenPlayed, _sf_usual_interval, _sf_songs(xa).multiple, _sf_usual_interval * _sf_songs(xa).multiple)
                _logger.Trace("checking title [{0}] of song {1} found index {2}, new normal score(+ve oktoplay,-ve not):{3}", _setSongList1(_sf_songs(xa).songIndex).songTitle, _setSongList1(_sf_songs(xa).songIndex).AllArtistString, titleIndex, xtempd)
                If xtempd < 0 Then
                    _logger.Trace("song {0}/{1} fails song-force on title separation.", _setSongList1(_sf_songs(xa).songIndex).AllArtistString, _setSongList1(_sf_songs(xa).songIndex).songTitle)
                    xf = 1
                End If
            End If

            'attributes which have gone over the set count limit
            If xf = 0 Then
                _logger.Trace("xf={0}.  that was titles, now moving on to attribs", xf)
                If UBound(_setSongList1(_sf_songs(xa).songIndex).iSongCategory, 1) > -1 Then

                    Limit1 = UBound(_setSongList1(_sf_songs(xa).songIndex).iSongCategory, 1)
                    For xb_iterator = 0 To Limit1
                        If xf = 0 Then
                            Dim xt As Integer
                            xt = FindOrAddAttrib(_setSongList1(_sf_songs(xa).songIndex).iSongCategory(xb_iterator).Num)

                            ' Only an attribute with a set max, a run count at or above it, and a
                            ' rule that is not breakable blocks a forced song; ignored attributes
                            ' never block.
                            If Not _xattrib(xt).ignore_temp AndAlso Not _xattrib(xt).ignore_throughout AndAlso
                               _xattrib(xt).max > 0 AndAlso
                               _xattrib(xt).Counter >= _xattrib(xt).max AndAlso
                               Not bRuleBreakable(_xattrib(xt).Cat - 1) Then
                                xf = 1
                            End If
                        End If
                        If xf = 0 Then
                            _logger.Trace("pass!!")
                        End If
                    Next xb_iterator
                End If
            End If

            'yesterday song
            If xf = 0 AndAlso z_yesterday_song_rule_on Then
                _logger.Trace("xf={0}. that was attribs, now moving on to yest song", xf)
                ' The yesterday-song window is scaled by the multiple too, so a more overdue song
                ' tolerates a closer play yesterday.
                z_base_time_difference = (z_yesterday_song_rule_mins + 1) * (xloop3 * 0.01) * (z_yesterday_song_rule_multiplyer * 0.01) * _sf_songs(xa).multiple
                If z_base_time_difference > _setSongList1(_sf_songs(xa).songIndex).YestSong Then
                    _logger.Trace("song {0}/{1} fails song-force on yest song rule. (diff zone={2}, actual={3})", _setSongList1(_sf_songs(xa).songIndex).AllArtistString, _setSongList1(_sf_songs(xa).songIndex).songTitle, z_base_time_difference, _setSongList1(_sf_songs(xa).songIndex).YestSong)
                    xf = 1 'song played too recently.
                End If
            End If


            'yesterday artist
            If xf = 0 AndAlso z_yesterday_artist_rule_on Then
                _logger.Trace("xf={0}. that was yest song, now moving on to yest artist", xf)

                For artistPos As Integer = 0 To UBound(_setSongList1(_sf_songs(xa).songIndex).songArtist, 1)

                    ' Each artist must be outside the scaled yesterday-artist window.
                    z_base_time_difference = (z_yesterday_artist_rule_mins + 1) * (xloop3 * 0.01) * (z_yesterday_artist_rule_multiplyer * 0.01) * _sf_songs(xa).multiple
                    Dim xu As Integer = FindOrAddArtist(_setSongList1(_sf_songs(xa).songIndex).songArtist(artistPos))
                    If z_base_time_difference > _xartist(xu).YestArtist Then
                        xf = 1
                        _logger.Trace("song {0}/{1} fails song-force on yest artist rule for {2}. (diff zone={3}, actual={4})", _setSongList1(_sf_songs(xa).songIndex).AllArtistString, _setSongList1(_sf_songs(xa).songIndex).songTitle, _setSongList1(_sf_songs(xa).songIndex).songArtist(artistPos), z_base_time_difference, _xartist(xu).YestArtist)
                    End If
                Next artistPos
            End If

        Loop Until (xa = UBound(_sf_songs, 1)) Or xf = 0

        If xf = 0 Then
            _logger.Trace("it would appear that song ID {0} [{1}/{2}] passes song-force song tests so is forced in!", _sf_songs(xa).songIndex, _setSongList1(_sf_songs(xa).songIndex).AllArtistString, _setSongList1(_sf_songs(xa).songIndex).songTitle)
            xsuccess = _sf_songs(xa).songIndex
            'reset the wait time (number of plays) for song-force to come into play
            _sf_spacer = 0
            ' Returning True makes SchedulingMainLoop return at once with this song.
            Return True
        Else
            _logger.Trace("  >>  it would appear that NO songs passed the SONG-FORCE tests... oh well...")
        End If

        Return False
    End Function

    ''' <summary>
    ''' Clears the temporary ignore flags so each track's search starts with every attribute checked
    ''' again.
    ''' </summary>
    Private Sub Reset_Ignore_Flags()
        'so clear the flags at the start...
        Try
            If _xattrib.GetLength(0) > 0 Then
                For attribIndex As Integer = _xattrib.GetLowerBound(0) To _xattrib.GetUpperBound(0)
                    _xattrib(attribIndex).ignore_temp = False
                Next
            End If
        Catch ex As IndexOutOfRangeException
            _logger.Error(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Searches for one song, relaxing step by step. The outer level runs from 99 down by 10. Each
    ''' level tries strictness values outer and outer - 5, and from below 85 it repeats the level,
    ''' switching off one breakable attribute rule at a time. At each step the group flags are
    ''' rebuilt, song-force may fire, and the candidates are either taken directly or searched
    ''' through the work list. It returns False only after every level fails.
    ''' </summary>
    Private Function SchedulingMainLoop() As Boolean

        Dim xj As Integer

        Reset_Ignore_Flags()
        ' Multipliers can only be lowered during a search, so each track starts from full
        ' strength.
        z_yesterday_artist_rule_multiplyer = 100
        z_yesterday_song_rule_multiplyer = 100
        z_last_play_song_rule_multiplyer = 100

        'the outer value starts at 99 and drops by 10 each pass, relaxing the rules as it goes
        Dim outer As Integer = 99

        Do
            ' Each outer level starts with all rules with an amount switched on, and breakable
            ' according to bRuleForce; rules dropped at the previous level come back here.
            For q = 0 To 3
                bRuleThisTime(q) = True
                If iRuleAmount(q) = 0 Then bRuleThisTime(q) = False 'the rule has no amount
                bRuleBreakable(q) = bRuleForce(q)
            Next q

            ' Any value other than -1 keeps the rule-dropping loop going.
            xj = 4

            Do
                xa = 0

                'set all the attributes to okay to play, unless their count has reached the rule amount
                Try

                    ' An attribute in a rule list is blocked while its run count is at or above
                    ' that list's amount; attributes with Cat 0 are never blocked here.
                    If _xattrib.GetLength(0) > 0 Then
                        For attribIndex As Integer = _xattrib.GetLowerBound(0) To _xattrib.GetUpperBound(0)
                            _xattrib(attribIndex).OK2Play = True
                            If _xattrib(attribIndex).Cat > 0 AndAlso
                                bRuleThisTime(_xattrib(attribIndex).Cat - 1) AndAlso
                                _xattrib(attribIndex).Counter >= iRuleAmount(_xattrib(attribIndex).Cat - 1) Then
                                _xattrib(attribIndex).OK2Play = False
                            End If
                        Next
                    End If

                Catch ex As IndexOutOfRangeException
                    _logger.Error(ex, "Error setting OK2Play on xattrib array")
                    _logger.Error(Newtonsoft.Json.JsonConvert.SerializeObject(_xattrib))

                End Try

                ' With outer 99 the inner loop tries 99 and 94 and stops when xloop3 reaches 89.
                xloop3 = outer
                Do
                    SetOK2PlaysBaseSettings()

                    xg = 0
                    xl1 = 0
                    xl2 = 0

                    'song-force only on the first run of the loop
                    If _songforce AndAlso xloop3 = 99 AndAlso song_force_handling() Then
                        ' Song-force is tried only at strictness 99, so at most once per outer
                        ' level 99 pass.
                        Return True
                    End If

                    _logger.Trace("Checking how many songs are applicable to play")
                    FindApplicableSongs()

                    _logger.Trace(String.Format("xsslorder length is {0}", xsslorder.GetLength(0)))

                    ' Zero candidates relaxes the any-day and yesterday multipliers and retries at
                    ' lower strictness. A single candidate is taken without building the work
                    ' list.
                    Select Case xsslorder.GetLength(0)
                        Case -1, 0
                            RelaxLastPlayRules()
                        Case 1
                            xsuccess = xsslorder(0)
                            _logger.Trace(" * * * * *   success !!!!!!!!!!!!!!!!!!")
                            _logger.Trace(" only one song has passed OK2Plays, so no need to build worklist etc, just play it...")
                            Return True
                        Case Else
                            _logger.Trace("{0} songs applicable to play", xsslorder.GetLength(0))

                            ' At least two candidates here, which the bubble sort inside needs.
                            Schedule_Work_List_Builder()

                            xa = 0

                            _logger.Trace(String.Format("Checking song at array position {0} (total song count is {1})", xsslorder(xa), _setSongList1.GetLength(0)))

                            Try
                                If _xwork.GetLength(0) <= 0 Then
                                    _logger.Error("No work was found in the scheduler work list, this isn't correct!")
                                    Return False
                                End If
                            Catch ex As Exception
                                Return False
                            End Try

                            'if the highest song is overdue, first look for overdue songs for the work items scoring 1 or more
                            If _setSongList1(xsslorder(0)).songScore > 0 Then
                                ' When even the best candidate is overdue, overdue songs are tried
                                ' first for every work item scoring 1 or more, before the fallback
                                ' below.
                                For workIndex As Integer = _xwork.GetLowerBound(0) To _xwork.GetUpperBound(0)
                                    If _xwork(workIndex).Score >= 1 AndAlso Try2Schedule_from_WorkList_Overdue_Songs(workIndex) Then
                                        Return True
                                    End If
                                Next
                            End If

                            ' Otherwise, or if that fails, the first OK candidate matching each
                            ' work item in order is taken.
                            For workIndex As Integer = _xwork.GetLowerBound(0) To _xwork.GetUpperBound(0)
                                If Try2Schedule_from_WorkList_AnyScore_(workIndex) Then
                                    Return True
                                End If
                            Next
                    End Select

                    xloop3 -= 5
                Loop Until xloop3 <= outer - 10
                ' -1 ends the rule-dropping loop unless a rule is switched off below.
                xj = -1

                If outer < 85 Then
                    'turn off the last breakable rule which has an amount
                    xb_iterator = 0
                    ' The scan keeps the highest-numbered rule that is breakable and has an
                    ' amount; switching it off and clearing its breakable flag means the next
                    ' repeat picks a lower-numbered one.
                    Do
                        If bRuleBreakable(xb_iterator) AndAlso iRuleAmount(xb_iterator) > 0 Then
                            xj = xb_iterator
                        End If
                        xb_iterator += 1
                    Loop Until xb_iterator > 3
                    If xj >= 0 AndAlso xj <= 3 Then
                        bRuleThisTime(xj) = False
                        bRuleBreakable(xj) = False
                    End If
                End If

                'under 25, turn off the last breakable rule still in use
                If outer < 25 AndAlso xj = -1 Then
                    ' Below 25, any rule still on and breakable is switched off even without an
                    ' amount.
                    xb_iterator = 0
                    Do
                        If bRuleThisTime(xb_iterator) AndAlso bRuleBreakable(xb_iterator) Then
                            xj = xb_iterator
                        End If
                        xb_iterator += 1
                    Loop Until xb_iterator > 3
                    If xj >= 0 AndAlso xj <= 3 Then
                        bRuleThisTime(xj) = False
                        bRuleBreakable(xj) = False
                    End If
                End If
            Loop Until xj = -1
            ' Once no rule is left to drop, strictness falls another 10 and the rules are
            ' restored.
            outer -= 10
        Loop Until outer < 1
        ' Every level failed; RunTheScheduler raises an error for this track.
        Return False
    End Function

    ''' <summary>
    ''' Rebuilds xsslorder from the songs that pass CheckOK2Play_ForSong, in list order. The OK2Play
    ''' result is also stored on each song for the work-list searches.
    ''' </summary>
    Private Sub FindApplicableSongs()

        _logger.Trace("Finding songs which are applicable to play and adding them to the xsslorder array")

        Dim songlist As New List(Of Integer)

        For songIdx As Integer = _setSongList1.GetLowerBound(0) To _setSongList1.GetUpperBound(0)
            _setSongList1(songIdx).OK2Play = CheckOK2Play_ForSong(songIdx)
            If _setSongList1(songIdx).OK2Play Then
                songlist.Add(songIdx)
            End If
        Next

        'passed all song tests
        Try
            xsslorder = songlist.ToArray
        Catch ex As Exception
            _logger.Error(ex)
        End Try

        _logger.Trace(String.Format("{0} song(s) found to be OK to play", xsslorder.GetLength(0)))

    End Sub

    ''' <summary>
    ''' When a flag count is above the rule percentage, the multiplier is cut to percentage / (count
    ''' * 100) * 100. For example, with a count of 1 and a percentage of 20, xm is 20, so the window
    ''' shrinks to a fifth.
    ''' </summary>
    Private Sub RelaxLastPlayRules()
        'relax the last play song and the yesterday song rules

        _logger.Trace("No songs were found which could be played, relaxing rules")

        If _lastPlaySongRuleOn Then
            ' xl1 drives the any-day multiplier and xl2 the yesterday-song multiplier; both are
            ' set to 0 before FindApplicableSongs.
            If Convert.ToSingle(xl1 * 100) > z_last_play_song_rule_PERCENT Then
                xm = (z_last_play_song_rule_PERCENT / (xl1 * 100)) * 100
                'then reduce by this percentage
                If z_last_play_song_rule_multiplyer > xm Then z_last_play_song_rule_multiplyer = xm
            End If
            _logger.Trace(String.Format("Rexaxing last play song rule, now {0}", z_last_play_song_rule_multiplyer))
        End If
        If z_yesterday_song_rule_on Then
            If Convert.ToSingle(xl2 * 100) > z_yesterday_song_rule_PERCENT Then
                xm = (z_yesterday_song_rule_PERCENT / (xl2 * 100)) * 100
                'then reduce by this percentage
                If z_yesterday_song_rule_multiplyer > xm Then z_yesterday_song_rule_multiplyer = xm
            End If
            _logger.Trace(String.Format("Rexaxing yesterday song rule, now {0}", z_yesterday_song_rule_multiplyer))
        End If
    End Sub

    'called when a song is found to play, updates all the arrays
    Private Sub Success_So_UpdateArrays(songIndex As Integer)

        ' -1 only moves the clock on by one average song. Otherwise the chosen song is recorded,
        ' every play counter grows by one while those of the chosen song, its artists, title and
        ' bucket end at 0, attribute runs are extended or reset, and the play is added to history
        ' before the clock moves on by the song's length.
        _logger.Trace("Song at index {0} has been scheduled, updating arrays", songIndex)

        If songIndex = -1 Then
            'no song, so move the clock on by an average song
            z_time_were_at = z_time_were_at.AddSeconds(avg_song_length * 60)
        ElseIf songIndex >= 0 AndAlso songIndex <= _setSongList1.GetUpperBound(0) Then

            Dim songMinutes As Double
            ' Song length is in seconds; minutes are needed for the minutes-ago counters.
            songMinutes = _setSongList1(songIndex).songLength / 60
            _setSongList1(songIndex).AddHistory(z_time_were_at)

            'song-force spacing counter
            _sf_spacer += 1

            ' Every song moves one play further back; the chosen one is then set back to 0.
            For Each item As Song In _setSongList1
                item.LastPlayed += 1
                item.MinsAgoLastPlayed += songMinutes
            Next item

            _setSongList1(songIndex).LastPlayed = 0
            _setSongList1(songIndex).MinsAgoLastPlayed = 0

            ' History items age by the same minutes so Calculate_48hour_diff values stay current.
            For Each item As Playlist In _x48Hours
                item.Mins += songMinutes
            Next

            If _setSongList1(songIndex).Artists.Any Then
                For Each item As String In _setSongList1(songIndex).Artists
                    Dim index As Integer = FindOrAddArtist(item)
                    If index <> -1 Then
                        ' Set to -1 so the increment over all artists below leaves the played
                        ' artists at 0.
                        _xartist(index).WhenPlayed = -1
                        _xartist(index).AddHistory(z_time_were_at)
                    End If
                Next
            End If

            For Each item As Artist In _xartist
                item.WhenPlayed += 1
            Next

            'find the instance of this title and set it as just played
            If _setSongList1(songIndex).songTitle.Length Then
                Dim index As Integer = FindOrAddTitle(_setSongList1(songIndex).songTitle)
                If index <> -1 Then
                    ' The same -1 then +1 step puts the played title at 0.
                    _xtitle(index).WhenPlayed = -1
                End If
            End If

            For Each titleItem As Title In _xtitle
                titleItem.WhenPlayed += 1
            Next

            ' The played priority bucket ends at 0 in the same way.
            _xpriority(_setSongList1(songIndex).Priority).WhenPlayed = -1
            For Each item As Priority In _xpriority
                item.WhenPlayed += 1
            Next

            'update the attribute counts
            For xacIndex As Integer = 0 To _xac.GetUpperBound(0)
                ' ATTRIBCOUNT is a structure, so each record is copied out, changed and written
                ' back.
                Dim attribCount As ATTRIBCOUNT = _xac(xacIndex)
                Dim songHasIt As Boolean = False
                For Each characteristic As Characteristic In _setSongList1(songIndex).iSongCategory
                    If attribCount.Num.Equals(characteristic.Num) Then songHasIt = True
                Next
                ' A run grows only when consecutive songs share the characteristic; one song
                ' without it resets the run to 0.
                If songHasIt Then
                    attribCount.Count += 1
                Else
                    attribCount.Count = 0
                End If
                _xac(xacIndex) = attribCount
            Next

            For attribIndex As Integer = 0 To _xattrib.GetUpperBound(0)
                Dim attrib As ATTRIB = _xattrib(attribIndex)
                Dim songHasIt As Boolean = False
                For Each characteristic As Characteristic In _setSongList1(songIndex).iSongCategory
                    If attrib.Num.Equals(characteristic.Num) Then songHasIt = True
                Next
                If songHasIt Then
                    attrib.Counter += 1
                    ' Setting 0 before the shared increment leaves just-played attributes at 1,
                    ' while other attributes grow by one.
                    attrib.WhenPlayed = 0
                Else
                    attrib.Counter = 0
                End If
                attrib.WhenPlayed += 1
                _xattrib(attribIndex) = attrib
            Next

            ' History gets the start time of the song, and only afterwards does the clock move
            ' past it.
            AddNewPlaylistEvent(songIndex)
            Try
                z_time_were_at = z_time_were_at.AddSeconds(_setSongList1(songIndex).songLength)
            Catch ex As ArgumentOutOfRangeException
                _logger.Error(ex)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Runs one scheduling session on the worker thread: it checks for songs, counts the channel's
    ''' songs, seeds the arrays, then fills each track slot and raises SongScheduled for each newly
    ''' chosen song. bIsScheduling is cleared and SchedulingFinished raised on every exit path
    ''' shown.
    ''' </summary>
    Private Sub RunTheScheduler()

        Dim trackNumber As Integer
        Dim z_success As Boolean

        RaiseEvent SchedulingMessage("Started Scheduling")
        _logger.Debug("Scheduler: RunTheScheduler for zone {0}", ZoneID)

        If _setSongList1 Is Nothing Then
            _logger.Error("Scheduler: Could not find any songs for zone {0}", ZoneID)
            bIsScheduling = False
            RaiseEvent SchedulingError(7, "No songs have been found to schedule")
            RaiseEvent SchedulingFinished()
            Exit Sub
        End If

        If Not _setSongList1.Any Then
            _logger.Error("Scheduler: Could not find any songs for zone {0}", ZoneID)
            bIsScheduling = False
            RaiseEvent SchedulingError(7, "No songs have been found to schedule")
            RaiseEvent SchedulingFinished()
            Exit Sub
        End If

        ' song_in_Ch1 ends as the last channel song in list order and song_in_Ch2 as the one
        ' before it, used when the channel has one or two songs.
        songs_in_channel = 0
        For songIdx As Integer = 0 To _setSongList1.GetUpperBound(0)
            If _setSongList1(songIdx).FeaturesInChannel Then
                songs_in_channel += 1
                song_in_Ch2 = song_in_Ch1
                song_in_Ch1 = songIdx
            End If
        Next

        If iNumberOfTracksToSchedule = 0 Then
            _logger.Fatal("Scheduler could not find any tracks in the database to schedule, quitting")
            bIsScheduling = False
            RaiseEvent SchedulingError(7, "No songs have been found to schedule")
            RaiseEvent SchedulingMessage("No songs have been found to schedule")
            RaiseEvent SchedulingFinished()
            Exit Sub
        End If

        ' Queued ids take the first slots, so the requested count is scheduled after them; 10
        ' requested with 3 queued gives 13 slots.
        iNumberOfTracksToSchedule += iAlreadyQueuedIDs.Count

        ' Copied before SetUpBaseArrays inverts bRuleForce, and again at each track from the
        ' inverted values.
        bRuleThisTime(0) = bRuleForce(0)
        bRuleThisTime(1) = bRuleForce(1)
        bRuleThisTime(2) = bRuleForce(2)
        bRuleThisTime(3) = bRuleForce(3)

        SetUpBaseArrays()

        For trackNumber = 0 To iNumberOfTracksToSchedule - 1
            _logger.Debug("Scheduler: {0} of {1} for zone {2}", trackNumber + 1, iNumberOfTracksToSchedule, ZoneID)

            z_success = False
            bRuleThisTime(0) = bRuleForce(0)
            bRuleThisTime(1) = bRuleForce(1)
            bRuleThisTime(2) = bRuleForce(2)
            bRuleThisTime(3) = bRuleForce(3)

            bAlreadyQueued = False
            ' Slots up to the number of queued ids replay those ids through the same update path,
            ' so the counters account for them.
            If trackNumber <= iAlreadyQueuedIDs.GetUpperBound(0) Then
                bAlreadyQueued = True
            End If

            'if already queued, the queued song is used and the engine run does not take place.
            If bAlreadyQueued Then
                ' FindIndex gives -1 when the queued id is not in the song list.
                xsuccess = Array.FindIndex(_setSongList1, Function(x) x.songID = iAlreadyQueuedIDs(trackNumber))
                z_success = True
            Else
                If songs_in_channel = 1 Then
                    xsuccess = song_in_Ch1
                    z_success = True
                End If

                If songs_in_channel = 2 Then
                    'the one which was played longest ago plays first
                    xsuccess = song_in_Ch1
                    _logger.Trace("lastplayed ch1 is {0}, lastplayed ch2 is {1}", _setSongList1(song_in_Ch1).LastPlayed, _setSongList1(song_in_Ch2).LastPlayed)
                    ' Larger LastPlayed means played longer ago; with Ch1 at 3 and Ch2 at 5, Ch2
                    ' plays.
                    If _setSongList1(song_in_Ch1).LastPlayed < _setSongList1(song_in_Ch2).LastPlayed Then xsuccess = song_in_Ch2
                    z_success = True
                End If

                If songs_in_channel > 2 Then
                    z_success = SchedulingMainLoop()
                End If
            End If

            ' A failed track leaves the arrays and the clock unchanged and raises SchedulingError 7;
            ' the next track repeats the same search.
            If z_success Then

                Try
                    ' The channel and zone lookups feed only the log line, but an exception from
                    ' them also skips Success_So_UpdateArrays, since both sit in the same Try.
                    Dim channelRecord As channel = DBRoutines.Select_Channel(ChannelId)
                    Dim zoneSettings As PlayerSettings = Zones.Get_Zone_Settings(ZoneID)

                    _logger.Info("Scheduler: Zone {0}/{1} - song {2} scheduled from channel {3}. SongInChannel {4}",
                                 zoneSettings.Zone_Number,
                                 zoneSettings.Name,
                                 _setSongList1(xsuccess).songTitle,
                                 channelRecord.Name,
                                 SongsInChannel.Contains(_setSongList1(xsuccess).songID))

                    Success_So_UpdateArrays(xsuccess)

                Catch ex As Exception
                    _logger.Fatal(ex)
                End Try

                ' Queued songs were already known to the caller, so only new choices are
                ' announced.
                If Not bAlreadyQueued Then
                    _logger.Trace(String.Format("Track scheduling routine finished, result is: {0}, track {1} scheduled", z_success, _setSongList1(xsuccess).songID))
                    RaiseEvent SongScheduled(_setSongList1(xsuccess).songID)
                End If

            Else
                RaiseEvent SchedulingError(7, "No songs have been found to schedule")
            End If

        Next

        ' Cleared only after all slots, so StartScheduling refuses another run until then.
        bIsScheduling = False

        RaiseEvent SchedulingFinished()
        RaiseEvent SchedulingMessage("Scheduling finished")

    End Sub

#End Region


End Class
End Namespace
