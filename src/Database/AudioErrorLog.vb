' Writes one audio playback error as a row in audio_error_log, passing all three values as SQL
' parameters. Failures of the insert are caught and logged rather than passed to the caller.
Imports NLog
Imports System.Data.SqlClient

Namespace Database
Module AudioErrorLog
    ReadOnly _logger As Logger = LogManager.GetLogger("Audio Error Logger")

    Public Sub LogAudioError(errorNumber As Integer, errorString As String, audioFilename As String)

        Dim sqlString As String = "INSERT INTO [audio_error_log] (AudioFilename, ErrorString, ErrorNumber)
                                 VALUES (@AudioFilename, @ErrorString, @ErrorNumber)"

        Using conn As New SqlConnection

            ' When Open_Database_Connection returns False, the row is skipped and nothing is
            ' logged, so that error is lost.
            If DatabaseConnection.Open_Database_Connection(conn) Then

                Using command As New SqlCommand(sqlString, conn)

                    command.Parameters.Add(New SqlParameter("@AudioFilename", audioFilename))
                    command.Parameters.Add(New SqlParameter("@ErrorString", errorString))
                    command.Parameters.Add(New SqlParameter("@ErrorNumber", errorNumber))

                    Try
                        command.ExecuteNonQuery()
                    Catch ex As Exception
                        _logger.Error(ex)
                    End Try

                End Using

            End If

        End Using

    End Sub

End Module
End Namespace
