' Fills the About dialog on load with the application title, taken from the assembly title or else
' the assembly file name without extension, and a version line.
Partial Public NotInheritable Class AboutBox

    Private Sub AboutBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim ApplicationTitle As String
        If My.Application.Info.Title <> "" Then
            ApplicationTitle = My.Application.Info.Title
        Else
            ApplicationTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Text = String.Format("About {0}", ApplicationTitle)

        WebBrowser1.DocumentText = $"<p>{ApplicationTitle}</p><p>Version v{My.Application.Info.Version.Major}.{My.Application.Info.Version.Minor:00}.{My.Application.Info.Version.Revision:000000}</p>"

    End Sub

    Private Sub OKButton_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

End Class
