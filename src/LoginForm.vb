Option Explicit On
Option Strict On
''' <summary>
''' Login dialog that only gathers credentials and checks nothing itself, so the caller must
''' validate UserName and Password after ShowDialog returns OK.
''' </summary>
Public Class LoginForm

    Public ReadOnly Property UserName As String
        Get
            Return UsernameTextBox.Text
        End Get
    End Property

    ''' <summary>
    ''' The text comes back exactly as typed, untrimmed, and empty when nothing was entered.
    ''' </summary>
    Public ReadOnly Property [Password] As String
        Get
            Return PasswordTextBox.Text
        End Get
    End Property


    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Setting Cancel lets callers tell an abort apart from an OK with empty fields.
    ''' </summary>
    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub LoginForm_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

End Class
