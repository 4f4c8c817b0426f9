''' <summary>
''' Shared by every test class marked &lt;Collection("Database")&gt;: starts the SQL Server stand-in
''' (stubs/SqlServer) on a free loopback port with a temporary database file, points the program's
''' own setting Database_Connection_String at it, applies the program's schema scripts with
''' Database.CheckUpgrade, and stops the server when the collection is done.
''' </summary>
Public Class DatabaseFixture
    Implements IDisposable

    ''' <summary>The connection string the program now uses (My.Settings.Database_Connection_String).</summary>
    Public ReadOnly Property ConnectionString As String

    ''' <summary>
    ''' Loopback port picked before the server starts; it is passed to the server on its command
    ''' line and embedded in ConnectionString.
    ''' </summary>
    Public ReadOnly Property Port As Integer

    Private ReadOnly _server As Process
    ''' <summary>
    ''' Temporary database file path passed to the server; Dispose deletes it along with its
    ''' -journal, -wal and -shm companions.
    ''' </summary>
    Private ReadOnly _databaseFile As String

    Public Sub New()
        Dim repoRoot As String = FindRepoRoot()
        ' The server is run from the solution's own build output, so the solution must be built
        ' before any database test runs.
        Dim serverDll As String = Path.Combine(repoRoot, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServer.dll")
        If Not File.Exists(serverDll) Then Throw New FileNotFoundException("Build the solution first: the SQL Server stand-in is missing.", serverDll)

        Port = FreeLoopbackPort()
        _databaseFile = Path.Combine(Path.GetTempPath(), "bms-test-" & Guid.NewGuid().ToString("N") & ".sqlite")

        ' Set once either output stream prints a line containing "listening on"; the constructor
        ' waits at most 60 seconds for it.
        Dim listening As New Threading.ManualResetEventSlim(False)
        Dim output As New Text.StringBuilder
        Dim info As New ProcessStartInfo("dotnet", String.Format("""{0}"" {1} ""{2}""", serverDll, Port, _databaseFile)) With {
            .UseShellExecute = False,
            .RedirectStandardOutput = True,
            .RedirectStandardError = True,
            .CreateNoWindow = True
        }
        _server = New Process With {.StartInfo = info}
        ' One handler serves stdout and stderr, whose events can arrive on different threads,
        ' hence the lock on output; a null Data marks the end of a stream.
        Dim onLine As DataReceivedEventHandler =
            Sub(sender, e)
                If e.Data Is Nothing Then Return
                SyncLock output
                    output.AppendLine(e.Data)
                End SyncLock
                If e.Data.Contains("listening on") Then listening.Set()
            End Sub
        AddHandler _server.OutputDataReceived, onLine
        AddHandler _server.ErrorDataReceived, onLine
        _server.Start()
        ' Asynchronous line reading can only begin after Start, and must begin before the wait so
        ' the ready line is seen.
        _server.BeginOutputReadLine()
        _server.BeginErrorReadLine()

        If Not listening.Wait(TimeSpan.FromSeconds(60)) Then
            StopServer()
            ' The server's collected output goes into the exception message so the cause of a
            ' failed start is visible in the test log.
            Throw New TimeoutException("The SQL Server stand-in did not start: " & output.ToString())
        End If

        ConnectionString = String.Format("Data Source=127.0.0.1,{0};Initial Catalog=BMS;User ID=sa;Password=bms-test;", Port)
        ' Program code that reads this setting now connects to the test server.
        Global.BackgroundMusicSystem.My.MySettings.Default.Database_Connection_String = ConnectionString

        ' The program's own upgrade deletes each script it runs, so it runs on a copy.
        Dim schemaCopy As String = Path.Combine(Path.GetTempPath(), "bms-schema-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(schemaCopy)
        ' Scripts come from the sqlschema folder beside the test assembly.
        For Each script In Directory.GetFiles(Path.Combine(TestBinFolder(), "sqlschema"), "*.sql")
            File.Copy(script, Path.Combine(schemaCopy, Path.GetFileName(script)))
        Next
        Dim upgrade As New Global.BackgroundMusicSystem.Database.CheckUpgrade With {
            .ConnectionString = ConnectionString,
            .UpdateDirectory = schemaCopy
        }
        upgrade.UpgradeDatabase()
        Directory.Delete(schemaCopy, True)
    End Sub

    Private Shared Function TestBinFolder() As String
        Return Path.GetDirectoryName(GetType(DatabaseFixture).Assembly.Location)
    End Function

    ''' <summary>
    ''' Climbs parent folders from the test bin folder until one holds BackgroundMusicSystem.sln,
    ''' throwing if the drive root is passed.
    ''' </summary>
    Private Shared Function FindRepoRoot() As String
        Dim dir As New DirectoryInfo(TestBinFolder())
        While dir IsNot Nothing AndAlso Not File.Exists(Path.Combine(dir.FullName, "BackgroundMusicSystem.sln"))
            dir = dir.Parent
        End While
        If dir Is Nothing Then Throw New DirectoryNotFoundException("BackgroundMusicSystem.sln not found above " & TestBinFolder())
        Return dir.FullName
    End Function

    Friend Shared Function FreeLoopbackPort() As Integer
        ' Binding port 0 lets the operating system choose an unused port; the listener is stopped
        ' so the server can bind that port.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    Private Sub StopServer()
        Try
            If Not _server.HasExited Then
                _server.Kill()
                _server.WaitForExit(5000)
            End If
        Catch ex As InvalidOperationException
        End Try
        _server.Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Emptying the connection pools before the kill leaves no pooled connection pointing at a
        ' server that is gone.
        System.Data.SqlClient.SqlConnection.ClearAllPools()
        StopServer()
        For Each suffix In {"", "-journal", "-wal", "-shm"}
            Try
                File.Delete(_databaseFile & suffix)
            Catch ex As IOException
            End Try
        Next
    End Sub

End Class

''' <summary>
''' xUnit builds one DatabaseFixture for all test classes in the "Database" collection and disposes
''' it after the last one.
''' </summary>
<CollectionDefinition("Database")>
Public Class DatabaseCollection
    Implements ICollectionFixture(Of DatabaseFixture)
End Class
