''' <summary>
''' Checks three helpers. A stored secret encrypts to a different string and decrypts back.
''' CreateArgs splits a command line on whitespace, skips the doubled space, and keeps a quoted
''' workstation name as one argument without its quotes. getFileMd5 gives a fixed Base64 digest for
''' known content and an empty string for a missing file, and the temporary file is always deleted.
''' </summary>
Public Class ToolsTests

    <Fact>
    Public Sub StoredSecretRoundTrips()
        Dim secret As String = Guid.NewGuid().ToString()
        Dim stored As String = Encrypt.EncryptData(secret)
        Assert.NotEqual(secret, stored)
        Assert.Equal(secret, Encrypt.DecryptString(stored))
    End Sub

    <Fact>
    Public Sub HotSpareCommandLineKeepsQuotedWorkstationName()
        Dim args = CommandLineHelper.CreateArgs("/hotspare  ""Front Desk PC"" /zone 2")
        Assert.Equal(New String() {"/hotspare", "Front Desk PC", "/zone", "2"}, args)
    End Sub

    <Fact>
    Public Sub FileChecksumIsMd5OfContentAndEmptyForMissingFile()
        Dim path As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(path, "abc")
        Try
            Assert.Equal("kAFQmDzST7DWlj99KOF/cg==", GalmedexTools.getFileMd5(path))
            Assert.Equal(String.Empty, GalmedexTools.getFileMd5(path & ".missing"))
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

End Class
