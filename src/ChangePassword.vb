Option Explicit On
Option Strict On
''' <summary>
''' Dialog that asks for a new password twice; a caller should read Password after ShowDialog
''' returns OK, since only then have both boxes matched.
''' </summary>
Public Class ChangePassword

    Public ReadOnly Property Password As String
        Get
            Return TextPassword.Text
        End Get
    End Property

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' String.Compare with ignoreCase False is case-sensitive, so "abc" and "ABC" differ; a
        ' result of 0 also accepts two empty boxes.
        If String.Compare(TextPassword.Text, TextConfirm.Text, False) = 0 Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
            Exit Sub
        End If
        ' On a mismatch the dialog stays open with DialogResult unchanged, so the user can retype.
        MessageBox.Show("The passwords must match", "Password error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ChangePassword_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub
End Class
