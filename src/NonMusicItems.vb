' Chooses which message to play from a category for a zone, records plays, and maintains the
' message, category and import-folder tables. GetNonMusicItem drives selection. It trims the
' in-memory TempHistoryCache, then asks GetValidMessages for messages whose weekday, time of day,
' season and commence/expire window fit playTime. It returns the one played least recently, with
' plays taken from GetMessageHistory, which merges database history with the cache. Each pick goes
' into the cache at once, so an immediate second call ranks it as just played even before
' logMessageSelected or logMessagePlayed writes a row. UpsertMessageApi applies one imported
' message, and every method opens and disposes its own connection through
' Open_Database_Connection.
Imports Dapper
Imports NLog

Module NonMusicItems

    ''' <summary>
    ''' In-memory picks made by GetNonMusicItem, shared by all zones and calls for the module's
    ''' lifetime. GetMessageHistory adds the matching zone's entries to database history, and
    ''' GetNonMusicItem trims old entries before each pick.
    ''' </summary>
    Private TempHistoryCache As New List(Of CommercialMessageHistory)
    Private ReadOnly _logger As Logger = LogManager.GetLogger("Non Music Routines")

    ''' <summary>
    ''' Fills an iGrid drop-down with every category, using Id as the value and Name as the text;
    ''' nothing is added if the connection cannot be opened.
    ''' </summary>
    Public Sub MessageCategoriesToGridCombo(combo As TenTec.Windows.iGridLib.iGDropDownList)

        Using cn As New SqlClient.SqlConnection
            If Open_Database_Connection(cn) Then

                Using cm As New SqlClient.SqlCommand("SELECT Id, Name FROM message_categories", cn)
                    combo.FillWithData(cm, "Id", "Name")
                End Using
            End If
        End Using

    End Sub

    ''' <summary>
    ''' The message categories in name order, keyed by Id, for a category drop-down.
    ''' </summary>
    Public Function Select_Message_Category_Names() As Dictionary(Of Guid, String)
        Dim categories As New Dictionary(Of Guid, String)
        Using cn As New SqlClient.SqlConnection
            If Open_Database_Connection(cn) Then
                For Each category In cn.Query(Of message_categories)("SELECT Id, Name FROM message_categories ORDER BY Name ASC")
                    ' Dictionary.Add throws ArgumentException if the query returns the same Id
                    ' twice; a failed connection yields the empty dictionary.
                    categories.Add(category.Id, category.Name)
                Next
            End If
        End Using
        Return categories
    End Function

    ''' <summary>
    ''' Loads every import folder with its category key into the grid; the grid is left untouched if
    ''' the connection fails.
    ''' </summary>
    Public Sub ImportFoldersToGrid(grid As TenTec.Windows.iGridLib.iGrid)
        Using cn As New SqlClient.SqlConnection
            If Open_Database_Connection(cn) Then
                Using cm As New SqlClient.SqlCommand("SELECT Id, FolderPath, fk_message_categories_id FROM message_import_folders", cn)
                    grid.FillWithData(cm, True)
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Returns Nothing, not an empty list, when the connection cannot be opened, so callers must
    ''' check for it.
    ''' </summary>
    Public Function Select_Import_Lists() As List(Of Database.Model.import_folder)
        Using cn As New SqlClient.SqlConnection
            If Open_Database_Connection(cn) Then
                Return cn.Query(Of Database.Model.import_folder)("SELECT * FROM message_import_folders").ToList
            End If
            Return Nothing
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing when no row matches or the connection fails; SingleOrDefault throws if more
    ''' than one row has this Id.
    ''' </summary>
    Public Function Select_Message(ID As Guid) As CommercialMessage
        Using cn As New SqlClient.SqlConnection
            If Open_Database_Connection(cn) Then
                Return cn.Query(Of CommercialMessage)("SELECT * FROM messages WHERE Id = @ID", New With {.Id = ID}).SingleOrDefault
            End If
            Return Nothing
        End Using
    End Function

    Public Function Select_Message(Filename As String) As CommercialMessage
        Using cn As New SqlClient.SqlConnection
            If Open_Database_Connection(cn) Then
                Return cn.Query(Of CommercialMessage)("SELECT * FROM messages WHERE AudioFilename = @ID", New With {.Id = Filename}).SingleOrDefault
            End If
            Return Nothing
        End Using
    End Function

    ''' <summary>
    ''' Reads the category's VolumeOffset with a default of 1.0. Convert.ToSingle turns a missing
    ''' row (Nothing from ExecuteScalar) into 0, while a NULL column raises an exception that is
    ''' logged and leaves 1.0. A failed connection also gives 1.0.
    ''' </summary>
    Public Function GetCategoryLevelOffset(id As Guid) As Single
        Dim qry = "SELECT VolumeOffset FROM message_categories WHERE Id=@ID"
        Dim volOffset As Single = 1.0F

        Using cn As New SqlClient.SqlConnection
            If Open_Database_Connection(cn) Then
                Using cm As New SqlClient.SqlCommand(qry, cn)
                    cm.Parameters.Add(New SqlClient.SqlParameter("@ID", id))

                    Try
                        volOffset = Convert.ToSingle(cm.ExecuteScalar)
                    Catch ex As Exception
                        _logger.Error(ex)
                    End Try
                End Using
            End If
        End Using
        Return volOffset
    End Function

    ''' <summary>
    ''' Working record for one eligible message: its plays in this zone, newest first, and the date
    ''' of the latest play, used to rank candidates.
    ''' </summary>
    Private Structure Message
        Dim ID As Guid
        Dim LastPlay As DateTime
        Dim History As CommercialMessageHistory()
    End Structure

    ''' <summary>
    ''' Builds the eligibility query from playTime and attaches play history from GetMessageHistory,
    ''' loaded once for the zone and filtered per message. Times and dates are compared as integers:
    ''' at 14:35 on 7 March, todStart &lt;= 1435 &lt;= todEnd and seasonalDateStart &lt;= 307 &lt;=
    ''' seasonalDateEnd must hold. Commence and expire dates may be NULL for no limit.
    ''' </summary>
    Private Function GetValidMessages(category As Guid, Zone As Guid, playTime As Date) As List(Of Message)
        Dim history = GetMessageHistory(Zone)

        Dim qry = "SELECT * FROM messages WHERE (fk_message_categories_id = @Category) 
                                    AND (todStart <= @todStart) 
                                    AND (todEnd >= @todEnd) 
                                    AND (seasonalDateStart <= @seasonalStart) 
                                    AND (seasonalDateEnd >= @seasonalEnd) 
                                    AND (commenceDate IS NULL OR commenceDate <= @datenow) 
                                    AND (expireDate IS NULL OR expireDate >= @datenow)"
        ' Adds the weekday flag matching playTime, so a Saturday play keeps only rows with
        ' Saturday = 1.
        Select Case playTime.DayOfWeek
            Case DayOfWeek.Monday
                qry &= " AND (Monday = 1)"
            Case DayOfWeek.Tuesday
                qry &= " AND (Tuesday = 1)"
            Case DayOfWeek.Wednesday
                qry &= " AND (Wednesday = 1)"
            Case DayOfWeek.Thursday
                qry &= " AND (Thursday = 1)"
            Case DayOfWeek.Friday
                qry &= " AND (Friday = 1)"
            Case DayOfWeek.Saturday
                qry &= " AND (Saturday = 1)"
            Case DayOfWeek.Sunday
                qry &= " AND (Sunday = 1)"
        End Select

        Dim results As New List(Of Message)
        Using cn As New SqlClient.SqlConnection
            If Open_Database_Connection(cn) Then
                Using cm As New SqlClient.SqlCommand(qry, cn)
                    cm.Parameters.Add(New SqlClient.SqlParameter("@Category", category))
                    ' Format "HHmm" gives a 24-hour value with leading zeros that CInt drops, so
                    ' 09:05 becomes 905; "MMdd" works the same way, making 7 March 307.
                    cm.Parameters.Add(New SqlClient.SqlParameter("@todStart", CInt(Format(playTime, "HHmm"))))
                    cm.Parameters.Add(New SqlClient.SqlParameter("@todEnd", CInt(Format(playTime, "HHmm"))))
                    cm.Parameters.Add(New SqlClient.SqlParameter("@seasonalStart", CInt(Format(playTime, "MMdd"))))
                    cm.Parameters.Add(New SqlClient.SqlParameter("@seasonalEnd", CInt(Format(playTime, "MMdd"))))
                    cm.Parameters.Add(New SqlClient.SqlParameter("@datenow", playTime))
                    Dim da As New SqlClient.SqlDataAdapter(cm)
                    Dim ds As New DataSet
                    ' A query or conversion failure is logged, and whatever candidates were built
                    ' before it are still returned.
                    Try
                        da.Fill(ds)
                        For Each item As DataRow In ds.Tables(0).Rows
                            Dim candidate As New Message
                            candidate.ID = item("Id")
                            ' Sorted newest first, so History(0) is the latest play and becomes
                            ' LastPlay.
                            Dim messageHistory = From historyItem In history
                                           Where historyItem.Id = candidate.ID
                                           Order By historyItem.PlayDate Descending
                            Dim index As Integer = 0
                            ReDim candidate.History(messageHistory.Count)
                            For Each play In messageHistory
                                candidate.History(index) = play
                                index += 1
                            Next
                            ' see if we have history or not
                            If messageHistory.Count > 0 Then
                                candidate.LastPlay = candidate.History(0).PlayDate
                            Else
                                ' we don't have a last play so set it to some date primative!
                                candidate.LastPlay = New DateTime(1970, 1, 1)
                            End If
                            ' Messages never played keep the 1970 date, so GetNonMusicItem's
                            ' ascending sort places them ahead of any played message.
                            results.Add(candidate)
                        Next
                    Catch ex As Exception
                        _logger.Error("GetValidMessages", ex)
                    Finally
                        cm.Dispose()
                        ds.Dispose()
                        da.Dispose()
                        ds = Nothing : da = Nothing
                    End Try
                End Using
            End If
        End Using

        Return results
    End Function

    ''' <summary>
    ''' Returns the zone's database plays plus its TempHistoryCache entries, so a pick not yet
    ''' written to message_history still counts as a play. The cache entries are appended after the
    ''' Try block, even when the database read fails.
    ''' </summary>
    Private Function GetMessageHistory(zone As Guid) As List(Of CommercialMessageHistory)
        Dim result As New List(Of CommercialMessageHistory)
        Using cn As New SqlClient.SqlConnection
            If Open_Database_Connection(cn) Then


                Using cm As New SqlClient.SqlCommand("SELECT * FROM message_history WHERE fk_zone_id = @zone", cn)
                    cm.Parameters.Add(New SqlClient.SqlParameter("@zone", zone))
                    Dim da As New SqlClient.SqlDataAdapter(cm)
                    Dim ds As New DataSet

                    Try
                        da.Fill(ds)
                        For Each item As DataRow In ds.Tables(0).Rows
                            Dim candidate As New CommercialMessageHistory
                            ' The history Id holds the message key, which is what GetValidMessages
                            ' matches against each candidate's ID.
                            candidate.Id = item("fk_message_id")
                            candidate.PlayDate = item("playdate")
                            candidate.Zone = zone
                            result.Add(candidate)
                        Next
                    Catch ex As Exception
                        _logger.Error("GetMessageHistory", ex)
                    Finally
                        cm.Dispose()
                        ds.Dispose()
                        da.Dispose()
                        ds = Nothing : da = Nothing
                    End Try
                    Dim histories = From h In TempHistoryCache
                                    Where h.Zone = zone
                    result.AddRange(histories)

                End Using
            End If
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Returns the least recently played eligible message in the category for the zone at playTime,
    ''' or Guid.Empty when none fit.
    ''' </summary>
    Function GetNonMusicItem(category As Guid, zone As Guid, playTime As Date) As Guid

        If IsNothing(category) Then
            Return Guid.Empty
        End If


        ' Drops cached picks at or before two hours ahead of playTime. For example, with playTime
        ' 15:00, anything from 13:00 or earlier goes, so only recent picks stay in the in-memory
        ' history used for ranking.
        TempHistoryCache.RemoveAll(Function(x) x.PlayDate <= DateAdd(DateInterval.Hour, -2, playTime))

        Dim validMessages = GetValidMessages(category, zone, playTime)
        ' LINQ ordering is stable, so messages tied on LastPlay, such as several never played,
        ' keep the query's order, and the first of them is chosen.
        Dim byLastPlay = From Candidate In validMessages
                       Order By Candidate.LastPlay
                       Select Candidate
        If byLastPlay.Count > 0 Then
            ' The pick is cached with the current clock time rather than playTime, so the two-hour
            ' trim measures it against later playTime values.
            Dim pick As New CommercialMessageHistory
            pick.Id = byLastPlay.First.ID
            pick.PlayDate = Now()
            pick.Zone = zone
            TempHistoryCache.Add(pick)
            Return byLastPlay.First.ID
        End If
        Return Guid.Empty
    End Function

    ''' <summary>
    ''' Writes a message_history row for the zone stamped with the current time, not a supplied play
    ''' time; a failed insert is only logged.
    ''' </summary>
    Sub logMessageSelected(MessageId As Guid, ZoneId As Guid)
        Dim qry = "INSERT INTO message_history 
                                (Id, fk_message_id, fk_zone_id, playdate)
                            VALUES
                                (@Id, @fk_message_id, @fk_zone_id, @playdate)"
        Using cn As New SqlClient.SqlConnection
            If Open_Database_Connection(cn) Then
                Using cm As New SqlClient.SqlCommand(qry, cn)
                    cm.Parameters.Add(New SqlClient.SqlParameter("@playdate", Now))
                    cm.Parameters.Add(New SqlClient.SqlParameter("@fk_message_id", MessageId))
                    cm.Parameters.Add(New SqlClient.SqlParameter("@fk_zone_id", ZoneId))
                    cm.Parameters.Add(New SqlClient.SqlParameter("@Id", Guid.NewGuid))
                    Try
                        cm.ExecuteNonQuery()
                    Catch ex As Exception
                        _logger.Error(ex)
                    End Try
                End Using
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Inserts the same kind of message_history row as logMessageSelected, storing playerID as the
    ''' zone key; these rows are what GetMessageHistory reads back for ranking.
    ''' </summary>
    Sub logMessagePlayed(messageID As Guid, playerID As Guid)
        Dim qry = "INSERT INTO message_history (Id, fk_message_id, fk_zone_id, playdate) 
                                VALUES (@id, @message, @zone, @date)"
        Using cn As New SqlClient.SqlConnection
            If Open_Database_Connection(cn) Then
                Using cm As New SqlClient.SqlCommand(qry, cn)
                    cm.Parameters.Add(New SqlClient.SqlParameter("@id", Guid.NewGuid))
                    cm.Parameters.Add(New SqlClient.SqlParameter("@message", messageID))
                    cm.Parameters.Add(New SqlClient.SqlParameter("@zone", playerID))
                    cm.Parameters.Add(New SqlClient.SqlParameter("@date", DateTime.Now))

                    Try
                        cm.ExecuteNonQuery()
                    Catch ex As Exception
                        _logger.Error(ex)
                    End Try
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Applies one imported message. When it is enabled, the method measures cue points and
    ''' normalization gain from the file under updateBaseDirectory, upserts the row through
    ''' Upsert_Message_API, then replaces its exact timed events. When it is disabled, the method
    ''' deletes the row and the audio file. Each statement's failure is logged, and the next step
    ''' still runs.
    ''' </summary>
    Sub UpsertMessageApi(importCategory As Guid, message As Import.Model.CommercialImport)
        Using cn As New SqlClient.SqlConnection
            If Open_Database_Connection(cn) Then
                If message.Enabled Then
                    Dim cueMarkerStart As Double = 0.0R
                    Dim cueMarkerMix As Double = 0.0R
                    ' DetectCuePoints fills cueMarkerStart and cueMarkerMix by reference, using
                    ' the studio intro and outro dB thresholds. GetNormalizationGain then measures
                    ' the gain between those two markers, also passing peakLevel by reference.
                    Un4seen.Bass.Utils.DetectCuePoints(IO.Path.Combine(My.Settings.updateBaseDirectory, message.AudioFilename), 5,
                                        cueMarkerStart, cueMarkerMix, My.Settings.studioIntroDB, My.Settings.studioOutroDB, 2)
                    Dim levelReference As Double = 1.0
                    Dim peakLevel As Double = 1.0
                    levelReference = Un4seen.Bass.Utils.GetNormalizationGain(IO.Path.Combine(My.Settings.updateBaseDirectory, message.AudioFilename), 5, cueMarkerStart, cueMarkerMix, peakLevel)
                    Using cm As New SqlClient.SqlCommand("Upsert_Message_API", cn)
                        cm.CommandType = CommandType.StoredProcedure
                        cm.Parameters.AddWithValue("@fk_message_categories_Id", importCategory)
                        cm.Parameters.AddWithValue("@Title", message.Title)
                        cm.Parameters.AddWithValue("@AudioFilename", message.AudioFilename)
                        ' An absent date is sent as DBNull; a NULL commenceDate or expireDate is
                        ' what GetValidMessages reads as no limit.
                        If Not IsNothing(message.StartDate) Then
                            cm.Parameters.AddWithValue("@commenceDate", message.StartDate)
                        Else
                            cm.Parameters.AddWithValue("@commenceDate", DBNull.Value)
                        End If
                        If Not IsNothing(message.EndDate) Then
                            cm.Parameters.AddWithValue("@expireDate", message.EndDate)
                        Else
                            cm.Parameters.AddWithValue("@expireDate", DBNull.Value)
                        End If
                        cm.Parameters.AddWithValue("@Monday", message.Monday)
                        cm.Parameters.AddWithValue("@Tuesday", message.Tuesday)
                        cm.Parameters.AddWithValue("@Wednesday", message.Wednesday)
                        cm.Parameters.AddWithValue("@Thursday", message.Thursday)
                        cm.Parameters.AddWithValue("@Friday", message.Friday)
                        cm.Parameters.AddWithValue("@Saturday", message.Saturday)
                        cm.Parameters.AddWithValue("@Sunday", message.Sunday)
                        cm.Parameters.AddWithValue("@cueMarkerMix", cueMarkerMix)
                        cm.Parameters.AddWithValue("@cueMarkerStart", cueMarkerStart)
                        cm.Parameters.AddWithValue("@levelReference", levelReference)
                        ' Start falls back to 0 and end to 2359 when the text won't parse, so an
                        ' untimed message spans the whole day.
                        cm.Parameters.AddWithValue("@todStart", hhmmssToDbTime(message.StartTime))
                        cm.Parameters.AddWithValue("@todEnd", hhmmssToDbTime(message.EndTime, 2359))
                        ' The checksum is taken from the path Find_File returns for the filename,
                        ' not from the updateBaseDirectory path used for analysis.
                        cm.Parameters.AddWithValue("@AudioChecksum", GalmedexTools.getFileMd5(File_Handling.FileLocator.Find_File(message.AudioFilename)))
                        cm.Parameters.AddWithValue("@targetPlaysPerDay", message.TargetPlaysPerDay)
                        cm.Parameters.AddWithValue("@minimumSeperationMinutes", message.MinimumSeparationMinutes)
                        cm.Parameters.AddWithValue("@maximumPlaysTotal", message.MaximumPlaysTotal)
                        Try
                            cm.ExecuteNonQuery()
                        Catch ex As Exception
                            _logger.Error(ex)
                        End Try
                    End Using
                    ' remove any existing exact timed events the disable bypasses pre-distribution
                    Using cm As New SqlClient.SqlCommand("DELETE FROM exact_timed_events WHERE fk_message_id = (SELECT Id FROM messages WHERE AudioFileName = @Filename)", cn)
                        cm.Parameters.AddWithValue("@Filename", message.AudioFilename)
                        Try
                            cm.ExecuteNonQuery()
                        Catch ex As Exception
                            _logger.Error(ex)
                        End Try
                    End Using
                    ' One event per exact time, tied to the zone with Zone_Number 1 and to today's
                    ' weekday. The weekday comes from Convert.ToInt32 of DayOfWeek (Sunday 0 to
                    ' Saturday 6). Each event gets a fixed -35 dB fade, 0.5 s padding and
                    ' immediate set to 1.
                    For Each entry In message.ExactPlayTimes

                        Dim qry = "INSERT INTO exact_timed_events 
                                                            (id, name, fk_zone_id, event_time,
                                                            fk_message_id, background_fade_dB,
                                                            pad_message_seconds, day_of_week, immediate)
                                                            VALUES
                                                            (@Id, @name, (SELECT Id FROM Zones WHERE Zone_Number = 1), @event_time,
                                                            (SELECT Id FROM messages WHERE AudioFileName = @Filename), -35.0,
                                                            0.5, @day, 1)"
                        Using cm As New SqlClient.SqlCommand(qry, cn)
                            cm.Parameters.AddWithValue("@Id", Guid.NewGuid)
                            cm.Parameters.AddWithValue("@name", "Auto Imported")
                            cm.Parameters.AddWithValue("@event_time", entry)
                            cm.Parameters.AddWithValue("@day", Convert.ToInt32(Now.DayOfWeek))
                            cm.Parameters.AddWithValue("@Filename", message.AudioFilename)
                            Try
                                cm.ExecuteNonQuery()
                            Catch ex As Exception
                                _logger.Error(ex)
                            End Try
                        End Using
                    Next
                Else
                    ' delete it from the database
                    Using cm As New SqlClient.SqlCommand("DELETE FROM messages WHERE AudioFilename = @filename", cn)
                        cm.Parameters.AddWithValue("@filename", message.AudioFilename)
                        Try
                            cm.ExecuteNonQuery()
                        Catch ex As Exception
                            _logger.Error(ex)
                        End Try
                    End Using
                    ' make sure to delete it from the imports folder
                    If IsInsideUpdateBase(message.AudioFilename) AndAlso IO.File.Exists(IO.Path.Combine(My.Settings.updateBaseDirectory, message.AudioFilename)) Then
                        Try
                            IO.File.Delete(IO.Path.Combine(My.Settings.updateBaseDirectory, message.AudioFilename))
                        Catch ex As Exception
                            _logger.Error(ex)
                        End Try
                    End If
                End If
            End If
        End Using
    End Sub

    Private Function IsInsideUpdateBase(fileName As String) As Boolean
        Try
            Dim baseDir As String = My.Settings.updateBaseDirectory
            If String.IsNullOrEmpty(baseDir) Then baseDir = "."
            Dim basePath As String = IO.Path.GetFullPath(baseDir)
            If Not basePath.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then basePath &= IO.Path.DirectorySeparatorChar
            Dim fullPath As String = IO.Path.GetFullPath(IO.Path.Combine(My.Settings.updateBaseDirectory, fileName))
            Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            _logger.Error(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Converts "hh:mm[:ss]" text to the HHmm integer used by the todStart and todEnd columns,
    ''' dropping seconds: "14:35:20" gives 1435, and "9:05" gives 905.
    ''' </summary>
    Private Function hhmmssToDbTime(hhmmss As String, Optional unparsed As Integer = 0) As Integer
        Try
            Dim span As TimeSpan = TimeSpan.Parse(hhmmss)
            Return Convert.ToInt32(String.Format("{0:00}{1:00}", span.Hours, span.Minutes))
        Catch ex As Exception
            ' A missing or unparsable time becomes unparsed: 0 (midnight) for a start, 2359 for an
            ' end, so the message is not shut out of the day.
            Return unparsed
        End Try
    End Function

End Module
