Imports System.IO
Imports Newtonsoft.Json

Namespace Tools.FormMetrics
Module FormMetrics
    Private Const AppFolder As String = "BMS 7.0"
    ''' <summary>
    ''' Applies the saved location and size when a file exists. With no saved file it returns
    ''' Nothing and leaves the form untouched.
    ''' </summary>
    Public Function ReturnScreenMetrics(form As Form) As ScreenMetric
        Dim formMetrics As ScreenMetric = Load_Form_Layout(form)
        If formMetrics IsNot Nothing Then
            form.Location = formMetrics.FormLocation
            form.Size = formMetrics.FormSize
        End If
        Return formMetrics
    End Function


    ''' <summary>
    ''' Persists the form's current location and size under its Name.
    ''' </summary>
    Public Function SaveScreenMetrics(ByVal form As Form) As Object
        Save_Form_Layout(form)
    End Function

    ''' <summary>
    ''' Save the location and size of the given form to a config file, using the name of the form as identifying parameter
    ''' </summary>
    ''' <param name="form">The form to save the metrics for</param>
    Private Sub Save_Form_Layout(form As Form)
        ' Identify the location of the file
        Dim layoutPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Galmedex Systems Limited", AppFolder, "LayoutSettings")
        ' Identify the specific file
        Dim layoutFileName As String = String.Format("{0}_metric.config", form.Name)

        ' Ensure the directory structure exists
        If Not System.IO.Directory.Exists(layoutPath) Then
            System.IO.Directory.CreateDirectory(layoutPath)
        End If

        Dim currentState = New ScreenMetric()
        currentState.FormLocation = form.Location
        currentState.FormSize = form.Size

        ' The file is overwritten, not appended. It sits under CommonApplicationData, so every
        ' Windows user on the machine shares one file per form Name, e.g.
        ' frmChannels_metric.config.
        Using writer As New StreamWriter(System.IO.Path.Combine(layoutPath, layoutFileName), False)
            ' Errors thrown while serializing or writing are swallowed, and the caller is not
            ' told.
            Try 'Attempt to save the layout 
                writer.Write(JsonConvert.SerializeObject(currentState))
            Catch ex As Exception
                'could just use "Catch" to catch any exceptions, but you want to know which exceptions can possibly 
                'occur like NotSupportedException when accessing members without correct persmissions.
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Open a config file for the given form and return the stored metrics
    ''' </summary>
    ''' <param name="form">The form to load the metrics for</param>
    Private Function Load_Form_Layout(form As Form) As ScreenMetric
        ' This must build the same path and name as Save_Form_Layout, or saved metrics are never
        ' found.
        Dim layoutPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Galmedex Systems Limited", AppFolder, "LayoutSettings")
        Dim layoutFileName As String = String.Format("{0}_metric.config", form.Name)

        If File.Exists(System.IO.Path.Combine(layoutPath, layoutFileName)) Then
            Dim metrics As ScreenMetric
            Using reader As New StreamReader(System.IO.Path.Combine(layoutPath, layoutFileName))
                ' Read and JSON errors are not caught here and reach the caller.
                metrics = JsonConvert.DeserializeObject(Of ScreenMetric)(reader.ReadToEnd())
            End Using
            Return metrics
        End If
        Return Nothing
    End Function

End Module
End Namespace
