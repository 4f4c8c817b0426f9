''' <summary>
''' The main window's jobs, behind the licence check, on the database stand-in. Each test has a
''' workstation of its own, opens frmMDI as the start does (its Load registers the workstation,
''' starts the audio engine, creates the zone players, logs in the Default user), drives its menus
''' with the program's own dialogs answered from a timer, and closes it as a person does, confirming.
''' </summary>
<Collection("Database")>
Public Class MainWindowTests
    Implements IDisposable

    Private ReadOnly _fixture As DatabaseFixture
    Private ReadOnly _folder As String
    Private ReadOnly _machineName As String
    Private _window As frmMDI

    Public Sub New(fixture As DatabaseFixture)
        _fixture = fixture
        TestLicence.Accept(2)
        ' The tests drive the main window's menus as the Default user, which starts with no
        ' rights; here it holds every right, as an admin may give it in Manage Users.
        LoginDefault.LoginDefaultUser()
        Current.CurrentUser.Rights = LoadUser.GetUser("Admin").Rights
        SaveUser.Save(Current.CurrentUser)
        ' An audio folder is set, so the first-run dialog (no folder, key or site) stays closed.
        _folder = NewFolder("main")
        BackgroundMusicSystem.My.MySettings.Default.updateBaseDirectory = _folder
        _machineName = Machine_Configuration.Machine_Name
        Machine_Configuration.Machine_Name = "main-test-" & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _window IsNot Nothing AndAlso Not _window.IsDisposed Then CloseMainWindow()
        Exec("DELETE FROM zones WHERE fk_machine_id IN (SELECT Id FROM machines WHERE Name = @Machine)", "@Machine", Machine_Configuration.Machine_Name)
        Machine_Configuration.Machine_Name = _machineName
        Current.CurrentUser = Nothing
        Try
            Directory.Delete(_folder, True)
        Catch ex As IOException
        End Try
    End Sub

    Private Function OpenMainWindow() As frmMDI
        _window = New frmMDI
        _window.Show()
        Pump(50)
        Return _window
    End Function

    ''' <summary>Closes the main window as a person does: Close, and Yes to the confirmation.</summary>
    Private Sub CloseMainWindow()
        Using answers As New ModalAnswers(Press("Yes"))
            _window.Close()
            Dim until As Date = Date.Now.AddSeconds(10)
            While Not _window.IsDisposed AndAlso Date.Now < until
                Pump(20)
            End While
            Assert.Equal(0, answers.Unanswered)
        End Using
        Assert.True(_window.IsDisposed)
    End Sub

    Private Shared Function NewAccount(name As String, password As String, ParamArray rights() As User.ePermissionType) As String
        Dim account As New User With {.Id = 0, .Name = name & " " & Guid.NewGuid().ToString("N").Substring(0, 6)}
        account.SetPassword(password)
        For Each permission In rights
            account.SetPermission(permission, True)
        Next
        SaveUser.Save(account)
        Return account.Name
    End Function

    ''' <summary>
    ''' A fresh database, a licence for two and only a zone 3 left from a larger licence: the load
    ''' creates this workstation's zones 1 and 2 and the zone players' form shows a player for each;
    ''' the Default user is logged in, and the first tick shows uptime and the database.
    ''' </summary>
    <Fact>
    Public Sub LoadsWithTwoLicensedZonePlayers()
        Dim testMachine = Machine_Configuration.Machine_Name
        ' The zone setup links its zones to this computer's own name, as the program names it.
        Machine_Configuration.Machine_Name = _machineName
        Using freshDatabase As New DatabaseFixture
            Try
                Register_Workstation(False, 1, 3)
                NewZone(3)

                Dim window = OpenMainWindow()

                Assert.True(Machine_Check_Exists())
                Assert.Equal(2, Machine_Get_End_Zone())
                Assert.Same(window, window.ZonePlayerForm.MdiParent)
                Dim players = window.ZonePlayerForm.FlowPanel1.Controls.OfType(Of ZonePlayer)().ToList()
                Assert.Equal({"Zone 1", "Zone 2"}, players.Select(Function(p) Zones.Get_Zone_Settings(p.ZoneId).Name))
                Assert.Equal("Default", Current.CurrentUser.Name)
                Pump(1100)
                Assert.StartsWith(BackgroundMusicSystem.My.Resources.Languages.RunningFor, window.ToolStripStatusLabel.Text)
                Assert.Contains("127.0.0.1", window.ToolStripStatusLabel1.Text)

                CloseMainWindow()
                Assert.True(players.All(Function(p) p.IsDisposed))
            Finally
                BackgroundMusicSystem.My.MySettings.Default.Database_Connection_String = _fixture.ConnectionString
                Machine_Configuration.Machine_Name = testMachine
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' A user who takes away their own audio-library right in Manage Users finds the main window's
    ''' Audio library button disabled once the dialog closes; the rights they keep stay enabled.
    ''' </summary>
    <Fact>
    Public Sub ButtonOfARightTakenAwayIsDisabled()
        Dim name = NewAccount("Librarian", "books", User.ePermissionType.CanEditAudioLibrary, User.ePermissionType.CanEditMessageLibrary, User.ePermissionType.CanEditUsers)
        Dim window = OpenMainWindow()
        Current.CurrentUser = LoadUser.GetUser(name)

        Using answers As New ModalAnswers(
            Sub(dialog)
                Dim users = CType(dialog, ManageUsers)
                Dim row = Enumerable.Range(0, users.UltraGridUsers.Rows.Count).Select(Function(i) users.UltraGridUsers.Rows(i)).
                    First(Function(r) CStr(r.Cells("Name").Value) = name)
                users.UltraGridUsers.ActiveRow = row
                users.UltraGridUsers.Selected.Rows.Add(row)
                users.UltraCheckEditor1.Checked = False
                users.UltraButtonSaveUser.PerformClick()
                users.Close()
            End Sub)
            window.ManageUsersToolStripMenuItem.PerformClick()
            Assert.Equal(0, answers.Unanswered)
        End Using

        Assert.False(window.ToolStripButton2.Enabled)
        Assert.True(window.ToolStripButton3.Enabled)
        Assert.True(window.ManageUsersToolStripMenuItem.Enabled)
        Assert.False(window.SettingsToolStripMenuItem.Enabled)
    End Sub

    ''' <summary>
    ''' The Login menu: a wrong password is refused with a message and the Default user stays; the
    ''' right one switches to the user and maps their rights onto the buttons.
    ''' </summary>
    <Fact>
    Public Sub LoginMenuSwitchesUserOnlyWithTheRightPassword()
        Dim name = NewAccount("Scheduler", "evening", User.ePermissionType.CanEditScheduledEvents)
        Dim window = OpenMainWindow()
        Dim login = Function(password As String) As Action(Of Form)
                        Return Sub(dialog)
                                   Dim form = CType(dialog, LoginForm)
                                   form.UsernameTextBox.Text = name
                                   form.PasswordTextBox.Text = password
                                   form.OK.PerformClick()
                               End Sub
                    End Function

        Dim refusal As String = Nothing
        Using answers As New ModalAnswers(login("morning"), Sub(box)
                                                                refusal = box.Text
                                                                Press("OK")(box)
                                                            End Sub)
            window.LoginToolStripMenuItem.PerformClick()
            Assert.Equal(0, answers.Unanswered)
        End Using
        Assert.Equal("Invalid user login", refusal)
        Assert.Equal("Default", Current.CurrentUser.Name)
        Assert.True(window.ToolStripButton2.Enabled)

        Using answers As New ModalAnswers(login("evening"))
            window.LoginToolStripMenuItem.PerformClick()
            Assert.Equal(0, answers.Unanswered)
        End Using
        Assert.Equal(name, Current.CurrentUser.Name)
        Assert.True(window.ToolStripButton5.Enabled)
        Assert.False(window.ToolStripButton2.Enabled)
        Assert.False(window.SettingsToolStripMenuItem.Enabled)
    End Sub

    ''' <summary>
    ''' Two override players opened from the toolbar: closing the first leaves the second open.
    ''' </summary>
    <Fact>
    Public Sub ClosingOneOverridePlayerLeavesTheOtherOpen()
        Dim window = OpenMainWindow()
        window.ToolStripButton1.PerformClick()
        window.ToolStripButton1.PerformClick()
        Dim players = Application.OpenForms.OfType(Of frmOverridePlayer)().ToList()
        Assert.Equal(2, players.Count)

        players(0).Close()
        Assert.True(players(0).IsDisposed)
        Assert.False(players(1).IsDisposed)
        players(1).Close()
    End Sub

    ''' <summary>
    ''' Settings: a value edited in the settings grid is written to the program's settings when the
    ''' window closes, and the main window then offers to reset the players.
    ''' </summary>
    <Fact>
    Public Sub SettingsSavesAnEditedValue()
        Dim proxy As String = "proxy-" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".test"
        Dim window = OpenMainWindow()
        Dim players = window.ZonePlayerForm
        Dim resetAsked As String = Nothing

        Using answers As New ModalAnswers(
            Sub(dialog)
                Dim settings = CType(dialog, frmSettings)
                Dim row = Enumerable.Range(0, settings.IGrid1.Rows.Count).First(Function(i) settings.IGrid1.Rows(i).Key = "proxyserver")
                EditCell(settings.IGrid1, row, "Setting", proxy)
                settings.Close()
            End Sub,
            Sub(box)
                resetAsked = box.Text
                Press("Yes")(box)
            End Sub)
            window.SettingsToolStripMenuItem.PerformClick()
            Assert.Equal(0, answers.Unanswered)
        End Using

        Assert.Equal(proxy, BackgroundMusicSystem.My.MySettings.Default.ProxyHost)
        Assert.Equal("Reset", resetAsked)
        ' The reset closed the zone players' form and made a new one.
        Assert.True(players.IsDisposed)
        Assert.False(window.ZonePlayerForm.IsDisposed)
        Assert.Equal(_fixture.ConnectionString, BackgroundMusicSystem.My.MySettings.Default.Database_Connection_String)
    End Sub

    ''' <summary>
    ''' Settings: an API key typed that is not a GUID keeps the stored key, and the other edited
    ''' values are still saved when the window closes.
    ''' </summary>
    <Fact>
    Public Sub SettingsWithAnApiKeyThatIsNoGuidSavesTheOtherValues()
        Dim proxy As String = "proxy-" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".test"
        Dim key = BackgroundMusicSystem.My.MySettings.Default.EndPointCode
        Using settings As New frmSettings
            settings.Show()
            Dim rowOf = Function(name As String) Enumerable.Range(0, settings.IGrid1.Rows.Count).First(Function(i) settings.IGrid1.Rows(i).Key = name)
            EditCell(settings.IGrid1, rowOf("apikey"), "Setting", "site key")
            EditCell(settings.IGrid1, rowOf("proxyserver"), "Setting", proxy)
            settings.Close()
        End Using

        Assert.Equal(proxy, BackgroundMusicSystem.My.MySettings.Default.ProxyHost)
        Assert.Equal(key, BackgroundMusicSystem.My.MySettings.Default.EndPointCode)
    End Sub

    ''' <summary>
    ''' Manage Users: a user added and given a right straight away, without choosing them in the
    ''' list first, is one account that has that right only and can log in.
    ''' </summary>
    <Fact>
    Public Sub UserAddedAndGivenARightIsOneAccount()
        Dim name As String = "Evening DJ " & Guid.NewGuid().ToString("N").Substring(0, 6)
        ' As at the start: the built-in accounts exist; the dialog shows Admin, who holds every right.
        LoginDefault.LoginDefaultUser()
        Using users As New ManageUsers
            users.Show()
            Dim admin = Enumerable.Range(0, users.UltraGridUsers.Rows.Count).Select(Function(i) users.UltraGridUsers.Rows(i)).
                First(Function(r) CStr(r.Cells("Name").Value) = "Admin")
            users.UltraGridUsers.ActiveRow = admin
            users.UltraGridUsers.Selected.Rows.Add(admin)
            Dim addUser = AllControls(users).OfType(Of ToolStrip)().SelectMany(Function(t) t.Items.OfType(Of ToolStripItem)()).
                First(Function(i) i.Text = "Add user")
            Using answers As New ModalAnswers(
                Sub(dialog)
                    CType(dialog, NewUser).TextUsername.Text = name
                    Press("OK")(dialog)
                End Sub)
                addUser.PerformClick()
                Assert.Equal(0, answers.Unanswered)
            End Using

            users.UltraCheckEditor2.Checked = True
            users.UltraButtonSaveUser.PerformClick()
        End Using

        Assert.Equal(1, Rows("SELECT Id FROM UserAccounts WHERE Name = @Name", "@Name", name).Rows.Count)
        Dim added As User = LoadUser.GetUser(name)
        Assert.Equal(CInt(User.ePermissionType.CanEditMessageLibrary), added.Rights)
        Assert.True(added.ValidateUser(String.Empty))
    End Sub

    ''' <summary>
    ''' Settings' update schedules: a schedule removed there and one added there (named, then given
    ''' the every-day-at-3am preset) are out of and in the main window's job scheduler once Settings
    ''' closes and the players are reset, with no restart.
    ''' </summary>
    <Fact>
    Public Sub UpdateSchedulesChangedInSettingsReachTheScheduler()
        Dim removed As Guid = Guid.NewGuid()
        Dim name As String = "Nightly " & Guid.NewGuid().ToString("N").Substring(0, 6)
        Exec("INSERT INTO updateConfig (id, Name, Expression, Include) VALUES (@id, @Name, '0 0 4 ? * MON', 0)", "@id", removed, "@Name", "Old " & name)
        Dim window = OpenMainWindow()
        Dim holds = Function(id As Guid) CType(GetType(frmMDI).GetField("_scheduler", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(window), Threading.Tasks.Task(Of IScheduler)).
                        Result.CheckExists(New JobKey(id.ToString(), "group1")).Result
        Assert.True(holds(removed))

        Using answers As New ModalAnswers(
            Sub(dialog)
                Dim settings = CType(dialog, frmSettings)
                Dim grid = settings.IGridUpdateSchedule
                settings.TabControl1.SelectedTab = settings.TabPage5
                grid.SetCurCell(Enumerable.Range(0, grid.Rows.Count).First(Function(i) CType(grid.Cells(i, "id").Value, Guid) = removed), "name")
                settings.ToolStripButtonDeleteupdate.PerformClick()
                settings.ToolStripButtonNewUpdate.PerformClick()
                EditCell(grid, grid.Rows.Count - 1, "name", name)
                settings.EveryDayAt3amToolStripMenuItem.PerformClick()
                settings.Close()
            End Sub,
            Press("Yes"))
            window.SettingsToolStripMenuItem.PerformClick()
            Assert.Equal(0, answers.Unanswered)
        End Using

        Dim added = Rows("SELECT id, Expression FROM updateConfig WHERE Name = @Name", "@Name", name)
        Exec("DELETE FROM updateConfig WHERE Name = @Name", "@Name", name)
        Assert.Equal(CronEspresso.NETCore.CronGenerator.GenerateDailyCronExpression(New TimeSpan(3, 0, 0)), added.Rows(0)("Expression"))
        Assert.True(holds(CType(added.Rows(0)("id"), Guid)))
        Assert.False(holds(removed))
    End Sub

    ''' <summary>
    ''' Settings' zone tab, for an ASIO zone: ticking Mono lists the device's outputs one by one for
    ''' the zone's output; a mixin given the "Stop" channel is refused.
    ''' </summary>
    <Fact>
    Public Sub ZoneTabTicksMonoAndRefusesTheStopChannelForAMixin()
        Register_Workstation(False, 1, 1)
        Dim zone = NewZone(1)
        Exec("UPDATE zones SET Endpoint_Type = 2, Endpoint_Device = 0, Mono = 0 WHERE Id = @Id", "@Id", zone)
        ' Opens a cell's drop-down list, as a click on it does.
        Dim openList = Function(grid As iGrid, row As Integer, col As String) As ListBox
                           grid.SetCurCell(row, col)
                           grid.RequestEditCurCell()
                           Return Application.OpenForms.Cast(Of Form)().SelectMany(Function(f) AllControls(f)).OfType(Of ListBox)().First(Function(l) l.Visible)
                       End Function
        Using settings As New frmSettings
            settings.Show()
            settings.TabControl1.SelectedTab = settings.TabPage2
            Dim config = settings.IGridZoneConfig
            ClickCell(settings.iGridZones, Enumerable.Range(0, settings.iGridZones.Rows.Count).First(Function(i) CType(settings.iGridZones.Cells(i, "ID").Value, Guid) = zone), 1)
            Dim rowOf = Function(key As String) Enumerable.Range(0, config.Rows.Count).First(Function(i) config.Rows(i).Key = key)

            ' The stand-in's ASIO device has two outputs: one stereo pair, or two mono outputs.
            ClickCell(config, rowOf("1"), 1)
            Assert.Equal(True, config.Cells("1", 1).Value)
            Dim outputs = openList(config, rowOf("0"), "Setting2")
            Assert.Equal(2, outputs.Items.Count)
            config.CommitEditCurCell()

            Dim mixins = CType(GetType(frmSettings).GetProperty("iGridMixins", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(settings), iGrid)
            settings.ToolStripButton_AddMixin.PerformClick()
            Dim channels = openList(mixins, mixins.Rows.Count - 1, "fk_channel_id")
            channels.SelectedIndex = channels.Items.IndexOf("Stop")
            Using answers As New ModalAnswers(Press("OK"))
                mixins.CommitEditCurCell()
                Assert.Equal(0, answers.Unanswered)
            End Using
            Assert.Null(mixins.Cells(mixins.Rows.Count - 1, "fk_channel_id").Value)
            Assert.Equal(0, Rows("SELECT id FROM seasonal_mixins WHERE fk_zone_id = @Id", "@Id", zone).Rows.Count)
        End Using
    End Sub

    ''' <summary>Settings' zone tab: Save Zone Config before any zone is chosen saves nothing and fails nothing.</summary>
    <Fact>
    Public Sub ZoneTabSaveBeforeAZoneIsChosenDoesNothing()
        Using settings As New frmSettings
            settings.Show()
            settings.TabControl1.SelectedTab = settings.TabPage2
            settings.ButtonSaveZoneConfig.PerformClick()
            Assert.Equal(0, settings.IGridZoneConfig.Rows.Count)
        End Using
    End Sub

End Class
