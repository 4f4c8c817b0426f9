''' <summary>
''' The folder monitor's commercial import; it needs the zone players' form, which it tells about
''' each commercial it imports or withdraws.
''' </summary>
<Collection("Database")>
Public Class ContentImportTests
    Implements IDisposable

    ''' <summary>
    ''' The test's own temporary audio folder, which the constructor makes the program's update
    ''' folder, so the imported audio is moved here and Dispose deletes it.
    ''' </summary>
    Private ReadOnly _audioFolder As String

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets a fresh audio folder, and the
    ''' shared updateBaseDirectory setting is pointed at it before any import runs.
    ''' </summary>
    Public Sub New(fixture As DatabaseFixture)
        TestLicence.Accept(1)
        _audioFolder = NewFolder("audio")
        Global.BackgroundMusicSystem.My.MySettings.Default.updateBaseDirectory = _audioFolder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' If a file in the folder is still open, the delete throws IOException; the folder is then
        ' left behind rather than failing the test.
        Try
            Directory.Delete(_audioFolder, True)
        Catch ex As IOException
        End Try
    End Sub

    <Fact>
    Public Sub CommercialIsImportedFromItsMxfDescriptionAndWithdrawnAgain()
        ' Exact play times go to zone number 1.
        If Rows("SELECT Id FROM zones WHERE Zone_Number = 1").Rows.Count = 0 Then NewZone(1, "Zone 1")
        ' A new category for this run, given to the monitor as ImportCategory; the import must
        ' store it as the message's fk_message_categories_id.
        Dim categoryId As Guid = Guid.NewGuid()
        Exec("INSERT INTO message_categories (Id, Name) VALUES (@Id, 'Imported')", "@Id", categoryId)

        Dim importFolder As String = NewFolder("import")
        ' Six random hex characters make the audio name unique, so Select_Message by file name
        ' finds only this run's commercial.
        Dim audioName As String = "spot-" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".wav"
        MakeWav(Path.Combine(importFolder, audioName), 1)
        Dim description As String = Path.Combine(importFolder, Path.ChangeExtension(audioName, ".mxf"))
        File.WriteAllText(description, "{""AudioFilename"": """ & audioName & """, ""Enabled"": true, ""Title"": ""Summer sale"",
            ""StartDate"": ""2026-01-01T00:00:00"", ""EndDate"": null, ""StartTime"": ""09:00"", ""EndTime"": ""17:30"",
            ""Monday"": true, ""Tuesday"": true, ""Wednesday"": true, ""Thursday"": true, ""Friday"": true, ""Saturday"": false, ""Sunday"": false,
            ""TargetPlaysPerDay"": 4, ""MinimumSeparationMinutes"": 30, ""ExactPlayTimes"": [""12:00""]}")

        ' The folder monitor as the main window sets it up, with the zone players' form open.
        Dim monitor As New Import.MonitorFolder With {
            .AudioFolder = Global.BackgroundMusicSystem.My.MySettings.Default.updateBaseDirectory,
            .DatabaseConnectionString = Global.BackgroundMusicSystem.My.MySettings.Default.Database_Connection_String,
            .FolderPath = importFolder,
            .ImportCategory = categoryId}
        Using players As New frmChannels
            players.Show()
            ' ImportFile is called directly through reflection instead of waiting for a folder
            ' event, and CallPrivate rethrows the inner exception so a failure shows its real
            ' cause.
            CallPrivate(monitor, "ImportFile", description)

            Dim message = NonMusicItems.Select_Message(audioName)
            Assert.NotNull(message)
            Assert.Equal("Summer sale", message.Title)
            Assert.Equal(categoryId, message.fk_message_categories_id)
            ' Times are stored as hours times 100 plus minutes: "09:00" gives 900 and "17:30"
            ' gives 1730.
            Assert.Equal(900, message.todStart)
            Assert.Equal(1730, message.todEnd)
            Assert.Equal(New Date(2026, 1, 1), message.commenceDate)
            Assert.False(message.Saturday)
            Assert.Equal(4, Rows("SELECT targetPlaysPerDay FROM messages WHERE Id = @Id", "@Id", message.ID).Rows(0)(0))
            Assert.Equal("12:00", Rows("SELECT event_time FROM exact_timed_events WHERE fk_message_id = @Id", "@Id", message.ID).Rows(0)(0))
            ' The audio has moved to the audio folder and the description is gone.
            Assert.True(File.Exists(Path.Combine(_audioFolder, audioName)))
            Assert.False(File.Exists(Path.Combine(importFolder, audioName)))
            Assert.False(File.Exists(description))

            ' A description with Enabled false withdraws the commercial.
            File.WriteAllText(description, "{""AudioFilename"": """ & audioName & """, ""Enabled"": false}")
            ' The second pass uses the same file name with Enabled false, which must remove both
            ' the database row and the moved audio.
            CallPrivate(monitor, "ImportFile", description)
            Assert.Null(NonMusicItems.Select_Message(audioName))
            Assert.False(File.Exists(Path.Combine(_audioFolder, audioName)))
            players.Close()
        End Using
        Directory.Delete(importFolder, True)
    End Sub

    <Fact>
    Public Sub DescriptionStillHeldByItsWriterIsLeftForTheNextPass()
        Dim importFolder As String = NewFolder("import")
        Dim description As String = Path.Combine(importFolder, "spot.mxf")
        Dim monitor As New Import.MonitorFolder With {.AudioFolder = _audioFolder, .FolderPath = importFolder}
        ' FileShare.None makes any open of the description fail, as it would while another program
        ' is still writing it.
        Using writer As New FileStream(description, FileMode.Create, FileAccess.Write, FileShare.None)
            CallPrivate(monitor, "ImportFile", description)
        End Using
        ' The description is still there, so a later pass can import it once the writer has let it
        ' go.
        Assert.True(File.Exists(description))
        Directory.Delete(importFolder, True)
    End Sub

End Class
