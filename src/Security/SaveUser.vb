' Writes a User to the accounts table, choosing insert or update by its id and binding all four
' fields as parameters.
Imports System.Data.SqlClient

Namespace Security
Module SaveUser
    Public Sub Save(user As User)
        Using Dbc As New SqlConnection
            If Not Open_Database_Connection(Dbc) Then
                Exit Sub
            End If
            Using command As New SqlCommand
                ' An id of zero marks a user not yet stored, so a new row is inserted.
                If user.id = 0 Then
                    command.CommandText = "INSERT INTO UserAccounts (Name, Rights, Password, PasswordSalt)" _
                        & " VALUES (@Name, @Rights, @Password, @PasswordSalt)"
                Else
                    ' The update finds the row by Name and never changes that column, so a rename
                    ' cannot be saved this way.
                    command.CommandText = "UPDATE UserAccounts SET " _
                        & "Rights = @Rights, Password = @Password, " _
                        & "PasswordSalt = @PasswordSalt WHERE Name = @Name"
                End If
                ' All four parameters are added for both statements; the update uses @Name only in
                ' its WHERE clause.
                command.Parameters.AddWithValue("@Name",
                    user.Name)
                command.Parameters.AddWithValue("@Rights",
                    user.Rights)
                command.Parameters.AddWithValue("@Password",
                    user.Password)
                command.Parameters.AddWithValue("@PasswordSalt",
                    user.PasswordSalt)
                ' An unopened connection exits quietly; an insert or update error reaches the
                ' caller.
                Try
                    command.Connection = Dbc
                    command.ExecuteNonQuery()
                Catch ex As Exception
                    Throw
                End Try
            End Using
        End Using
    End Sub
End Module
End Namespace
