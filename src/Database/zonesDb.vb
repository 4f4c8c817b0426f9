' Reads zone rows through Dapper on a fresh connection per function. Each returns Nothing both
' when the connection fails to open and when the query throws, so callers cannot tell these apart;
' an empty list means no rows matched.
Imports System.Data.SqlClient
Imports Dapper

Namespace Database
    Module zonesDb

        ''' <summary>
        ''' Only the Id of zones whose Synchronise_Schedule is 1, in Zone_Number order.
        ''' </summary>
        Function Select_Zones_Number_To_Sync() As List(Of Guid)
            Using cn As New SqlConnection
                If Not Open_Database_Connection(cn) Then Return Nothing

                Try
                    Return cn.Query(Of Guid)("SELECT Id FROM [zones] WHERE Synchronise_Schedule = 1 ORDER BY Zone_Number ASC").ToList
                Catch ex As Exception
                    ' The exception is dropped unlogged; same pattern in each function below.
                    Return Nothing
                End Try
            End Using
        End Function

        Function Select_All_Zones() As List(Of PlayerSettings)
            Using cn As New SqlConnection
                If Not Open_Database_Connection(cn) Then Return Nothing

                Try
                    ' Columns map onto PlayerSettings properties by matching name.
                    Return cn.Query(Of PlayerSettings)("SELECT * FROM [zones] ORDER BY Zone_Number ASC").ToList
                Catch ex As Exception
                    Return Nothing
                End Try
            End Using
        End Function

        Function Select_Workstation_Zones(machineId As Guid) As List(Of PlayerSettings)
            Using cn As New SqlConnection
                If Not Open_Database_Connection(cn) Then Return Nothing

                Try
                    Return cn.Query(Of PlayerSettings)("SELECT * FROM [zones] WHERE [fk_machine_id] = @id ORDER BY Zone_Number ASC", New With {.Id = machineId}).ToList
                Catch ex As Exception
                    Return Nothing
                End Try
            End Using
        End Function
    End Module
End Namespace
