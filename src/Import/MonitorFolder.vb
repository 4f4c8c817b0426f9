' Watches an import folder on a lowest-priority foreground thread, reading every .mxf file there
' as a JSON commercial description, with a two-second pause between passes. An enabled description
' moves its named audio file into the audio folder, replacing any file of the same name, records
' it through NonMusicItems, encrypts it, deletes the description and puts the commercial at the
' top of the player. A disabled description removes the commercial from the players and records
' that instead. StartMonitoring launches the thread, and FinishMonitoring sets the shared halt
' flag, which the loop reads only after each full pass and pause.
Imports NLog
Imports System.IO
Imports System.Threading
Imports BackgroundMusicSystem.Import.Model
Imports BackgroundMusicSystem.Tools


Namespace Import
Public Class MonitorFolder

    Public Property FolderPath As String
    Public Property DatabaseConnectionString As String
    Public Property AudioFolder As String
    Public Property ImportCategory As Guid

    ''' <summary>
    ''' The worker thread reads this only after a pass and its pause, so setting it never cuts short
    ''' a scan or sleep already under way.
    ''' </summary>
    Private _haltMonitoring As Boolean = False
    Private _runningThread As Thread

    Private ReadOnly _logger As Logger = LogManager.GetLogger("Folder Import")

    Public Sub StartMonitoring()
        _haltMonitoring = False
        _logger.Info("Starting to monitor folder {0} for commercial imports", FolderPath)
        Try
            _runningThread = New Thread(AddressOf StartThreadMonitoring)
            _runningThread.Priority = ThreadPriority.Lowest
            ' As a foreground thread it keeps the process alive until the loop ends, which only
            ' happens after FinishMonitoring sets the halt flag.
            _runningThread.IsBackground = False
            _runningThread.Start()
        Catch ex As Exception
            _logger.Error(ex)
        End Try
    End Sub
    Public Sub FinishMonitoring()
        _logger.Info("Finish monitoring folder {0} for commercial imports", FolderPath)
        _haltMonitoring = True
    End Sub

    Private Sub StartThreadMonitoring()
        Try
            'Sleep at the start to wait for the application and database to start up 
            Thread.Sleep(4000)
        Catch ex As ArgumentOutOfRangeException
            _logger.Error(ex)
        End Try

        ' This loop tests its condition at the end, so at least one scan runs even if
        ' FinishMonitoring is called during the start-up pause.
        Do
            Dim importFiles As New List(Of String)
            Try
                importFiles = Directory.GetFiles(FolderPath, "*.mxf").ToList
            Catch ex As Exception
                ' If the listing fails, the list stays empty, so this pass imports nothing and the
                ' folder is tried again after the pause.
                _logger.Error(ex)
            End Try

            For Each importFilePath In importFiles
                ImportFile(importFilePath)
            Next

            Try
                'Sleep
                Thread.Sleep(2000)
            Catch ex As ArgumentOutOfRangeException
                _logger.Error(ex)
            End Try
        Loop Until _haltMonitoring 'End thread when monitoring has been halted. 

    End Sub

    Private Sub ImportFile(importFilePath As String)
        If File.Exists(importFilePath) Then
            ' A description still held open by its writer is read again on the next pass.
            Dim jsonData As String
            Try
                jsonData = File.ReadAllText(importFilePath)
            Catch ex As Exception
                _logger.Error(ex)
                Exit Sub
            End Try
            ' Text that cannot be parsed gives Nothing and the description stays in the folder, so
            ' it is read and skipped again on every pass.
            Dim importItem = ParseJson(jsonData)
            If importItem IsNot Nothing Then
                Dim filename = Path.Combine(FolderPath, importItem.AudioFilename)
                Dim newFilename = Path.Combine(AudioFolder, importItem.AudioFilename)
                If importItem.Enabled Then
                    ' Path.Combine returns AudioFilename unchanged when it is rooted and keeps any
                    ' .. segments, so this check is what holds both the source and the destination
                    ' inside their folders.
                    If Not IsInsideFolder(FolderPath, filename) OrElse Not IsInsideFolder(AudioFolder, newFilename) Then
                        _logger.Error("Commercial import audio filename {0} does not resolve inside the import and audio folders", importItem.AudioFilename)
                        Exit Sub
                    End If
                    ' If the audio has not arrived yet, the description is left in place and the
                    ' import is tried again on the next pass.
                    If File.Exists(filename) Then 'Look for file.

                        ' File.Move throws when the destination exists, so an older file of the
                        ' same name is removed first; if that removal fails, nothing further
                        ' happens and the description stays for a retry.
                        If File.Exists(newFilename) Then
                            Try
                                File.Delete(newFilename)
                            Catch ex As Exception
                                _logger.Error(ex)
                                Exit Sub
                            End Try
                        End If

                        Try
                            File.Move(filename, newFilename)
                        Catch ex As Exception
                            _logger.Error(ex, "Moving audio file exception")
                            Exit Sub
                        End Try

                        ' The item is recorded only once the move has succeeded, then encrypted in
                        ' its new place, and the description is removed only after these steps.
                        NonMusicItems.UpsertMessageApi(ImportCategory, importItem)

                        AudioEncryption.EncryptFile(newFilename)

                        Try
                            File.Delete(importFilePath)
                        Catch ex As Exception
                            _logger.Error(ex, "Deleting import file exception")
                        End Try

                        'Find playlist and insert commercial. 
                        ObjectFinders.Get_Player_Form.Insert_Commercial_To_Top(Guid.Empty, importItem.AudioFilename)
                    End If
                Else
                    _logger.Debug("Commercial import file found, commercial has been disabled, removing item from database")
                    ObjectFinders.Get_Player_Form.Remove_Commercial_From_Players(importItem.AudioFilename)
                    NonMusicItems.UpsertMessageApi(ImportCategory, importItem)
                    Try
                        File.Delete(importFilePath)
                    Catch ex As Exception
                        _logger.Error(ex)
                    End Try
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Both paths are made full and compared as a case-insensitive prefix. The added trailing
    ''' separator stops C:\Import from matching C:\ImportOld\a.wav, and C:\Import\..\a.wav resolves
    ''' to C:\a.wav and fails. An empty base stands for the current directory, and any exception
    ''' from a bad path gives False.
    ''' </summary>
    Private Shared Function IsInsideFolder(baseFolder As String, candidatePath As String) As Boolean
        Try
            Dim baseFull = Path.GetFullPath(If(String.IsNullOrEmpty(baseFolder), Directory.GetCurrentDirectory(), baseFolder))
            If Not baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                baseFull &= Path.DirectorySeparatorChar
            End If
            Dim candidateFull = Path.GetFullPath(candidatePath)
            Return candidateFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Any deserialization failure becomes Nothing, which ImportFile treats as no item.
    ''' </summary>
    Private Function ParseJson(json As String) As CommercialImport
        Try
            Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of CommercialImport)(json)
        Catch
            Return Nothing
        End Try
    End Function

End Class

End Namespace
