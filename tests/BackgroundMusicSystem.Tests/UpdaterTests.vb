''' <summary>
''' Content updates through the program's own Updater against the update-server stand-in
''' (stubs/UpdateServer), which serves a content folder made here: two songs with small WAV files,
''' a channel and a schedule entry.
''' </summary>
<Collection("Database")>
Public Class UpdaterTests
    Implements IDisposable

    Private ReadOnly _fixture As DatabaseFixture
    ''' <summary>
    ''' Field initialisers run before the constructor body, so both folders exist by the time the
    ''' constructor writes content into them. xUnit builds a new instance for each test, so every
    ''' test gets its own folders, IDs and server.
    ''' </summary>
    Private ReadOnly _contentFolder As String = NewTempFolder()
    Private ReadOnly _audioFolder As String = NewTempFolder()
    ''' <summary>
    ''' The site ID and secret key go on the server's command line at 530. Requests carry the key in
    ''' the X-Secret-Key header, as at 444.
    ''' </summary>
    Private ReadOnly _siteId As Guid = Guid.NewGuid()
    Private ReadOnly _secretKey As Guid = Guid.NewGuid()
    Private ReadOnly _channel As New Content.Channel With {.ID = Guid.NewGuid(), .Name = "Updated Lobby", .last_play_song_rule_days = 2}
    Private ReadOnly _songs As New List(Of Content.Song)
    Private ReadOnly _scheduleItem As Content.schedule
    Private ReadOnly _server As Process
    Private ReadOnly _endPoint As String

    Public Sub New(fixture As DatabaseFixture)
        _fixture = fixture

        ' A synchronised zone for the schedule entry, numbered apart from the other tests' zones.
        Dim zoneNumber As Integer = 2000 + New Random().Next(1000)
        ' Next(1000) gives 0 to 999, so the zone number falls between 2000 and 2999.
        NewZone(zoneNumber, "Updated zone")

        For i = 1 To 2
            ' The GUID makes file names differ between instances, so tests never share a
            ' downloaded file.
            Dim name As String = String.Format("update-{0}-{1}.wav", i, Guid.NewGuid().ToString("N"))
            Dim wav As Byte() = SmallWav(i)
            File.WriteAllBytes(Path.Combine(_contentFolder, name), wav)
            ' The checksum of the file as the program keeps it (My.Settings.EncryptionType 0: every
            ' bit inverted), as getFileMd5 gives it.
            Dim kept As Byte() = wav.Select(Function(b) Not b).ToArray()
            ' AudioChecksum is taken over the inverted bytes, so it equals what getFileMd5 returns
            ' for the kept file. The assert at 423 and the skip check at 433 both rely on this.
            _songs.Add(New Content.Song With {.SongId = Guid.NewGuid(), .Title = "Update song " & i, .Artist1 = "Updater", .AudioFileName = name,
                       .Priority = 5, .TodEnd = 2359, .SeasonalDateStart = 101, .SeasonalDateEnd = 1231, .dowMonday = True,
                       .AudioChecksum = Convert.ToBase64String(MD5.Create().ComputeHash(kept)), .Channels = {_channel.ID}})
        Next
        ' hhmm 930 is expected back unchanged in the schedule's startminute column at 429.
        _scheduleItem = New Content.schedule With {.scheduleID = Guid.NewGuid(), .fk_setID = _channel.ID, .zone = zoneNumber, .day_of_week = 3, .hhmm = 930}
        ' Writes channels.json, songs.json and schedule.json into the content folder that the
        ' server is given.
        WriteContent("channels", {_channel})
        WriteContent("songs", _songs)
        WriteContent("schedule", {_scheduleItem})

        Dim port As Integer = DatabaseFixture.FreeLoopbackPort()
        _endPoint = String.Format("http://127.0.0.1:{0}/", port)
        ' StartServer returns only after the server reports it is listening, so tests can send
        ' requests at once.
        _server = StartServer(port)
    End Sub

    <Fact>
    Public Sub UpdateDownloadsTheFilesAndAddsTheRows()
        Dim synchronised As New List(Of String)
        Dim updater As New Global.BackgroundMusicSystem.Updater.Updater With {
            .AudioFolder = _audioFolder, .SiteId = _siteId, .SecretKey = _secretKey, .ConnectionString = _fixture.ConnectionString,
            .EndPointURL = _endPoint, .UpdateParts = Global.BackgroundMusicSystem.Updater.Updater.UpdateElements.AllContent}
        ' Records progress as "progress/total file". The assert at 420 expects one event per song,
        ' in order, with 1-based progress.
        AddHandler updater.SyncronisingFile, Sub(file, progress, total) synchronised.Add(String.Format("{0}/{1} {2}", progress, total, file))
        ' Blocks until the updater raises Finished, or fails after 60 seconds.
        RunToEnd(updater)

        Assert.Equal({"1/2 " & _songs(0).AudioFileName, "2/2 " & _songs(1).AudioFileName}, synchronised)
        For Each song In _songs
            Dim kept As String = Path.Combine(_audioFolder, song.AudioFileName)
            Assert.Equal(song.AudioChecksum, getFileMd5(kept))
            Assert.Equal(song.Title, Scalar("SELECT Title FROM songs WHERE Id = @Id", song.SongId))
            ' Each song gets exactly one updateLog row with result 1, keyed by the song ID as a
            ' string.
            Assert.Equal(1, Scalar("SELECT COUNT(*) FROM updateLog WHERE object_id = @Id AND result = 1", song.SongId.ToString()))
        Next
        Assert.Equal("Updated Lobby", Scalar("SELECT Name FROM channel WHERE Id = @Id", _channel.ID))
        ' One channel_songs row for each song that lists the channel in Channels, giving 2.
        Assert.Equal(2, Scalar("SELECT COUNT(*) FROM channel_songs WHERE fk_channel_id = @Id", _channel.ID))
        Assert.Equal(930, Scalar("SELECT startminute FROM schedule WHERE Id = @Id AND fk_channel_id = @Channel", _scheduleItem.scheduleID, _channel.ID))

        ' A file already kept with the server's checksum is not downloaded again.
        Dim firstFile As String = Path.Combine(_audioFolder, _songs(0).AudioFileName)
        ' A distinctive write time: if the second run rewrote the file, the time would change.
        File.SetLastWriteTimeUtc(firstFile, New Date(2001, 1, 1))
        RunToEnd(updater)
        Assert.Equal(New Date(2001, 1, 1), File.GetLastWriteTimeUtc(firstFile))
    End Sub

    <Fact>
    Public Sub FailedDownloadAnswersFalseAndWritesNoFile()
        ' My.Settings.Default is shared, so EncryptionType is saved here and restored in Finally.
        Dim settings = Global.BackgroundMusicSystem.My.MySettings.Default
        Dim previous = settings.EncryptionType
        Dim url As String
        Using web As New WebClient
            web.Headers("X-Secret-Key") = _secretKey.ToString()
            ' Fetches the song list with the right key to get a real presigned URL. Below, its
            ' file name is swapped for one the server has no file for.
            url = JsonConvert.DeserializeObject(Of List(Of Content.Song))(web.DownloadString(_endPoint & "sites/" & _siteId.ToString() & "/songs"))(0).PresignedURL
        End Using
        Try
            ' A file the server doesn't have, in both the plain and the encrypted way.
            For Each encryption As Byte In {0, 1}
                settings.EncryptionType = encryption
                Dim missing As New Global.BackgroundMusicSystem.Updater.Downloader With {.AudioFolder = _audioFolder, .URL = url.Replace(_songs(0).AudioFileName, "missing.wav"), .Filename = "missing.wav"}
                Assert.False(missing.DownloadFile())
                Assert.False(File.Exists(Path.Combine(_audioFolder, "missing.wav")))
            Next
            ' A file that can't be saved: its folder is gone.
            Dim unsaved As New Global.BackgroundMusicSystem.Updater.Downloader With {.AudioFolder = Path.Combine(_audioFolder, "gone"), .URL = url, .Filename = _songs(0).AudioFileName}
            Assert.False(unsaved.DownloadFile())
        Finally
            settings.EncryptionType = previous
        End Try
    End Sub

    <Fact>
    Public Sub ScheduledUpdateWithAWrongSecretKeyChangesNothingAndIsLogged()
        ' Counts taken before the job runs, to show afterwards that it added no songs or schedule
        ' rows.
        Dim songsBefore As Object = Scalar("SELECT COUNT(*) FROM songs")
        Dim scheduleBefore As Object = Scalar("SELECT COUNT(*) FROM schedule")

        ' The job data as frmMDI.SetupScheduleJob sets it for an updateConfig row.
        Dim job As IJobDetail = JobBuilder.Create(GetType(Global.BackgroundMusicSystem.Updater.Updater)).WithIdentity(Guid.NewGuid().ToString, "group1").Build()
        job.JobDataMap("audioFolder") = _audioFolder
        job.JobDataMap("ConnectionString") = _fixture.ConnectionString
        job.JobDataMap("SiteId") = _siteId
        ' A fresh GUID rather than _secretKey, so the server refuses the update.
        job.JobDataMap("SecretKey") = Guid.NewGuid()
        job.JobDataMap("EndPointURL") = _endPoint
        job.JobDataMap("UpdateParts") = 0
        job.JobDataMap("updateJobId") = Guid.NewGuid()
        ' Result and Wait make Quartz's asynchronous calls synchronous for the test.
        Dim scheduler As IScheduler = New StdSchedulerFactory().GetScheduler().Result
        scheduler.Start().Wait()
        scheduler.ScheduleJob(job, TriggerBuilder.Create().StartNow().Build()).Wait()
        ' The job is removed once its only trigger has fired and the job has run.
        Dim watch As Stopwatch = Stopwatch.StartNew()
        ' Polls every 100 ms until the job is gone, for at most 60 seconds.
        While scheduler.CheckExists(job.Key).Result AndAlso watch.Elapsed < TimeSpan.FromSeconds(60)
            Threading.Thread.Sleep(100)
        End While
        ' Shutdown(True) waits for running jobs to complete, so the job has finished before the
        ' asserts.
        scheduler.Shutdown(True).Wait()

        Assert.Empty(Directory.GetFiles(_audioFolder))
        Assert.Equal(songsBefore, Scalar("SELECT COUNT(*) FROM songs"))
        Assert.Equal(scheduleBefore, Scalar("SELECT COUNT(*) FROM schedule"))
        Assert.Equal(0, Scalar("SELECT COUNT(*) FROM channel WHERE Id = @Id", _channel.ID))
        ' The refused update leaves one updateLog row with result 0, keyed by the site ID as a
        ' string.
        Assert.Equal(1, Scalar("SELECT COUNT(*) FROM updateLog WHERE object_id = @Id AND result = 0", _siteId.ToString()))
    End Sub

    Private Shared Sub RunToEnd(updater As Global.BackgroundMusicSystem.Updater.Updater)
        ' The handler is added before StartUpdater so a quick finish is not missed. It is removed
        ' afterwards because UpdateDownloadsTheFilesAndAddsTheRows runs the same updater twice,
        ' and the first run's event is disposed when Using ends.
        Using finished As New Threading.ManualResetEventSlim(False)
            Dim onFinished As Global.BackgroundMusicSystem.Updater.Updater.FinishedEventHandler = Sub() finished.Set()
            AddHandler updater.Finished, onFinished
            updater.StartUpdater()
            Assert.True(finished.Wait(TimeSpan.FromSeconds(60)), "The update did not finish")
            RemoveHandler updater.Finished, onFinished
        End Using
    End Sub

    ''' <summary>A mono 16-bit 8 kHz WAV file of 100 samples.</summary>
    Private Shared Function SmallWav(seed As Integer) As Byte()
        Using stream As New MemoryStream, writer As New BinaryWriter(stream)
            ' The RIFF size is 36 header bytes after this field plus 200 data bytes (100 samples
            ' of 2 bytes each).
            writer.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : writer.Write(36 + 200)
            writer.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt ")) : writer.Write(16)
            ' PCM format 1, one channel, 8000 Hz, and a byte rate of 16000, which is 8000 samples
            ' per second times 2 bytes.
            writer.Write(CShort(1)) : writer.Write(CShort(1)) : writer.Write(8000) : writer.Write(16000)
            ' Block align 2 (one 16-bit sample per frame) and 16 bits per sample.
            writer.Write(CShort(2)) : writer.Write(CShort(16))
            writer.Write(Text.Encoding.ASCII.GetBytes("data")) : writer.Write(200)
            For i = 0 To 99
                ' The Mod keeps samples below 30000, so CShort cannot overflow. For example, seed
                ' 2 and i 99 give 59400 Mod 30000 = 29400. Different seeds give different files
                ' and so different checksums.
                writer.Write(CShort((i * seed * 300) Mod 30000))
            Next
            ' Flushing pushes the writer's buffered bytes into the stream before ToArray copies
            ' them.
            writer.Flush()
            Return stream.ToArray()
        End Using
    End Function

    Private Sub WriteContent(part As String, items As IEnumerable)
        File.WriteAllText(Path.Combine(_contentFolder, part & ".json"), JsonConvert.SerializeObject(items))
    End Sub

    Private Function StartServer(port As Integer) As Process
        ' Walks up from the test assembly's folder until it finds the folder holding the solution
        ' file, which is where the server DLL path starts.
        Dim dir As New DirectoryInfo(Path.GetDirectoryName(GetType(UpdaterTests).Assembly.Location))
        While Not File.Exists(Path.Combine(dir.FullName, "BackgroundMusicSystem.sln"))
            dir = dir.Parent
        End While
        Dim serverDll As String = Path.Combine(dir.FullName, "stubs", "UpdateServer", "bin", "Debug", "net10.0", "UpdateServer.dll")
        ' The arguments are the DLL, port, content folder, site ID and secret key. The quotes keep
        ' paths with spaces whole.
        Dim server As Process = Process.Start(New ProcessStartInfo("dotnet", String.Format("""{0}"" {1} ""{2}"" {3} {4}", serverDll, port, _contentFolder, _siteId, _secretKey)) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .CreateNoWindow = True})
        ' ReadLine blocks until the first output line. It returns Nothing if the process ends
        ' without writing one, and the next line turns that into an error.
        Dim line As String = server.StandardOutput.ReadLine()
        If line Is Nothing OrElse Not line.StartsWith("listening on") Then Throw New InvalidOperationException("The update server stand-in did not start")
        Return server
    End Function

    ' The first value is @Id, the second @Channel.
    Private Function Scalar(sql As String, ParamArray values As Object()) As Object
        Using con As New SqlConnection(_fixture.ConnectionString)
            con.Open()
            Using cmd As New SqlCommand(sql, con)
                For i = 0 To values.Length - 1
                    ' Parameters are named by position: the first is @Id and every later one is
                    ' @Channel.
                    cmd.Parameters.AddWithValue(If(i = 0, "@Id", "@Channel"), values(i))
                Next
                ' ExecuteScalar returns the first column of the first row, or Nothing when there
                ' is no row.
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Shared Function NewTempFolder() As String
        ' A GUID-named folder under the temporary path, so instances never share a folder.
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "bms-update-" & Guid.NewGuid().ToString("N"))).FullName
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kills the server only if it is still running, waits up to 5 seconds for it to exit, then
        ' deletes both folders with their contents.
        If Not _server.HasExited Then _server.Kill()
        _server.WaitForExit(5000)
        _server.Dispose()
        Directory.Delete(_contentFolder, True)
        Directory.Delete(_audioFolder, True)
    End Sub

End Class
