' Applies SQL upgrade scripts placed in UpdateDirectory. Each top-level *.sql file is run as one
' command over a single shared connection and then deleted. A missing directory means nothing
' happens, and an unreachable database is logged and rethrown before any file is read.
Imports System.Data.SqlClient
Imports System.IO
Imports NLog

Namespace Database
Public Class CheckUpgrade

    Public Property ConnectionString As String

    Public Property UpdateDirectory As String

    Public Sub UpgradeDatabase()
        Dim logger As Logger = LogManager.GetLogger("CheckUpgrade")

        If Directory.Exists(UpdateDirectory) Then
            logger.Info("Checking {0} for SQL files...", UpdateDirectory)
            Dim files As IEnumerable(Of String) = Directory.EnumerateFiles(UpdateDirectory, "*.sql", SearchOption.TopDirectoryOnly)

            Using con As New SqlConnection(ConnectionString)
                Try
                    con.Open()
                Catch ex As Exception
                    ' The scripts stay for the next start when the database can't be reached.
                    logger.Error(ex)
                    Throw
                End Try

                ' Files come in whatever order the file system enumerates them, not sorted by
                ' name, so scripts cannot count on running in name order.
                For Each sqlFile In files
                    logger.Info("... {0} found", Path.GetFileName(sqlFile))

                    Using command As New SqlCommand
                        command.Connection = con
                        command.CommandText = File.ReadAllText(sqlFile)
                        Try
                            command.ExecuteNonQuery()
                        Catch ex As Exception
                            logger.Error(ex)
                        End Try

                        ' Deletion happens even when the script failed. A failed script is
                        ' therefore logged once and removed, not retried on the next start.
                        Try
                            File.Delete(sqlFile)
                        Catch exDel As Exception
                            logger.Error(exDel)
                        End Try
                    End Using
                Next

            End Using
        End If

    End Sub
End Class
End Namespace
