Imports System.ComponentModel
Imports System.Net
Imports System.Runtime.CompilerServices
Imports NLog

' Downloader Class manages cloud downloads

Namespace Updater
Public Class Downloader

    Public Event DownloadFileProgress(ByVal file As String, ByVal percent As Integer)
    Private ReadOnly _logger As Logger = LogManager.GetLogger("Cloud Downloader")
    Public Property AudioFolder As String
    Public Property URL As String
    Public Property Filename As String
    ' Set by the completion handlers when the request fails, is cancelled or can't be saved.
    Private _downloadError As Exception

    Public Function DownloadFile() As Boolean
        ' Downloads the specfified file and notifies the callback on completion
        If String.IsNullOrEmpty(Filename) Then
            ' An empty name is rejected as well as Nothing, before any request or temp file is
            ' made.
            Throw New ArgumentNullException("No filename was specified")
        End If

        _logger.Info("Downloading {0} from {1}", Filename, URL)

        Using client As New WebClient
            AddHandler client.DownloadProgressChanged, AddressOf DownloadProgress
            AddHandler client.DownloadFileCompleted, AddressOf DownloadCompleted
            AddHandler client.OpenReadCompleted, AddressOf OpenReadComplete
            ' GetTempFileName creates an empty file on disk, even when the stream branch is taken.
            Dim targetDownloadFile As String = IO.Path.GetTempFileName
            Dim targetFile As String = IO.Path.Combine(AudioFolder, Filename)

            Try
                ' If there is a failure while the file is being downloaded with the cloud encryption method we leave the partial file behing which may cause the updater to repeatedly fail
                ' to fix this we download the file to a temp folder and then move it in after it is encrypted if applicable
                Dim sync As Object = New Object
                ' The request starts while this lock is held, and the completion handlers need the
                ' same lock to pulse, so no pulse can arrive before Wait releases the lock.
                SyncLock sync
                    If My.Settings.EncryptionType = AudioEncryptionType.None Then
                        client.DownloadFileAsync(New Uri(URL), targetDownloadFile, sync)
                    Else
                        client.OpenReadAsync(New Uri(URL), sync)
                    End If

                    ' Waits with no timeout until DownloadCompleted or OpenReadComplete pulses
                    ' sync.
                    Threading.Monitor.Wait(sync)
                End SyncLock
                ' A failed download goes to the catches below, and no file is written.
                If _downloadError IsNot Nothing Then
                    IO.File.Delete(targetDownloadFile)
                    Throw _downloadError
                End If
                ' Only the temp file branch is processed here, because the stream branch already
                ' wrote targetFile in OpenReadComplete.
                If My.Settings.EncryptionType = AudioEncryptionType.None Then
                    AudioEncryption.EncryptFile(targetDownloadFile, targetFile, True)
                End If
                Return True
            Catch argex As ArgumentNullException
                _logger.Error(argex, "No URL was supplied")
            Catch webEx As WebException
                _logger.Error(webEx, "WebException")
            Catch ex As NotSupportedException
                _logger.Error(ex, "Not Supported")
            Catch ex As Exception
                _logger.Error(ex)
            End Try
        End Using

        Return False
    End Function

    Private Sub OpenReadComplete(sender As System.Object, e As System.Net.OpenReadCompletedEventArgs)
        If e.Error IsNot Nothing OrElse e.Cancelled Then _downloadError = If(e.Error, New OperationCanceledException)
        If e.Error IsNot Nothing Then
            If GetHttpStatusCode(e.Error) = HttpStatusCode.NotFound Then
            End If
        ElseIf Not e.Cancelled Then
            ' The operation completed successfully and the file was downloaded when the operation completed.
            ' Now that the resource is here we can encrypt it and save to disk.

            Dim targetFile As String = IO.Path.Combine(AudioFolder, Filename)
            If Not EncryptionTools.SaveStreamToEncryptedFile(e.Result, targetFile) Then _downloadError = New IO.IOException("Saving " & targetFile & " failed")

        End If
        ' Pulse on every outcome, including errors and cancellation, or DownloadFile stays blocked
        ' in Wait.
        SyncLock e.UserState
            Threading.Monitor.Pulse(e.UserState)
        End SyncLock
    End Sub

    Private Sub DownloadCompleted(sender As Object, e As AsyncCompletedEventArgs)
        If e.Error IsNot Nothing OrElse e.Cancelled Then _downloadError = If(e.Error, New OperationCanceledException)
        SyncLock e.UserState
            Threading.Monitor.Pulse(e.UserState)
        End SyncLock
    End Sub

    Private Sub DownloadProgress(sender As Object, e As DownloadProgressChangedEventArgs)
        ' simple notification of download progress
        _logger.Debug(".... download progress {0}%", e.ProgressPercentage)
        RaiseEvent DownloadFileProgress(Filename, e.ProgressPercentage)
    End Sub

    Private Function GetHttpStatusCode(err As Exception) As HttpStatusCode
        If TypeOf err Is WebException Then
            Dim wex As WebException = CType(err, WebException)
            If TypeOf wex.Response Is HttpWebResponse Then
                Return CType(wex.Response, HttpWebResponse).StatusCode
            End If
        End If
        ' 0 matches no HTTP status, so a check against NotFound fails when there is no HTTP
        ' response.
        Return 0
    End Function

End Class
End Namespace
