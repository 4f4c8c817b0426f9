' Manages a library of non-music audio clips in a grid, backed by the SQL Server tables messages
' and message_categories. Clips come in through file or folder import. Each file is titled from
' its tag or file name, analysed for cue points and a level reference, copied under a new GUID
' name into the master folder, encrypted, and inserted with default schedule values. The grid is
' filled grouped by category and sorted by title, and it can be narrowed by a Title search. Each
' row can be edited through an editor dialog, after which its saved values are read back into the
' row, and the Delete key removes rows in one transaction and sends their files to the recycle
' bin. The grid layout is restored when the form is first shown and saved when it closes.
Imports System.Data.SqlClient
Imports System.IO
Imports BackgroundMusicSystem.File_Handling
Imports BackgroundMusicSystem.Tools
Imports NLog
Imports TagLib
Imports TenTec.Windows
Imports TenTec.Windows.iGridLib
Imports Un4seen.Bass

Public Class MessageLibrary
    ''' <summary>
    ''' Every log line written by this form goes out under this one named NLog logger.
    ''' </summary>
    Private Logger As Logger = LogManager.GetLogger("Non-music library manager")
    Private Sub setupGrid()
        With IGrid1
            With .Cols
                ' The hidden Id column holds each row's key; the double-click editor and the
                ' delete routine both read it. Delete reads it as Cells(0), so it must stay the
                ' first column added.
                With .Add("Id", "Id", 0)
                    .Visible = False
                End With
                .Add("Title", "Title", 400)
                .Add("Name", "Category", 200)
                With .Add("todStart", "Start Time", 50)
                    ' Pads the stored integer to four digits, so a value of 101 displays as 0101
                    ' and 0 displays as 0000.
                    .CellStyle.FormatString = "{0:0000}"
                End With
                With .Add("todEnd", "End Time", 50)
                    .CellStyle.FormatString = "{0:0000}"
                End With
                With .Add("seasonalDateStart", "Seasonal Start", 50)
                    .CellStyle.FormatString = "{0:0000}"
                End With
                With .Add("seasonalDateEnd", "Seasonal End", 50)
                    .CellStyle.FormatString = "{0:0000}"
                End With
                .Add("Monday", "Mon", 30).CellStyle.Type = iGCellType.Check
                .Add("Tuesday", "Tue", 30).CellStyle.Type = iGCellType.Check
                .Add("Wednesday", "Wed", 30).CellStyle.Type = iGCellType.Check
                .Add("Thursday", "Thu", 30).CellStyle.Type = iGCellType.Check
                .Add("Friday", "Fri", 30).CellStyle.Type = iGCellType.Check
                .Add("Saturday", "Sat", 30).CellStyle.Type = iGCellType.Check
                .Add("Sunday", "Sun", 30).CellStyle.Type = iGCellType.Check


                .Add("commenceDate", "Commence Date", 100)
                .Add("expireDate", "Expire Date", 100)
            End With
            ' Rows are grouped under the category Name from the LEFT JOIN, and sorted by Title
            ' within each group.
            With .GroupObject.Add("Name")
                .SortOrder = iGSortOrder.Ascending
                .SortType = iGSortType.Alpha
            End With
            With .SortObject.Add("Title")
                .SortOrder = iGSortOrder.Ascending
                .SortType = iGSortType.Alpha
            End With
            .SelectionMode = iGSelectionMode.MultiExtended
            ' The grid cannot be edited in place; changes go through the editor dialog opened on
            ' double-click.
            .ReadOnly = True
            .DefaultRow.Height = .GetPreferredRowHeight(True, False)
            .RowMode = True
            .GridLines.Mode = iGGridLinesMode.None
            .SearchAsType.Mode = iGSearchAsTypeMode.SearchCol
            .SearchAsType.DisplayKeyboardHint = True
            .SearchAsType.DisplaySearchText = True
        End With

        ' load previous grid settings if any
        GridLayout.Load_Grid_Settings(IGrid1)

    End Sub

    Private Sub openInitialView()
        ' The LEFT JOIN keeps clips whose category row is missing; their Name comes back NULL.
        Dim strSQL As String = "SELECT messages.id, message_categories.Name, Title, AudioFileName,
                                commenceDate, expireDate,
                                Monday, Tuesday, Wednesday, Thursday, Friday, Saturday, Sunday,
                                todStart, todEnd, seasonalDateStart, seasonalDateEnd
                                FROM messages 
                                LEFT JOIN message_categories ON messages.fk_message_categories_id = message_categories.id 
                                ORDER BY Title ASC"
        Using con As New SqlConnection
            ' If no connection can be opened, the grid keeps whatever it already shows.
            If DatabaseConnection.Open_Database_Connection(con) Then
                Using com As New SqlCommand(strSQL, con)
                    IGrid1.FillWithData(com, True)
                    ' Group and Sort are run again after each fill so the rows fall back under the
                    ' category groups and title order.
                    IGrid1.Group()
                    IGrid1.Sort()
                End Using
            End If
        End Using
    End Sub

    Private Sub AddFile()
        OpenFileDialogImport.Multiselect = True
        If OpenFileDialogImport.ShowDialog() = DialogResult.OK Then
            Dim messageCategory As Guid
            Using frmCat As New DialogSelectMessageCategory
                If frmCat.ShowDialog = DialogResult.OK Then
                    messageCategory = frmCat.SelectedCategory
                Else
                    Exit Sub
                End If
            End Using

            For Each clip As String In OpenFileDialogImport.FileNames
                AddFileToDatabase(clip, messageCategory)
            Next
        End If

        ' refresh if something was added.
        openInitialView()
    End Sub

    Private Sub AddFolder()
        Dim files As List(Of String)

        ' The audit entry is written before the folder dialog appears, so a cancelled import is
        ' logged too.
        Logging.WriteAudit("Import folder")

        FolderBrowserDialog.Description = "Select Folder To Import"
        If FolderBrowserDialog.ShowDialog() = DialogResult.OK Then
            Dim Category As Guid
            Using frmCat As New DialogSelectMessageCategory
                If frmCat.ShowDialog = DialogResult.OK Then
                    Category = frmCat.SelectedCategory
                Else
                    Exit Sub
                End If
            End Using

            ' select all files recursively
            files = FileHelper.GetFilesRecursive(FolderBrowserDialog.SelectedPath)
            ' The bar runs from 0 to the file count. The value is raised before each import, so
            ' with 3 files it reads 1, 2 and then 3 as the last file starts.
            ProgressBar1.Maximum = files.Count
            ProgressBar1.Value = 0
            For Each clip In files
                StatusLabel1.Text = String.Format("Importing {0}", clip)
                ProgressBar1.Value += 1
                AddFileToDatabase(clip, Category)
                ' Lets the form repaint the status label and progress bar between files during a
                ' long import.
                System.Windows.Forms.Application.DoEvents()
            Next
        End If

        ' refresh if something was added.
        openInitialView()
    End Sub


    ''' <summary>
    ''' Imports one audio file under the given category. It works out a title, cue points and a
    ''' level reference, writes an encrypted master copy named by a new GUID, and inserts the row.
    ''' Exceptions from the copy or the encryption are not caught here and pass to the caller.
    ''' </summary>
    Private Sub AddFileToDatabase(sFilename As String, category As Guid)
        ' with each file ... add it to the database.
        Logger.Info("Adding new non-music file {0} to library", sFilename)

        Dim sExt As String = Path.GetExtension(sFilename)
        Dim sTitle As String = ""
        Dim mixpoint As Double = 0
        Dim introPoint As Double = 0
        Dim reference As Single = 1
        Dim peakLevel As Single = 0

        ' UCase makes the extension check case-insensitive, so both .wf and .WF files are skipped
        ' without any database or file work.
        If UCase(sExt) = ".WF" Then
            Exit Sub
        End If

        ' get what metadata we can obtain
        Try
            Logger.Info("Checking if a audio tag exists in the file")
            ' Any failure opening the file or reading its tag is caught below and leaves sTitle
            ' empty.
            Dim audiotag As TagLib.File = TagLib.File.Create(sFilename)
            If Not audiotag.Tag.IsEmpty Then
                Logger.Info("Tag found, setting title")
                sTitle = audiotag.Tag.Title.ToString
            End If
        Catch ex As Exception
            ' tag file creation failed (bad file?)
            Logger.Info("Checking for tag failed, " & ex.Message)
        End Try

        ' in case there's no tags
        If sTitle.Length = 0 Then
            ' The fallback keeps the extension, so C:\clips\promo.mp3 is titled promo.mp3.
            sTitle = Path.GetFileName(sFilename)
        End If

        ' with tag start and stop
        Utils.DetectCuePoints(sFilename, 0.5F, introPoint, mixpoint, My.Settings.studioIntroDB, My.Settings.studioOutroDB, 0)

        ' get reference
        reference = Utils.GetNormalizationGain(sFilename, 5, introPoint, mixpoint, peakLevel)

        Dim newGuid As Guid = Guid.NewGuid()
        ' The same GUID becomes the row Id, so the master file name is the record key plus the
        ' original extension, for example <guid>.mp3.
        Dim newName As String = newGuid.ToString & Path.GetExtension(sFilename)

        ' anything before the end of the beginning ... ignore for the mo'
        System.IO.File.Copy(sFilename, Path.Combine(FileLocator.Find_Master_Folder(), newName))
        ' Only the copy in the master folder is encrypted; the source file is left as it was.
        AudioEncryption.EncryptFile(Path.Combine(FileLocator.Find_Master_Folder(), newName))

        ' master copy created, encrypted.
        ' save to database.
        Using con As New SqlConnection
            If DatabaseConnection.Open_Database_Connection(con) Then
                ' Every new clip is enabled on all seven days, with todStart 0, todEnd 2359,
                ' seasonalDateStart 101 and seasonalDateEnd 1231. commenceDate and expireDate are
                ' not in the column list.
                Dim sSql As String = "INSERT INTO messages (Id, fk_message_categories_id, Title, 
                                        AudioFileName, CueMarkerStart, CueMarkerMix, LevelReference,
                                        Monday, Tuesday, Wednesday, Thursday, Friday, Saturday, Sunday,
                                        todStart, todEnd, seasonalDateStart, seasonalDateEnd) 
                                    VALUES (@Id, @fk_message_categories_id, @Title, 
                                        @AudioFileName, @CueMarkerStart, @CueMarkerMix, @LevelReference, 
                                        1, 1, 1, 1, 1, 1, 1,
                                        0, 2359, 101, 1231)"

                Using com As New SqlCommand(sSql, con)
                    com.Parameters.AddWithValue("@Id", newGuid)
                    com.Parameters.AddWithValue("@fk_message_categories_id", category)
                    com.Parameters.AddWithValue("@Title", sTitle)
                    com.Parameters.AddWithValue("@AudioFileName", newName)
                    com.Parameters.AddWithValue("@CueMarkerStart", introPoint)
                    com.Parameters.AddWithValue("@CueMarkerMix", mixpoint)
                    com.Parameters.AddWithValue("@LevelReference", reference)

                    Try
                        com.ExecuteNonQuery()
                    Catch ex As Exception
                        ' A failed insert is only logged, and the encrypted copy already written
                        ' stays in the master folder.
                        Logger.Error(ex)
                    End Try
                End Using
            End If
        End Using
    End Sub

    Private Sub MessageLibrary_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' save any grid settings
        GridLayout.Save_Grid_Settings(IGrid1)
    End Sub

    Private Sub MessageLibrary_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Private Sub IGrid1_CellDoubleClick(ByVal sender As Object, ByVal e As TenTec.Windows.iGridLib.iGCellDoubleClickEventArgs) Handles IGrid1.CellDoubleClick
        ' open a audio editor
        Using frm As New frmMessageEditor()
            ' The clip is identified by the hidden Id cell of the clicked row.
            frm.MessageId = IGrid1.Cells(e.RowIndex, "Id").Value
            frm.ShowDialog(Me)
            ' after the dialog update the grid with the new settings
            Dim message As CommercialMessage = NonMusicItems.Select_Message(IGrid1.Cells(e.RowIndex, "Id").Value)
            IGrid1.Cells(e.RowIndex, "Title").Value = message.Title
            ' The ?. operator gives Nothing when no category is found for the stored key, leaving
            ' the cell blank.
            IGrid1.Cells(e.RowIndex, "Name").Value = DBRoutines.Select_Message_Category(message.fk_message_categories_id)?.Name
            IGrid1.Cells(e.RowIndex, "todStart").Value = message.todStart
            IGrid1.Cells(e.RowIndex, "todEnd").Value = message.todEnd
            IGrid1.Cells(e.RowIndex, "seasonalDateStart").Value = message.seasonalDateStart
            IGrid1.Cells(e.RowIndex, "seasonalDateEnd").Value = message.seasonalDateEnd
            IGrid1.Cells(e.RowIndex, "Monday").Value = message.Monday
            IGrid1.Cells(e.RowIndex, "Tuesday").Value = message.Tuesday
            IGrid1.Cells(e.RowIndex, "Wednesday").Value = message.Wednesday
            IGrid1.Cells(e.RowIndex, "Thursday").Value = message.Thursday
            IGrid1.Cells(e.RowIndex, "Friday").Value = message.Friday
            IGrid1.Cells(e.RowIndex, "Saturday").Value = message.Saturday
            IGrid1.Cells(e.RowIndex, "Sunday").Value = message.Sunday
            ' An unset Date has year 1 (Date.MinValue), so such a value is shown as an empty cell
            ' and not as 01/01/0001.
            If message.commenceDate.Year <> 1 Then
                IGrid1.Cells(e.RowIndex, "commenceDate").Value = message.commenceDate
            Else
                IGrid1.Cells(e.RowIndex, "commenceDate").Value = ""
            End If
            If message.expireDate.Year <> 1 Then
                IGrid1.Cells(e.RowIndex, "expireDate").Value = message.expireDate
            Else
                IGrid1.Cells(e.RowIndex, "expireDate").Value = ""
            End If
            ' Regrouping moves the row under its new group if its category was changed in the
            ' editor.
            IGrid1.Group()
        End Using
    End Sub

    Private Sub DeleteSelectedMessages()
        ' CHECK the files indicated for deletion here ...
        If MsgBox("Delete selected audio clips", MsgBoxStyle.YesNo + MsgBoxStyle.Information, "Delete files") = MsgBoxResult.Yes Then
            Dim rowlist As New ArrayList

            ' get all rows for deletion
            ' run database command and delete the SQL entries
            ' run file deletion
            Using con As New SqlConnection
                If DatabaseConnection.Open_Database_Connection(con) Then
                    ' Every delete runs in this single transaction, committed once after the loop.
                    Dim transaction As SqlTransaction = con.BeginTransaction()
                    For Each row As iGRow In IGrid1.SelectedRows
                        ' The file name is looked up before the record is deleted, because the
                        ' name is needed after the row is gone.
                        Dim filename As String = NonMusicItems.Select_Message(CType(row.Cells(0).Value, Guid)).AudioFilename
                        Dim sSql As String = "DELETE FROM messages WHERE Id = @id"
                        Dim com As New SqlCommand(sSql, con, transaction)
                        com.Parameters.Add(New SqlParameter("@id", row.Cells("Id").Value))
                        Try
                            com.ExecuteNonQuery()
                        Catch ex As Exception
                            Logger.Error(ex)
                            ' The clip stays: its file and grid row are kept with its record.
                            Continue For
                        End Try
                        ' collect files which need to be deleted (after successful db deletion)
                        Try
                            ' The file goes to the recycle bin, and only error dialogs are shown.
                            ' A failure here is logged, and the row is still counted as removed
                            ' because its record is already deleted.
                            FileIO.FileSystem.DeleteFile(Path.Combine(FileLocator.Find_Master_Folder(), filename), FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                        Catch ex As Exception
                            Logger.Error(ex)
                        End Try
                        ' Only rows whose record was deleted are listed, so the grid keeps rows
                        ' whose delete failed.
                        rowlist.Add(row.Index)
                    Next

                    ' success ... as much as possible
                    transaction.Commit()

                    con.Close()
                End If
            End Using

            Dim removed As Integer = 0
            For Each index As Integer In rowlist
                ' Each removal shifts the later rows up by one, so the offset grows with each
                ' removal. Indices 2, 5 and 7 in ascending order become RemoveAt(2), RemoveAt(4)
                ' and RemoveAt(5).
                IGrid1.Rows.RemoveAt(index - removed)
                removed += 1
            Next
        End If
    End Sub

    Private Sub IGrid1_KeyUp(sender As Object, e As KeyEventArgs) Handles IGrid1.KeyUp
        ' delete pressed ... delete any selected files
        If e.KeyCode = Keys.Delete Then
            DeleteSelectedMessages()
        End If
    End Sub

    ''' <summary>
    ''' Wraps the text in % wildcards, so "jingle" becomes "%jingle%" and matches any title
    ''' containing it. An empty box becomes "%%", which matches every row with a non-NULL Title. Any
    ''' % or _ the user types still acts as a wildcard.
    ''' </summary>
    Private Sub searchText(stext As String)
        stext = stext.Insert(0, "%")
        stext += "%"
        Dim strSQL As String = "SELECT messages.id, message_categories.Name, Title, AudioFileName, commenceDate, expireDate,
                                Monday, Tuesday, Wednesday, Thursday, Friday, Saturday, Sunday,
                                todStart, todEnd, seasonalDateStart, seasonalDateEnd
                                FROM messages 
                                LEFT JOIN message_categories ON messages.fk_message_categories_id = message_categories.id 
                                WHERE Title LIKE @search
                                ORDER BY Title"
        Using con As New SqlConnection
            If DatabaseConnection.Open_Database_Connection(con) Then
                Using com As New SqlCommand(strSQL, con)
                    ' The pattern is passed as a parameter, not joined into the SQL text.
                    com.Parameters.AddWithValue("@search", stext)
                    IGrid1.FillWithData(com, True)
                    IGrid1.Group()
                    IGrid1.Sort()
                End Using
            End If
        End Using
    End Sub



    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        AddFolder()
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        AddFile()
    End Sub

    Private Sub txtLibrarySearch_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLibrarySearch.KeyDown
        ' The search runs only on Enter, not on each keystroke.
        If e.KeyCode = Keys.Enter Then
            searchText(txtLibrarySearch.Text)
        End If
    End Sub

    Private Sub ManageNonMusicCategoriesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ManageNonMusicCategoriesToolStripMenuItem.Click
        Dim frm As New NonMusicCategoryManager
        frm.ShowDialog()
    End Sub

    Private Sub WheelManagerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WheelManagerToolStripMenuItem.Click
        Dim wheeldesigner As New WheelDesigner
        wheeldesigner.ShowDialog()
    End Sub

    Private Sub ExactTimeEventsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExactTimeEventsToolStripMenuItem.Click
        Using frm As New ExactManager
            frm.ShowDialog(Me)
        End Using
    End Sub

    ' on Shown event 
    Private Sub MessageLibrary_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Columns, grouping and the saved layout must be in place before the first fill.
        setupGrid()
        openInitialView()
    End Sub

    Private Sub IGrid1_Click(sender As Object, e As EventArgs) Handles IGrid1.Click

    End Sub
End Class
