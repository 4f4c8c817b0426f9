Imports System.IO


Module TrackArtwork

    ''' <summary>
    ''' Returns the first embedded picture as a Bitmap, or Nothing when the file is missing, has no
    ''' pictures, or TagLib rejects it as corrupt or unsupported.
    ''' </summary>
    Function LoadAndDisplayTrackGraphic(ByVal Filename As String, ByVal Encrypted As Boolean) As Bitmap

        If Not File.Exists(Filename) Then Return Nothing

        'When Encryption is enabled, the files being played are temporary copies
        'These files are encrypted using a non-temporary key. As TAGLIB doesn't know
        'how to do this we detect the encryption and decrypt to a temporary file

        'NOTE: We do this for each file individually as we don't want to decrypt the entire library
        '      the library stays encrypted at all times. It's only temporary files that are being decrypted
        'NOTE: TAGLIB-SHARP can deal with a stream instead of a file. This might be an option in future
        '      rather than decrypting to disk

        ' TagLib tells the format by the extension, which the .tmp copy lacks, so it is taken from
        ' the track's own name.
        Dim mimeType As String = "taglib/" & Path.GetExtension(Filename).TrimStart("."c).ToLower()
        Dim DecryptFilename As String = System.IO.Path.GetTempFileName()
        Try
            If Encrypted Then
                System.IO.File.Copy(Filename, DecryptFilename, True)
                AudioEncryption.EncryptFile(DecryptFilename)
                Filename = DecryptFilename
            End If

            Dim tagFile As TagLib.File
            tagFile = TagLib.File.Create(Filename, mimeType, TagLib.ReadStyle.Average)

            If tagFile.Tag.Pictures.Count = 0 Then
                'No pictures

            Else
                ' Only the first picture is used. Its stream stays open, as GDI+ reads from it for
                ' the bitmap's whole life.
                For Each picture In tagFile.Tag.Pictures
                    Dim pictureStream As New MemoryStream(picture.Data.Data)
                    Return New Bitmap(pictureStream)
                Next
            End If

        Catch ex As TagLib.CorruptFileException
            'Incorrectly uploaded file
        Catch ex As TagLib.UnsupportedFormatException

        Finally
            ' The temp file may hold decrypted audio, so it goes on every way out.
            File.Delete(DecryptFilename)
        End Try

        Return Nothing

    End Function
End Module
