''' <summary>
''' Asks for the name of a new override playlist. OK is given only with a name entered, and
''' EnteredText then holds it.
''' </summary>
Public Class DialogAddNewOverride

    Public ReadOnly Property EnteredText As String
        Get
            Return TextBoxName.Text.Trim
        End Get
    End Property

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        If EnteredText.Length = 0 Then Exit Sub
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
