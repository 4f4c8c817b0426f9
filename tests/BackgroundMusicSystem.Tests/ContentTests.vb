''' <summary>
''' What the content jobs' tests share: WAV files they make, answers for the modal dialogs the
''' program opens (file dialogs, message boxes, its own dialogs), and plain SQL for setting up rows
''' no job of the program writes (zones).
''' </summary>
Friend Module ContentTestSupport

    ''' <summary>
    ''' A 16-bit stereo PCM WAV: a quarter second of silence, a tone, and a quarter second of
    ''' silence, so cue points and gain have something to find.
    ''' </summary>
    Function MakeWav(path As String, seconds As Double) As String
        Const rate As Integer = 44100
        Dim frames As Integer = CInt(rate * seconds)
        Using w As New BinaryWriter(File.Create(path))
            w.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : w.Write(36 + frames * 4) : w.Write(Text.Encoding.ASCII.GetBytes("WAVE"))
            w.Write(Text.Encoding.ASCII.GetBytes("fmt ")) : w.Write(16) : w.Write(CShort(1)) : w.Write(CShort(2))
            w.Write(rate) : w.Write(rate * 4) : w.Write(CShort(4)) : w.Write(CShort(16))
            w.Write(Text.Encoding.ASCII.GetBytes("data")) : w.Write(frames * 4)
            For i As Integer = 0 To frames - 1
                Dim t As Double = i / rate
                Dim s As Short = If(t < 0.25 OrElse t > seconds - 0.25, 0S, CShort(Math.Sin(2 * Math.PI * 440 * t) * 12000))
                w.Write(s) : w.Write(s)
            Next
        End Using
        Return path
    End Function

    Function NewFolder(name As String) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "bms-" & name & "-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Function Exec(sql As String, ParamArray args() As Object) As Integer
        Using con As New SqlConnection
            Assert.True(DatabaseConnection.Open_Database_Connection(con))
            Using cmd As New SqlCommand(sql, con)
                For i As Integer = 0 To args.Length - 1 Step 2
                    cmd.Parameters.AddWithValue(CStr(args(i)), args(i + 1))
                Next
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    Function Rows(sql As String, ParamArray args() As Object) As DataTable
        Using con As New SqlConnection
            Assert.True(DatabaseConnection.Open_Database_Connection(con))
            Using cmd As New SqlCommand(sql, con)
                If sql.IndexOf(" "c) < 0 Then cmd.CommandType = CommandType.StoredProcedure
                For i As Integer = 0 To args.Length - 1 Step 2
                    cmd.Parameters.AddWithValue(CStr(args(i)), args(i + 1))
                Next
                Dim table As New DataTable
                Using reader = cmd.ExecuteReader()
                    table.Load(reader)
                End Using
                Return table
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A zone of this workstation (Machine_Configuration.Machine_Name), named after its number.
    ''' </summary>
    Function NewZone(number As Integer) As Guid
        Dim id As Guid = Guid.NewGuid()
        Exec("INSERT INTO zones (Id, fk_machine_id, Zone_Number, Name) VALUES (@Id, (SELECT Id FROM machines WHERE Name = @Machine), @Number, @Name)",
             "@Id", id, "@Machine", Machine_Configuration.Machine_Name, "@Number", number, "@Name", "Zone " & number)
        Return id
    End Function

    ''' <summary>
    ''' A zone of this machine's own, so each test reads back only what it wrote.
    ''' </summary>
    Function NewZone(number As Integer, name As String) As Guid
        Dim id As Guid = Guid.NewGuid()
        Exec("INSERT INTO zones (Id, Zone_Number, Name) VALUES (@Id, @Number, @Name)", "@Id", id, "@Number", number, "@Name", name)
        Return id
    End Function

    Function CallPrivate(target As Object, name As String, ParamArray args() As Object) As Object
        Dim method = target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        Try
            Return method.Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Sub Pump(milliseconds As Integer)
        Dim until As Date = Date.Now.AddMilliseconds(milliseconds)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Date.Now < until
    End Sub

    ''' <summary>Chooses a file in a file dialog the program has open, as a person would.</summary>
    Function ChooseFile(dialog As FileDialog, fileName As String) As Action(Of Form)
        Return Sub(form)
                   Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
                   CType(GetType(FileDialog).GetField("fileNameComboBox", flags).GetValue(dialog), ComboBox).Text = fileName
                   CType(GetType(FileDialog).GetField("openSaveButton", flags).GetValue(dialog), Button).PerformClick()
               End Sub
    End Function

    ''' <summary>Presses the button with this caption ("Yes", "OK") in the dialog.</summary>
    Function Press(caption As String) As Action(Of Form)
        Return Sub(form) FindButton(form, caption).PerformClick()
    End Function

    Function FindButton(parent As Control, caption As String) As Button
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = caption Then Return CType(c, Button)
            Dim inner = FindButton(c, caption)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>Types text into the program's input box and presses OK.</summary>
    Function Answer(text As String) As Action(Of Form)
        Return Sub(form)
                   form.Controls.OfType(Of TextBox)().First().Text = text
                   FindButton(form, "OK").PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' Types into the iGrid's cell editor and commits, as a person editing the cell would; the grid
    ''' raises its edit events (BeforeCommitEdit, AfterCommitEdit) to the form.
    ''' </summary>
    Sub EditCell(grid As iGrid, rowIndex As Integer, colKey As String, text As String)
        grid.SetCurCell(rowIndex, colKey)
        grid.RequestEditCurCell()
        Dim editor = AllControls(grid).OfType(Of TextBox)().First(Function(t) t.Visible)
        editor.Text = text
        grid.CommitEditCurCell()
    End Sub

    ''' <summary>Clicks a cell of the iGrid as a person does; the grid raises its CellClick to the form.</summary>
    Sub ClickCell(grid As iGrid, rowIndex As Integer, colIndex As Integer)
        Dim click As New DataGridViewCellMouseEventArgs(colIndex, rowIndex, 5, 5, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        GetType(DataGridView).GetMethod("OnCellMouseClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid.Controls.OfType(Of DataGridView)().Single(), {click})
    End Sub

    Function AllControls(parent As Control) As IEnumerable(Of Control)
        Dim found As New List(Of Control)
        For Each c As Control In parent.Controls
            found.Add(c)
            found.AddRange(AllControls(c))
        Next
        Return found
    End Function


    ''' <summary>
    ''' A song row as the library holds it after an import (the columns not given take their
    ''' defaults: every day, all day, all year).
    ''' </summary>
    Function AddSong(title As String, artist As String) As Guid
        Dim id As Guid = Guid.NewGuid()
        Exec("INSERT INTO songs (Id, Title, Artist1, AudioFilename, CueMarkerStart, CueMarkerMix) VALUES (@Id, @Title, @Artist, @File, 0, 180)",
             "@Id", id, "@Title", title, "@Artist", artist, "@File", title & ".wav")
        Return id
    End Function

    ''' <summary>Ticks the list item (channel or characteristic) with this Id in the song editor.</summary>
    Sub Tick(list As CheckedListBox, id As Guid)
        For i As Integer = 0 To list.Items.Count - 1
            If CType(list.Items(i), KeyValuePair(Of Guid, String)).Key = id Then list.SetItemChecked(i, True)
        Next
    End Sub

    ''' <summary>The song editor's box for today's weekday.</summary>
    Function TodayBox(editor As AudioEditor) As CheckBox
        Return {editor.CheckSunday, editor.CheckMonday, editor.CheckTuesday, editor.CheckWednesday,
                editor.CheckThursday, editor.CheckFriday, editor.CheckSaturday}(Today.DayOfWeek)
    End Function

    ''' <summary>
    ''' Runs the schedule engine for one zone and channel as a zone player does, for this many tracks,
    ''' and returns the songs it scheduled in order.
    ''' </summary>
    Function Schedule(zoneId As Guid, channelId As Guid, tracks As Integer) As List(Of Guid)
        Dim picks As New List(Of Guid)
        Dim errors As New List(Of Integer)
        Using finished As New Threading.ManualResetEventSlim(False), engine As New Scheduler.ScheduleEngine(zoneId)
            AddHandler engine.SongScheduled, Sub(id) picks.Add(id)
            AddHandler engine.SchedulingError, Sub(number, text) errors.Add(number)
            AddHandler engine.SchedulingFinished, Sub() finished.Set()
            engine.ScheduleCount = tracks
            engine.ScheduleBaseDateTime = Now
            engine.ExistingSongList = New List(Of Guid)
            engine.ChannelId = channelId
            engine.StartScheduling()
            Assert.True(finished.Wait(TimeSpan.FromSeconds(60)), "the schedule engine did not finish")
        End Using
        Assert.Empty(errors)
        Return picks
    End Function

End Module

''' <summary>
''' Answers, in turn, the modal dialogs that open while it is in use: each answer is given the next
''' dialog shown, from a timer that the dialog's own message loop runs.
''' </summary>
Friend Class ModalAnswers
    Implements IDisposable

    Private ReadOnly _timer As New Timer With {.Interval = 50}
    Private ReadOnly _answers As Queue(Of Action(Of Form))
    Private ReadOnly _answered As New HashSet(Of Form)

    Public Sub New(ParamArray answers() As Action(Of Form))
        _answers = New Queue(Of Action(Of Form))(answers)
        AddHandler _timer.Tick, AddressOf Tick
        _timer.Start()
    End Sub

    Public ReadOnly Property Unanswered As Integer
        Get
            Return _answers.Count
        End Get
    End Property

    Private Sub Tick(sender As Object, e As EventArgs)
        If _answers.Count = 0 Then Return
        Dim dialog = Application.OpenForms.Cast(Of Form)().ToList().LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not _answered.Contains(f))
        If dialog Is Nothing Then Return
        _answered.Add(dialog)
        _answers.Dequeue()(dialog)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop()
        _timer.Dispose()
    End Sub

End Class

<Collection("Database")>
Public Class ContentTests
    Implements IDisposable

    Private ReadOnly _audioFolder As String
    Private ReadOnly _sourceFolder As String

    Public Sub New(fixture As DatabaseFixture)
        TestLicence.Accept(1)
        _audioFolder = NewFolder("audio")
        _sourceFolder = NewFolder("source")
        Global.BackgroundMusicSystem.My.MySettings.Default.updateBaseDirectory = _audioFolder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each folder In {_audioFolder, _sourceFolder}
            Try
                Directory.Delete(folder, True)
            Catch ex As IOException
            End Try
        Next
    End Sub

    <Fact>
    Public Sub AddedSongFileIsFoundInView_SongsAndIsNotAddedTwice()
        Dim wav = MakeWav(Path.Combine(_sourceFolder, "Harbour Lights - The Tide Vol. 2.wav"), 1)
        ' The main window starts the audio engine before any library opens.
        CommonAudioFunctions.Init_Audio_Engine()

        Using library As New AudioLibrary
            library.Show()
            ' "Add file" twice with the same file: the second is found in the library and skipped.
            For attempt = 1 To 2
                Using answers As New ModalAnswers(ChooseFile(library.OpenFileDialogImport, wav))
                    library.ToolStripButton2.PerformClick()
                    Assert.Equal(0, answers.Unanswered)
                End Using
            Next

            Dim found = Rows("View_Songs", "@searchValue", "Harbour Lights")
            Assert.Equal(1, found.Rows.Count)
            ' An untagged file's name is read as "artist - title".
            Assert.Equal("Harbour Lights", found.Rows(0)("Artist1"))
            Assert.Contains(library.IGrid1.Rows.Cast(Of iGRow)(), Function(r) Equals(r.Cells("Title").Value, "The Tide Vol. 2"))
            Assert.True(File.Exists(Path.Combine(_audioFolder, "Harbour Lights - The Tide Vol. 2.wav")))
            ' Cue points and gain come from the file's samples: a quarter second of silence at each end.
            Dim song = Rows("SELECT CueMarkerStart, CueMarkerMix, LevelReference FROM songs WHERE Title = @Title", "@Title", "The Tide Vol. 2").Rows(0)
            Assert.InRange(CDbl(song("CueMarkerStart")), 0.2, 0.3)
            Assert.InRange(CDbl(song("CueMarkerMix")), 0.7, 1.0)
            Assert.InRange(CDbl(song("LevelReference")), 2.5, 3.0)

            ' The scanner's messages reach the library's status bar.
            Using udp As New Net.Sockets.UdpClient
                Dim datagram = Text.Encoding.UTF8.GetBytes("scanner" & vbLf & "3 files")
                udp.Send(datagram, datagram.Length, "127.0.0.1", 45000 + Text.Encoding.UTF8.GetBytes("scanner").Sum(Function(b) CInt(b)) Mod 1000)
            End Using
            Pump(300)
            Assert.Equal("iTunes Sync status: 3 files", library.StatusLabel1.Text)
            library.Close()
        End Using
    End Sub

    <Fact>
    Public Sub AddedFileWhoseNameTheUpdateFolderHoldsIsSkipped()
        ' The update folder holds a file of that name that the library has no row for.
        Dim held As String = Path.Combine(_audioFolder, "Shore - Gulls.wav")
        File.WriteAllText(held, "held")
        Dim wav = MakeWav(Path.Combine(_sourceFolder, "Shore - Gulls.wav"), 1)
        CommonAudioFunctions.Init_Audio_Engine()

        Using library As New AudioLibrary
            library.Show()
            Using answers As New ModalAnswers(ChooseFile(library.OpenFileDialogImport, wav))
                library.ToolStripButton2.PerformClick()
            End Using
            Assert.Equal("held", File.ReadAllText(held))
            Assert.Equal(0, Rows("View_Songs", "@searchValue", "Gulls").Rows.Count)
            library.Close()
        End Using
    End Sub

    <Fact>
    Public Sub MessageAddedWithItsCategoryIsDeletedAgain()
        ' The category is made in the category manager: added, then named in its grid.
        Dim categoryName As String = "Adverts " & Guid.NewGuid().ToString("N").Substring(0, 6)
        Using manager As New NonMusicCategoryManager
            manager.Show()
            manager.ToolStripButtonAdd.PerformClick()
            manager.GridCategories.EditingControl.Text = categoryName
            manager.GridCategories.EndEdit()
            ' A blank name is refused: the category keeps the name it had.
            manager.GridCategories.BeginEdit(True)
            manager.GridCategories.EditingControl.Text = "   "
            manager.GridCategories.EndEdit()
            Assert.Equal(categoryName, manager.GridCategories.CurrentCell.Value)
            manager.Close()
        End Using
        Dim categoryId As Guid = Rows("SELECT Id FROM message_categories WHERE Name = @Name", "@Name", categoryName).Rows(0)("Id")

        Dim wav = MakeWav(Path.Combine(_sourceFolder, "Opening hours.wav"), 1)
        Using library As New MessageLibrary
            library.Show()
            Pump(100)
            Using answers As New ModalAnswers(ChooseFile(library.OpenFileDialogImport, wav),
                                              Sub(dialog)
                                                  Dim categories = CType(dialog, DialogSelectMessageCategory).comboCategory
                                                  categories.SelectedValue = categoryId
                                                  Press("OK")(dialog)
                                              End Sub)
                library.ToolStripButton2.PerformClick()
                Assert.Equal(0, answers.Unanswered)
            End Using

            Dim added = Rows("SELECT Id, fk_message_categories_id, AudioFilename FROM messages WHERE Title = @Title", "@Title", "Opening hours.wav")
            Assert.Equal(1, added.Rows.Count)
            Assert.Equal(categoryId, added.Rows(0)("fk_message_categories_id"))
            Dim messageId As Guid = added.Rows(0)("Id")
            Assert.True(File.Exists(Path.Combine(_audioFolder, CStr(added.Rows(0)("AudioFilename")))))

            ' Delete: the row is selected in the library's grid and the deletion confirmed.
            Dim row = library.IGrid1.Rows.Cast(Of iGRow)().First(Function(r) messageId.Equals(r.Cells("Id").Value))
            row.Selected = True
            Using answers As New ModalAnswers(Press("Yes"))
                CallPrivate(library, "DeleteSelectedMessages")
            End Using

            Assert.Equal(0, Rows("SELECT Id FROM messages WHERE Id = @Id", "@Id", messageId).Rows.Count)
            Assert.DoesNotContain(library.IGrid1.Rows.Cast(Of iGRow)(), Function(r) messageId.Equals(r.Cells("Id").Value))
            library.Close()
        End Using
    End Sub


    <Fact>
    Public Sub ScheduleEnginePicksOnlySongsTheChannelAllowsNow()
        Dim zoneId = NewZone(71, "Engine zone")
        ' The channel as the set-list editor's "add" makes it; the songs are put in it, and one is
        ' taken off today's schedule, in the song editor.
        Dim channelId As Guid = Guid.NewGuid()
        DBRoutines.Insert_Channel(channelId, "Engine channel")
        Dim allowed = {AddSong("Morning Sun", "Ada"), AddSong("Evening Tide", "Bo"), AddSong("Night Train", "Cy")}
        Dim notToday = AddSong("Sunday Best", "Di")
        AddSong("Elsewhere", "Ed")
        For Each songId In allowed.Concat({notToday})
            Using editor As New AudioEditor With {.SongId = songId}
                editor.Show()
                Tick(editor.ListChannels, channelId)
                If songId = notToday Then TodayBox(editor).Checked = False
                editor.OK_Button.PerformClick()
            End Using
        Next
        Assert.Equal(4, Rows("SELECT fk_song_id FROM channel_songs WHERE fk_channel_id = @Id", "@Id", channelId).Rows.Count)

        Dim picks = Schedule(zoneId, channelId, 6)

        Assert.Equal(6, picks.Count)
        Assert.All(picks, Sub(p) Assert.Contains(p, allowed))
        ' Three songs in turn: no song is picked twice in a row.
        For i As Integer = 1 To picks.Count - 1
            Assert.NotEqual(picks(i - 1), picks(i))
        Next
    End Sub

    ''' <summary>
    ''' The channel allows one song of characteristic list 1's "Vocal" at a time and does not let
    ''' that rule break: the engine's run counter must see each Vocal song it schedules.
    ''' </summary>
    <Fact>
    Public Sub ScheduleEngineKeepsTheChannelsCharacteristicRunLimit()
        Dim zoneId = NewZone(75, "Rule zone")
        Dim channelId As Guid = Guid.NewGuid()
        DBRoutines.Insert_Channel(channelId, "Rule channel")
        Dim channel = DBRoutines.Select_Channel(channelId)
        channel.setAttrib_1_amount = 1
        channel.setAttrib_1_breakable = True
        DBRoutines.Save_Channel(channel)

        Dim vocalId As Guid = Guid.NewGuid()
        Exec("INSERT INTO characteristics (Id, Name, fk_characteristic_list_Id) SELECT @Id, 'Vocal', Id FROM characteristic_lists WHERE ListNumber = 1", "@Id", vocalId)
        Dim vocal = {AddSong("Sing High", "Fay"), AddSong("Sing Low", "Gus"), AddSong("Sing Out", "Hal")}
        Dim instrumental = {AddSong("Strings", "Ivy"), AddSong("Brass", "Jo"), AddSong("Keys", "Kit")}
        For Each songId In vocal.Concat(instrumental)
            Using editor As New AudioEditor With {.SongId = songId}
                editor.Show()
                Tick(editor.ListChannels, channelId)
                If vocal.Contains(songId) Then Tick(editor.ListCharacteristics, vocalId)
                editor.OK_Button.PerformClick()
            End Using
        Next

        Dim picks = Schedule(zoneId, channelId, 8)

        Assert.True(picks.Count >= 6)
        For i As Integer = 1 To picks.Count - 1
            Assert.False(vocal.Contains(picks(i - 1)) AndAlso vocal.Contains(picks(i)), "two Vocal songs in a row")
        Next
    End Sub

    ''' <summary>
    ''' Three songs by one artist: after the first, the artist-separation rule rejects every song
    ''' at every strictness level, and the engine says so with SchedulingError 7 rather than
    ''' leaving the zone player waiting for an answer.
    ''' </summary>
    <Fact>
    Public Sub ScheduleEngineReportsAnErrorWhenNoSongFitsTheArtistRule()
        Dim zoneId = NewZone(69, "One artist zone")
        Dim channelId As Guid = Guid.NewGuid()
        DBRoutines.Insert_Channel(channelId, "One artist channel")
        For Each title In {"Solo One", "Solo Two", "Solo Three"}
            Exec("INSERT INTO channel_songs (fk_channel_id, fk_song_id) VALUES (@Channel, @Song)", "@Channel", channelId, "@Song", AddSong(title, "Lone"))
        Next

        Dim picks As New List(Of Guid)
        Dim errors As New List(Of Integer)
        Using finished As New Threading.ManualResetEventSlim(False), engine As New Scheduler.ScheduleEngine(zoneId)
            AddHandler engine.SongScheduled, Sub(id) picks.Add(id)
            AddHandler engine.SchedulingError, Sub(number, text) errors.Add(number)
            AddHandler engine.SchedulingFinished, Sub() finished.Set()
            engine.ScheduleCount = 2
            engine.ScheduleBaseDateTime = Now
            engine.ExistingSongList = New List(Of Guid)
            engine.ChannelId = channelId
            engine.StartScheduling()
            Assert.True(finished.Wait(TimeSpan.FromSeconds(60)), "the schedule engine did not finish")
        End Using

        Assert.Single(picks)
        Assert.Equal({7}, errors)
    End Sub

    <Fact>
    Public Sub SavedScheduleItemIsReadBackAsTheCurrentSchedule()
        Dim zoneId = NewZone(72, "Schedule zone")
        Dim channelId As Guid = Guid.NewGuid()
        DBRoutines.Insert_Channel(channelId, "Schedule channel")
        ' A wheel exists, but this item is for the channel alone.
        Exec("INSERT INTO message_wheels (Id, Name) VALUES (@Id, 'Some wheel')", "@Id", Guid.NewGuid())

        Using item As New frmNewScheduleItem
            item.Show()
            Pump(100)
            item.txtTime.Text = "0000"
            item.comboZone.SelectedValue = zoneId
            item.comboDay.SelectedIndex = If(Today.DayOfWeek = DayOfWeek.Sunday, 6, Today.DayOfWeek - 1)
            item.comboSet.SelectedValue = channelId
            item.btnInsert.PerformClick()
        End Using

        Dim current = DBRoutines.Select_CurrentSchedule(zoneId)
        Assert.NotNull(current)
        Assert.Equal(channelId, current.fk_channel_Id)
        Assert.Equal("Schedule channel", current.ChannelName)
        Assert.Null(current.fk_wheel_Id)
        Assert.Equal(0, current.startminute)
    End Sub

    <Fact>
    Public Sub ScheduleItemRefusesMinutesPast59AndStaysOpenWhenTheInsertFails()
        Dim zoneId = NewZone(78, "Refused zone")
        Using item As New frmNewScheduleItem
            item.Show()
            Pump(100)
            item.txtTime.Focus()
            item.txtTime.Text = "1275"
            Using answers As New ModalAnswers(Press("OK"))
                item.comboZone.Focus()
                Assert.Equal(0, answers.Unanswered)
            End Using

            item.txtTime.Text = "1230"
            item.comboZone.SelectedValue = zoneId
            item.comboDay.SelectedIndex = 0
            item.comboSet.SelectedIndex = 0
            ' The zone is removed at another workstation before Insert is pressed.
            Exec("DELETE FROM zones WHERE Id = @Id", "@Id", zoneId)
            Using answers As New ModalAnswers(Press("OK"))
                item.btnInsert.PerformClick()
                Assert.Equal(0, answers.Unanswered)
            End Using
            Assert.True(item.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub CopyDayAsksForTheDaysInsteadOfFailing()
        Using dialog As New DialogCopyDay
            dialog.Show()
            Using answers As New ModalAnswers(Press("OK"))
                dialog.OK_Button.PerformClick()
                Assert.Equal(0, answers.Unanswered)
            End Using
            Assert.True(dialog.Visible)
        End Using
    End Sub

    ''' <summary>Makes a wheel with the designer's New button, named in its dialog, and selects it.</summary>
    Private Shared Function AddWheel(designer As WheelDesigner) As String
        Dim wheelName As String = "Wheel " & Guid.NewGuid().ToString("N").Substring(0, 6)
        Using answers As New ModalAnswers(Answer(wheelName))
            designer.ToolStripButton1.PerformClick()
            Assert.Equal(0, answers.Unanswered)
        End Using
        designer.comboWheels.SelectedIndex = designer.comboWheels.FindStringExact(wheelName)
        Return wheelName
    End Function

    <Fact>
    Public Sub WheelSpokesAreSavedInTheirOrder()
        Dim wheelName As String
        Using designer As New WheelDesigner
            designer.Show()
            Pump(100)
            wheelName = AddWheel(designer)

            For Each args In {"first", "second", "third"}
                designer.ToolStripButton3.PerformClick()
                Dim spoke = designer.IGrid1.Rows(designer.IGrid1.Rows.Count - 1)
                spoke.Cells("ConditionColumn").Value = "Title"
                spoke.Cells("ConditionOperator").Value = 4S
                spoke.Cells("ConditionArgs").Value = args
            Next
            designer.ButtonSave.PerformClick()
            designer.Close()
        End Using

        Dim wheelId As Guid = Rows("SELECT Id FROM message_wheels WHERE Name = @Name", "@Name", wheelName).Rows(0)("Id")
        Dim spokes = DBRoutines.GetWheelSpokes(wheelId).ToList
        Assert.Equal({"first", "second", "third"}, spokes.Select(Function(s) s.ConditionArgs))
        Assert.Equal({0, 1, 2}, spokes.Select(Function(s) s.Position))
        Assert.All(spokes, Sub(s) Assert.Null(s.fk_message_categories_id))
    End Sub

    <Fact>
    Public Sub WheelSpokesConditionSurvivesSavingAndReopening()
        Dim wheelName As String
        Using designer As New WheelDesigner
            designer.Show()
            Pump(100)
            wheelName = AddWheel(designer)
            designer.ToolStripButton3.PerformClick()
            designer.IGrid1.Cells(0, "ConditionColumn").Value = "Artist1"
            designer.IGrid1.Cells(0, "ConditionOperator").Value = 0S
            EditCell(designer.IGrid1, 0, "ConditionArgs", "Gamma")
            designer.ButtonSave.PerformClick()
            designer.Close()
        End Using

        Using designer As New WheelDesigner
            designer.Show()
            Pump(100)
            designer.comboWheels.SelectedIndex = designer.comboWheels.FindStringExact(wheelName)
            Dim spoke = designer.IGrid1.Rows(0)
            Assert.Equal({"Artist1", "0", "Gamma"}, {spoke.Cells("ConditionColumn").Value, spoke.Cells("ConditionOperator").Value, spoke.Cells("ConditionArgs").Value}.Select(Function(v) Convert.ToString(v)))
            designer.Close()
        End Using
    End Sub

    <Fact>
    Public Sub WheelSaveThatFailsIsShown()
        Using designer As New WheelDesigner
            designer.Show()
            Pump(100)
            Dim wheelName = AddWheel(designer)
            designer.ToolStripButton3.PerformClick()
            ' The wheel is deleted at another workstation, so its spokes cannot be stored.
            Exec("DELETE FROM message_wheels WHERE Name = @Name", "@Name", wheelName)
            Using answers As New ModalAnswers(Press("OK"))
                designer.ButtonSave.PerformClick()
                Assert.Equal(0, answers.Unanswered)
            End Using
            designer.Close()
        End Using
    End Sub

    <Fact>
    Public Sub RenamedSetListIsSavedUnderItsNewName()
        Dim newName As String = "Lounge " & Guid.NewGuid().ToString("N").Substring(0, 6)
        Using editor As New frmSetListEditor
            editor.Show()
            Pump(100)
            Dim sets = AllControls(editor).OfType(Of iGrid)().First(Function(g) g.Name = "iGridSets")
            ' One Name column on screen.
            Assert.Single(AllControls(sets).OfType(Of DataGridView)().First().Columns.Cast(Of DataGridViewColumn)(), Function(c) c.Visible AndAlso c.HeaderText = "Name")
            editor.ToolStripButtonAddChannel.PerformClick()
            Dim r As Integer = sets.Rows.Count - 1
            Dim channelId As Guid = sets.Cells(r, "Id").Value
            sets.SetCurRow(r)
            EditCell(sets, r, "Name", newName)
            Assert.Equal(newName, DBRoutines.Select_Channel(channelId).Name)
            editor.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SetListSaveKeepsTheSelectedChannelsOwnRules()
        Dim first As Guid = Guid.NewGuid(), second As Guid = Guid.NewGuid()
        DBRoutines.Insert_Channel(first, "Rules first")
        DBRoutines.Insert_Channel(second, "Rules second")
        Exec("UPDATE channel SET last_play_song_rule_days = 5 WHERE Id = @Id", "@Id", first)
        ' A stored run length beyond the editor's 0 to 100.
        Exec("UPDATE channel SET last_play_song_rule_days = 20, setAttrib_1_amount = 150 WHERE Id = @Id", "@Id", second)
        Using editor As New frmSetListEditor
            editor.Show()
            Pump(100)
            editor.TabChannelSettings.SelectedTab = editor.TabPage1
            ' Save before any channel is selected.
            editor.ButtonSaveChannel.PerformClick()
            Dim sets = AllControls(editor).OfType(Of iGrid)().First(Function(g) g.Name = "iGridSets")
            For Each id In {first, second}
                sets.SetCurRow(sets.Rows.Cast(Of iGRow)().First(Function(r) id.Equals(r.Cells("Id").Value)).Index)
            Next
            editor.ButtonSaveChannel.PerformClick()
            editor.Close()
        End Using
        Assert.Equal(20, DBRoutines.Select_Channel(second).last_play_song_rule_days)
    End Sub

    <Fact>
    Public Sub ExactTimeEventIsAddedForItsZoneAndDay()
        Dim zoneId = NewZone(73, "Exact zone")
        Using manager As New ExactManager
            manager.Show()
            Pump(100)
            manager.ToolStripButtonNewTime.PerformClick()
            Dim r As Integer = manager.IGridTimes.Rows.Count - 1
            ' Zone and day are chosen from the drop-down lists, the time typed; the row is saved
            ' once its name is committed.
            manager.IGridTimes.Cells(r, "fk_zone_id").Value = zoneId
            manager.IGridTimes.Cells(r, "day_of_week").Value = CInt(Today.DayOfWeek)
            manager.IGridTimes.Cells(r, "event_time").Value = "12:30"
            EditCell(manager.IGridTimes, r, "name", "Lunch announcement")
            manager.Close()
        End Using

        Dim events = Database.ExactTimes.Select_Exact_Events_For_Day_Zone(zoneId)
        Assert.Single(events)
        Assert.Equal("Lunch announcement", events(0).name)
        Assert.Equal(12.5 * 3600, events(0).event_time_seconds)
        Assert.Equal(-30.0, events(0).background_fade_dB)
    End Sub

    <Fact>
    Public Sub ExactTimeEventRefusedOnceIsAddedOnceItsRowIsPutRight()
        Dim zoneId = NewZone(79, "Exact retry zone")
        Using manager As New ExactManager
            manager.Show()
            Pump(100)
            manager.ToolStripButtonNewTime.PerformClick()
            Dim r As Integer = manager.IGridTimes.Rows.Count - 1
            manager.IGridTimes.Cells(r, "fk_zone_id").Value = zoneId
            manager.IGridTimes.Cells(r, "day_of_week").Value = CInt(Today.DayOfWeek)
            manager.IGridTimes.Cells(r, "event_time").Value = "09:15"
            ' A cleared fade is refused by the database.
            manager.IGridTimes.Cells(r, "background_fade_dB").Value = Nothing
            Using answers As New ModalAnswers(Press("OK"))
                EditCell(manager.IGridTimes, r, "name", "Doors open")
                Assert.Equal(0, answers.Unanswered)
            End Using
            manager.IGridTimes.Cells(r, "background_fade_dB").Value = -20.0!
            EditCell(manager.IGridTimes, r, "name", "Doors open")
            manager.Close()
        End Using

        Dim events = Database.ExactTimes.Select_Exact_Events_For_Day_Zone(zoneId)
        Assert.Single(events)
        Assert.Equal(-20.0, events(0).background_fade_dB)
    End Sub

    ''' <summary>
    ''' Exports the zone's plays between the dates to the file through the audit window, answering
    ''' its file dialog and its message, and gives how many of those two went unasked.
    ''' </summary>
    Private Function ExportAudit(zoneId As Guid, start As Date, finish As Date, csv As String) As Integer
        Using audit As New frmAudit
            audit.Show()
            audit.IGrid1.Rows.Cast(Of iGRow)().First(Function(r) zoneId.Equals(r.Cells("Id").Value)).Selected = True
            audit.DateTimePickerStart.Value = start
            audit.DateTimePickerEnd.Value = finish
            Using answers As New ModalAnswers(ChooseFile(audit.SaveFileDialog1, csv), Press("OK"))
                audit.ButtonExport.PerformClick()
                Pump(200)
                ExportAudit = answers.Unanswered
            End Using
            audit.Close()
        End Using
    End Function

    <Fact>
    Public Sub AuditExportWritesTheZonesPlaysBetweenTheDates()
        Dim zoneId = NewZone(74, "Audit zone")
        Dim otherZone = NewZone(76, "Other zone")
        Dim first = AddSong("First Light", "Lee")
        Dim second = AddSong("Second Wind", "May")
        DBRoutines.LogSongPlayed(first, zoneId)
        DBRoutines.LogSongPlayed(second, zoneId)
        DBRoutines.LogSongPlayed(second, otherZone)

        Dim csv As String = Path.Combine(_sourceFolder, "audit.csv")
        Assert.Equal(0, ExportAudit(zoneId, Now.AddHours(-1), Now.AddHours(1), csv))

        ' One line a play, oldest first: song Id, title, artist, play date, zone.
        Dim lines = File.ReadAllLines(csv)
        Assert.Equal(2, lines.Length)
        Assert.StartsWith(first.ToString() & ",First Light,Lee,", lines(0))
        Assert.StartsWith(second.ToString() & ",Second Wind,May,", lines(1))
        Assert.All(lines, Sub(l) Assert.EndsWith(",Audit zone", l))
    End Sub

    ''' <summary>
    ''' The audit dates are whole days, whatever time of day the pickers hold: a play just after
    ''' midnight on the start day and one late on the end day are both exported.
    ''' </summary>
    <Fact>
    Public Sub AuditExportTakesTheWholeStartAndEndDays()
        Dim zoneId = NewZone(77, "Audit day zone")
        Dim song = AddSong("Night Owl", "Rae")
        Dim day As Date = Today.AddDays(-10)
        For Each played In {day.AddMinutes(30), day.AddDays(1).AddHours(23)}
            Exec("INSERT INTO song_history (Id, fk_song_id, fk_zone_id, playdate) VALUES (@Id, @Song, @Zone, @Played)",
                 "@Id", Guid.NewGuid(), "@Song", song, "@Zone", zoneId, "@Played", played)
        Next

        Dim csv As String = Path.Combine(_sourceFolder, "days.csv")
        Assert.Equal(0, ExportAudit(zoneId, day.AddHours(12), day.AddDays(1).AddHours(12), csv))

        Assert.Equal(2, File.ReadAllLines(csv).Length)
    End Sub

    ''' <summary>Dates with no plays in the zone write no file and report no export.</summary>
    <Fact>
    Public Sub AuditExportWithoutPlaysReportsNoExport()
        Dim zoneId = NewZone(78, "Quiet zone")
        Dim csv As String = Path.Combine(_sourceFolder, "quiet.csv")
        Assert.Equal(1, ExportAudit(zoneId, Now, Now, csv))

        Assert.False(File.Exists(csv))
    End Sub

End Class
