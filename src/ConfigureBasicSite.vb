''' <summary>
''' First-run setup of the content updates: the folder the audio is kept in, and the site id and
''' secret key the update server knows this site by. The caller stores the values after OK.
''' </summary>
Public Class ConfigureBasicSite

    Private _siteId As Guid
    Private _secretKey As Guid

    Public ReadOnly Property AudioFolder As String
        Get
            Return TextAudioFolder.Text
        End Get
    End Property

    Public ReadOnly Property SiteID As Guid
        Get
            Return _siteId
        End Get
    End Property

    Public ReadOnly Property SecretKey As Guid
        Get
            Return _secretKey
        End Get
    End Property

    Private Sub ButtonBrowse_Click(sender As Object, e As EventArgs) Handles ButtonBrowse.Click
        Using dlg As New FolderBrowserDialog
            dlg.SelectedPath = TextAudioFolder.Text
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                TextAudioFolder.Text = dlg.SelectedPath
            End If
        End Using
    End Sub

    ''' <summary>
    ''' OK closes the dialog only when the site id and the secret key are both GUIDs.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        If Guid.TryParse(TextSiteID.Text.Trim, _siteId) AndAlso Guid.TryParse(TextSecretKey.Text.Trim, _secretKey) Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
            Exit Sub
        End If
        LabelError.Text = "The site id and the secret key must each be a GUID"
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
