''' <summary>
''' Sets the licence values as an accepted key would, so that a test begins behind the licence
''' check (no key is made: the values are set directly).
''' </summary>
Friend Module TestLicence

    ''' <summary>
    ''' Sets the module's licence fields so that later code sees a valid licence for zoneCount zones
    ''' from zone 1, with hot spare and failover off and non-music on.
    ''' </summary>
    Sub Accept(zoneCount As Integer)
        modLicenseSystem.LicenseeName = "Test venue"
        modLicenseSystem.LicensedProductName = "Background Music System"
        modLicenseSystem.LicensedStartZone = 1
        modLicenseSystem.LicensedZoneCount = zoneCount
        modLicenseSystem.bHotSpare = False
        modLicenseSystem.bFailover = False
        modLicenseSystem.bNonMusicEnabled = True
        modLicenseSystem.bLicenseValid = True
    End Sub

    ''' <summary>
    ''' Clears the validity flag, zone count, licensee and stored key, so each test starts
    ''' unlicensed. The product name and the other flags are left as they were.
    ''' </summary>
    Sub Revoke()
        modLicenseSystem.bLicenseValid = False
        modLicenseSystem.LicensedZoneCount = 0
        modLicenseSystem.LicenseeName = String.Empty
        BackgroundMusicSystem.My.MySettings.Default.LicenseKey = String.Empty
    End Sub

End Module

Public Class StartupTests

    ' Shaped like a licence key (licence text and a signature, both Base64), but signed by no one.
    Private Shared ReadOnly MadeUpKey As String =
        Convert.ToBase64String(Encoding.UTF8.GetBytes("Test venue|Background Music System|1|8|0|0|1")) &
        "." & Convert.ToBase64String(New Byte(255) {})

    <Fact>
    Public Sub MadeUpLicenceKeyIsRefusedAndSetsNothing()
        TestLicence.Revoke()

        ' Neither the unsigned Base64 key nor a plain string is accepted. The zone count stays 0,
        ' which shows that a refused key sets nothing.
        Assert.False(modLicenseSystem.Apply_License_Key(MadeUpKey))
        Assert.False(modLicenseSystem.Apply_License_Key("KEY_PLACEHOLDER"))
        Assert.Equal(0, modLicenseSystem.LicensedZoneCount)

        ' Stored in the settings, the same key must still give no licence through IsLicenseValid
        ' and an empty licensee name.
        BackgroundMusicSystem.My.MySettings.Default.LicenseKey = MadeUpKey
        Assert.False(modLicenseSystem.IsLicenseValid())
        Assert.Equal(String.Empty, modLicenseSystem.GetLicenseeName())
        ' Revokes again so the made-up key left in the settings does not reach other tests.
        TestLicence.Revoke()
    End Sub

    ''' <summary>
    ''' The start's CheckLicenseKey shows the licence dialog; a made-up key is refused there, the
    ''' main window's timer does not open a second dialog meanwhile, and Cancel ends the start.
    ''' </summary>
    <Fact>
    Public Sub StartWithMadeUpKeyStopsAtTheLicenceDialog()
        ' These locals are written by the Tick handler while the dialog is open and asserted after
        ' CheckLicenseKey returns.
        TestLicence.Revoke()
        Dim dialogsOpen As Integer = 0
        Dim timerCheck As Boolean = True
        Dim stayedOpen As Boolean = False
        Dim refusal As String = String.Empty

        ' The call at 286 only returns once the dialog closes. The Windows Forms timer ticks on
        ' this same thread inside that dialog's message loop, and that is how the test drives the
        ' dialog.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    Dim dlg As DialogLicense = Application.OpenForms.OfType(Of DialogLicense).FirstOrDefault()
                    ' Ticks that come before the dialog is shown return early, so the handler
                    ' polls every 50 ms until the dialog is visible.
                    If dlg Is Nothing OrElse Not dlg.Visible Then Return
                    ' Stopped first so that no further tick re-enters while the handler is driving
                    ' the dialog.
                    timer.Stop()
                    ' Stands in for the main window's timer check while the dialog is open: it
                    ' must return False, and the count on the next line must stay 1.
                    timerCheck = modLicenseSystem.CheckLicenseKey()
                    dialogsOpen = Application.OpenForms.OfType(Of DialogLicense).Count()
                    dlg.TextLicenseKey.Text = MadeUpKey
                    dlg.OK_Button.PerformClick()
                    ' Read after OK: a refused key keeps the dialog open and fills the refusal
                    ' label.
                    stayedOpen = dlg.Visible
                    refusal = dlg.LabelKeyRefused.Text
                    ' Cancel closes the dialog, after which the outer CheckLicenseKey returns
                    ' False.
                    dlg.Cancel_Button.PerformClick()
                End Sub
            timer.Start()

            Assert.False(modLicenseSystem.CheckLicenseKey())
        End Using

        Assert.False(timerCheck)
        Assert.Equal(1, dialogsOpen)
        Assert.True(stayedOpen)
        Assert.NotEmpty(refusal)
        Assert.False(modLicenseSystem.bLicenseValid)
    End Sub

    <Fact>
    Public Sub FirstRunSetupTakesSiteIdAndSecretKeyOnlyAsGuids()
        Dim siteId As Guid = Guid.NewGuid()
        Dim secret As Guid = Guid.NewGuid()
        Using dlg As New ConfigureBasicSite
            ' Shown so that Visible reports whether OK closed the dialog.
            dlg.Show()
            dlg.TextAudioFolder.Text = "/srv/audio"
            dlg.TextSiteID.Text = siteId.ToString()
            dlg.TextSecretKey.Text = "not a key"
            dlg.OK_Button.PerformClick()
            ' With a secret key that is not a GUID, OK leaves the dialog open and sets an error
            ' text. The valid site ID alone is not enough.
            Assert.True(dlg.Visible)
            Assert.NotEmpty(dlg.LabelError.Text)

            dlg.TextSecretKey.Text = secret.ToString()
            dlg.OK_Button.PerformClick()
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.Equal("/srv/audio", dlg.AudioFolder)
            Assert.Equal(siteId, dlg.SiteID)
            Assert.Equal(secret.ToString(), dlg.SecretKey.ToString)
        End Using
    End Sub

    <Fact>
    Public Sub AuditLineReachesTheProgramLog()
        ' The GUID makes the line unique, so the search at 326 finds this run's line and not
        ' earlier ones in the same log.
        Dim text As String = "Override launched " & Guid.NewGuid().ToString()
        Logging.WriteAudit(text)
        ' Flushing makes NLog write buffered entries before the file is read.
        NLog.LogManager.Flush()

        Dim logFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "logs", "BackgroundMusicSystem.log")
        ' FileShare.ReadWrite lets the file open while NLog still holds it for writing.
        Using reader As New StreamReader(New FileStream(logFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            ' First throws if no line holds the text, which fails the test.
            Dim line As String = reader.ReadToEnd().Split({vbLf}, StringSplitOptions.None).First(Function(l) l.Contains(text))
            Assert.Contains("[Audit]", line)
        End Using
    End Sub

End Class
