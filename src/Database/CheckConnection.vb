' Probes whether the primary connection string, or the standby one when standbyServer is True, can
' actually be opened. Every failure becomes False: a malformed string raises ArgumentException on
' assignment, and any error from Open is caught as well.
Imports System.Data.SqlClient

Namespace Database
Module CheckConnection

    Public Function CanConnect(Optional standbyServer As Boolean = False) As Boolean

        Using con As New SqlConnection

            If Not standbyServer Then
                Try
                    con.ConnectionString = My.Settings.Database_Connection_String
                Catch ArgEx As ArgumentException
                    Return False
                End Try
            Else
                Try
                    con.ConnectionString = My.Settings.Standby_Connection_String
                Catch ArgEx As ArgumentException
                    Return False
                End Try
            End If

            Try
                con.Open()
            Catch ex As Exception
                Return False
            End Try

            ' The Using block closes the connection on return, so a successful probe leaves
            ' nothing open.
            If con.State = ConnectionState.Open Then Return True

            Return False

        End Using

    End Function

End Module
End Namespace
