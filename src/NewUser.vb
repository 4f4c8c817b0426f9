''' <summary>
''' Modal dialog for entering a user name: OK or Cancel sets DialogResult and closes the form, and
''' the caller then reads Username, which returns the text box's current text each time it is read.
''' </summary>
Public Class NewUser
    Public ReadOnly Property Username As String
        Get
            Return TextUsername.Text
        End Get
    End Property
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub NewUser_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
