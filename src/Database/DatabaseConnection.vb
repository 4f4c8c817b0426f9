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
        Try
            con.ConnectionString = My.Settings.Database_Connection_String
            con.Open()
        Catch ex As Exception
            Logger.Error(ex)
        End Try

        If con.State = ConnectionState.Open Then
            IsConnectedToBackupDb = False
            ConnectedDbServerName = con.DataSource
            Return True
        End If

        ' The standby is tried only when the licence allows failover and one is configured.
        If Get_Failover_Flag() AndAlso My.Settings.Standby_Connection_String <> String.Empty Then
            Try
                con.ConnectionString = My.Settings.Standby_Connection_String
                con.Open()
            Catch ex As Exception
                Logger.Error(ex)
            End Try

            If con.State = ConnectionState.Open Then
                IsConnectedToBackupDb = True
                ConnectedDbServerName = con.DataSource
                Return True
            End If
        End If

        Return False
    End Function

End Module
