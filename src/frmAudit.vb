' Exports one zone's song play history for a chosen date range to a CSV file. On load, the form
' sets up a grid that allows one selected row and fills it with zones ordered by Zone_Number. The
' export button reads the Id of the selected row and passes it to ExportData_CSV. That method asks
' for a file path, joins songs, song_history and zones for that zone and range, and writes the
' rows with FileHelpers' CommonEngine. Each database step opens its own connection through
' Open_Database_Connection and skips its work when that returns False.
Imports System.Data.SqlClient
Imports FileHelpers

Public Class frmAudit

    ''' <summary>
    ''' Zone_Id is matched against song_history.fk_zone_id, and the rows come back oldest playdate
    ''' first, which is the order they are written to the CSV.
    ''' </summary>
    Private Sub ExportData_CSV(ByVal Zone_Id As Guid)
        Dim strFilePath As String = ""

        SaveFileDialog1.Title = My.Resources.Languages.frmAudit_ExportData_CSV_Create_CSV_Export
        SaveFileDialog1.Filter = "CSV (*.csv)|*.csv"
        SaveFileDialog1.AddExtension = True


        ' If the dialog is cancelled, nothing is queried and the button state is left unchanged.
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            strFilePath = SaveFileDialog1.FileName

            ' The button is disabled while the query and file write run, so a second export cannot
            ' start until this one reaches the re-enable step.
            ButtonExport.Enabled = False

            Dim strQuery As String = "SELECT songs.Id, songs.Title, songs.Artist1, song_history.playdate, zones.Name
                  FROM songs
                  JOIN song_history ON songs.Id = song_history.fk_song_id
                  JOIN zones ON song_history.fk_zone_id = zones.Id
                  WHERE playdate BETWEEN @start AND @finish
                  AND fk_zone_id = @zone
                  ORDER BY song_history.playdate ASC"

            Using Connection As New SqlClient.SqlConnection
                ' If the connection cannot be opened, nothing is exported and no message is shown.
                If Open_Database_Connection(Connection) Then
                    Using ExportCommand = New SqlCommand(strQuery, Connection)
                        ' BETWEEN includes both ends, and the pickers carry a time of day: the range
                        ' runs from the start day's midnight to the end day's last datetime instant
                        ' (3 ms before the next midnight), so both days are whole.
                        ExportCommand.Parameters.AddWithValue("@start", DateTimePickerStart.Value.Date)
                        ExportCommand.Parameters.AddWithValue("@finish", DateTimePickerEnd.Value.Date.AddDays(1).AddMilliseconds(-3))
                        ExportCommand.Parameters.AddWithValue("@zone", Zone_Id)

                        Using da = New SqlDataAdapter(ExportCommand)
                            Using data = New DataSet
                                da.Fill(data)
                                ' When the query returns no rows, no CSV file is written and no export
                                ' is reported.
                                If data.Tables(0).Rows.Count > 0 Then
                                    ' This Try covers only the CSV write and the success message,
                                    ' and any error there is shown as its message text.
                                    Try
                                        CommonEngine.DataTableToCsv(data.Tables(0), strFilePath, ","c)
                                        MsgBox(String.Format("CSV has been exported to {0}", strFilePath),
                                               MsgBoxStyle.OkOnly + MsgBoxStyle.Information,
                                               "Export complete")
                                    Catch ex As Exception
                                        MsgBox(ex.Message)
                                    End Try
                                End If
                            End Using
                        End Using
                    End Using
                End If
            End Using

            ButtonExport.Enabled = True
        End If
    End Sub

    Private Sub configureZoneList()
        With IGrid1
            ' The hidden column keeps each zone's Id so the export handler can read it back from
            ' the selected row.
            .Cols.Add("Id", "ID").Visible = False
            .Cols.Add("Name", "Name")

            ' Single-row selection goes with the check in ButtonExport_Click, which exports only
            ' when exactly one row is selected.
            .SelectionMode = TenTec.Windows.iGridLib.iGSelectionMode.One
            .Header.Visible = False
            .RowMode = True
            .AutoResizeCols = True
        End With
    End Sub

    Private Sub LoadZoneList()
        Using connection As New SqlClient.SqlConnection
            If Open_Database_Connection(connection) Then
                Using command As New SqlCommand("SELECT ID, Name FROM Zones ORDER BY Zone_Number ASC", connection)
                    IGrid1.FillWithData(command, True)
                End Using
                connection.Close()
            End If
        End Using
    End Sub

    Private Sub frmAudit_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' configureZoneList runs first so the Id and Name columns are set up before the zone rows
        ' are loaded.
        configureZoneList()
        LoadZoneList()
    End Sub

    Private Sub ButtonExport_Click(sender As Object, e As EventArgs) Handles ButtonExport.Click
        ' With no row selected, the click does nothing.
        If IGrid1.SelectedRows.Count = 1 Then
            Dim Zone_Id As Guid = IGrid1.SelectedRows(0).Cells("id").Value
            ExportData_CSV(Zone_Id)
        End If
    End Sub
End Class
