' Shows the data connection dialog with the standard data sources and the given title. It returns
' the new string on OK and the passed-in one otherwise, so cancelling keeps the current value.
Imports Microsoft.Data.ConnectionUI

Namespace Database.ConfigManager
Module SqlDialog

    Public Function GetUserConnectionString(Optional connectionString As String = "", Optional dialogTitle As String = "") As String

        Using dcd As New DataConnectionDialog

            DataSource.AddStandardDataSources(dcd)

            dcd.Title = dialogTitle

            If DataConnectionDialog.Show(dcd) = DialogResult.OK Then
                Return dcd.ConnectionString
            Else
                Return connectionString
            End If

        End Using

    End Function

End Module
End Namespace
