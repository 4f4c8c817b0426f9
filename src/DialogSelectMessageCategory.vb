''' <summary>
''' Asks which message category the files about to be added belong to. OK is given only with a
''' category chosen, and SelectedCategory then holds its Id.
''' </summary>
Public Class DialogSelectMessageCategory

    Public Property SelectedCategory As Guid = Guid.Empty

    Private Sub DialogSelectMessageCategory_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim categories As Dictionary(Of Guid, String) = NonMusicItems.Select_Message_Category_Names()

        comboCategory.DisplayMember = "Value"
        comboCategory.ValueMember = "Key"
        If categories.Count > 0 Then
            comboCategory.DataSource = New BindingSource(categories, Nothing)
        End If
        OK_Button.Enabled = categories.Count > 0
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        If comboCategory.SelectedIndex < 0 Then Exit Sub
        SelectedCategory = comboCategory.SelectedValue
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
