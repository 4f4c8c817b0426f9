' Edits channels and the rules used to build their playlists. Load builds the columns of both
' grids, and the Layout handler restores the splitter and refills the channel grid. Selecting a
' channel fills the song grid and copies the channel record into _loadedChannel, which feeds the
' rule controls. Save, rename and delete all act on that shared record. Closing the form stores
' the splitter distance and the layout of both grids.
Imports System.Data.SqlClient
Imports BackgroundMusicSystem.Database
Imports Infragistics.Win

Public Class frmSetListEditor

#Region "Logging"
    'Create a logging instance
    Private Logger As NLog.Logger = NLog.LogManager.GetLogger("Set List Editor")
#End Region

    Private Sub configureSetGrid()
        ' Set list editor
        Dim colId As TenTec.Windows.iGridLib.iGCol = iGridSets.Cols.Add("ID", "")
        ' A width of 0 hides the column while keeping the channel GUID as cell 0. SelectionChanged
        ' reads it from cell 0, and adding a channel writes it by key.
        colId.Width = 0
        colId.CellStyle.TypeFlags = CType(4, TenTec.Windows.iGridLib.iGCellTypeFlags)

        Dim colName As TenTec.Windows.iGridLib.iGCol = iGridSets.Cols.Add("Name", "Name")
        colName.Width = 200
        colName.CellStyle.TypeFlags = CType(4, TenTec.Windows.iGridLib.iGCellTypeFlags)

        With iGridSets
            ' Only one row can be selected, so SelectionChanged and delete need only look at
            ' SelectedRows(0).
            .SelectionMode = TenTec.Windows.iGridLib.iGSelectionMode.One
            ' The grid stays editable so channel names can be renamed in place. The commit is
            ' handled by AfterCommitEdit.
            .ReadOnly = False

            .DefaultRow.Height = .GetPreferredRowHeight(True, False)
            .RowMode = True

            .GridLines.Mode = TenTec.Windows.iGridLib.iGGridLinesMode.None
        End With

        Tools.GridLayout.Load_Grid_Settings(iGridSets)

    End Sub

    Private Sub LoadChannels()
        Using myConnection As New SqlConnection
            ' If the helper cannot open the connection, nothing is queried and the grid keeps its
            ' current rows.
            If DatabaseConnection.Open_Database_Connection(myConnection) Then
                Using sqlCmd As New SqlCommand("SELECT Id, Name FROM channel WHERE ID <> '00000000-0000-0000-0000-000000000000'", myConnection)
                    ' Each call runs the query again, and it runs from the Layout handler, so the
                    ' channel list is read from the database whenever the form lays itself out.
                    iGridSets.FillWithData(sqlCmd, True)
                End Using
            End If
        End Using
    End Sub

#Region "Grid for songs in a set"

    Private Sub setupGrid()
        With iGridResults
            With .Cols
                ' The song GUID sits in hidden column 0. The double-click handler reads it by
                ' index 0, so this column must stay first.
                .Add("ID", "Song ID", 0).Visible = False
                .Add("Title", "Title", 200)
                .Add("Artist1", "Artist 1", 200)
                .Add("Artist2", "Artist 2", 200)
                .Add("Artist3", "Artist 3", 200)
            End With

            ' Several songs can be selected, but the grid is read-only. Songs are opened for
            ' editing only by double-clicking.
            .SelectionMode = TenTec.Windows.iGridLib.iGSelectionMode.MultiExtended
            .ReadOnly = True

            .DefaultRow.Height = .GetPreferredRowHeight(True, False)
            .RowMode = True

            .GridLines.Mode = TenTec.Windows.iGridLib.iGGridLinesMode.None

            ' Search as type
            .SearchAsType.Mode = TenTec.Windows.iGridLib.iGSearchAsTypeMode.Seek
            ' With Seek mode, typing moves the current row to a matching song. These two flags
            ' show the typed text and a keyboard hint while searching.
            .SearchAsType.DisplayKeyboardHint = True
            .SearchAsType.DisplaySearchText = True
        End With

        Tools.GridLayout.Load_Grid_Settings(iGridResults)

    End Sub
