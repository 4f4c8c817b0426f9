''' <summary>
''' The workstation's licence. A licence key is the licence text and the vendor's signature of it,
''' both Base64, joined by a dot; the text is "licensee|product|first zone|zone count|hot spare|
''' failover|non-music" (the flags as 0 or 1). Only a key whose signature verifies against the
''' vendor's public key is accepted, and only an accepted key sets the values below.
''' </summary>
Module modLicenseSystem

    ' Like Encrypt.KeyPrevix, the vendor's key is kept out of the source; with the placeholder no
    ' key verifies.
    Private Const VendorPublicKey As String = "KEY_PLACEHOLDER"

    Private ReadOnly Logger As NLog.Logger = NLog.LogManager.GetLogger("Licence")

    Public bLicenseValid As Boolean = False
    Public LicenseeName As String = String.Empty
    Public LicensedProductName As String = String.Empty
    Public LicensedStartZone As Integer = 1
    Public LicensedZoneCount As Integer = 0
    Public bHotSpare As Boolean = False
    Public bFailover As Boolean = False
    Public bNonMusicEnabled As Boolean = False

    ''' <summary>
    ''' True while a licence dialog opened here is showing, so the main window's one-second timer
    ''' does not open another one.
    ''' </summary>
    Private _dialogShowing As Boolean = False

    ''' <summary>
    ''' True when a key has been accepted in this run, or the key stored in the settings is
    ''' accepted now.
    ''' </summary>
    Public Function IsLicenseValid() As Boolean
        If Not bLicenseValid Then
            Apply_License_Key(My.Settings.LicenseKey)
        End If
        Return bLicenseValid
    End Function

    ''' <summary>
    ''' Returns at once while the licence is valid. Otherwise the licence dialog is shown, and the
    ''' result is True only when a new key was accepted there.
    ''' </summary>
    Public Function CheckLicenseKey() As Boolean
        If bLicenseValid Then Return True
        If _dialogShowing Then Return False
        If IsLicenseValid() Then Return True

        _dialogShowing = True
        Try
            Using dlg As New DialogLicense
                Return dlg.ShowDialog() = DialogResult.OK
            End Using
        Finally
            _dialogShowing = False
        End Try
    End Function

    ''' <summary>
    ''' Verifies the key against the vendor's key and, when it is accepted, takes the licence values
    ''' from it. A refused key changes nothing.
    ''' </summary>
    Friend Function Apply_License_Key(key As String) As Boolean
        If String.IsNullOrWhiteSpace(key) Then Return False

        Try
            Dim parts As String() = key.Trim.Split("."c)
            If parts.Length <> 2 Then Return False
            Dim licence As Byte() = Convert.FromBase64String(parts(0))
            Dim signature As Byte() = Convert.FromBase64String(parts(1))

            Using rsa As New RSACryptoServiceProvider
                rsa.FromXmlString(VendorPublicKey)
                If Not rsa.VerifyData(licence, "SHA256", signature) Then Return False
            End Using

            Dim fields As String() = Encoding.UTF8.GetString(licence).Split("|"c)
            If fields.Length <> 7 Then Return False
            Dim startZone As Integer = Integer.Parse(fields(2))
            Dim zoneCount As Integer = Integer.Parse(fields(3))

            LicenseeName = fields(0)
            LicensedProductName = fields(1)
            LicensedStartZone = startZone
            LicensedZoneCount = zoneCount
            bHotSpare = fields(4) = "1"
            bFailover = fields(5) = "1"
            bNonMusicEnabled = fields(6) = "1"
            bLicenseValid = True
            Return True
        Catch ex As Exception
            Logger.Warn("The licence key was not accepted: {0}", ex.Message)
            Return False
        End Try
    End Function

    Public Function Get_HotSpareFlag() As Boolean
        Return bHotSpare
    End Function

    Public Function Get_Failover_Flag() As Boolean
        Return bFailover
    End Function

    Public Function Get_Start_Zone() As Integer
        Return LicensedStartZone
    End Function

    Public Function Get_End_Zone() As Integer
        Return LicensedStartZone + LicensedZoneCount - 1
    End Function

    Public Function Get_Product_Name() As String
        Return LicensedProductName
    End Function

    Public Function GetLicenseeName() As String
        Return LicenseeName
    End Function

End Module
