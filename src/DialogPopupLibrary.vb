''' <summary>
''' Lists the songs of the audio library. The rows selected when OK is pressed are the songs the
''' override player adds; their hidden Id column holds each song's Id.
''' </summary>
Public Class DialogPopupLibrary

    Private Sub DialogPopupLibrary_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        With IGrid1
            .Cols.Add("Id", "ID").Visible = False
            .Cols.Add("Title", "Title", 250)
            .Cols.Add("Artist1", "Artist", 200)
            .SelectionMode = TenTec.Windows.iGridLib.iGSelectionMode.MultiExtended
            .ReadOnly = True
            .RowMode = True
        End With

        Using con As New SqlClient.SqlConnection
            If Open_Database_Connection(con) Then
                Using cmd As New SqlClient.SqlCommand("SELECT Id, Title, Artist1 FROM songs ORDER BY Title ASC", con)
                    IGrid1.FillWithData(cmd, True)
                End Using
            End If
        End Using
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
