' Loads one zone's schedule rows for a single dow value, ordered by startminute so callers receive
' them in start order.
Imports System.Data.SqlClient
Imports Dapper

Namespace Database
    Module WheelsDb
        Function Select_Wheels_For_Day(zoneId As Guid, dow As Integer) As List(Of Model.Schedule)
            Using cn As New SqlConnection
                ' Connection failure returns Nothing, while query errors are not caught and reach
                ' the caller.
                If Not Open_Database_Connection(cn) Then Return Nothing
                Return cn.Query(Of Model.Schedule)("SELECT * FROM schedule 
                                                                WHERE dow = @dow 
                                                                AND fk_zone_Id = @zoneId
                                                                ORDER BY startminute ASC", New With {.dow = dow, .zoneId = zoneId}).ToList
            End Using

        End Function
    End Module
End Namespace
