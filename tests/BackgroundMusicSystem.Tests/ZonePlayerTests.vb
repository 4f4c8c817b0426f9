''' <summary>
''' The zone players' jobs, behind the licence check, on the audio and database stand-ins. Each test
''' has a workstation of its own (its zones only), short WAV songs it makes, and opens frmChannels
''' as the main window does.
''' </summary>
<Collection("Database")>
Public Class ZonePlayerTests
    Implements IDisposable

    Private ReadOnly _fixture As DatabaseFixture
    Private ReadOnly _folder As String
    Private ReadOnly _machineName As String
    Private _players As frmChannels

    Public Sub New(fixture As DatabaseFixture)
        _fixture = fixture
        TestLicence.Accept(1)
        _folder = Path.Combine(Path.GetTempPath(), "bms-zone-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(_folder)
        BackgroundMusicSystem.My.MySettings.Default.updateBaseDirectory = _folder
        _machineName = Machine_Configuration.Machine_Name
        Machine_Configuration.Machine_Name = "zone-test-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Register_Workstation(False, 1, 2)
        ' What the main window's load does before it creates the zone players.
        CommonAudioFunctions.Init_Audio_Engine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _players IsNot Nothing Then _players.Close()
        ' The test's zones go again, so that zone number 1 stays the other tests' own.
        For Each table In {"exact_timed_events", "schedule"}
            Exec("DELETE FROM " & table & " WHERE fk_zone_id IN (SELECT zones.Id FROM zones JOIN machines ON zones.fk_machine_id = machines.Id WHERE machines.Name = @Machine)", "@Machine", Machine_Configuration.Machine_Name)
        Next
        Exec("DELETE FROM zones WHERE fk_machine_id IN (SELECT Id FROM machines WHERE Name = @Machine)", "@Machine", Machine_Configuration.Machine_Name)
        Machine_Configuration.Machine_Name = _machineName
        Try
            Directory.Delete(_folder, True)
        Catch ex As IOException
        End Try
    End Sub

#Region "Setting up"

    ''' <summary>
    ''' A 44.1 kHz 16-bit stereo WAV of a 440 Hz tone at the given peak (0..1), stored bit-inverted as
    ''' the library keeps its files.
    ''' </summary>
    Private Function MakeWav(name As String, seconds As Double, peak As Double) As String
        Dim file As String = Path.Combine(_folder, name)
        Dim frames As Integer = CInt(44100 * seconds)
        Using w As New BinaryWriter(IO.File.Create(file))
            w.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : w.Write(36 + frames * 4) : w.Write(Text.Encoding.ASCII.GetBytes("WAVE"))
            w.Write(Text.Encoding.ASCII.GetBytes("fmt ")) : w.Write(16) : w.Write(1S) : w.Write(2S)
            w.Write(44100) : w.Write(44100 * 4) : w.Write(4S) : w.Write(16S)
            w.Write(Text.Encoding.ASCII.GetBytes("data")) : w.Write(frames * 4)
            For i As Integer = 0 To frames - 1
                Dim s As Short = CShort(32767 * peak * Math.Sin(2 * Math.PI * 440 * i / 44100))
                w.Write(s) : w.Write(s)
            Next
        End Using
        AudioEncryption.EncryptFile(file)
        Return file
    End Function

    ''' <summary>
    ''' A song whose mix cue point is its end, as the library finds it for a song that plays to the
    ''' end; mix sets an earlier one, peak the level of its tone.
    ''' </summary>
    Private Function NewSong(title As String, seconds As Double, Optional mix As Double = 0, Optional peak As Double = 0.5) As Guid
        Dim id As Guid = Guid.NewGuid()
        If mix = 0 Then mix = seconds
        Exec("INSERT INTO songs (Id, Title, Artist1, AudioFilename, CueMarkerMix) VALUES (@Id, @Title, @Artist, @File, @Mix)",
             "@Id", id, "@Title", title, "@Artist", title & " Band", "@File", MakeWav(id.ToString("N") & ".wav", seconds, peak), "@Mix", mix)
        Return id
    End Function

    ''' <summary>A quiet 2 s announcement, 20 dB under the songs, in a category of its own.</summary>
    Private Function NewAnnouncement() As Guid
        Dim category As Guid = Guid.NewGuid(), message As Guid = Guid.NewGuid()
        Exec("INSERT INTO message_categories (Id, Name, VolumeOffset) VALUES (@Id, 'Announcements', 0)", "@Id", category)
        MakeWav("announcement.wav", 2, 0.05)
        Exec("INSERT INTO messages (Id, fk_message_categories_id, Title, AudioFilename, CueMarkerStart, CueMarkerMix) VALUES (@Id, @Category, 'Announcement', 'announcement.wav', 0, 2)",
             "@Id", message, "@Category", category)
        Return message
    End Function

    Private Function NewChannel(name As String, ParamArray songs() As Guid) As Guid
        Dim id As Guid = Guid.NewGuid()
        DBRoutines.Insert_Channel(id, name)
        For Each song In songs
            Exec("INSERT INTO channel_songs (ID, fk_channel_id, fk_song_id) VALUES (@Id, @Channel, @Song)", "@Id", Guid.NewGuid(), "@Channel", id, "@Song", song)
        Next
        Return id
    End Function

    ''' <summary>The zone plays this channel all day today.</summary>
    Private Sub Schedule(zone As Guid, channel As Guid)
        Dim dow As Integer = If(Today.DayOfWeek = DayOfWeek.Sunday, 7, CInt(Today.DayOfWeek))
        Exec("INSERT INTO schedule (Id, fk_zone_id, fk_channel_id, dow, startminute) VALUES (@Id, @Zone, @Channel, @Dow, 0)",
             "@Id", Guid.NewGuid(), "@Zone", zone, "@Channel", channel, "@Dow", dow)
    End Sub

    ''' <summary>Opens the zone players' window as the main window does, and gives its players.</summary>
    Private Function OpenPlayers() As List(Of ZonePlayer)
        _players = New frmChannels
        _players.Show()
        Return _players.FlowPanel1.Controls.Cast(Of ZonePlayer)().ToList()
    End Function

    ''' <summary>The loudest level the player's meter shows over the next seconds.</summary>
    Private Shared Function LoudestLevel(player As ZonePlayer, seconds As Double) As Double
        Dim levels As New List(Of Double)
        WaitFor(Function()
                    levels.Add(player.PeakMeterLeft.ValueDB)
                    Return False
                End Function, seconds)
        Return levels.Max()
    End Function

    ''' <summary>Runs the window's messages until the condition holds, and gives whether it did.</summary>
    Private Shared Function WaitFor(condition As Func(Of Boolean), seconds As Double) As Boolean
        Dim until As Date = Date.Now.AddSeconds(seconds)
        Do
            Application.DoEvents()
            If condition() Then Return True
            Threading.Thread.Sleep(20)
        Loop While Date.Now < until
        Return False
    End Function

    ''' <summary>The zone's song plays as logged: song id and time, oldest first.</summary>
    Private Function Plays(zone As Guid) As List(Of Tuple(Of Guid, Date))
        Dim found As New List(Of Tuple(Of Guid, Date))
        Using con As New SqlConnection(_fixture.ConnectionString)
            con.Open()
            Using cmd As New SqlCommand("SELECT fk_song_id, playdate FROM song_history WHERE fk_zone_id = @Zone ORDER BY playdate ASC", con)
                cmd.Parameters.AddWithValue("@Zone", zone)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        found.Add(Tuple.Create(reader.GetGuid(0), reader.GetDateTime(1)))
                    End While
                End Using
            End Using
        End Using
        Return found
    End Function

    Private Shared Function PlaylistTitles(player As ZonePlayer) As List(Of String)
        Return Enumerable.Range(0, player.IGridPlaylist.Rows.Count).Select(Function(i) CStr(player.IGridPlaylist.Cells(i, "Title").Value)).ToList()
    End Function

#End Region

    <Fact>
    Public Sub ZonePlaysTwoScheduledSongsInTurnAndLogsBoth()
        Dim zone = NewZone(1)
        Dim first = NewSong("First Song", 1.5), second = NewSong("Second Song", 1.5)
        Schedule(zone, NewChannel("Lobby " & zone.ToString("N"), first, second))

        Dim player = OpenPlayers().Single()

        Assert.True(WaitFor(Function() Plays(zone).Count >= 2, 40), "the zone did not play two songs")
        Dim played = Plays(zone)
        ' Each song in turn: the second starts when the first has ended (1.5 s), not with it.
        Assert.True(New HashSet(Of Guid)({first, second}).SetEquals({played(0).Item1, played(1).Item1}), "the zone did not play both songs")
        Assert.InRange((played(1).Item2 - played(0).Item2).TotalSeconds, 1.2, 4.0)
    End Sub

    ''' <summary>A zone on the ASIO device plays on after the driver asks for a reset.</summary>
    <Fact>
    Public Sub AsioZonePlaysOnAfterTheDriverAsksForAReset()
        Dim zone = NewZone(1)
        Exec("UPDATE zones SET Endpoint_Type = 2, Endpoint_Device = 0 WHERE Id = @Id", "@Id", zone)
        Schedule(zone, NewChannel("Lobby " & zone.ToString("N"), NewSong("First Song", 1.5), NewSong("Second Song", 1.5)))
        OpenPlayers()
        Try
            Assert.True(WaitFor(Function() Plays(zone).Count >= 1, 30), "the zone did not start")
            ' The driver calls the notification the program set, with the device number it gave.
            Dim notify = CType(GetType(Un4seen.BassAsio.BassAsio).GetField("_notify", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), Un4seen.BassAsio.ASIONOTIFYPROC)
            notify(Un4seen.BassAsio.BASSASIONotify.BASS_ASIO_NOTIFY_RESET, IntPtr.Zero)
            Dim played As Integer = Plays(zone).Count
            Assert.True(WaitFor(Function() Plays(zone).Count >= played + 2, 10), "the zone fell silent after the reset")
        Finally
            ASIO_Output.Reset_Outputs_ASIO()
        End Try
    End Sub

    <Fact>
    Public Sub NextMovesOnToTheNextSong()
        Dim zone = NewZone(1)
        Dim first = NewSong("First Song", 3, 2.8), second = NewSong("Second Song", 3, 2.8)
        Schedule(zone, NewChannel("Lobby " & zone.ToString("N"), first, second))
        Dim player = OpenPlayers().Single()
        Assert.True(WaitFor(Function() Plays(zone).Count = 1, 30), "the zone did not start")
        WaitFor(Function() False, 0.5)

        player.btnNext.PerformClick()

        ' The next song starts at once, long before the first would have reached its mix point.
        Assert.True(WaitFor(Function() Plays(zone).Count = 2, 2), "Next did not move on")
        Dim played = Plays(zone)
        Assert.NotEqual(played(0).Item1, played(1).Item1)
        Assert.InRange((played(1).Item2 - played(0).Item2).TotalSeconds, 0, 1.5)
    End Sub

    <Fact>
    Public Sub StopSilencesTheZoneAndPlayStartsItAgain()
        Dim zone = NewZone(1)
        Schedule(zone, NewChannel("Lobby " & zone.ToString("N"), NewSong("First Song", 1.5), NewSong("Second Song", 1.5)))
        Dim player = OpenPlayers().Single()
        Assert.True(WaitFor(Function() Plays(zone).Count >= 1, 30), "the zone did not start")

        ' Stop asks first.
        Using answers As New ModalAnswers(Press("Yes"))
            player.btnStop.PerformClick()
        End Using
        Assert.Equal("WARNING: Output stopped by user", player.ProgressBarAudio.Text)
        Dim stopped As Integer = Plays(zone).Count
        WaitFor(Function() False, 0.5)
        Assert.False(WaitFor(Function() Plays(zone).Count > stopped OrElse player.PeakMeterLeft.ValueDB > -60, 1.5), "the zone played on")

        player.btnPlay.PerformClick()
        Assert.True(WaitFor(Function() Plays(zone).Count > stopped AndAlso player.PeakMeterLeft.ValueDB > -10, 5), "Play did not start the zone again")
    End Sub

    ''' <summary>
    ''' A level meter's automatic RMS is the root mean square of the latest values; silence, or a
    ''' change of style, starts its window afresh.
    ''' </summary>
    <Fact>
    Public Sub MeterRmsFollowsTheLatestLevels()
        Using meter As New UI.PeakMeter With {.ShowRMS = UI.PeakMeter.ShowRMSStyle.AutoShort, .SmoothMove = False}
            For i As Integer = 1 To 3
                meter.Value = 20000
            Next
            Assert.InRange(meter.ValueRMS, 19990, 20010)

            meter.Value = 0
            meter.Value = 100
            meter.Value = 100
            Assert.InRange(meter.ValueRMS, 80, 85)

            meter.Value = 20000
            meter.ShowRMS = UI.PeakMeter.ShowRMSStyle.AutoLong
            meter.Value = 100
            meter.Value = 100
            Assert.InRange(meter.ValueRMS, 95, 105)
        End Using
    End Sub

    <Fact>
    Public Sub FifteenMinuteButtonSetsTheManualChannelAndItsExpiry()
        Dim zone = NewZone(1)
        Schedule(zone, NewChannel("Lobby " & zone.ToString("N"), NewSong("Lobby Song", 1.5)))
        Dim manualSong = NewSong("Manual Song", 1.5)
        Dim manualName As String = "Manual " & zone.ToString("N")
        Dim manual = NewChannel(manualName, manualSong)
        Dim player = OpenPlayers().Single()
        Assert.True(WaitFor(Function() Plays(zone).Count >= 1, 30), "the zone did not start")

        ' The channel button lists the channels; a click on one opens the time buttons.
        player.btnSelectChannel.PerformClick()
        Dim setList = CType(GetType(ZonePlayer).GetProperty("iGridSetList", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(player), TenTec.Windows.iGridLib.iGrid)
        Dim row As Integer = Enumerable.Range(0, setList.Rows.Count).Single(Function(i) CType(setList.Cells(i, "Id").Value, Guid) = manual)
        ClickCell(setList, row, 1)
        Dim clicked As Date = Date.Now
        player.Button15Minutes.PerformClick()

        ' The zone leaves its schedule for the chosen channel until 15 minutes from now.
        Assert.True(WaitFor(Function() player.lblSetTitle.Text.StartsWith(manualName & " until "), 10), player.lblSetTitle.Text)
        Dim expiry = TimeSpan.Parse(player.lblSetTitle.Text.Substring(manualName.Length + 7))
        Dim expected = clicked.AddMinutes(15).TimeOfDay
        Assert.InRange(Math.Abs((expiry - expected).TotalSeconds) Mod 86400, 0, 3)
        Assert.True(WaitFor(Function() Plays(zone).Last().Item1 = manualSong, 10), "the manual channel's song did not play")
    End Sub

    <Fact>
    Public Sub ExactTimeEventDueNowPlaysAndDucksTheMusic()
        Dim zone = NewZone(1)
        Schedule(zone, NewChannel("Lobby " & zone.ToString("N"), NewSong("First Song", 1.5), NewSong("Second Song", 1.5)))
        ' A quiet announcement, 20 dB under the music; the event holds the music 30 dB down while it
        ' plays, so the zone's level meter shows the announcement alone.
        Dim message = NewAnnouncement()
        Dim player = OpenPlayers().Single()
        Assert.True(WaitFor(Function() Plays(zone).Count >= 1 AndAlso player.PeakMeterLeft.ValueDB > -10, 30), "the music did not start")

        ' Events are due on a whole second.
        Dim due As Date = Date.Now.AddSeconds(3)
        due = due.AddTicks(-(due.Ticks Mod TimeSpan.TicksPerSecond))
        Exec("INSERT INTO exact_timed_events (id, name, fk_zone_id, fk_message_id, event_time, background_fade_dB, pad_message_seconds, day_of_week) VALUES (@Id, 'Opening', @Zone, @Message, @Time, -30, 0.5, @Day)",
             "@Id", Guid.NewGuid(), "@Zone", zone, "@Message", message, "@Time", due.ToString("HH:mm:ss"), "@Day", CInt(due.DayOfWeek))
        ' The list is reloaded every 10 s; here sooner.
        player.tmrReloadExactList.Interval = 500

        ' From the pad after the due second the announcement plays over the held-down music...
        Assert.True(WaitFor(Function() Date.Now > due.AddSeconds(1.0), 10))
        Assert.InRange(LoudestLevel(player, 0.9), -40, -12)
        ' ...and the music comes back at full level once it has ended.
        Assert.True(WaitFor(Function() player.PeakMeterLeft.ValueDB > -10, 5), "the music did not come back")
    End Sub

    <Fact>
    Public Sub ExactTimeItemTheMixerRefusesLeavesTheNextOnePlaying()
        Dim zone = NewZone(1)
        Schedule(zone, NewChannel("Lobby " & zone.ToString("N"), NewSong("First Song", 3), NewSong("Second Song", 3)))
        Dim message = NewAnnouncement()
        Dim player = OpenPlayers().Single()
        Assert.True(WaitFor(Function() Plays(zone).Count >= 1 AndAlso player.PeakMeterLeft.ValueDB > -10, 30), "the music did not start")
        Dim playNow = Sub() GetType(ZonePlayer).GetMethod("PlayExactItemNow", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(player,
                          {NonMusicItems.Select_Message(message), New Database.Model.ExactTimedEvent With {.fk_message_id = message, .background_fade_dB = -30, .pad_message_seconds = 0.5}})

        ' The zone's mixer is gone for a moment, so it refuses the first item.
        Dim mixer = GetType(ZonePlayer).GetField("_outputMixerHandle", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim handle = mixer.GetValue(player)
        mixer.SetValue(player, 0)
        playNow()
        mixer.SetValue(player, handle)

        ' The next one, a second later, plays over the held-down music.
        WaitFor(Function() False, 1.0)
        playNow()
        WaitFor(Function() False, 1.0)
        Assert.InRange(LoudestLevel(player, 0.9), -40, -12)
    End Sub

    <Fact>
    Public Sub ImportedCommercialGoesToTheTopOfThePlaylistAndIsWithdrawn()
        Dim zone = NewZone(1)
        Schedule(zone, NewChannel("Lobby " & zone.ToString("N"), NewSong("First Song", 3), NewSong("Second Song", 3)))
        Dim category As Guid = Guid.NewGuid()
        Exec("INSERT INTO message_categories (Id, Name) VALUES (@Id, 'Imports')", "@Id", category)
        Dim player = OpenPlayers().Single()
        Assert.True(WaitFor(Function() Plays(zone).Count >= 1 AndAlso Not player.UltraProgressScheduling.Visible AndAlso player.IGridPlaylist.Rows.Count > 4, 30), "the zone did not start")

        ' The folder monitor finds the commercial's description beside its audio.
        Dim importFolder As String = Path.Combine(_folder, "import")
        Directory.CreateDirectory(importFolder)
        File.Move(MakeWav("advert.wav", 1, 0.5), Path.Combine(importFolder, "advert.wav"))
        Dim monitor As New Import.MonitorFolder With {.FolderPath = importFolder, .AudioFolder = _folder, .ImportCategory = category, .DatabaseConnectionString = _fixture.ConnectionString}
        Dim importFile = Sub(enabled As Boolean)
                             Dim description As String = Path.Combine(importFolder, "advert.mxf")
                             File.WriteAllText(description, "{""AudioFilename"":""advert.wav"",""Enabled"":" & enabled.ToString().ToLower() & ",""Title"":""Advert"",""StartTime"":""00:00"",""EndTime"":""23:59"",""Monday"":true,""Tuesday"":true,""Wednesday"":true,""Thursday"":true,""Friday"":true,""Saturday"":true,""Sunday"":true}")
                             GetType(Import.MonitorFolder).GetMethod("ImportFile", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(monitor, {description})
                         End Sub

        importFile(True)
        Assert.Equal("Advert", PlaylistTitles(player)(0))
        Assert.Equal("Message", player.IGridPlaylist.Cells(0, "Type").Value)

        importFile(False)
        Assert.DoesNotContain("Advert", PlaylistTitles(player))
    End Sub

    <Fact>
    Public Sub CommercialForOneZoneGoesToThatZoneOnly()
        TestLicence.Accept(2)
        Dim zone1 = NewZone(1), zone2 = NewZone(2)
        Dim category As Guid = Guid.NewGuid(), audio As String = "advert-" & zone2.ToString("N") & ".wav"
        Exec("INSERT INTO message_categories (Id, Name) VALUES (@Id, 'Imports')", "@Id", category)
        Exec("INSERT INTO messages (Id, fk_message_categories_id, Title, AudioFilename, CueMarkerStart, CueMarkerMix) VALUES (@Id, @Category, 'Advert', @File, 0, 1)",
             "@Id", Guid.NewGuid(), "@Category", category, "@File", audio)
        Dim players = OpenPlayers()

        _players.Insert_Commercial_To_Top(zone2, audio)

        Assert.Equal("Advert", PlaylistTitles(players.Single(Function(p) p.ZoneId = zone2))(0))
        Assert.DoesNotContain("Advert", PlaylistTitles(players.Single(Function(p) p.ZoneId = zone1)))
    End Sub

    <Fact>
    Public Sub ChannelListShowsOneClickableRowPerChannel()
        Dim zone = NewZone(1)
        Schedule(zone, NewChannel("Lobby " & zone.ToString("N"), NewSong("Lobby Song", 1.5)))
        Dim player = OpenPlayers().Single()
        player.btnSelectChannel.PerformClick()

        Dim setList = CType(GetType(ZonePlayer).GetProperty("iGridSetList", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(player), iGrid)
        Assert.Equal(Rows("SELECT Id FROM channel WHERE Id > '00000000-0000-0000-0000-000000000000'").Rows.Count, setList.Rows.Count)
        ' The rows the list has room for lie inside the drop-down, and a click on one picks its channel.
        Dim view = setList.Controls.OfType(Of DataGridView)().Single()
        Dim popup = setList.Parent.RectangleToScreen(setList.Parent.ClientRectangle)
        Dim centre As Drawing.Point
        For i As Integer = 0 To view.DisplayedRowCount(False) - 1
            Dim cell = view.GetCellDisplayRectangle(1, i, False)
            centre = New Drawing.Point(cell.X + cell.Width \ 2, cell.Y + cell.Height \ 2)
            Assert.True(popup.Contains(view.PointToScreen(centre)), $"row {i} is outside the list")
        Next
        Dim press As New MouseEventArgs(MouseButtons.Left, 1, centre.X, centre.Y, 0)
        For Each handler In {"OnMouseDown", "OnMouseClick", "OnMouseUp"}
            GetType(DataGridView).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(view, {press})
        Next
        Assert.Equal(CStr(setList.Cells(view.DisplayedRowCount(False) - 1, "Name").Value), player.lblSetTitle.Text)
    End Sub

    <Fact>
    Public Sub ConditionWithNoMusicItemToTestOrNoContainsArgumentDoesNotApply()
        Dim player As New ZonePlayer
        Dim category As Guid? = Guid.NewGuid()
        ' A song, then a message on the next song's artist with no song after it, then a message
        ' on whether the song before's title contains an argument that was never given.
        GetType(ZonePlayer).GetField("_playlist", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(player, New List(Of Database.Models.WheelSpoke) From {
            New Database.Models.WheelSpoke With {.fk_message_categories_id = Guid.Empty, .Title = "Love Song", .Artist1 = "Band"},
            New Database.Models.WheelSpoke With {.fk_message_categories_id = category, .ConditionColumn = "Artist 1", .ConditionOperator = 0S, .ConditionArgs = "Band", .ConditionPrevious = False},
            New Database.Models.WheelSpoke With {.fk_message_categories_id = category, .ConditionColumn = "Title", .ConditionOperator = 4S, .ConditionPrevious = True}})
        Dim evaluate = GetType(ZonePlayer).GetMethod("EvaluateContent", BindingFlags.Instance Or BindingFlags.NonPublic)

        Assert.False(CBool(evaluate.Invoke(player, {1})))
        Assert.False(CBool(evaluate.Invoke(player, {2})))
    End Sub

    <Fact>
    Public Sub ZoneOnAnEmptyChannelReportsItsErrorWithoutTheLongWait()
        Dim zone = NewZone(1)
        ' The library has songs, none of them in the zone's channel.
        NewChannel("Lobby " & zone.ToString("N"), NewSong("Lobby Song", 1.5))
        Schedule(zone, NewChannel("Empty " & zone.ToString("N")))
        Dim player = OpenPlayers().Single()
        Assert.True(WaitFor(Function() player.UltraProgressScheduling.Visible, 10), "scheduling did not start")

        ' Each position's engine error ends its wait at once, where a missed one waits 30 s.
        Assert.True(WaitFor(Function() Not player.UltraProgressScheduling.Visible, 10), "the scheduling bar stayed up")
    End Sub

End Class
