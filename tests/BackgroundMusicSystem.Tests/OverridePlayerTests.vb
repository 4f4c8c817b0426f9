Partial Public Class ZonePlayerTests

    ''' <summary>Answers the next dialog of this kind the program opens, from a timer its message loop runs.</summary>
    Private Shared Sub Answer(Of T As Form)(answerIt As Action(Of T))
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim dialog = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                   If dialog Is Nothing Then Return
                                   timer.Stop()
                                   answerIt(dialog)
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>A press and release of the left mouse button where the pointer is, as a person's hand gives it.</summary>
    Private Shared Sub ClickMouse()
        Dim display = XOpenDisplay(IntPtr.Zero)
        XTestFakeButtonEvent(display, 1, True, IntPtr.Zero)
        XTestFakeButtonEvent(display, 1, False, IntPtr.Zero)
        XCloseDisplay(display)
    End Sub
    <Runtime.InteropServices.DllImport("libX11.so.6")> Private Shared Function XOpenDisplay(name As IntPtr) As IntPtr
    End Function
    <Runtime.InteropServices.DllImport("libXtst.so.6")> Private Shared Function XTestFakeButtonEvent(display As IntPtr, button As Integer, press As Boolean, delay As IntPtr) As Integer
    End Function
    <Runtime.InteropServices.DllImport("libX11.so.6")> Private Shared Function XCloseDisplay(display As IntPtr) As Integer
    End Function

    ''' <summary>An override playlist of these songs, in this order.</summary>
    Private Function NewOverridePlaylist(name As String, ParamArray songs As Guid()) As Guid
        Dim playlist As Guid = Guid.NewGuid()
        Exec("INSERT INTO override_channel (Id, Name) VALUES (@Id, @Name)", "@Id", playlist, "@Name", name)
        For position As Integer = 0 To songs.Length - 1
            Exec("INSERT INTO override_channel_songs (id, fk_override_channel_id, fk_song_id, position) VALUES (@Id, @Playlist, @Song, @Position)",
                 "@Id", Guid.NewGuid(), "@Playlist", playlist, "@Song", songs(position), "@Position", position)
        Next
        Return playlist
    End Function

    ''' <summary>Opens the override player and launches the playlist on the zone.</summary>
    Private Shared Function LaunchOverride(playlist As Guid, zone As Guid) As frmOverridePlayer
        Dim overridePlayer As New frmOverridePlayer
        overridePlayer.Show()
        overridePlayer.UltraComboChannels.Value = playlist
        For Each row As TenTec.Windows.iGridLib.iGRow In overridePlayer.iGridZones.Rows
            row.Selected = CType(row.Cells("ID").Value, Guid) = zone
        Next
        overridePlayer.btnLaunch.PerformClick()
        Return overridePlayer
    End Function

    <Fact>
    Public Sub OverrideLaunchedOnOneZoneFadesItAndPlaysItsList()
        Dim zone = NewZone(1)
        Schedule(zone, NewChannel("Lobby " & zone.ToString("N"), NewSong("First Song", 1.5), NewSong("Second Song", 1.5)))
        Dim overrideSongs = {NewSong("Fire Drill " & zone.ToString("N"), 2, peak:=0.1), NewSong("All Clear " & zone.ToString("N"), 2, peak:=0.1)}
        ' The zone players, which the override player finds as the main window's player form.
        Dim player = OpenPlayers().Single()
        Dim main = BackgroundMusicSystem.My.MyProject.Forms.frmMDI
        Try
            GetType(frmMDI).GetField("_frmZonePlayer", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(main, _players)
            Assert.True(WaitFor(Function() Plays(zone).Count >= 1 AndAlso player.PeakMeterLeft.ValueDB > -10, 30), "the zone did not start")

            Dim overridePlayer As New frmOverridePlayer
            overridePlayer.Show()
            ' A new override playlist...
            Dim name As String = "Evacuation " & zone.ToString("N")
            Answer(Of DialogAddNewOverride)(Sub(dialog)
                                                 dialog.TextBoxName.Text = name
                                                 dialog.OK_Button.PerformClick()
                                             End Sub)
            overridePlayer.btnCreateNewPlaylist.PerformClick()
            Dim playlist As Guid
            Using con As New SqlConnection(_fixture.ConnectionString)
                con.Open()
                Using cmd As New SqlCommand("SELECT Id FROM override_channel WHERE Name = @Name", con)
                    cmd.Parameters.AddWithValue("@Name", name)
                    playlist = CType(cmd.ExecuteScalar(), Guid)
                End Using
            End Using
            overridePlayer.UltraComboChannels.Value = playlist
            ' ...with two songs chosen from the library.
            Answer(Of DialogPopupLibrary)(Sub(dialog)
                                              For i As Integer = 0 To dialog.IGrid1.Rows.Count - 1
                                                  If overrideSongs.Contains(CType(dialog.IGrid1.Cells(i, "Id").Value, Guid)) Then dialog.IGrid1.Rows(i).Selected = True
                                              Next
                                              dialog.OK_Button.PerformClick()
                                          End Sub)
            overridePlayer.btnAddSong.PerformClick()
            Assert.Equal(2, overridePlayer.IGrid1.Rows.Count)

            ' Launched on this zone.
            For Each row As TenTec.Windows.iGridLib.iGRow In overridePlayer.iGridZones.Rows
                row.Selected = CType(row.Cells("ID").Value, Guid) = zone
            Next
            overridePlayer.btnLaunch.PerformClick()
            Dim launched As Date = Date.Now

            ' The zone's music fades away in 3 s and the override's quieter songs play in it, one after
            ' the other.
            Assert.Equal("INFO: Override player active!", player.ProgressBarAudio.Text)
            Assert.True(WaitFor(Function() overridePlayer.IGrid1.Rows(1).CellStyle.BackColor = Drawing.Color.Red AndAlso Date.Now > launched.AddSeconds(3.2), 10), "the second song did not play")
            Assert.InRange(player.PeakMeterLeft.ValueDB, -24, -16)
            ' At the end of the list the override closes and the zone's own music comes back.
            Dim playsBefore As Integer = Plays(zone).Count
            Assert.True(WaitFor(Function() overridePlayer.IsDisposed OrElse Not overridePlayer.Visible, 10), "the override did not end")
            Assert.True(WaitFor(Function() Plays(zone).Count > playsBefore AndAlso player.PeakMeterLeft.ValueDB > -10, 10), "the zone's music did not come back")
        Finally
            ' The main window's next use starts afresh.
            main.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' A song whose file is missing, met at a crossfade, is skipped without cutting off the song
    ''' that is fading out.
    ''' </summary>
    <Fact>
    Public Sub MissingSongAtACrossfadeLeavesTheFadingSongPlaying()
        Dim zone = NewZone(1)
        Schedule(zone, NewChannel("Lobby " & zone.ToString("N"), NewSong("First Song", 3), NewSong("Second Song", 3)))
        Dim missing = NewSong("Gone", 2)
        IO.File.Delete(Path.Combine(_folder, missing.ToString("N") & ".wav"))
        Dim playlist = NewOverridePlaylist("Alarm " & zone.ToString("N"), NewSong("Alarm", 3, mix:=1, peak:=0.1), missing, NewSong("All Clear", 6, peak:=0.1))
        Dim player = OpenPlayers().Single()
        Dim main = BackgroundMusicSystem.My.MyProject.Forms.frmMDI
        Try
            GetType(frmMDI).GetField("_frmZonePlayer", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(main, _players)
            Assert.True(WaitFor(Function() Plays(zone).Count >= 1, 30), "the zone did not start")
            Dim overridePlayer = LaunchOverride(playlist, zone)
            Dim first As Integer = CType(GetType(frmOverridePlayer).GetField("lOutputHandle", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(overridePlayer), Integer())(0)

            ' At its mix point (1 s) the first song fades out over 2 s while the third starts.
            Assert.True(WaitFor(Function() overridePlayer.IGrid1.Rows(2).CellStyle.BackColor = Drawing.Color.Red, 5), "the third song did not start")
            Assert.Equal(Un4seen.Bass.BASSActive.BASS_ACTIVE_PLAYING, Un4seen.Bass.Bass.BASS_ChannelIsActive(first))

            overridePlayer.btnLaunch.PerformClick()
            Assert.True(WaitFor(Function() overridePlayer.IsDisposed OrElse Not overridePlayer.Visible, 10), "the override did not close")
        Finally
            main.Dispose()
        End Try
    End Sub

    ''' <summary>A playlist row dropped on the grid's header leaves the playlist as it was.</summary>
    <Fact>
    Public Sub PlaylistRowDroppedOnTheHeaderLeavesTheList()
        Dim songs = {NewSong("Drill", 1), NewSong("All Clear", 1)}
        Dim playlist = NewOverridePlaylist("Drill " & Guid.NewGuid().ToString("N"), songs)
        Dim main = BackgroundMusicSystem.My.MyProject.Forms.frmMDI
        Using overridePlayer As New frmOverridePlayer
            overridePlayer.Show()
            overridePlayer.UltraComboChannels.Value = playlist
            Dim grid = overridePlayer.IGrid1
            Dim header = grid.PointToScreen(New Drawing.Point(10, 2))
            Dim dragged As New DataObject(songs(1))
            CallPrivate(grid, "OnDragOver", New DragEventArgs(dragged, 0, header.X, header.Y, DragDropEffects.Copy, DragDropEffects.None))
            CallPrivate(grid, "OnDragDrop", New DragEventArgs(dragged, 0, header.X, header.Y, DragDropEffects.Copy, DragDropEffects.Copy))

            Assert.Equal(2, grid.Rows.Count)
            Assert.Equal(2, Rows("SELECT id FROM override_channel_songs WHERE fk_override_channel_id = @Id", "@Id", playlist).Rows.Count)
        End Using
        main.Dispose()
    End Sub

    ''' <summary>
    ''' A playlist row dragged below the last one moves there, also when the drop on the rows arrives after
    ''' DoDragDrop has returned, as it can under Mono: each song stays once, in the new order. A drag given
    ''' up off the rows, or over them with its DragLeave arriving after DoDragDrop, leaves the list as stored.
    ''' </summary>
    <Fact>
    Public Sub PlaylistRowDragMovesTheSongWhenTheDropComesLate()
        Dim songs = {NewSong("Alpha", 1), NewSong("Bravo", 1), NewSong("Charlie", 1)}
        Dim playlist = NewOverridePlaylist("Drill " & Guid.NewGuid().ToString("N"), songs)
        Dim main = BackgroundMusicSystem.My.MyProject.Forms.frmMDI
        Using overridePlayer As New frmOverridePlayer
            overridePlayer.Show()
            overridePlayer.UltraComboChannels.Value = playlist
            Dim grid = overridePlayer.IGrid1
            Dim dragged As New DataObject(songs(0))
            Dim below As Drawing.Point, overRows As Boolean
            ' In DoDragDrop's loop the pointer was last over the gap below the last row, or off the rows,
            ' and the mouse button goes up over a label, so DoDragDrop returns before any drop.
            Cursor.Position = overridePlayer.UltraLabel1.PointToScreen(New Drawing.Point(5, 5))
            WaitFor(Function() False, 0.3)
            Dim endDrag = Sub(form As frmOverridePlayer)
                              Dim last = grid.Rows(grid.Rows.Count - 1)
                              below = grid.PointToScreen(New Drawing.Point(10, last.Y + last.Height - 2))
                              If overRows Then
                                  CallPrivate(grid, "OnDragOver", New DragEventArgs(dragged, 0, below.X, below.Y, DragDropEffects.Copy, DragDropEffects.None))
                              Else
                                  CallPrivate(grid, "OnDragLeave", EventArgs.Empty)
                              End If
                              ClickMouse()
                          End Sub
            ' Alpha's row pressed and moved starts a drag.
            Dim dragAlpha = Sub()
                                Dim ended As Boolean
                                grid.BeginInvoke(Sub()
                                                     Answer(endDrag)
                                                     Dim alpha As New Drawing.Point(10, grid.Rows(0).Y + 2)
                                                     CallPrivate(grid, "View_BeforeMouseDown", Nothing, New MouseEventArgs(MouseButtons.Left, 1, alpha.X, alpha.Y, 0))
                                                     CallPrivate(grid, "View_MouseMove", Nothing, New MouseEventArgs(MouseButtons.Left, 0, alpha.X, alpha.Y + 20, 0))
                                                     ended = True
                                                 End Sub)
                                Assert.True(WaitFor(Function() ended, 10), "the drag did not end")
                            End Sub
            Dim gridSongs = Function() grid.Rows.Cast(Of iGRow)().Select(Function(row) CType(row.Cells("songId").Value, Guid))

            dragAlpha()
            Assert.Equal(songs, gridSongs())

            overRows = True
            dragAlpha()
            ' Its DragLeave comes after DoDragDrop has returned.
            CallPrivate(grid, "OnDragLeave", EventArgs.Empty)
            Assert.Equal(songs, gridSongs())

            dragAlpha()
            ' Its drop on the rows comes after DoDragDrop has returned.
            CallPrivate(grid, "OnDragDrop", New DragEventArgs(dragged, 0, below.X, below.Y, DragDropEffects.Copy, DragDropEffects.Copy))
            Dim order = {songs(1), songs(2), songs(0)}
            Assert.Equal(order, gridSongs())
            Assert.Equal(order, Rows("SELECT fk_song_id FROM override_channel_songs WHERE fk_override_channel_id = @Id ORDER BY position", "@Id", playlist).Rows.Cast(Of DataRow)().Select(Function(row) CType(row(0), Guid)))
        End Using
        main.Dispose()
    End Sub

    ''' <summary>
    ''' Stopping the override brings the zone's music back at once; the song that was faded under the
    ''' override ends unheard and starts nothing, so the zone plays one song at a time again.
    ''' </summary>
    <Fact>
    Public Sub StoppedOverrideBringsTheZoneBackOneSongAtATime()
        Dim zone = NewZone(1)
        Schedule(zone, NewChannel("Lobby " & zone.ToString("N"), NewSong("First Song", 3), NewSong("Second Song", 3)))
        Dim playlist = NewOverridePlaylist("Alarm " & zone.ToString("N"), NewSong("Alarm 0", 3, peak:=0.1), NewSong("Alarm 1", 3, peak:=0.1))
        Dim player = OpenPlayers().Single()
        Dim main = BackgroundMusicSystem.My.MyProject.Forms.frmMDI
        Try
            GetType(frmMDI).GetField("_frmZonePlayer", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(main, _players)
            Assert.True(WaitFor(Function() Plays(zone).Count >= 1, 30), "the zone did not start")
            ' Launch and stop also hand the zones to the message-queue server when one is set.
            BackgroundMusicSystem.My.MySettings.Default.QueueServer = "127.0.0.1:5672"
            Dim overridePlayer = LaunchOverride(playlist, zone)
            Assert.Equal("INFO: Override player active!", player.ProgressBarAudio.Text)
            WaitFor(Function() False, 1)

            overridePlayer.btnLaunch.PerformClick()
            Dim stopped As Date = Date.Now

            Assert.True(WaitFor(Function() Plays(zone).Where(Function(p) p.Item2 > stopped.AddSeconds(-0.5)).Count() >= 2, 10), "the zone's music did not come back")
            Dim resumed = Plays(zone).Where(Function(p) p.Item2 > stopped.AddSeconds(-0.5)).ToList()
            Assert.InRange((resumed(1).Item2 - resumed(0).Item2).TotalSeconds, 2.7, 4)
            Assert.True(WaitFor(Function() overridePlayer.IsDisposed OrElse Not overridePlayer.Visible, 5), "the override did not close")
        Finally
            BackgroundMusicSystem.My.MySettings.Default.QueueServer = ""
            main.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Stopped during its last song, the override closes once: the end of its list, reached while
    ''' it fades, and the end of the fade each close it, and the later one finds it closed.
    ''' </summary>
    <Fact>
    Public Sub OverrideStoppedInItsLastSongClosesOnce()
        Dim zone = NewZone(1)
        Schedule(zone, NewChannel("Lobby " & zone.ToString("N"), NewSong("First Song", 3), NewSong("Second Song", 3)))
        Dim playlist = NewOverridePlaylist("Alarm " & zone.ToString("N"), NewSong("Alarm", 2, peak:=0.1))
        Dim player = OpenPlayers().Single()
        Dim main = BackgroundMusicSystem.My.MyProject.Forms.frmMDI
        Try
            GetType(frmMDI).GetField("_frmZonePlayer", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(main, _players)
            Assert.True(WaitFor(Function() Plays(zone).Count >= 1, 30), "the zone did not start")
            Dim overridePlayer = LaunchOverride(playlist, zone)
            WaitFor(Function() False, 1)

            ' The song ends 1 s into the stop's 3.8 s fade; the list's end closes the form 3 s later.
            overridePlayer.btnLaunch.PerformClick()
            Assert.True(WaitFor(Function() overridePlayer.IsDisposed OrElse Not overridePlayer.Visible, 10), "the override did not close")
            Dim playsBefore As Integer = Plays(zone).Count
            Assert.True(WaitFor(Function() Plays(zone).Count >= playsBefore + 2, 10), "the zone's music did not play on")
        Finally
            main.Dispose()
        End Try
    End Sub

End Class
