''' <summary>
''' Opens the connections the program's data routines use. Callers pass a new, empty connection;
''' it is pointed at the primary database, or at the standby when the primary can't be reached and
''' the licence allows failover, and opened. The status bar reads which one was used last.
''' </summary>
Module DatabaseConnection

    Private ReadOnly Logger As Logger = LogManager.GetLogger("Database Connection")

    ''' <summary>
    ''' True when the last connection opened went to the standby database.
    ''' </summary>
    Public Property IsConnectedToBackupDb As Boolean = False

    ''' <summary>
    ''' The server (Data Source) of the last connection opened.
    ''' </summary>
    Public Property ConnectedDbServerName As String = String.Empty

    Public Function Open_Database_Connection(con As SqlConnection) As Boolean
        If TryOpen(con, My.Settings.Database_Connection_String, False) Then Return True

        ' The standby is tried only when the licence allows failover and one is configured.
        Return Get_Failover_Flag() AndAlso My.Settings.Standby_Connection_String <> String.Empty AndAlso
               TryOpen(con, My.Settings.Standby_Connection_String, True)
    End Function

    Private Function TryOpen(con As SqlConnection, connectionString As String, standby As Boolean) As Boolean
        Try
            con.ConnectionString = connectionString
            con.Open()
        Catch ex As Exception
            Logger.Error(ex)
        End Try

        If con.State <> ConnectionState.Open Then Return False
        IsConnectedToBackupDb = standby
        ConnectedDbServerName = con.DataSource
        Return True
    End Function

End Module
