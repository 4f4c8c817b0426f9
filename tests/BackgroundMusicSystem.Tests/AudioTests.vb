Public Class AudioTests

    Public Sub New()
        ' What Init_Audio_Engine does at start: the engine on the no-sound device (a second call
        ' only reports that it is already running).
        Un4seen.Bass.Bass.BASS_Init(0, 48000, Un4seen.Bass.BASSInit.BASS_DEVICE_DEFAULT, IntPtr.Zero)
    End Sub

    ''' <summary>
    ''' A 44.1 kHz 16-bit stereo WAV of a 440 Hz tone: each part is (seconds, amplitude 0..1),
    ''' amplitude 0 being silence.
    ''' </summary>
    Private Shared Function WriteWav(path As String, ParamArray parts As Double()()) As String
        Dim samples As New List(Of Short)
        Dim t As Integer = 0
        For Each part In parts
            For i As Integer = 1 To CInt(part(0) * 44100)
                Dim v = CShort(32767 * part(1) * Math.Sin(2 * Math.PI * 440 * t / 44100))
                samples.Add(v)
                samples.Add(v)
                t += 1
            Next
        Next
        Using w As New BinaryWriter(File.Create(path))
            w.Write("RIFF".ToCharArray())
            w.Write(36 + samples.Count * 2)
            w.Write("WAVEfmt ".ToCharArray())
            w.Write(16)
            w.Write(1S)
            w.Write(2S)
            w.Write(44100)
            w.Write(44100 * 4)
            w.Write(4S)
            w.Write(16S)
            w.Write("data".ToCharArray())
            w.Write(samples.Count * 2)
            For Each s In samples
                w.Write(s)
            Next
        End Using
        Return path
    End Function

    <Fact>
    Public Sub LibraryCopyGetsCuePointsFromItsLevels()
        ' Half a second of silence, two loud seconds, a quiet second (-20 dB), half a second of
        ' silence; stored bit-inverted as the library keeps its copies.
        Dim song = WriteWav(Path.GetTempFileName(), {0.5, 0}, {2.0, 0.8}, {1.0, 0.1}, {0.5, 0})
        Try
            AudioEncryption.EncryptFile(song)
            Dim cueIn As Double, cueOut As Double

            Assert.True(CuePoints.DetectCuePoints(song, cueIn, cueOut))

            ' Cue-in where the sound passes studioIntroDB (-40 dB), the mix cue where it last
            ' reaches studioOutroDB (-6 dB): the end of the loud part.
            Assert.InRange(cueIn, 0.5, 0.511)
            Assert.InRange(cueOut, 2.489, 2.5)
        Finally
            File.Delete(song)
        End Try
    End Sub

    <Fact>
    Public Sub ArtworkOfALibraryCopyIsRead()
        ' A library copy, stored bit-inverted, with a picture in its tag.
        Dim track = WriteWav(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".wav"), {0.1, 0.5})
        Try
            Using picture As New MemoryStream, image As New Drawing.Bitmap(4, 3), tagged = TagLib.File.Create(track)
                image.Save(picture, Drawing.Imaging.ImageFormat.Png)
                tagged.Tag.Pictures = {New TagLib.Picture(New TagLib.ByteVector(picture.ToArray()))}
                tagged.Save()
            End Using
            AudioEncryption.EncryptFile(track)

            Assert.Equal(New Drawing.Size(4, 3), TrackArtwork.LoadAndDisplayTrackGraphic(track, True).Size)
        Finally
            File.Delete(track)
        End Try
    End Sub

    <Fact>
    Public Sub UnreadableFileKeepsCuePointsAndReleasesTheFile()
        Dim mp3 = Path.GetTempFileName()
        Dim song = WriteWav(Path.GetTempFileName(), {1.0, 0}, {1.0, 0.8}, {0.25, 0})
        Try
            File.WriteAllBytes(mp3, {&HFF, &HFB, &H90, &H64, 0, 0, 0, 0})
            AudioEncryption.EncryptFile(mp3)
            AudioEncryption.EncryptFile(song)
            Dim cueIn As Double = 7, cueOut As Double = 9

            Assert.False(CuePoints.DetectCuePoints(mp3, cueIn, cueOut))
            Assert.Equal(7.0, cueIn)
            Assert.Equal(9.0, cueOut)

            ' The failed file is let go, so the next detection reads its own file.
            Assert.True(CuePoints.DetectCuePoints(song, cueIn, cueOut))
            Assert.InRange(cueIn, 1.0, 1.011)
            Assert.InRange(cueOut, 1.989, 2.0)
        Finally
            File.Delete(mp3)
            File.Delete(song)
        End Try
    End Sub

End Class
