' Keeps this computer's row in the machines table, keyed by its computer name, holding the range
' of zone numbers it plays and whether it is a hot spare. Each routine opens its own connection
' through Open_Database_Connection and skips its query when that returns False.
' Register_Workstation creates or refreshes the row through a stored procedure and Machine_Update
' rewrites the same fields. The two zone getters read the bounds back for zone setup.
Imports System.Data.SqlClient
Imports NLog

Module Machine_Configuration
    ''' <summary>
    ''' Every query here matches on this name, so a renamed computer looks like a new machine.
    ''' </summary>
    Public Machine_Name As String = My.Computer.Name
    Private ReadOnly Logger As NLog.Logger = NLog.LogManager.GetLogger("Machine Configuration")

    Public Function Machine_Check_Exists() As Boolean

        Dim count As Integer = 0

        Using cn As New SqlConnection
            If Open_Database_Connection(cn) Then
                Using cm As New SqlCommand("SELECT COUNT(ID) FROM machines WHERE Name = @Name", cn)
                    cm.Parameters.AddWithValue("@Name", Machine_Name)
                    Try
                        ' If the query fails, the error is logged and count stays 0, which reads
                        ' as not registered.
                        count = CInt(cm.ExecuteScalar)
                    Catch ex As Exception
                        Logger.Error(ex)
                    End Try

                End Using
            End If
        End Using

        ' Worked cases: 0 gives False, 1 gives True, and duplicate rows such as 2 also give True.
        If count <= 1 Then
            Return Convert.ToBoolean(count)
        Else
            Return True
        End If
    End Function

    Sub Register_Workstation(IsHotSpare As Boolean, Zones_Start As Integer, Zones_End As Integer)
        'Register the workstation - this populates the dropdown boxes
        '                           and ensures that we can reference the machine
        '                           by its name in playout logs making troubleshooting a lot
        '                           easier

        Using cn As New SqlConnection
            If Open_Database_Connection(cn) Then
                ' Failures of Upsert_Machine are logged and not raised, so callers cannot tell
                ' whether registration happened.
                Using cm As New SqlCommand("Upsert_Machine", cn)
                    cm.CommandType = CommandType.StoredProcedure
                    cm.Parameters.AddWithValue("@name", Machine_Name)
                    cm.Parameters.AddWithValue("@zone_start", Zones_Start)
                    cm.Parameters.AddWithValue("@zone_end", Zones_End)
                    cm.Parameters.AddWithValue("@is_hotspair", IsHotSpare)

                    Try
                        cm.ExecuteNonQuery()
                    Catch ex As Exception
                        Logger.Error(ex)
                    End Try
                End Using
            End If
        End Using
    End Sub

    Sub Machine_Update(IsHotSpare As Boolean, Zones_Start As Integer, Zones_End As Integer)
        Logger.Debug("Machine Update")
        ' Only an existing row changes. If this machine was never registered, the update matches
        ' no row and nothing reports it.
        Dim sql As String = "UPDATE Machines SET Zones_Start = @Zones_Start, Zones_End = @Zones_End, Is_HotSpare = @Is_HotSpare WHERE Name = @Name"

        Using cn As New SqlConnection
            If Open_Database_Connection(cn) Then
                Using cm As New SqlCommand(sql, cn)
                    cm.Parameters.AddWithValue("@Name", Machine_Name)
                    cm.Parameters.AddWithValue("@Zones_Start", Zones_Start)
                    cm.Parameters.AddWithValue("@Zones_End", Zones_End)
                    cm.Parameters.AddWithValue("@Is_HotSpare", IsHotSpare)

                    Try
                        cm.ExecuteNonQuery()
                    Catch ex As Exception
                        Logger.Error(ex)
                    End Try

                End Using
            End If
        End Using
    End Sub

    Function Machine_Get_Start_Zone() As Integer
        Dim sqlString As String = "SELECT TOP 1 Zones_Start FROM Machines WHERE Name=@Name"

        Using cn As New SqlConnection
            If Open_Database_Connection(cn) Then
                Using cm As New SqlCommand(sqlString, cn)
                    cm.Parameters.Add(New SqlParameter("@Name", Machine_Name))
                    ' An empty result gives Nothing, which CInt turns into 0. A database error or
                    ' a NULL column is not caught here and reaches the caller.
                    Return CInt(cm.ExecuteScalar)
                End Using
            End If
        End Using

        ' Reached only when the connection cannot be opened, and Nothing becomes 0 for an Integer.
        Return Nothing

    End Function

    Function Machine_Get_End_Zone() As Integer
        Dim sqlString As String = "SELECT TOP 1 Zones_End FROM Machines WHERE Name=@Name"

        Using cn As New SqlConnection
            If Open_Database_Connection(cn) Then
                Using cm As New SqlCommand(sqlString, cn)
                    cm.Parameters.Add(New SqlParameter("@Name", Machine_Name))
                    ' Behaves as Machine_Get_Start_Zone does: no row gives 0 and errors are not
                    ' caught.
                    Return CInt(cm.ExecuteScalar)
                End Using
            End If
        End Using

        Return Nothing

    End Function

End Module
