Namespace My
Partial Friend Class MyApplication

    <System.Diagnostics.DebuggerStepThrough()>
    Public Sub New()
        MyBase.New(Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
        Me.IsSingleInstance = True
        Me.EnableVisualStyles = True
        Me.SaveMySettingsOnExit = True
        Me.ShutdownStyle = Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterAllFormsClose
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Protected Overrides Sub OnCreateMainForm()
        Me.MainForm = My.Forms.frmMDI
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Protected Overrides Sub OnCreateSplashScreen()
        Me.SplashScreen = My.Forms.SplashScreen
    End Sub
End Class
End Namespace
