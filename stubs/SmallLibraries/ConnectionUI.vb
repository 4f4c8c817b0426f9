' Stand-in for Microsoft.Data.ConnectionUI (Visual Studio's data connection dialog): a small dialog
' where a person enters the SQL Server, database, user and password and gets a SQL Server connection
' string back. Fields start from ConnectionString; a blank user keeps integrated security.

Namespace Microsoft.Data.ConnectionUI

    Public Class DataConnectionDialog
        Implements IDisposable

        Friend ReadOnly DataSources As New List(Of String)

        Public Property Title As String = "Connection properties"
        Public Property ConnectionString As String = ""

        Public Shared Function Show(dialog As DataConnectionDialog) As DialogResult
            Dim builder As New SqlConnectionStringBuilder(dialog.ConnectionString)
            Using form As New Form With {.Text = dialog.Title, .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False,
                                         .MinimizeBox = False, .StartPosition = FormStartPosition.CenterScreen, .ClientSize = New Size(360, 200)}
                Dim top As Integer = 12
                Dim AddField = Function(caption As String, value As String) As TextBox
                                   form.Controls.Add(New Label With {.Text = caption, .Location = New Point(12, top + 3), .AutoSize = True})
                                   Dim box As New TextBox With {.Text = value, .Location = New Point(120, top), .Width = 228}
                                   form.Controls.Add(box)
                                   top += 30
                                   Return box
                               End Function
                ' The data source is shown read-only in this stub, whereas the real dialog lets
                ' the person pick another one.
                Dim source = AddField("Data source:", String.Join(", ", dialog.DataSources))
                source.ReadOnly = True
                source.TabStop = False
                Dim server = AddField("Server name:", builder.DataSource)
                Dim database = AddField("Database name:", builder.InitialCatalog)
                Dim user = AddField("User name:", builder.UserID)
                Dim password = AddField("Password:", builder.Password)
                password.UseSystemPasswordChar = True
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(192, top + 6)}
                Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(273, top + 6)}
                form.Controls.AddRange(New Control() {ok, cancel})
                form.AcceptButton = ok
                form.CancelButton = cancel

                Dim result = form.ShowDialog()
                If result = DialogResult.OK Then
                    builder.DataSource = server.Text
                    builder.InitialCatalog = database.Text
                    ' A blank user name chooses integrated security in this stub, whereas the real
                    ' dialog has its own choice between Windows and SQL Server authentication,
                    ' plus a Test Connection button.
                    builder.IntegratedSecurity = user.Text = ""
                    If Not builder.IntegratedSecurity Then
                        builder.UserID = user.Text
                        builder.Password = password.Text
                    End If
                    dialog.ConnectionString = builder.ConnectionString
                End If
                Return result
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class DataSource

        Public Shared Sub AddStandardDataSources(dialog As DataConnectionDialog)
            dialog.DataSources.Add("Microsoft SQL Server (SqlClient)")
        End Sub

    End Class

End Namespace
