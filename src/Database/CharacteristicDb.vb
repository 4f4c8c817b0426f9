' Looks up the name of a characteristic list by its list number, mapping the row through
' PlayerSettings and returning only its Name.
Imports Dapper

Namespace Database
Friend Module CharacteristicDb

    Public Function Select_Characteristic_Name(number As Integer) As String
        Using conn As New SqlClient.SqlConnection
            If DatabaseConnection.Open_Database_Connection(conn) Then
                Try
                    ' With no matching row, FirstOrDefault yields Nothing, so .Name throws and the
                    ' catch returns Nothing. A failed query or connection also gives Nothing.
                    Return conn.Query(Of PlayerSettings)("SELECT Name FROM [characteristic_lists] WHERE [ListNumber] = @number", New With {.number = number}).FirstOrDefault.Name
                Catch e As Exception
                    Return Nothing
                End Try
            End If
            Return Nothing
        End Using
    End Function

End Module
End Namespace
