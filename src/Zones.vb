' Reads and writes rows of the Zones table as PlayerSettings objects.
' Zones_Configure_Zones_FirstTime walks this machine's zone number range and, in one transaction,
' inserts a default row for each number that Get_Zone_Settings cannot find. Save_Zone_Settings
' writes a chosen set of columns back by Id. The two Get_Zone_Settings overloads look a zone up by
' Id or by number through Dapper. Each routine opens its own connection through
' Open_Database_Connection and logs errors from its own queries instead of raising them.
Imports Dapper
Imports NLog
Imports RestSharp.Extensions

Module Zones

    Private ReadOnly Logger As NLog.Logger = NLog.LogManager.GetLogger("Zone Config")

    Sub Zones_Configure_Zones_FirstTime()
        Dim sqlString As String = "INSERT INTO Zones (Id, Zone_Number, fk_machine_ID, Name) 
                             VALUES (@ID, @Zone_Number, (SELECT Id FROM machines WHERE Name = @MachineName), @Name)"


        Using cn As New SqlClient.SqlConnection
            If Open_Database_Connection(cn) Then
                ' The inserts share this transaction, but the Get_Zone_Settings checks use
                ' separate connections, so they do not see rows inserted earlier in the loop. Each
                ' number is checked only once.
                Using tr As SqlClient.SqlTransaction = cn.BeginTransaction()

                    ' VB evaluates both bounds once, so start 1 and end 4 check zones 1 to 4. A
                    ' start above the end inserts nothing.
                    For i As Integer = Machine_Get_Start_Zone() To Machine_Get_End_Zone()
                        ' Nothing also comes back when the lookup fails or when several rows share
                        ' the number, and each of those cases leads to an insert as well.
                        If Get_Zone_Settings(i) Is Nothing Then
                            Using cm As New SqlClient.SqlCommand(sqlString, cn, tr)
                                cm.Parameters.AddWithValue("@ID", Guid.NewGuid())
                                cm.Parameters.AddWithValue("@Zone_Number", i)
                                cm.Parameters.AddWithValue("@Name", String.Format("Zone {0}", i))
                                ' The subquery finds the machine row by Environment.MachineName
                                ' and gives NULL for fk_machine_ID when no row has that name.
                                cm.Parameters.AddWithValue("@MachineName", Environment.MachineName)

                                Try
                                    cm.ExecuteNonQuery()
                                Catch ex As Exception
                                    ' A failed insert is only logged, and the loop moves on to the
                                    ' next zone number.
                                    Logger.Error(ex)
                                End Try
                            End Using
                        End If

                    Next

                    Try
                        ' Without this commit, disposing the transaction would roll back every
                        ' insert.
                        tr.Commit()
                    Catch ex As Exception
                        Logger.Error(ex)
                    End Try

                End Using
            End If
        End Using
    End Sub

    Sub Save_Zone_Settings(playerSettings As PlayerSettings)
        'NOTE: This doesn't save EVERYTHING. It is rather targeted at a few little areas.

        Dim sqlString As String = "UPDATE Zones SET Name = @Name, 
                                Zone_Number = @Zone_Number,
                                Endpoint_Type = @Endpoint_Type, 
                                Endpoint_Device = @Output_Endpoint, 
                                Flags = @Output_Flags, 
                                Panning = @Panning, 
                                Mono = @Mono, 
                                AGC_Aggression = @AGC_Aggression, 
                                Music_TargetDB = @Music_TargetDB, 
                                Synchronise_Schedule = @Synchronise_Schedule,
                                VST_File = @vst_file,
                                VST_Config = @vst_config
                                WHERE Id = @ID"

        Using cn As New SqlClient.SqlConnection
            If Open_Database_Connection(cn) Then


                Using cm As New SqlClient.SqlCommand(sqlString, cn)
                    cm.Parameters.AddWithValue("@Name", playerSettings.Name)
                    cm.Parameters.AddWithValue("@Zone_Number", playerSettings.Zone_Number)
                    cm.Parameters.AddWithValue("@Endpoint_Type", playerSettings.Endpoint_Type)
                    cm.Parameters.AddWithValue("@Output_Endpoint", playerSettings.Endpoint_Device)
                    cm.Parameters.AddWithValue("@Output_Flags", playerSettings.Flags)
                    cm.Parameters.AddWithValue("@Panning", playerSettings.Panning)
                    cm.Parameters.AddWithValue("@Mono", playerSettings.Mono)
                    cm.Parameters.AddWithValue("@AGC_Aggression", playerSettings.AGC_Aggression)
                    cm.Parameters.AddWithValue("@Music_TargetDB", playerSettings.Music_TargetDB)
                    cm.Parameters.AddWithValue("@Synchronise_Schedule", playerSettings.Synchronise_Schedule)

                    ' Null VST values are sent as DBNull.Value because a parameter whose value is
                    ' Nothing counts as not supplied, and the command then fails.
                    If playerSettings.VST_File.HasValue Then
                        cm.Parameters.AddWithValue("@vst_file", playerSettings.VST_File)
                    Else
                        cm.Parameters.AddWithValue("@vst_file", DBNull.Value)
                    End If

                    If playerSettings.VST_Config.HasValue Then
                        cm.Parameters.AddWithValue("@vst_config", playerSettings.VST_Config)
                    Else
                        cm.Parameters.AddWithValue("@vst_config", DBNull.Value)
                    End If

                    ' Id picks the row, and Zone_Number is among the updated columns, so a zone
                    ' can be renumbered. An Id that matches no row changes nothing and reports
                    ' nothing.
                    cm.Parameters.AddWithValue("@ID", playerSettings.Id)

                    Try
                        cm.ExecuteNonQuery()

                    Catch ex As Exception
                        Logger.Error(ex)

                    End Try

                End Using
            End If
        End Using

    End Sub
    Function Get_Zone_Settings(zoneId As Guid) As PlayerSettings
        Logger.Debug("Get_Zone_Settings from database for zoneID {0}", zoneId)

        Using cn As New SqlClient.SqlConnection
            If Open_Database_Connection(cn) Then

                Dim sqlString As String = "SELECT * FROM zones WHERE Id = @ID"
                Try
                    ' Dapper binds the anonymous object's Id property to @ID and maps columns to
                    ' PlayerSettings properties by name. SingleOrDefault gives Nothing for no row
                    ' and throws for more than one, which is logged below.
                    Return cn.Query(Of PlayerSettings)(sqlString, New With {.Id = zoneId}).SingleOrDefault
                Catch ex As Exception
                    Logger.Error(ex)
                    Return Nothing
                End Try

            End If
        End Using

        ' Reached only when the connection could not be opened.
        Return Nothing

    End Function

    Function Get_Zone_Settings(zoneNumber As Integer) As PlayerSettings
        Logger.Debug("Get_Zone_Settings from database for zone number {0}", zoneNumber)

        Using cn As New SqlClient.SqlConnection
            If Open_Database_Connection(cn) Then

                ' The zone number is bound through a parameter still named @ID, so the Id property
                ' of the object below carries the number.
                Dim sqlString As String = "SELECT * FROM zones WHERE Zone_Number = @ID"
                Try
                    ' A number shared by several rows makes SingleOrDefault throw, so that case
                    ' also returns Nothing.
                    Return cn.Query(Of PlayerSettings)(sqlString, New With {.Id = zoneNumber}).SingleOrDefault
                Catch ex As Exception
                    Logger.Error(ex)
                    Return Nothing
                End Try

            End If
        End Using

        Return Nothing

    End Function

End Module
