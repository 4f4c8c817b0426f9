''' <summary>
''' Tests the program's database routines against a live SQL Server provided by DatabaseFixture,
''' whose connection string and port xUnit passes to the constructor. Each test calls a routine
''' (workstation registration, channels, schedules, song logging, the SQL command wrapper, override
''' channels, upgrade, failover, users) and then reads back through another routine or direct SQL to
''' check the result. Being in the "Database" collection keeps these tests from running in parallel
''' with the other classes of that collection, which share the same database and the program's
''' global settings. The failover test changes connection settings and restores them in Finally so
''' that later tests connect to the fixture again.
''' </summary>
<Collection("Database")>
Public Class DatabaseJobTests

    Private ReadOnly _fixture As DatabaseFixture

    Public Sub New(fixture As DatabaseFixture)
        _fixture = fixture
    End Sub

    <Fact>
    Public Sub RegisteredWorkstationGivesItsStartZone()
        ' Registers this machine with zones 3 through 6; the start and end zones are then read
        ' back separately.
        Register_Workstation(False, 3, 6)
        Assert.Equal(3, Machine_Get_Start_Zone())
        Assert.Equal(6, Machine_Get_End_Zone())

        ' Registering again updates the same machine row.
        Register_Workstation(False, 1, 2)
        Assert.Equal(1, Machine_Get_Start_Zone())
        ' The second registration changed the start zone, and the machine row still exists.
        Assert.True(Machine_Check_Exists())
    End Sub

    <Fact>
    Public Sub ChannelIsInsertedRenamedAndDeleted()
        Dim id As Guid = Guid.NewGuid()
        DBRoutines.Insert_Channel(id, "New Channel")
        Dim inserted As channel = DBRoutines.Select_Channel(id)
        Assert.Equal("New Channel", inserted.Name)
        ' A freshly inserted channel starts with a last_play_song_rule_days value of 1.
        Assert.Equal(1, inserted.last_play_song_rule_days)

        inserted.Name = "Lobby"
        DBRoutines.Save_Channel(inserted)
        Assert.Equal("Lobby", DBRoutines.GetChannelName(id))

        DBRoutines.Delete_Channel(id)
        ' Select_Channel gives Nothing for an Id that no longer has a row, rather than throwing.
        Assert.Null(DBRoutines.Select_Channel(id))
        ' The all-zero "Stop" channel stays.
        Assert.Contains(DBRoutines.Get_Channel_List(), Function(c) c.Id = Guid.Empty)
    End Sub

    ''' <summary>
    ''' A channel write the database refuses (an Id already used, a channel left with no name)
    ''' reaches the set-list editor instead of looking saved.
    ''' </summary>
    <Fact>
    Public Sub RefusedChannelWriteReachesTheCaller()
        Dim id As Guid = Guid.NewGuid()
        DBRoutines.Insert_Channel(id, "First Channel")
        ' The second insert with the same Id throws, and the first channel remains in place.
        Assert.Throws(Of SqlException)(Sub() DBRoutines.Insert_Channel(id, "Second Channel"))

        Dim channel As channel = DBRoutines.Select_Channel(id)
        channel.Name = Nothing
        Assert.Throws(Of SqlException)(Sub() DBRoutines.Save_Channel(channel))
        ' The refused save left the stored name unchanged, so nothing was written partly.
        Assert.Equal("First Channel", DBRoutines.GetChannelName(id))
    End Sub

    ''' <summary>
    ''' A zone's schedule: the channel playing now, and the day's rows earliest first.
    ''' </summary>
    <Fact>
    Public Sub ZoneScheduleIsReadForNowAndForADay()
        Dim zoneId = NewZone(77, "Day zone")
        ' .NET numbers Sunday as 0 and Monday to Saturday as 1 to 6, so mapping Sunday to 7 gives
        ' the 1 to 7 numbering stored in the dow column. For example, Sunday gives 7 and Wednesday
        ' gives 3.
        Dim dow As Integer = If(Today.DayOfWeek = DayOfWeek.Sunday, 7, CInt(Today.DayOfWeek))
        Dim channelId As Guid = Guid.NewGuid()
        ' The rows are inserted as 1200 (20:00) and then 0. Reading them back as 0, 1200 shows
        ' that the day's read sorts by startminute rather than returning them in insertion order.
        For Each start In {1200, 0}
            Exec("INSERT INTO schedule (Id, fk_zone_id, fk_channel_id, dow, startminute) VALUES (@Id, @Zone, @Channel, @Dow, @Start)",
                 "@Id", Guid.NewGuid(), "@Zone", zoneId, "@Channel", channelId, "@Dow", dow, "@Start", start)
        Next

        ' The row at minute 0 has already started at any time of day, and both rows name the same
        ' channel, so the result does not depend on when the test runs.
        Assert.Equal(channelId, DBRoutines.GetCurrentScheduledChannelId(zoneId))
        Assert.Equal({0, 1200}, BackgroundMusicSystem.Database.WheelsDb.Select_Wheels_For_Day(zoneId, dow).Select(Function(s) s.startminute))
        ' dow Mod 7 + 1 is always the following day within 1 to 7 (7 gives 1, 3 gives 4), and no
        ' rows were inserted for that day.
        Assert.Empty(BackgroundMusicSystem.Database.WheelsDb.Select_Wheels_For_Day(zoneId, dow Mod 7 + 1))
    End Sub

    <Fact>
    Public Sub LoggedSongPlayIsReadByTheAuditQuery()
        Register_Workstation(False, 1, 2)
        ' Zone 1 is created for the registered workstation here, so the next line can read its
        ' settings.
        Zones.Zones_Configure_Zones_FirstTime()
        Dim zone As PlayerSettings = Zones.Get_Zone_Settings(1)
        Dim songId As Guid = Guid.NewGuid()
        Using con As New SqlConnection(_fixture.ConnectionString)
            con.Open()
            Using cmd As New SqlCommand("INSERT INTO songs (Id, Title, Artist1, AudioFilename) VALUES (@Id, @Title, @Artist, @File)", con)
                cmd.Parameters.AddWithValue("@Id", songId)
                cmd.Parameters.AddWithValue("@Title", "Audit Song")
                cmd.Parameters.AddWithValue("@Artist", "Audit Artist")
                cmd.Parameters.AddWithValue("@File", "audit.wav")
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' The window runs from one minute before logging to one minute after, so the new play
        ' falls inside it.
        Dim before As Date = Now.AddMinutes(-1)
        DBRoutines.LogSongPlayed(songId, zone.Id)

        ' frmAudit's export query.
        Dim strQuery As String = "SELECT songs.Id, songs.Title, songs.Artist1, song_history.playdate, zones.Name
                  FROM songs
                  JOIN song_history ON songs.Id = song_history.fk_song_id
                  JOIN zones ON song_history.fk_zone_id = zones.Id
                  WHERE playdate BETWEEN @start AND @finish
                  AND fk_zone_id = @zone
                  ORDER BY song_history.playdate ASC"
        Using con As New SqlConnection(_fixture.ConnectionString)
            con.Open()
            Using cmd As New SqlCommand(strQuery, con)
                cmd.Parameters.AddWithValue("@start", before)
                cmd.Parameters.AddWithValue("@finish", Now.AddMinutes(1))
                cmd.Parameters.AddWithValue("@zone", zone.Id)
                Dim table As New DataTable
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(table)
                End Using
                ' Other plays logged on this zone may fall in the same window, so the rows are
                ' filtered to this song and exactly one must match.
                Dim row As DataRow = Assert.Single(table.Rows.Cast(Of DataRow)().Where(Function(r) CType(r("Id"), Guid) = songId))
                Assert.Equal("Audit Song", row("Title"))
                Assert.Equal(zone.Name, row("Name"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub FailedStatementReachesTheCallerAsSqlException()
        ' ThrowsAsync returns a Task, and Wait blocks until the assertion has finished. Without
        ' it, the test would end before the exception was checked.
        Assert.ThrowsAsync(Of SqlException)(
            Function() SqlCommandWrapper.ExecuteScalarAsync(_fixture.ConnectionString, CommandType.Text, "SELECT Name FROM no_such_table")).Wait()
    End Sub

    <Fact>
    Public Sub WrapperCommandsRunAndTheirReaderReads()
        Dim id As Guid = Guid.NewGuid()
        DBRoutines.Insert_Channel(id, "Wrapped Channel")
        ' The UPDATE matches exactly one row, so the returned count of affected rows is 1.
        Assert.Equal(1, SqlCommandWrapper.ExecuteNonQueryAsync(CommandType.Text, "UPDATE channel SET Name = 'Wrapper' WHERE Id = @Id", New SqlParameter("@Id", id)).Result)

        Using reader = SqlCommandWrapper.ExecuteReaderAsync(CommandType.Text, "SELECT Name FROM channel WHERE Id = @Id", New SqlParameter("@Id", id)).Result
            Assert.True(reader.Read())
            Assert.Equal("Wrapper", reader.GetString(0))
        End Using
    End Sub

    <Fact>
    Public Sub DeletedOverrideChannelGivesTrue()
        Dim id As Guid = Guid.NewGuid()
        Exec("INSERT INTO override_channel (Id, Name) VALUES (@Id, 'Override list')", "@Id", id)

        ' DeleteOverrideChannel reports True, and the query below confirms the row is gone.
        Assert.True(BackgroundMusicSystem.Database.override.DeleteOverrideChannel(id))
        Assert.Equal(0, Rows("SELECT Id FROM override_channel WHERE Id = @Id", "@Id", id).Rows.Count)
    End Sub

    ''' <summary>
    ''' With the database out of reach, the upgrade fails and keeps its scripts for the next start.
    ''' </summary>
    <Fact>
    Public Sub UnreachableDatabaseKeepsTheUpgradeScripts()
        Dim folder As String = NewFolder("upgrade")
        Dim script As String = Path.Combine(folder, "tables.sql")
        File.WriteAllText(script, "SELECT 1")
        ' Nothing listens on the free loopback port, so the connection fails after the 2-second
        ' Connect Timeout.
        Dim upgrade As New BackgroundMusicSystem.Database.CheckUpgrade With {
            .ConnectionString = String.Format("Data Source=127.0.0.1,{0};Initial Catalog=BMS;User ID=sa;Password=x;Connect Timeout=2;", DatabaseFixture.FreeLoopbackPort()),
            .UpdateDirectory = folder
        }

        Assert.Throws(Of SqlException)(Sub() upgrade.UpgradeDatabase())
        ' The script file survives the failed upgrade.
        Assert.True(File.Exists(script))
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub UnreachablePrimaryFailsOverToTheStandbyOnlyWhenLicensed()
        Dim settings = Global.BackgroundMusicSystem.My.MySettings.Default
        Dim deadPort As Integer
        ' Port 0 lets the operating system pick a free port. Stopping the listener then leaves
        ' that port with nothing listening, so the primary server is unreachable.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        deadPort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        settings.Database_Connection_String = String.Format("Data Source=127.0.0.1,{0};Initial Catalog=BMS;User ID=sa;Password=x;Connect Timeout=2;", deadPort)
        settings.Standby_Connection_String = _fixture.ConnectionString
        Try
            ' With bFailover off, the unreachable primary makes the open fail instead of trying
            ' the standby.
            modLicenseSystem.bFailover = False
            Using con As New SqlConnection
                Assert.False(DatabaseConnection.Open_Database_Connection(con))
            End Using

            modLicenseSystem.bFailover = True
            Using con As New SqlConnection
                Assert.True(DatabaseConnection.Open_Database_Connection(con))
            End Using
            Assert.True(DatabaseConnection.IsConnectedToBackupDb)
            ' The reported server name is the Data Source of the standby, which is the fixture's
            ' server.
            Assert.Equal("127.0.0.1," & _fixture.Port, DatabaseConnection.ConnectedDbServerName)
        Finally
            ' The settings are global and other tests in the collection rely on them, so they are
            ' restored even if an assertion failed.
            modLicenseSystem.bFailover = False
            settings.Database_Connection_String = _fixture.ConnectionString
            settings.Standby_Connection_String = String.Empty
        End Try

        Using con As New SqlConnection
            Assert.True(DatabaseConnection.Open_Database_Connection(con))
        End Using
        ' A successful open of the primary clears the backup flag left by the failover above.
        Assert.False(DatabaseConnection.IsConnectedToBackupDb)
    End Sub

    <Fact>
    Public Sub SavedUserIsLoadedAndValidatedByPassword()
        ' Id 0 marks an unsaved user; after saving, the reloaded user carries a nonzero Id.
        Dim user As New Security.User With {.Id = 0, .Name = "Night Manager"}
        user.SetPassword("tuesday")
        Security.SaveUser.Save(user)

        Dim loaded As Security.User = Security.LoadUser.GetUser("Night Manager")
        Assert.NotNull(loaded)
        Assert.NotEqual(0, loaded.Id)
        Assert.True(loaded.ValidateUser("tuesday"))
        Assert.False(loaded.ValidateUser("wednesday"))
        ' An unknown name gives Nothing rather than throwing.
        Assert.Null(Security.LoadUser.GetUser("Nobody"))
    End Sub

    <Fact>
    Public Sub RefusedUserSaveReachesTheCaller()
        ' A user with no name is rejected by the database, and the SqlException reaches the
        ' caller.
        Dim user As New Security.User With {.Id = 0, .Name = Nothing}
        user.SetPassword("tuesday")

        Assert.Throws(Of SqlException)(Sub() Security.SaveUser.Save(user))
    End Sub

End Class
