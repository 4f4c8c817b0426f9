''' <summary>
''' Shows the workstation's licence and takes a new licence key. OK closes the dialog only when the
''' key is accepted; the accepted key is kept in the user settings.
''' </summary>
Public Class DialogLicense

    Private Sub DialogLicense_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If IsLicenseValid() Then
            LabelStatusValue.Text = "Licensed"
            LabelLicenseeValue.Text = GetLicenseeName()
            LabelProductValue.Text = Get_Product_Name()
            LabelZonesValue.Text = String.Format("{0} (zones {1} to {2})", LicensedZoneCount, Get_Start_Zone(), Get_End_Zone())
            LabelOptionsValue.Text = String.Format("Hot spare: {0}, Failover: {1}, Messages: {2}", If(Get_HotSpareFlag(), "Yes", "No"), If(Get_Failover_Flag(), "Yes", "No"), If(bNonMusicEnabled, "Yes", "No"))
        Else
            LabelStatusValue.Text = "This workstation has no valid licence"
        End If
        TextLicenseKey.Text = My.Settings.LicenseKey
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        If Apply_License_Key(TextLicenseKey.Text) Then
            My.Settings.LicenseKey = TextLicenseKey.Text.Trim
            My.Settings.Save()
            Me.DialogResult = DialogResult.OK
            Me.Close()
            Exit Sub
        End If
        LabelKeyRefused.Text = "This licence key was not accepted"
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
