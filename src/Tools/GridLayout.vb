Imports System.IO

Namespace Tools
Module GridLayout
    Private Const AppFolder As String = "BMS 7.0"
    ''' <summary>
    ''' Save the layout of the given grid to a config file, using the name of the form and grid as identifying parameters
    ''' </summary>
    ''' <param name="grid">The grid to save the layout from</param>
    Public Sub Save_Grid_Settings(ByVal grid As TenTec.Windows.iGridLib.iGrid)
        ' Identify the location of the file
        Dim layoutPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Galmedex Systems Limited", AppFolder, "LayoutSettings")
        ' Identify the specific file
        Dim layoutFileName As String = String.Format("{0}{1}.xml", grid.FindForm.Name, grid.Name)

        ' Ensure the directory structure exists
        If Not System.IO.Directory.Exists(layoutPath) Then
            System.IO.Directory.CreateDirectory(layoutPath)
        End If

        ' The name joins form and grid names with no separator, e.g. frmChannels plus Grid1 gives
        ' frmChannelsGrid1.xml. The grid must sit on a form, because FindForm returns Nothing
        ' otherwise. The file is overwritten, not appended.
        Using writer As New StreamWriter(System.IO.Path.Combine(layoutPath, layoutFileName), False)
            Try 'Attempt to save the layout - the call to Grid.LayoutObject can fail with some control settings
                writer.Write(grid.LayoutObject.Text)
            Catch ex As Exception
                'could just use "Catch" to catch any exceptions, but you want to know which exceptions can possibly 
                'occur like NotSupportedException when accessing members without correct persmissions.
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Open a config file for the given form and grid and assign it to the grid
    ''' </summary>
    ''' <param name="grid">The grid to load the layout into</param>
    Public Sub Load_Grid_Settings(ByVal grid As TenTec.Windows.iGridLib.iGrid)
        Dim layoutPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Galmedex Systems Limited", AppFolder, "LayoutSettings")
        Dim layoutFileName As String = String.Format("{0}{1}.xml", grid.FindForm.Name, grid.Name)


        ' The key must match Save_Grid_Settings exactly, so renaming the form or grid orphans the
        ' saved layout. Nothing is applied when no file exists, and read errors are not caught.
        If File.Exists(System.IO.Path.Combine(layoutPath, layoutFileName)) Then
            Using reader As New StreamReader(System.IO.Path.Combine(layoutPath, layoutFileName))
                grid.LayoutObject.Text = reader.ReadToEnd()
            End Using
        End If
    End Sub

End Module
End Namespace
