' Shared helpers that run SQL commands asynchronously and return a row count, an open reader or a
' single value. The first two get their connection from Open_Database_Connection and give up when
' it returns False. ExecuteScalarAsync opens its own connection from the string it is given. The
' private constructor stops callers from creating instances.
Imports System.Data.SqlClient

Public NotInheritable Class SqlCommandWrapper

    Private Sub New()

    End Sub
    Public Shared Async Function ExecuteNonQueryAsync(cmdType As CommandType, cmdText As String, ByVal ParamArray commandParameters As SqlParameter()) As Task(Of Integer)
        Using lCon As New SqlConnection
            If Not Open_Database_Connection(lCon) Then
                ' Exit Function here completes the task with 0, the same result as a command that
                ' affected no rows.
                Exit Function
            End If

            Using cmd As New SqlCommand(cmdText, lCon)
                cmd.CommandType = cmdType
                cmd.Parameters.AddRange(commandParameters)

                Return Await cmd.ExecuteNonQueryAsync()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The connection stays open for the reader and closes when the caller closes the reader.
    ''' </summary>
    Public Shared Async Function ExecuteReaderAsync(cmdType As CommandType, cmdText As String, ByVal ParamArray commandParameters As SqlParameter()) As Task(Of SqlDataReader)
        Dim lCon As New SqlConnection
        If Not Open_Database_Connection(lCon) Then
            ' Callers get Nothing rather than a reader and must check for it.
            Return Nothing
        End If

        Using cmd As New SqlCommand(cmdText, lCon)
            cmd.CommandType = cmdType
            cmd.Parameters.AddRange(commandParameters)

            Try
                ' CloseConnection ties the connection to the reader, so disposing cmd does not
                ' close the reader.
                Return Await cmd.ExecuteReaderAsync(CommandBehavior.CloseConnection)
            Catch
                ' No reader owns the connection yet, so it is released here before the error is
                ' rethrown.
                lCon.Dispose()
                Throw
            End Try
        End Using
    End Function

    Public Shared Async Function ExecuteScalarAsync(connectionString As String, cmdType As CommandType, cmdText As String, ByVal ParamArray commandParameters As SqlParameter()) As Task(Of Object)
        Using connection As New SqlConnection(connectionString)

            Using cmd As New SqlCommand(cmdText, connection)

                Try
                    cmd.CommandType = cmdType
                    cmd.Parameters.AddRange(commandParameters)
                    connection.Open()

                    Return Await cmd.ExecuteScalarAsync()
                Finally
                    connection.Close()
                End Try
            End Using
        End Using
    End Function

End Class
