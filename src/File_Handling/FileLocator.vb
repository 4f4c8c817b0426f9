Namespace File_Handling
Module FileLocator
    ''' <summary>
    ''' Returns the first non-empty entry of the pipe-separated setting, e.g. "|C:\A|C:\B" gives
    ''' "C:\A"; empty string when there is none.
    ''' </summary>
    Public Function Find_Master_Folder() As String
        Dim split_string As String() = My.Settings.updateBaseDirectory.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)
        If split_string.Count > 0 Then
            Return split_string(0)
        End If

        Return String.Empty
    End Function
    Public Function Find_File(filename As String) As String
        If filename Is Nothing Then Return String.Empty
        If String.IsNullOrEmpty(filename) Then Return String.Empty

        'First, if the filename given is, as some point on the system (in SOME directory), return it
        If System.IO.Path.IsPathRooted(filename) Then
            ' Rooted paths come back unchanged, without checking that the file exists.
            Return filename
        Else
            'now check each folder in succession

            'Check each folder
            For Each foldername As String In My.Settings.updateBaseDirectory.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)
                ' Folders are tried in setting order and the first existing match wins.
                Dim fullfilename As String = System.IO.Path.Combine(foldername, filename)
                If System.IO.File.Exists(fullfilename) Then
                    Return fullfilename
                End If
            Next
        End If

        Return String.Empty
    End Function
End Module
End Namespace
