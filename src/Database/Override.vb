Imports System.Data.SqlClient
Imports NLog

Namespace Database
    Module override
        ''' <summary>
        ''' Opens a new connection per call. True once the delete runs; delete errors are logged,
        ''' not thrown, and give False.
        ''' </summary>
        Public Function DeleteOverrideChannel(channelId As Guid) As Boolean
            Dim log As NLog.Logger = LogManager.GetLogger("Override Database")
            Using channelConnection As New SqlConnection()

                If Not Open_Database_Connection(channelConnection) Then
                    ' Exit Function returns the Boolean default, False.
                    Exit Function
                End If

                Using cmd As New SqlCommand("DELETE FROM override_channel WHERE Id = @id", channelConnection)
                    cmd.Parameters.AddWithValue("@Id", channelId)
                    Try
                        ' The affected-row count is discarded, so a missing Id passes silently.
                        cmd.ExecuteNonQuery()
                        Return True
                    Catch ex As Exception
                        log.Error(ex)
                    End Try
                End Using
            End Using
        End Function

    End Module
End Namespace
