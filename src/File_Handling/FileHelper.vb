Imports System.IO

Namespace File_Handling
Public Class FileHelper
    ''' <summary>
    ''' An explicit stack walks the tree without recursion, so deep trees cannot overflow the call
    ''' stack.
    ''' </summary>
    Public Shared Function GetFilesRecursive(initial As String) As List(Of String)
        ' This list stores the results.
        Dim result As List(Of String) = New List(Of String)()

        ' This stack stores the directories to process.
        Dim stack As Stack(Of String) = New Stack(Of String)()

        ' Add the initial directory
        stack.Push(initial)

        ' Continue processing for each stacked directory
        Do While (stack.Count > 0)

            ' Get top directory string
            Dim dir As String = stack.Pop()

            ' A directory that throws, such as on access denied, is skipped along with its
            ' subtree; files already added from it stay in the result.
            Try
                ' Add all immediate file paths
                result.AddRange(Directory.GetFiles(dir, "*.wav"))
                ' Paths are grouped by extension within each directory.
                result.AddRange(Directory.GetFiles(dir, "*.mp3"))
                result.AddRange(Directory.GetFiles(dir, "*.wma"))
                result.AddRange(Directory.GetFiles(dir, "*.aac"))
                result.AddRange(Directory.GetFiles(dir, "*.m4a"))
                result.AddRange(Directory.GetFiles(dir, "*.flac"))

                ' Loop through all subdirectories and add them to the stack.
                Dim directoryName As String
                For Each directoryName In Directory.GetDirectories(dir)
                    stack.Push(directoryName)
                Next

            Catch ex As Exception
            End Try
        Loop

        ' Return the list
        Return result
    End Function
End Class
End Namespace
