''' <summary>
''' Reads one column from a SqlDataReader, turning database NULL into Nothing; for the value-type
''' readers that becomes the type's default, not a null.
''' </summary>
Module Database_Tools
    Public Function SafeGetString(ByVal reader As SqlClient.SqlDataReader, ByVal colIndex As Integer) As String
        If Not reader.IsDBNull(colIndex) Then
            Return reader.GetString(colIndex)
        Else
            Return Nothing
        End If
    End Function

    Public Function SafeGetDate(ByVal reader As SqlClient.SqlDataReader, ByVal colIndex As Integer) As Date
        If Not reader.IsDBNull(colIndex) Then
            Return reader.GetDateTime(colIndex)
        Else
            ' Nothing here yields Date.MinValue, so a NULL column cannot be told apart from that
            ' stored date.
            Return Nothing
        End If
    End Function

    Public Function SafeGetDouble(ByVal reader As SqlClient.SqlDataReader, ByVal colIndex As Integer) As Double
        If Not reader.IsDBNull(colIndex) Then
            Return reader.GetDouble(colIndex)
        Else
            ' Becomes 0.0, indistinguishable from a stored zero.
            Return Nothing
        End If
    End Function

    Public Function SafeGetGuid(ByVal reader As SqlClient.SqlDataReader, ByVal colIndex As Integer) As Guid
        If Not reader.IsDBNull(colIndex) Then
            Return reader.GetGuid(colIndex)
        Else
            ' Becomes Guid.Empty rather than a null Guid.
            Return Nothing
        End If
    End Function
End Module
