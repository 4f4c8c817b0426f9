Public Class SmallLibrariesTests

    <Fact>
    Public Sub EncryptedAudioFileReadsBackThroughOpenFileStream()
        Dim settings = Global.BackgroundMusicSystem.My.MySettings.Default
        Dim previous = settings.EncryptionType
        Dim audio = New Byte(4999) {}
        Call New Random(7).NextBytes(audio)
        Dim path As String = IO.Path.GetTempFileName()
        Try
            settings.EncryptionType = 1
            Assert.True(EncryptionTools.SaveStreamToEncryptedFile(New MemoryStream(audio), path))
            Dim onDisk = File.ReadAllBytes(path)
            Assert.Equal(audio.Length, onDisk.Length)
            Assert.NotEqual(audio, onDisk)
            Using stream = EncryptionTools.OpenFileStream(path), copy As New MemoryStream
                stream.CopyTo(copy)
                Assert.Equal(audio, copy.ToArray())
            End Using
            ' A shorter file saved over it leaves none of the old bytes behind.
            Assert.True(EncryptionTools.SaveStreamToEncryptedFile(New MemoryStream(audio, 0, 3000), path))
            Using stream = EncryptionTools.OpenFileStream(path), copy As New MemoryStream
                stream.CopyTo(copy)
                Assert.Equal(audio.Take(3000), copy.ToArray())
            End Using
        Finally
            settings.EncryptionType = previous
            File.Delete(path)
        End Try
    End Sub

    ' frmSettings' right-click preset "last Friday of the month at 3pm" (the form itself waits for the
    ' grid stand-in): the expression it stores, that Quartz takes it as frmMDI's SetupScheduleJob does,
    ' when it fires, and the English the grid and frmMDI's log show for it.
    <Fact>
    Public Sub LastFridayPresetIsAQuartzScheduleWithItsDescription()
        Dim expression As String = CronEspresso.NETCore.CronGenerator.GenerateSetDayMonthlyCronExpression(New TimeSpan(15, 0, 0), CronEspresso.NETCore.Enums.TimeOfMonthToRun.Last, DayOfWeek.Friday, 1)
        Assert.True(Quartz.CronExpression.IsValidExpression(expression))
        Dim schedule As New Quartz.CronExpression(expression) With {.TimeZone = TimeZoneInfo.Utc}
        Dim first = schedule.GetNextValidTimeAfter(New DateTimeOffset(2024, 1, 1, 0, 0, 0, TimeSpan.Zero)).Value
        Assert.Equal(New DateTimeOffset(2024, 1, 26, 15, 0, 0, TimeSpan.Zero), first)
        Assert.Equal(New DateTimeOffset(2024, 2, 23, 15, 0, 0, TimeSpan.Zero), schedule.GetNextValidTimeAfter(first).Value)
        Assert.Equal("At 03:00 PM, on the last Friday of the month", CronExpressionDescriptor.ExpressionDescriptor.GetDescription(expression))
    End Sub

End Class
