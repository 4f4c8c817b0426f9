' Opens and writes media files, wrapping the file in an XtsStream keyed by RetrieveSecretKey
' unless the EncryptionType setting is None. Saving always encrypts, whatever that setting says.
Imports Dapper
Imports NLog
Imports Rebex.Security
Imports System.Data.SqlClient
Imports System.IO

Module EncryptionTools

    Function OpenFileStream(filename As String) As Stream
        ' A missing file gives Nothing rather than an exception, so callers must check the result.
        If Not File.Exists(filename) Then
            Return Nothing
        End If

        If My.Settings.EncryptionType = AudioEncryptionType.None Then
            Return New FileStream(filename, FileMode.Open, FileAccess.Read)
        Else
            Dim unencrypted As FileStream
            Dim result As Stream

            unencrypted = New FileStream(filename, FileMode.Open, FileAccess.Read)
            result = New Rebex.Security.XtsStream(unencrypted, RetrieveSecretKey())

            Return result
        End If

    End Function

    Public Function RetrieveSecretKey() As String
        Return "YOUR_SECRET_KEY_HERE"
    End Function

    Function SaveStreamToEncryptedFile(ByVal contentStream As Stream, ByVal localFile As String) As Boolean
        'Save media content to an encrypted file
        Try

            Using unencrypted_stream As FileStream = New FileStream(localFile, FileMode.Create)
                Using mediafile As XtsStream = New XtsStream(unencrypted_stream, RetrieveSecretKey())
                    contentStream.CopyTo(mediafile)
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, including one while copying from contentStream, gives False, and the
            ' exception is not logged.
            Return False
        End Try
        Return True
    End Function
End Module
