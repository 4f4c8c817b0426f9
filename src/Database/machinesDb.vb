' Looks up a workstation's Guid in the machines table by machine name. It uses Dapper on a
' connection opened by a shared helper.
Imports Dapper
Imports System.Data.SqlClient

Namespace Database

    Module machinesDb

        Public Function Select_Workstation_Id(ByVal machineName As String) As Guid
            Using db As New SqlConnection
                If DatabaseConnection.Open_Database_Connection(db) Then
                    Try
                        Dim sql As String = "SELECT Id FROM [machines] WHERE [name] = @name"
                        Dim p As New With {.name = machineName}
                        Dim ids As IEnumerable(Of Guid) = db.Query(Of Guid)(sql, p)
                        ' A missing name yields Guid.Empty. A failed open or any query exception
                        ' reaches Return Nothing, which is also Guid.Empty.
                        Return ids.FirstOrDefault()
                    Catch ex As Exception
                    End Try

                End If
            End Using

            Return Nothing
        End Function

    End Module

End Namespace
