' A Windows form that lists songs from a SQL Server database in an iGrid and lets the user import,
' search, delete and check audio files. Imports from AddFile and AddFolder go through
' AddFileToDatabase. It skips .wf files and names already in the database, copies and encrypts
' files from outside the update directory, reads tags or parses the file name, measures cue points
' and gain, then calls Upsert_Song. After each batch, OpenInitialView refills the grid from
' View_Songs, which searchText also calls with a search value. Load builds the grid, fills it and
' listens on the "scanner" channel, and closing saves the grid layout.
Imports System.IO
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports NLog
Imports BackgroundMusicSystem.File_Handling
Imports TenTec.Windows.iGridLib
Imports BackgroundMusicSystem.Tools
Imports Un4seen.Bass
Imports TagLib
Imports XDMessaging


Public Class AudioLibrary
    ''' <summary>
    ''' Every method logs through this logger, and most failures during an import are only logged,
    ''' so one bad file does not stop a batch.
    ''' </summary>
    Private Logger As Logger = LogManager.GetLogger("Audio Library")

    ''' <summary>
    ''' Set once in SubscribeToMessages and kept in this field for the life of the form.
    ''' </summary>
    Dim client As XDMessagingClient


    ''' <summary>
    ''' Called first from AudioLibrary_Load, before OpenInitialView fills the grid with rows.
    ''' </summary>
    Private Sub setupGrid()

        With IGrid1.Cols
            ' The Id column must stay first: IGrid1_CellDoubleClick reads the song Guid from
            ' column 0, and DeleteSelectedSongs reads both Cells(0) and Cells("Id"). Its zero
            ' width keeps it out of view.
            .Add("Id", "Song ID", 0)
            .Add("Title", "Title", 200)
            .Add("Artist1", "Artist 1", 200)
            .Add("Artist2", "Artist 2", 200)
            .Add("Artist3", "Artist 3", 200)
            .Add("Duration", "Duration", 100)

        End With

        ' now change some grid properties
        With IGrid1
            ' Multi-row selection is what DeleteSelectedSongs walks through via SelectedRows.
            .SelectionMode = TenTec.Windows.iGridLib.iGSelectionMode.MultiExtended
            ' The grid is read-only, so song details are changed in the AudioEditor opened on
            ' double click.
            .ReadOnly = True
            .DefaultRow.Height = .GetPreferredRowHeight(True, False)
            .RowMode = True
            .GridLines.Mode = iGGridLinesMode.None       ' this is basic
            .SearchAsType.Mode = iGSearchAsTypeMode.Seek
            .SearchAsType.DisplayKeyboardHint = True
            .SearchAsType.DisplaySearchText = True

        End With

        ' Runs after the defaults above are set. AudioLibrary_FormClosing writes the same grid
        ' back with Save_Grid_Settings.
        GridLayout.Load_Grid_Settings(IGrid1)

    End Sub

    Private Sub OpenInitialView()

        Using oConn As New SqlConnection

            If DatabaseConnection.Open_Database_Connection(oConn) Then

                Using oCmd As New SqlCommand("View_Songs", oConn)

                    oCmd.CommandType = CommandType.StoredProcedure

                    Me.IGrid1.FillWithData(oCmd, True)

                End Using
            End If

        End Using

    End Sub

    Private Sub AddFile()

        Logger.Debug("Import file")

        ' The Bass add-on helper builds the dialog filter from the audio formats it supports,
        ' under the label "All formats".
        Dim fileFilter = Utils.BASSAddOnGetSupportedFileFilter(Nothing, "All formats")

        ' Cleared so the dialog does not show the previous selection.
        OpenFileDialogImport.FileName = ""
        OpenFileDialogImport.Multiselect = True
        OpenFileDialogImport.Filter = fileFilter

        If OpenFileDialogImport.ShowDialog = DialogResult.OK Then
            For Each sFilename As String In OpenFileDialogImport.FileNames
                AddFileToDatabase(sFilename)
            Next
        End If
        ' The grid is refilled whether or not the dialog was confirmed.
        OpenInitialView()

    End Sub
    Private Sub AddFolder()

        FolderBrowserDialog.Description = My.Resources.Languages.frmAudioLibrary_AddFolder_Select_folder_to_import

        If FolderBrowserDialog.ShowDialog = Windows.Forms.DialogResult.OK Then

            Dim folder = FolderBrowserDialog.SelectedPath

            Logger.Info(My.Resources.Languages.frmAudioLibrary_AddFolder_Importing_folder__0_, folder)

            ' Every file under the folder and its subfolders is visited, including .wf files and
            ' duplicates that AddFileToDatabase then skips. The progress bar and the finishing
            ' message both count all of them.
            Dim files = FileHelper.GetFilesRecursive(folder)
            ProgressBar1.Visible = True
            ProgressBar1.Maximum = files.Count
            ProgressBar1.Value = 0

            For Each sFilename As String In files
                StatusLabel1.Text = String.Format(My.Resources.Languages.frmAudioLibrary_AddFolder_Importing_file__0_, sFilename)
                ProgressBar1.Value += 1
                AddFileToDatabase(sFilename)
                ' The loop runs on the form's thread, so this lets the status label and progress
                ' bar repaint between files.
                Application.DoEvents()
            Next

            MsgBox(String.Format(My.Resources.Languages.frmAudioLibrary_AddFolder_Finished_importing__0__soundfiles_from__1_, files.Count, folder), MsgBoxStyle.Information, My.Resources.Languages.frmAudioLibrary_AddFolder_Finished_import)

            ' The bar stays visible until the user dismisses the message box.
            ProgressBar1.Visible = False

            OpenInitialView()

        End If

    End Sub
    ''' <summary>
    ''' Splits at the first "-" and the last ".", so "Foo - Bar.mp3" gives sArtist "Foo" and sTitle
    ''' "Bar". With no "-", Substring gets length -1 and throws. The catch then uses the whole file
    ''' name as title and leaves sArtist as passed in.
    ''' </summary>
    Private Sub ReturnArtistTitleFromFileName(sFilename As String, ByRef sArtist As String, ByRef sTitle As String)
        Try

            Dim sSongName As String
            sSongName = System.IO.Path.GetFileName(sFilename)

            ' Trace for "Foo - Bar.mp3": IndexOf("-") is 4, so the start is 5, and
            ' LastIndexOf(".") is 9, so the length is 4, giving " Bar". With a "-" but no ".", or
            ' a "." before the "-", the length is negative and the catch runs.
            sTitle = sSongName.Substring(sSongName.IndexOf("-") + 1, sSongName.LastIndexOf(".") - (sSongName.IndexOf("-") + 1))
            sArtist = sSongName.Substring(0, sSongName.IndexOf("-"))

            sTitle = sTitle.Trim()
            sArtist = sArtist.Trim()
        Catch ex As Exception
            Logger.Error(ex)
            'something has gone wrong with the extraction, so we will just use the filename as the title
            sTitle = System.IO.Path.GetFileName(sFilename)

        End Try

    End Sub

    ''' <summary>
    ''' Defaults are chosen so that a failed step still stores a row: empty title and artist, cue
    ''' points 0, and gain 1.0 if detection or measuring throws.
    ''' </summary>
    Private Sub AddFileToDatabase(ByVal sFilename As String)

        Dim title As String = String.Empty
        Dim artist As String = String.Empty
        Dim fMix As Double = 0
        Dim fStartFade As Double = 0
        Dim normalizationLevel As Single = 1.0
        Dim peakLevel As Single = 0

        Logger.Debug("Import file {0} to BMS database", sFilename)

        'filter out WF files
        If System.IO.Path.GetExtension(sFilename).ToLower = ".wf" Then
            Exit Sub
        End If

        ' Only the bare file name is checked. A file with the same name in another folder counts
        ' as a duplicate and is skipped.
        If DBRoutines.doesFileExist(System.IO.Path.GetFileName(sFilename)) Then
            Logger.Debug("{0} already exists in the database, it won't be imported again", sFilename)
            Exit Sub
        End If

        'if the file is not in the update directory, make a copy
        If System.IO.Path.GetDirectoryName(sFilename) <> My.Settings.updateBaseDirectory Then
            ' File.Copy does not overwrite. A file of the same name already in the update
            ' directory is kept, and this file is not imported.
            Try
                System.IO.File.Copy(sFilename, System.IO.Path.Combine(My.Settings.updateBaseDirectory, System.IO.Path.GetFileName(sFilename)))
            Catch ex As Exception
                Logger.Error(ex)
                Exit Sub
            End Try
            ' Only the copy in the update directory is encrypted. Tags, cue points and gain below
            ' are still read from the original sFilename.
            AudioEncryption.EncryptFile(System.IO.Path.Combine(My.Settings.updateBaseDirectory, System.IO.Path.GetFileName(sFilename)))
        End If


        ' Can we read metadata tags?
        Try
            ' TagLib throws for unsupported or unreadable files. That is logged at Debug level,
            ' and title stays empty so the file-name fallback runs.
            Dim fileData As TagLib.File = TagLib.File.Create(sFilename)

            If Not fileData.Tag.IsEmpty Then
                ' If the tag is non-empty but has no performer or title, ToString on Nothing
                ' throws into the catch. An artist already read is kept.
                artist = fileData.Tag.FirstPerformer.ToString
                title = fileData.Tag.Title.ToString
            End If

        Catch theException As Exception
            Logger.Debug(theException)
        End Try

        'if the file has no title tag, try to use the filename instead (artist - title.wav)
        If title.Length = 0 Then
            ' Reached only when title is empty. The parsed artist replaces a tag artist only when
            ' the name contains "-", because the catch leaves artist as passed.
            ReturnArtistTitleFromFileName(System.IO.Path.GetFileName(sFilename), artist, title)
        End If


        Try
            ' fStartFade and fMix are filled by reference, using the studio intro and outro dB
            ' settings. If the call throws, both stay 0.
            Utils.DetectCuePoints(sFilename, 2.0F, fStartFade, fMix, My.Settings.studioIntroDB, My.Settings.studioOutroDB, 0)
        Catch ex As Exception
            Logger.Error(ex)
        End Try

        Try
            ' The gain is measured between the cue points just found, and peakLevel is filled but
            ' not stored. If the call throws, the level stays 1.0.
            normalizationLevel = Utils.GetNormalizationGain(sFilename, 2.0F, fStartFade, fMix, peakLevel)
        Catch ex As Exception
            Logger.Error(ex)
        End Try

        Using oConn As New SqlConnection

            If DatabaseConnection.Open_Database_Connection(oConn) Then

                Using oCmd As New SqlCommand("Upsert_Song", oConn)

                    oCmd.CommandType = CommandType.StoredProcedure
                    ' A new Guid is made on every call, so the row's identity never comes from the
                    ' file.
                    oCmd.Parameters.Add(New SqlParameter("@Id", Guid.NewGuid))
                    oCmd.Parameters.Add(New SqlParameter("@Title", title))
                    oCmd.Parameters.Add(New SqlParameter("@Artist1", artist))
                    oCmd.Parameters.Add(New SqlParameter("@Artist2", DBNull.Value))
                    oCmd.Parameters.Add(New SqlParameter("@Artist3", DBNull.Value))
                    ' Only the file name is stored, with no folder. scanForMissingSoundfiles and
                    ' DeleteSelectedSongs resolve such bare names against
                    ' FileLocator.Find_Master_Folder.
                    oCmd.Parameters.Add(New SqlParameter("@AudioFilename", System.IO.Path.GetFileName(sFilename)))
                    oCmd.Parameters.Add(New SqlParameter("@CueMarkerStart", fStartFade))
                    oCmd.Parameters.Add(New SqlParameter("@CueMarkerMix", fMix))
                    ' From here on, every import gets the same fixed priority, day flags, time and
                    ' seasonal values. Nothing in this method varies them.
                    oCmd.Parameters.Add(New SqlParameter("@Priority", 5))
                    oCmd.Parameters.Add(New SqlParameter("@Monday", True))
                    oCmd.Parameters.Add(New SqlParameter("@Tuesday", True))
                    oCmd.Parameters.Add(New SqlParameter("@Wednesday", True))
                    oCmd.Parameters.Add(New SqlParameter("@Thursday", True))
                    oCmd.Parameters.Add(New SqlParameter("@Friday", True))
                    oCmd.Parameters.Add(New SqlParameter("@Saturday", True))
                    oCmd.Parameters.Add(New SqlParameter("@Sunday", True))
                    oCmd.Parameters.Add(New SqlParameter("@LevelReference", normalizationLevel))
                    oCmd.Parameters.Add(New SqlParameter("@todStart", 0))
                    oCmd.Parameters.Add(New SqlParameter("@todEnd", 2359))
                    oCmd.Parameters.Add(New SqlParameter("@seasonalDateStart", 101))
                    oCmd.Parameters.Add(New SqlParameter("@seasonalDateEnd", 1231))
                    oCmd.Parameters.Add(New SqlParameter("@UserDef1", DBNull.Value))
                    oCmd.Parameters.Add(New SqlParameter("@UserDef2", DBNull.Value))
                    oCmd.Parameters.Add(New SqlParameter("@UserDef3", DBNull.Value))
                    oCmd.Parameters.Add(New SqlParameter("@UserDef4", DBNull.Value))
                    oCmd.Parameters.Add(New SqlParameter("@UserDef5", DBNull.Value))
                    oCmd.Parameters.Add(New SqlParameter("@UserDef6", DBNull.Value))
                    oCmd.Parameters.Add(New SqlParameter("@UserDef7", DBNull.Value))
                    oCmd.Parameters.Add(New SqlParameter("@UserDef8", DBNull.Value))
                    oCmd.Parameters.Add(New SqlParameter("@UserDef9", DBNull.Value))
                    oCmd.Parameters.Add(New SqlParameter("@UserDef10", DBNull.Value))
                    oCmd.Parameters.Add(New SqlParameter("@Local", True))


                    Try
                        ' A failure is only logged. The copied and encrypted file stays in the
                        ' update directory, and the later grid refresh will not show a row for it.
                        oCmd.ExecuteNonQuery()

                    Catch ex As Exception
                        Logger.Error(ex)

                    End Try

                End Using
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Opens its own connection from the connection string setting instead of the shared helper,
    ''' and shows a message box when it cannot connect.
    ''' </summary>
    Private Sub scanForMissingSoundfiles()

        Dim oSqlConnection As New SqlClient.SqlConnection
        Dim oDataset As New DataSet
        Dim sFilename As String
        Dim oStreamWriter As System.IO.StreamWriter

        Logger.Info("Scanning for missing soundfiles")

        oSqlConnection.ConnectionString = My.Settings.Database_Connection_String

        Try
            oSqlConnection.Open()
        Catch ex As Exception
            MsgBox(My.Resources.Languages.frmAudioLibrary_scanForMissingSoundfiles_Unable_to_connect_to_the_database__please_try_again_later, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Error")
            Logger.Error(ex)
            Exit Sub
        End Try

        ' Use base class to populate DataSet
        Dim adapter As New SqlDataAdapter("SELECT AudioFilename, Title, Artist1 FROM songs", oSqlConnection)
        ' Loads every song in one query. Each row's file is then checked on disk one at a time.
        adapter.Fill(oDataset)

        Logger.Info("There are {0} songs to scan", oDataset.Tables(0).Rows.Count)

        If Not System.IO.Directory.Exists(String.Concat(Application.CommonAppDataPath, "\reports\")) Then
            System.IO.Directory.CreateDirectory(String.Concat(Application.CommonAppDataPath, "\reports\"))
        End If

        ' The second argument True opens the file for appending, so scans on the same day add
        ' blocks to the same dated file, each framed by separator lines.
        oStreamWriter = New System.IO.StreamWriter(String.Concat(Application.CommonAppDataPath, _
         "\reports\", "Missing Soundfiles ", Format(Date.Now, "dd-MM-yyyy"), ".txt"), True)


        oStreamWriter.WriteLine("------------------------------------------------------------------")
        oStreamWriter.WriteLine(My.Resources.Languages.frmAudioLibrary_scanForMissingSoundfiles_Missing_soundfile_report_for__0_, Date.Now.ToLongDateString)
        ' The -30 widths left-align title and artist in 30 characters. Longer values push the next
        ' column right.
        oStreamWriter.WriteLine(String.Format("{0, -30}{1, -30} {2}", "Title", "Artist", "Filename"))
        oStreamWriter.WriteLine("------------------------------------------------------------------")

        If oDataset.Tables(0).Rows.Count > 0 Then
            For Each oRow As DataRow In oDataset.Tables(0).Rows
                'find the full path from the filename
                If DBRoutines.FolderFromFileName(CStr(oRow.Item("AudioFilename"))).Length = 0 Then
                    sFilename = System.IO.Path.Combine(FileLocator.Find_Master_Folder, CStr(oRow.Item("AudioFilename")))
                Else
                    sFilename = CStr(oRow.Item("AudioFilename"))
                End If
                If Not System.IO.File.Exists(sFilename) Then
                    ' Only missing files are written. With none, the report has just its header
                    ' and footer.
                    oStreamWriter.WriteLine(String.Format("{0, -30}{1, -30} {2}", oRow.Item("Title"), oRow.Item("Artist1"), sFilename))
                End If
            Next
        End If
        oStreamWriter.WriteLine("------------------------------------------------------------------")
        oStreamWriter.WriteLine(My.Resources.Languages.frmAudioLibrary_scanForMissingSoundfiles_End_of_report)
        oStreamWriter.WriteLine("------------------------------------------------------------------")
        oStreamWriter.Close()
        oSqlConnection.Close()

        ' Explorer opens the reports folder, not the report file itself.
        Dim processInfo = New System.Diagnostics.ProcessStartInfo("explorer")
        processInfo.Arguments = String.Concat(Application.CommonAppDataPath, "\reports\")

        System.Diagnostics.Process.Start(processInfo)

    End Sub

    ''' <summary>
    ''' This method sets up the xd message subscription, so we can get messages from the scanner when a file is changed and iTunes is updated
    ''' </summary>
    Private Sub SubscribeToMessages()
        Logger.Debug("SubscribeToMessages")


        client = New XDMessaging.XDMessagingClient()
        ' The handler is attached before the channel is registered.
        Dim listener = client.Listeners.GetListenerForMode(XDMessaging.XDTransportMode.HighPerformanceUI)
        AddHandler listener.MessageReceived, AddressOf listener_MessageReceived
        Logger.Debug("Registering to receive channel messages")
        listener.RegisterChannel("scanner")

    End Sub

    Private Sub listener_MessageReceived(ByVal sender As Object, ByVal e As XDMessaging.XDMessageEventArgs)
        Dim channel = e.DataGram.Channel
        ' The handler receives every datagram from this listener, so the channel is checked again.
        ' Only "scanner" is registered in SubscribeToMessages.
        If (channel = "scanner") Then
            StatusLabel1.Text = String.Format("iTunes Sync status: {0}", e.DataGram.Message)

        End If

    End Sub

    Private Sub AudioLibrary_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Pairs with GridLayout.Load_Grid_Settings in setupGrid.
        GridLayout.Save_Grid_Settings(IGrid1)

    End Sub

    Private Sub AudioLibrary_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The grid's columns are built before it is filled. The message subscription comes last.
        setupGrid()
        OpenInitialView()
        SubscribeToMessages()

    End Sub
    Private Sub IGrid1_CellDoubleClick(sender As Object, e As iGCellDoubleClickEventArgs) Handles IGrid1.CellDoubleClick
        ' Column 0 is the hidden Id column, and its value is assigned to a Guid. The grid is not
        ' refilled after the editor closes.
        Dim songId As System.Guid = IGrid1.Cells(e.RowIndex, 0).Value

        Using frmAudioEditor As New AudioEditor With {.SongId = songId}
            frmAudioEditor.ShowDialog(Me)

        End Using

    End Sub

    ''' <summary>
    ''' Runs after a Yes answer. It deletes each selected song's row inside one transaction, sends
    ''' its file to the Recycle Bin, and then removes the grid rows.
    ''' </summary>
    Private Sub DeleteSelectedSongs()

        Logger.Debug("Deleting selected songs from the audio library")

        If MsgBox("Delete selected audio clips", MsgBoxStyle.YesNo + MsgBoxStyle.Information, "Delete files") = MsgBoxResult.Yes Then

            Logger.Debug("The user has selected OK to delete the songs")

            Dim itemsToDelete As New ArrayList

            If IGrid1.Rows.Count > 0 Then
                Dim oConn As New SqlConnection
                Dim fileName As String
                If DatabaseConnection.Open_Database_Connection(oConn) Then

                    ' One transaction covers every selected row. getFilenameFromID also runs
                    ' inside it, so its lookup goes through the same connection and transaction.
                    Dim trans As SqlTransaction = oConn.BeginTransaction()



                    For Each igRow As iGRow In IGrid1.SelectedRows

                        ' Cells(0) and Cells("Id") both read the same Id column.
                        fileName = DBRoutines.getFilenameFromID(igRow.Cells(0).Value, oConn, trans)

                        Logger.Debug("Filename {0} is marked for deletion", fileName)

                        'remove entry from songlists
                        Using oCmd As New SqlCommand("DELETE FROM songs WHERE Id = @song", oConn, trans)

                            oCmd.Parameters.Add(New SqlParameter("@song", igRow.Cells("Id").Value))

                            ' A failed delete is only logged, and the song's file and grid row
                            ' are kept. The transaction is still committed.
                            Try
                                oCmd.ExecuteNonQuery()

                            Catch ex As Exception
                                Logger.Error(ex)
                                Continue For

                            End Try

                        End Using


                        'now delete the audio file from disk
                        Dim delFilename As String = String.Empty


                        ' A stored name with no folder is resolved against the master folder, the
                        ' same way scanForMissingSoundfiles does it.
                        If Path.GetDirectoryName(fileName) = String.Empty Then
                            delFilename = Path.Combine(FileLocator.Find_Master_Folder, fileName)
                        Else
                            delFilename = fileName
                        End If

                        If System.IO.File.Exists(delFilename) Then
                            Logger.Debug("The full filepath to delete is {0}", delFilename)
                            ' The file moves to the Recycle Bin at once, before the transaction is
                            ' committed. Only error dialogs are shown.
                            Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(delFilename, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
                        Else
                            Logger.Debug("Unable to find the filename {0}, so we are not going to delete the file", delFilename)
                        End If


                        ' Indices are recorded in the order SelectedRows returns them.
                        itemsToDelete.Add(igRow.Index)

                    Next

                    trans.Commit()

                    oConn.Close()

                End If


                ' Each RemoveAt moves later rows up by one, so each index is reduced by the number
                ' already removed. For example, indices 2 and 5 become RemoveAt(2), then
                ' RemoveAt(4). This relies on the indices arriving in ascending order.
                Dim count As Integer = 0

                For Each i As Integer In itemsToDelete
                    IGrid1.Rows.RemoveAt(i - count)
                    count = count + 1
                Next

            End If

        End If

    End Sub


    Private Sub IGrid1_KeyUp(sender As Object, e As KeyEventArgs) Handles IGrid1.KeyUp

        ' The Delete key goes through the same confirmation as any other delete.
        If e.KeyCode = Keys.Delete Then
            DeleteSelectedSongs()
        End If

    End Sub

    Private Sub searchText(sText As String)
        Using oConn As New SqlConnection

            If DatabaseConnection.Open_Database_Connection(oConn) Then

                Using oCmd As New SqlCommand("View_Songs", oConn)

                    oCmd.CommandType = CommandType.StoredProcedure
                    oCmd.Parameters.AddWithValue("@searchValue", sText)
                    Me.IGrid1.FillWithData(oCmd, True)

                End Using
            End If
        End Using

    End Sub

  
    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        ' The first toolbar button imports a whole folder.
        AddFolder()

    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        ' The second toolbar button imports chosen files.
        AddFile()

    End Sub

    Private Sub txtLibrarySearch_Click(sender As Object, e As EventArgs) Handles txtLibrarySearch.Click

    End Sub

    Private Sub txtLibrarySearch_KeyDown(sender As Object, e As KeyEventArgs) Handles txtLibrarySearch.KeyDown
        ' The search runs only on Enter, not on every keystroke.
        If e.KeyCode = Keys.Enter Then
            searchText(txtLibrarySearch.Text)
        End If
    End Sub

    Private Sub UltraToolbarsManager1_ToolKeyPress(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolKeyPressEventArgs)

    End Sub

    Private Sub ScanForMissingSoundfilesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ScanForMissingSoundfilesToolStripMenuItem.Click
        ' The report is written and opened on the form's thread.
        scanForMissingSoundfiles()

    End Sub
End Class
