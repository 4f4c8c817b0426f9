Imports System.IO
Imports System.Security.Cryptography

Module AudioEncryption

    ' As My.Settings.EncryptionType stores it: None (0) keeps files in the legacy form, any other
    ' value stores them through XtsStream (EncryptionTools).
    Public Enum AudioEncryptionType
        None = 0
    End Enum

    ''' <summary>
    ''' Inverts every bit of the file in place by renaming it to Filename + "temp" (song.mp3 becomes
    ''' song.mp3temp) and rewriting the original name from that copy. Inversion is its own inverse,
    ''' so running it again restores the original bytes. A missing file is ignored.
    ''' </summary>
    Public Sub EncryptFile(ByVal Filename As String)

        If File.Exists(Filename) Then

            Try
                ' If the rename fails, for instance because the temp name already exists, the
                ' method returns with the file unchanged.
                File.Move(Filename, Filename + "temp")
            Catch ex As Exception
                Exit Sub
            End Try

            Using InputFileStream As New FileStream(Filename + "temp", FileMode.Open, FileAccess.Read)
                Using OutputFileStream = New FileStream(Filename, FileMode.OpenOrCreate, FileAccess.Write)
                    ' The array holds 4097 bytes, but at most 4096 are read per pass and only
                    ' bytesRead are written, so the extra byte never reaches the output.
                    Dim buffer As Byte() = New Byte(4096) {}
                    Dim bytesRead As Integer

                    Dim read As Long = 0
                    Dim totalBytes As Long = InputFileStream.Length

                    ' OpenOrCreate keeps any existing content, so truncating first stops a longer
                    ' old file from leaving stale bytes past the new end.
                    OutputFileStream.SetLength(0)

                    While read < totalBytes
                        bytesRead = InputFileStream.Read(buffer, 0, 4096)
                        Dim bits As BitArray = New BitArray(buffer)
                        bits.Not().CopyTo(buffer, 0)
                        OutputFileStream.Write(buffer, 0, bytesRead)
                        read += bytesRead
                    End While
                End Using
            End Using

            Try
                ' A failed delete is ignored, which leaves the temp copy beside the rewritten
                ' file.
                File.Delete(Filename + "temp")
            Catch ex As Exception

            End Try


        End If

    End Sub

    Public Sub EncryptFile(ByVal sourceFilename As String, ByVal destinationFilename As String)
        EncryptFile(sourceFilename, destinationFilename, True)
    End Sub

    Public Sub EncryptFile(ByVal sourceFilename As String, ByVal destinationFilename As String, ByVal deleteSource As Boolean)
        ' Equal names are skipped because truncating the destination would destroy the input
        ' before it is read. deleteSource removes the source only after the copy loop completes
        ' without throwing.
        If File.Exists(sourceFilename) AndAlso sourceFilename <> destinationFilename Then

            Using InputFileStream As New FileStream(sourceFilename, FileMode.Open, FileAccess.Read)
                Using OutputFileStream = New FileStream(destinationFilename, FileMode.OpenOrCreate, FileAccess.Write)
                    Dim buffer As Byte() = New Byte(4096) {}
                    Dim bytesRead As Integer

                    Dim read As Long = 0
                    Dim totalBytes As Long = InputFileStream.Length

                    OutputFileStream.SetLength(0)

                    While read < totalBytes
                        bytesRead = InputFileStream.Read(buffer, 0, 4096)
                        Dim bits As BitArray = New BitArray(buffer)
                        bits.Not().CopyTo(buffer, 0)
                        OutputFileStream.Write(buffer, 0, bytesRead)
                        read += bytesRead
                    End While
                End Using
            End Using

            If deleteSource Then
                Try
                    File.Delete(sourceFilename)
                Catch ex As Exception

                End Try
            End If

        End If
    End Sub
End Module
