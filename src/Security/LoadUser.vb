' Loads one user account by name with Dapper, mapping the row onto User.
Imports Dapper
Imports System.Data.SqlClient

Namespace Security
Module LoadUser
    Public Function GetUser(ByVal username As String) As User
        Dim sql = "SELECT * FROM UserAccounts WHERE " _
            & "Name = @Name"
        Using con As New SqlConnection
            If Not Open_Database_Connection(con) Then
                Return Nothing
            End If
            Try
                ' SingleOrDefault gives Nothing for no row and throws for several rows, which the
                ' catch also turns into Nothing.
                Return con.Query(Of User)(sql,
                        New With {.name = username}
                        ).SingleOrDefault
            Catch ex As Exception
                Return Nothing
            End Try
        End Using
    End Function
End Module
End Namespace
