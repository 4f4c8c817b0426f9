' Loads a zone's exact-timed events for the current weekday, ordered by event time.
Imports Dapper

Namespace Database
Module ExactTimes

    Public Function Select_Exact_Events_For_Day_Zone(zoneId As Guid) As List(Of Model.ExactTimedEvent)

        Using conn As New SqlClient.SqlConnection

            If DatabaseConnection.Open_Database_Connection(conn) Then

                Try
                    Return conn.Query(Of Model.ExactTimedEvent)(
                        "SELECT * FROM exact_timed_events WHERE fk_zone_id = @zoneId AND day_of_week = @day ORDER BY event_time ASC",
                        New With {.zoneId = zoneId, .day = Today.DayOfWeek}).ToList
                Catch e As Exception
                    Return Nothing
                End Try
            End If

            Return Nothing

        End Using

    End Function

End Module
End Namespace
