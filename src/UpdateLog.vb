Imports System.Data.SqlClient
Imports NLog

Module UpdateLog

    Public Enum update_type
        Music = 1
        Commercial = 2
        Time_Schedule = 4
        Channel = 8
        Wheel = 16
    End Enum

    Public Sub CreateUpdateLogEvent(ByVal update_type As update_type, ByVal result As Int16, ByVal object_id As String)

        Using connection As New SqlConnection

            ' When the connection cannot be opened, the event is dropped without an error.
            If Open_Database_Connection(connection) Then
                Dim query As String = "INSERT INTO updateLog (update_type, result, object_id, update_time) VALUES (@update_type, @result, @object_id, @update_time)"

                Using command As New SqlCommand(query, connection)
                    command.Parameters.AddWithValue("@update_type", update_type)
                    command.Parameters.AddWithValue("@result", result)
                    command.Parameters.AddWithValue("@object_id", object_id)
                    ' The timestamp is the local clock at the moment of the call, not UTC.
                    command.Parameters.AddWithValue("@update_time", DateTime.Now)

                    ' Insert failures are swallowed, so logging never throws to the caller, but a
                    ' failed event leaves no row.
                    Try
                        command.ExecuteNonQuery()
                    Catch ex As Exception
                    End Try
                End Using
            End If
        End Using
    End Sub
End Module
