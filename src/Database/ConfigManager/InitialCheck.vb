' Makes sure the primary connection string is set, and the standby one too when Get_Failover_Flag
' returns True, prompting through the connection dialog, then saves the settings. With
' checkConnections True, each server is probed once and the dialog reopens prefilled if the probe
' fails; cancelling keeps the old string.
Imports Microsoft.Data.ConnectionUI

Namespace Database.ConfigManager
Module InitialCheck

    Public Sub CheckDbIsConfigured(checkConnections As Boolean)

        If My.Settings.Database_Connection_String = String.Empty Then
            My.Settings.Database_Connection_String = GetUserConnectionString(, "Configure primary database server")
        End If

        If checkConnections Then
            If Not CanConnect() Then
                My.Settings.Database_Connection_String = GetUserConnectionString(My.Settings.Database_Connection_String, "Configure primary database server")
            End If
        End If

        If My.Settings.Standby_Connection_String = String.Empty AndAlso Get_Failover_Flag() Then
            My.Settings.Standby_Connection_String = GetUserConnectionString(, "Configure standby database server")
        End If

        ' The standby probe runs even when failover is off, so an empty standby string fails
        ' CanConnect(True) and still opens the dialog.
        If checkConnections Then
            If Not CanConnect(True) Then
                My.Settings.Standby_Connection_String = GetUserConnectionString(My.Settings.Standby_Connection_String, "Configure standby database server")
            End If
        End If

        My.Settings.Save()

    End Sub

End Module
End Namespace
