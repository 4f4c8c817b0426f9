Imports System.Data.SqlClient
Imports NLog

Namespace Database.Import
    Public Class v6
        Inherits DBImporter

        ''' <summary>
        ''' Both connections must open before anything is copied. If either fails to open, the
        ''' import returns without writing anything and without raising an error.
        ''' </summary>
        Public Overrides Sub Import()
            ' The Using block closes and disposes the source connection on every exit path,
            ' including the early Return when Open fails.
            Using sourceConnection As New SqlConnection(ImportConnectionString)

                Try
                    ' Any exception from Open, such as a bad connection string or an unreachable
                    ' server, is caught and discarded, so the caller cannot tell a skipped import
                    ' from a finished one.
                    sourceConnection.Open()
                Catch ex As Exception
                    Return
                End Try

                ' The destination is only attempted after the source has opened, and the nested
                ' Using blocks dispose both connections in reverse order.
                Using destinationConnection As New SqlConnection(CurrentConnectionString)
                    Try
                        destinationConnection.Open()
                    Catch ex As Exception
                        Return
                    End Try

                    ' Each copy step commits its own transaction, so songs stay committed even if
                    ' copying characteristics later fails.
                    Copy_Songs(sourceConnection, destinationConnection)
                    ' The call order matters because Copy_Songs rethrows a failed commit, so
                    ' characteristics are then never copied; exceptions from Fill or
                    ' BeginTransaction in either step also propagate out of Import.
                    Copy_Characteristics(sourceConnection, destinationConnection)

                End Using
            End Using

        End Sub

        Private Sub Copy_Song_Characteristics(ByVal source As SqlConnection, ByVal destination As SqlConnection)
            Dim q As String = "SELECT * FROM [songCategoryAttributes1]"
            Using sourceCommand As New SqlCommand(q, source)

                Using sourceAdapter As New SqlDataAdapter(sourceCommand)
                    Using sourceData As New DataSet
                        sourceAdapter.Fill(sourceData)
                        ' An empty source table starts no transaction and writes nothing.
                        If sourceData.Tables(0).Rows.Count > 0 Then
                            Dim transaction As SqlTransaction = destination.BeginTransaction()
                            For Each row As DataRow In sourceData.Tables(0).Rows
                                Dim destCommandText As String = "INSERT INTO [dbo].[song_characteristics] ([Id], [fk_song_Id], [fk_characteristic_Id])
                                                       VALUES (@Id, @fk_song_Id, @fk_characteristic_Id)"
                                Using destCommand As New SqlCommand(destCommandText, destination, transaction)
                                    destCommand.Parameters.AddWithValue("@Id", row("MLM_categoryID"))
                                    destCommand.Parameters.AddWithValue("@Name", row("categoryName"))
                                    destCommand.Parameters.AddWithValue("@List", row("attributeNumber"))

                                    Try
                                        destCommand.ExecuteNonQuery()
                                    Catch ex As Exception
                                    End Try

                                End Using
                            Next
                            Try
                                transaction.Commit()
                            Catch ex As Exception
                            End Try

                        End If
                    End Using

                End Using

            End Using

        End Sub

        ''' <summary>
        ''' Copies old categories into characteristics, keeping MLM_categoryID as the new Id so
        ''' existing references to those ids still resolve.
        ''' </summary>
        Private Sub Copy_Characteristics(ByVal source As SqlConnection, ByVal destination As SqlConnection)
            ' SELECT * pulls every column, but only MLM_categoryID, categoryName and
            ' attributeNumber are read; a missing one of these throws when the row is indexed.
            Dim q As String = "SELECT * FROM categories"
            Using sourceCommand As New SqlCommand(q, source)

                Using sourceAdapter As New SqlDataAdapter(sourceCommand)
                    Using sourceData As New DataSet
                        ' Because the source connection is already open, Fill uses it as is and
                        ' leaves it open for the next copy step.
                        sourceAdapter.Fill(sourceData)
                        ' An empty categories table skips the transaction entirely, so nothing is
                        ' written and no commit is attempted.
                        If sourceData.Tables(0).Rows.Count > 0 Then
                            ' One local transaction covers every category insert, so none of them
                            ' become visible in the destination until Commit succeeds.
                            Dim transaction As SqlTransaction = destination.BeginTransaction()
                            For Each row As DataRow In sourceData.Tables(0).Rows
                                ' The list foreign key is resolved inside the insert:
                                ' attributeNumber 3 looks up the characteristic_lists row with
                                ' ListNumber 3. If no row matches, the subquery yields NULL. If
                                ' more than one row matches, the statement errors and the row is
                                ' skipped by the catch below.
                                Dim destCommandText As String = "INSERT INTO characteristics ([Id], [Name], [fk_characteristic_list_Id])
                                                       VALUES (@Id, @Name, (SELECT [Id] FROM [dbo].[characteristic_lists] WHERE ListNumber = @List))"
                                ' The transaction has to be passed to each command, because
                                ' SqlClient refuses to run a command on a connection that has a
                                ' pending local transaction unless the command is enlisted in it.
                                Using destCommand As New SqlCommand(destCommandText, destination, transaction)
                                    ' The source category id is written directly into the
                                    ' destination Id column, so the two column types must be
                                    ' compatible or every insert fails and is silently skipped.
                                    destCommand.Parameters.AddWithValue("@Id", row("MLM_categoryID"))
                                    destCommand.Parameters.AddWithValue("@Name", row("categoryName"))
                                    ' AddWithValue infers the SQL type from the row value, and a
                                    ' DBNull column is sent as NULL.
                                    destCommand.Parameters.AddWithValue("@List", row("attributeNumber"))

                                    ' A row whose insert throws, such as a duplicate Id, is
                                    ' skipped and the loop goes on with the next row.
                                    Try
                                        destCommand.ExecuteNonQuery()
                                    Catch ex As Exception
                                    End Try

                                End Using
                            Next
                            ' A failed commit reaches the caller, as this step did not persist.
                            Try
                                transaction.Commit()
                            Catch ex As Exception
                                ' Throw with no argument rethrows the original exception and keeps
                                ' its stack trace.
                                Throw
                            End Try

                        End If
                    End Using

                End Using

            End Using

        End Sub

        ''' <summary>
        ''' Copies songs, keeping MLM_songID as the Id. The old dowMonday..dowSunday columns map
        ''' one-to-one onto the Monday..Sunday flags.
        ''' </summary>
        Private Sub Copy_Songs(ByVal source As SqlConnection, ByVal destination As SqlConnection)
            ' The whole songs table is selected, and each of the twenty-one columns read below
            ' must exist in it, or indexing the row throws outside the per-row catch.
            Dim q As String = "SELECT * FROM songs"
            Using sourceCommand As New SqlCommand(q, source)

                Using sourceAdapter As New SqlDataAdapter(sourceCommand)
                    Using sourceData As New DataSet
                        ' Fill loads the whole songs table into memory before any insert runs.
                        sourceAdapter.Fill(sourceData)
                        ' With zero source songs no transaction is opened, so the destination is
                        ' left untouched and the step returns normally.
                        If sourceData.Tables(0).Rows.Count > 0 Then
                            ' All song inserts share this single transaction, which means the
                            ' successful rows are committed together at the end rather than one by
                            ' one.
                            Dim transaction As SqlTransaction = destination.BeginTransaction()
                            For Each row As DataRow In sourceData.Tables(0).Rows
                                ' Parameters are matched to the VALUES list by name, so the order
                                ' of the AddWithValue calls below does not need to follow the
                                ' column order here.
                                Dim destCommandText As String = "INSERT INTO songs (Id, Title, Artist1, Artist2, Artist3, AudioFileName, CueMarkerStart, CueMarkerMix, LevelReference, 
                                                                          Priority, Monday, Tuesday, Wednesday, Thursday, Friday, Saturday, Sunday, 
                                                                          todStart, todEnd, seasonalDateStart, seasonalDateEnd)
                                                       VALUES (@Id, @Title, @Artist1, @Artist2, @Artist3, @AudioFileName, @CueMarkerStart, @CueMarkerMix, @LevelReference,
                                                                @Priority, @Monday, @Tuesday, @Wednesday, @Thursday, @Friday, @Saturday, @Sunday, 
                                                                @todStart, @todEnd, @seasonalDateStart, @seasonalDateEnd)"
                                Using destCommand As New SqlCommand(destCommandText, destination, transaction)
                                    ' The old MLM_songID becomes the new Id; if the same id
                                    ' appears twice, the second insert fails and that song is
                                    ' dropped.
                                    destCommand.Parameters.AddWithValue("@Id", row("MLM_songID"))
                                    destCommand.Parameters.AddWithValue("@Title", row("Title"))
                                    destCommand.Parameters.AddWithValue("@Artist1", row("Artist1"))
                                    destCommand.Parameters.AddWithValue("@Artist2", row("Artist2"))
                                    destCommand.Parameters.AddWithValue("@Artist3", row("Artist3"))
                                    destCommand.Parameters.AddWithValue("@AudioFileName", row("AudioFileName"))
                                    destCommand.Parameters.AddWithValue("@CueMarkerStart", row("CueMarkerStart"))
                                    destCommand.Parameters.AddWithValue("@CueMarkerMix", row("CueMarkerMix"))
                                    destCommand.Parameters.AddWithValue("@LevelReference", row("LevelReference"))
                                    destCommand.Parameters.AddWithValue("@Priority", row("Priority"))
                                    destCommand.Parameters.AddWithValue("@Monday", row("dowMonday"))
                                    destCommand.Parameters.AddWithValue("@Tuesday", row("dowTuesday"))
                                    destCommand.Parameters.AddWithValue("@Wednesday", row("dowWednesday"))
                                    destCommand.Parameters.AddWithValue("@Thursday", row("dowThursday"))
                                    destCommand.Parameters.AddWithValue("@Friday", row("dowFriday"))
                                    destCommand.Parameters.AddWithValue("@Saturday", row("dowSaturday"))
                                    destCommand.Parameters.AddWithValue("@Sunday", row("dowSunday"))
                                    ' Time-of-day and seasonal date bounds are copied unchanged,
                                    ' with no conversion or validation of the start against the
                                    ' end.
                                    destCommand.Parameters.AddWithValue("@todStart", row("todStart"))
                                    destCommand.Parameters.AddWithValue("@todEnd", row("todEnd"))
                                    destCommand.Parameters.AddWithValue("@seasonalDateStart", row("seasonalDateStart"))
                                    destCommand.Parameters.AddWithValue("@seasonalDateEnd", row("seasonalDateEnd"))
                                    ' A failed insert only drops that song; the remaining rows are
                                    ' still attempted.
                                    Try
                                        destCommand.ExecuteNonQuery()
                                    Catch ex As Exception
                                    End Try

                                End Using
                            Next
                            Try
                                transaction.Commit()
                            Catch ex As Exception
                                ' Rethrowing the commit failure stops Import before
                                ' Copy_Characteristics runs.
                                Throw
                            End Try

                        End If
                    End Using

                End Using

            End Using

        End Sub

    End Class

End Namespace
