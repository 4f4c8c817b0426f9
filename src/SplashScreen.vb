''' <summary>
''' Shown on its own thread by the application framework while the main window loads.
''' </summary>
Public NotInheritable Class SplashScreen

    ''' <summary>
    ''' The loading step shown under the version. frmMDI sets it from the main thread, so the text
    ''' is handed to the splash screen's own thread.
    ''' </summary>
    Public WriteOnly Property UpdateStatus As String
        Set(value As String)
            If LabelStatus.InvokeRequired Then
                LabelStatus.Invoke(New MethodInvoker(Sub() LabelStatus.Text = value))
            Else
                LabelStatus.Text = value
            End If
        End Set
    End Property

    Private Sub SplashScreen_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LabelTitle.Text = My.Application.Info.Title
        LabelVersion.Text = $"v{My.Application.Info.Version.Major}.{My.Application.Info.Version.Minor:00}.{My.Application.Info.Version.Revision:000000}"
    End Sub

End Class
