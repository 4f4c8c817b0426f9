' Deletes a user account row matched by name through a parameterized SQL command.
Imports Dapper
Imports System.Data.SqlClient

Namespace Security
Module DeleteUser
    ''' <summary>
    ''' Returns Nothing when the connection does not open, False when the command throws, and True
    ''' otherwise, whether or not a row matched.
    ''' </summary>
    Public Function Delete(user As User)
        Using Dbc As New SqlConnection
            If Not Open_Database_Connection(Dbc) Then
                Return Nothing
            End If
            Using command As New SqlCommand
                command.CommandText = "DELETE FROM UserAccounts WHERE " &
                    "Name = @Name"
                command.Parameters.AddWithValue("@Name",
                    user.Name)
                Try
                    command.Connection = Dbc
                    command.ExecuteNonQuery()
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            End Using
        End Using
    End Function
End Module
End Namespace