#End Region

    Private Sub frmSetListEditor_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Save grid settings in this form
        My.Settings.ChannelFormSplitterDistance = SplitContainer1.SplitterDistance
        My.Settings.Save()
        Tools.GridLayout.Save_Grid_Settings(iGridResults)
        Tools.GridLayout.Save_Grid_Settings(iGridSets)
    End Sub

    Private Sub frmSetListEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Only the grids are set up here. The splitter position and the channel rows are applied
        ' in the Layout handler.
        setupGrid()

        configureSetGrid()

    End Sub

    Private Sub iGridSets_CellClick(ByVal sender As Object, ByVal e As TenTec.Windows.iGridLib.iGCellClickEventArgs) Handles iGridSets.CellClick

    End Sub

    Private Sub showSongs(channel_id As Guid)

        Using myConnection As New SqlConnection

            If DatabaseConnection.Open_Database_Connection(myConnection) Then

                ' Only songs linked to the channel through channel_songs are returned, sorted by
                ' title.
                Using sqlCmd As New SqlCommand("SELECT songs.ID, songs.Title, songs.Artist1, songs.Artist2, songs.Artist3 FROM songs 
                        JOIN channel_songs ON songs.ID = channel_songs.fk_song_id WHERE fk_channel_id = @id 
                        ORDER BY songs.Title", myConnection)
                    sqlCmd.Parameters.Add(New SqlParameter("@ID", channel_id))

                    Try
                        ' If filling fails, the exception is discarded and no message is shown.
                        iGridResults.FillWithData(sqlCmd, True)
                    Catch ex As Exception

                    End Try

                End Using
            End If
        End Using

    End Sub

    Private Sub iGridResults_CellDoubleClick(ByVal sender As Object, ByVal e As TenTec.Windows.iGridLib.iGCellDoubleClickEventArgs) Handles iGridResults.CellDoubleClick

        Using editor As New AudioEditor()
            ' Column 0 holds the song GUID from the hidden ID column. The editor is modal and is
            ' disposed when its dialog closes.
            editor.SongId = CType(iGridResults.Cells(e.RowIndex, 0).Value, Guid)
            editor.ShowDialog(Me)
        End Using

    End Sub

    Private Sub frmSetListEditor_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' Layout can fire many times, for example on resize. Each time, the splitter is reset to
        ' the saved distance and LoadChannels queries again.
        SplitContainer1.SplitterDistance = My.Settings.ChannelFormSplitterDistance

        LoadChannels()
    End Sub

    Private _loadedChannel As channel

    Private Sub iGridSets_SelectionChanged(sender As Object, e As EventArgs) Handles iGridSets.SelectionChanged
        If Me.iGridSets.SelectedRows.Count = 0 Then Exit Sub

        ' The GUID comes from the hidden first column of the single selected row.
        Dim channelId As Guid = CType(Me.iGridSets.Rows(Me.iGridSets.SelectedRows(0).Index).Cells(0).Value, Guid)

        showSongs(channelId)

        ' The song grid is refreshed before the channel record is read, so the songs change even
        ' if the rule controls below fail to load.
        Dim thisChannel As channel = DBRoutines.Select_Channel(channelId)
        ' Save, rename and delete all act on this object. It is set only here, so rename and
        ' delete rely on a channel having been selected first, and save does nothing until then.
        _loadedChannel = thisChannel

        ' If any assignment below throws, the rest are skipped and the error is discarded.
        ' Controls set before the failure show this channel, and the rest still show the previous
        ' one.
        Try
            CharacteristicSettings1.MaxSequence = thisChannel.setAttrib_1_amount
            ' Breakable is stored inverted. A stored setAttrib_1_breakable of True shows as False,
            ' and the Save button inverts it back, so an untouched value round-trips unchanged.
            CharacteristicSettings1.Breakable = Not thisChannel.setAttrib_1_breakable
            ' Each of the four settings controls gets its label from the characteristic with the
            ' matching number, 1 to 4.
            CharacteristicSettings1.CharacteristicName = CharacteristicDb.Select_Characteristic_Name(1)

            CharacteristicSettings2.MaxSequence = thisChannel.setAttrib_2_amount
            CharacteristicSettings2.Breakable = Not thisChannel.setAttrib_2_breakable
            CharacteristicSettings2.CharacteristicName = CharacteristicDb.Select_Characteristic_Name(2)

            CharacteristicSettings3.MaxSequence = thisChannel.setAttrib_3_amount
            CharacteristicSettings3.Breakable = Not thisChannel.setAttrib_3_breakable
            CharacteristicSettings3.CharacteristicName = CharacteristicDb.Select_Characteristic_Name(3)

            CharacteristicSettings4.MaxSequence = thisChannel.setAttrib_4_amount
            CharacteristicSettings4.Breakable = Not thisChannel.setAttrib_4_breakable
            CharacteristicSettings4.CharacteristicName = CharacteristicDb.Select_Characteristic_Name(4)

            ' The restriction flags and rule switches map straight across, with no inversion,
            ' unlike the characteristic Breakable values.
            UltraCheckEditorSeasonal.Checked = thisChannel.seasonalRestriction_breakable

            UltraCheckEditorDay.Checked = thisChannel.dayRestrictions_breakable
            UltraCheckEditorTime.Checked = thisChannel.timeRestrictions_breakable

            RuleYesterdayArtistActive.Checked = thisChannel.yesterday_artist_rule_on
            RuleYesterdaySongActive.Checked = thisChannel.yesterday_song_rule_on
            RuleLastPlaySongActive.Checked = thisChannel.last_play_song_rule_on

            YesterdayArtistMinutes.Value = thisChannel.yesterday_artist_rule_mins
            YesterdaySongMinutes.Value = thisChannel.yesterday_song_rule_mins

            LastPlayDays.Value = thisChannel.last_play_song_rule_days
            LastPlayDaysMinutes.Value = thisChannel.last_play_song_rule_mins

        Catch ex As Exception

        End Try

    End Sub

#Region "Set Rule Editor"

    ' Set rules
    Private Sub LastPlayDaysMinutes_ValueChanged(sender As Object, e As EventArgs) Handles LastPlayDaysMinutes.ValueChanged
        ' The tooltip repeats the value with its unit, for example a value of 90 shows "90
        ' minutes".
        ToolTip1.SetToolTip(LastPlayDaysMinutes, $"{LastPlayDaysMinutes.Value.ToString()} minutes")
    End Sub

    Private Sub YesterdayArtistMinutes_ValueChanged(sender As Object, e As EventArgs) Handles YesterdayArtistMinutes.ValueChanged
        ToolTip1.SetToolTip(YesterdayArtistMinutes, $"{YesterdayArtistMinutes.Value.ToString()} minutes")
    End Sub

    Private Sub LastPlayDays_ValueChanged(sender As Object, e As EventArgs) Handles LastPlayDays.ValueChanged
        ' This control counts days, not minutes.
        ToolTip1.SetToolTip(LastPlayDays, $"{LastPlayDays.Value.ToString()} days")
    End Sub

    Private Sub YesterdaySongMinutes_ValueChanged(sender As Object, e As EventArgs) Handles YesterdaySongMinutes.ValueChanged
        ToolTip1.SetToolTip(YesterdaySongMinutes, $"{YesterdaySongMinutes.Value.ToString()} minutes")
    End Sub

#End Region

    Private Sub iGridSets_Click(sender As Object, e As EventArgs) Handles iGridSets.Click

    End Sub

    ''' <summary>
    ''' Without a selected channel there is no record to write, so the click does nothing.
    ''' </summary>
    Private Sub ButtonSaveChannel_Click(sender As Object, e As EventArgs) Handles ButtonSaveChannel.Click
        ' Attempt to save channel
        If _loadedChannel Is Nothing Then Exit Sub

        _loadedChannel.setAttrib_1_amount = CharacteristicSettings1.MaxSequence
        ' Not undoes the inversion applied when the channel was loaded.
        _loadedChannel.setAttrib_1_breakable = Not CharacteristicSettings1.Breakable
        _loadedChannel.setAttrib_2_amount = CharacteristicSettings2.MaxSequence
        _loadedChannel.setAttrib_2_breakable = Not CharacteristicSettings2.Breakable
        _loadedChannel.setAttrib_3_amount = CharacteristicSettings3.MaxSequence
        _loadedChannel.setAttrib_3_breakable = Not CharacteristicSettings3.Breakable
        _loadedChannel.setAttrib_4_amount = CharacteristicSettings4.MaxSequence
        _loadedChannel.setAttrib_4_breakable = Not CharacteristicSettings4.Breakable
        _loadedChannel.seasonalRestriction_breakable = UltraCheckEditorSeasonal.Checked
        _loadedChannel.dayRestrictions_breakable = UltraCheckEditorDay.Checked
        _loadedChannel.timeRestrictions_breakable = UltraCheckEditorTime.Checked

        _loadedChannel.yesterday_artist_rule_on = RuleYesterdayArtistActive.Checked
        _loadedChannel.yesterday_song_rule_on = RuleYesterdaySongActive.Checked
        _loadedChannel.last_play_song_rule_on = RuleLastPlaySongActive.Checked

        _loadedChannel.yesterday_artist_rule_mins = YesterdayArtistMinutes.Value
        _loadedChannel.yesterday_song_rule_mins = YesterdaySongMinutes.Value

        _loadedChannel.last_play_song_rule_days = LastPlayDays.Value
        _loadedChannel.last_play_song_rule_mins = LastPlayDaysMinutes.Value

        ' Name is not copied here, since it is changed only by editing the grid cell. The saved
        ' record keeps the name last committed there.
        DBRoutines.Save_Channel(_loadedChannel)

    End Sub

    Private Sub ToolStripButtonAddChannel_Click(sender As Object, e As EventArgs) Handles ToolStripButtonAddChannel.Click
        ' Add new channel
        With iGridSets.Rows.Add()
            ' The GUID is made here and inserted into the database at once, with a default name.
            ' The new row is not selected, so _loadedChannel still refers to the previous channel.
            .Cells("Id").Value = Guid.NewGuid()
            .Cells("Name").Value = "New Channel"

            ' Insert row into DB
            DBRoutines.Insert_Channel(CType(.Cells("Id").Value, Guid), CStr(.Cells("Name").Value))
        End With

    End Sub

    ''' <summary>
    ''' Assumes the edited row is the selected one, whose channel was loaded into _loadedChannel
    ''' by SelectionChanged.
    ''' </summary>
    Private Sub iGridSets_AfterCommitEdit(sender As Object, e As TenTec.Windows.iGridLib.iGAfterCommitEditEventArgs) Handles iGridSets.AfterCommitEdit
        ' Save changes to channel name
        _loadedChannel.Name = CStr(iGridSets.Cells(e.RowIndex, "Name").Value)

        ' The whole record is written, but only Name was refreshed. Rule values come from the last
        ' load or save, so unsaved edits in the rule controls are not included.
        DBRoutines.Save_Channel(_loadedChannel)

    End Sub

    Private Sub ToolStripButtonRemoveChannel_Click(sender As Object, e As EventArgs) Handles ToolStripButtonRemoveChannel.Click
        ' Deletion needs exactly one selected row. With none selected, the click does nothing.
        If iGridSets.SelectedRows.Count = 1 Then
            ' The name shown and the ID deleted both come from _loadedChannel, not from the
            ' selected row itself.
            If MsgBox($"Delete channel '{_loadedChannel.Name}'?", MsgBoxStyle.YesNo, "Delete?") = MsgBoxResult.Yes Then
                DBRoutines.Delete_Channel(_loadedChannel.Id)
                ' The database row is deleted first, and then the grid row is removed.
                iGridSets.Rows.RemoveAt(iGridSets.SelectedRows(0).Index)

                If iGridSets.Rows.Count > 0 Then
                    ' The current row moves to the first remaining channel. This step is skipped
                    ' when the last channel was deleted.
                    iGridSets.SetCurRow(0)
                End If
            End If
        End If

    End Sub

    Private Sub iGridResults_Click(sender As Object, e As EventArgs) Handles iGridResults.Click

    End Sub
End Class
