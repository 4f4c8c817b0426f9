' Edits this workstation's configuration on one form: application settings, per-zone audio output,
' seasonal mixins, update schedules and message import folders. On Shown, fixed drop-down lists
' are filled and the grids are built, then loaded from My.Settings and from SQL tables; clicking a
' zone loads its settings into the zone grid and its mixins into the mixin grid. Mixin, schedule
' and import folder edits are written to the database as each cell commits, with an id of
' Guid.Empty marking a row not yet inserted. Zone settings are saved through Zones by the save
' button, and application settings go to My.Settings when the form closes.
Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinEditors
Imports System.Text.RegularExpressions
Imports TenTec.Windows.iGridLib
Imports Un4seen.Bass.AddOn.Vst
Imports Un4seen.BassAsio
Imports Un4seen.Bass
Imports BackgroundMusicSystem.Tools

Public Class frmSettings

    ''' <summary>
    ''' Set to True by zone saves, settings grid edits and update schedule changes so a caller can
    ''' tell whether anything changed; reset to False on Load. Closing the form saves the
    ''' application settings whether or not this is set.
    ''' </summary>
    Public Property IsDirty As Boolean

    ''' <summary>
    ''' Index of the update schedule row last made current or clicked; -1 means none yet, and the
    ''' cron preset menu items do nothing in that state.
    ''' </summary>
    Private Property RowIndex As Integer = -1
    Private ReadOnly _logger As NLog.Logger = NLog.LogManager.GetLogger("Settings")

    ''' <summary>
    ''' Endpoint choices for the zone grid's device cell; it is refilled with ASIO or WASAPI devices
    ''' when the soundcard type changes, and its selection event rebuilds the speaker list.
    ''' </summary>
    Private WithEvents comboDevices As New iGDropDownList

    ''' <summary>
    ''' Output devices for the editor device row of the settings grid, filled together with
    ''' comboDevices by Load_WASAPI_Devices.
    ''' </summary>
    Private WithEvents comboWDMDevices As New iGDropDownList

    ''' <summary>
    ''' Soundcard type choices for zone row key 11; values are the SoundcardType enum as Integer so
    ''' they can be assigned to CurrentSoundcardType.
    ''' </summary>
    Private WithEvents comboSoundcardTypes As New iGDropDownList

    ''' <summary>
    ''' Audio system choices for the settings row keyed audiosystem; values are OutputDriver cast to
    ''' Byte, the type of AudioSystemType.
    ''' </summary>
    Private WithEvents outputDriver As New iGDropDownList

    Private ReadOnly comboEncryptionMethod As New iGDropDownList

    Private ReadOnly comboChannels As New iGDropDownList
    Private ReadOnly comboFormats As New iGDropDownList
    Private ReadOnly comboSampleRate As New iGDropDownList
    Private ReadOnly comboBitrates As New iGDropDownList
    Private ReadOnly comboOutputType As New iGDropDownList
    Private ReadOnly comboEncodingType As New iGDropDownList
    Private ReadOnly comboEncodingBitrate As New iGDropDownList
    Private ReadOnly comboAGCType As New iGDropDownList
    ''' <summary>
    ''' Output channels of the chosen ASIO driver; each item's value is a channel index that is
    ''' stored as the zone's Flags.
    ''' </summary>
    Private ReadOnly comboASIOSpeakers As New iGDropDownList
    Private ReadOnly comboUpdateOptions As New iGDropDownList
    Private ReadOnly comboMessageCategories As New iGDropDownList
    Private ReadOnly comboLeftRight As New iGDropDownList

    ''' <summary>
    ''' Panning choices keyed by Single: 0 plays both sides, -1 routes to the left and 1 to the
    ''' right. The chosen key is stored as the zone's Panning.
    ''' </summary>
    Private Sub LoadLeftRightCombo()

        comboLeftRight.Items.Add(0F, "Left + Right")
        comboLeftRight.Items.Add(-1F, "Left")
        comboLeftRight.Items.Add(1F, "Right")

    End Sub

    ''' <summary>
    ''' Rebuilds the channel choices from the channel table, with a leading Not set entry keyed
    ''' Guid.Empty. If the connection cannot be opened the list stays empty, without even the Not
    ''' set entry.
    ''' </summary>
    Private Sub LoadChannelList()

        Dim dSet As New DataSet
        Dim sSQL As String = "SELECT Id, Name FROM channel"

        comboChannels.Items.Clear()

        Using dbConnection = New SqlConnection

            If Open_Database_Connection(dbConnection) Then

                Dim dAdapter As New SqlDataAdapter(sSQL, dbConnection)
                dAdapter.Fill(dSet)

                'Add the unset option
                comboChannels.Items.Add(Guid.Empty, "Not set")


                If dSet.Tables(0).Rows.Count > 0 Then

                    For Each row As DataRow In dSet.Tables(0).Rows

                        ' The query names the column Id while this reads ID; DataRow lookup by
                        ' column name ignores case when the name is unambiguous, so both refer to
                        ' the same column.
                        comboChannels.Items.Add(row("ID"), row("Name"))

                    Next

                End If

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Lists each ASIO driver; the item value is the driver index that is later passed to
    ''' BASS_ASIO_SetDevice and BASS_ASIO_Init.
    ''' </summary>
    Private Sub Load_ASIO_Devices()

        ' Holds the last valid index, not the count: with 3 drivers the loop runs 0 to 2, and with
        ' none it is -1 so the loop body does not run.
        Dim deviceCount As Integer = BassAsio.BASS_ASIO_GetDeviceCount - 1

        Dim deviceInfo As BASS_ASIO_DEVICEINFO

        comboDevices.Items.Clear()

        For i = 0 To deviceCount

            deviceInfo = BassAsio.BASS_ASIO_GetDeviceInfo(i)

            comboDevices.Items.Add(i, $"Device [{i}] / {deviceInfo.name}")

        Next

    End Sub

    ''' <summary>
    ''' Fills comboASIOSpeakers with an ASIO driver's output channels, as stereo pairs or as single
    ''' channels. A driver that is not already current is initialised just for this query and freed
    ''' at the end, so driver state is left as it was found. If that initialisation fails the method
    ''' returns with the list empty.
    ''' </summary>
    Private Sub Load_ASIO_Speakers(device As Integer, mono As Boolean)

        comboASIOSpeakers.Items.Clear()

        ' Initialize new device
        Dim bInit = False

        ' BASS_ASIO_SetDevice fails for a driver that has not been initialised; only in that case
        ' does this method create an initialisation it must undo.
        If Not BassAsio.BASS_ASIO_SetDevice(device) Then
            If BassAsio.BASS_ASIO_Init(device, BASSASIOInit.BASS_ASIO_THREAD) Then
                bInit = True
            Else
                Exit Sub
            End If
        End If

        ' Channel names are read from whichever driver is current, which the step above has made
        ' the requested one.
        Dim info As BASS_ASIO_INFO = BassAsio.BASS_ASIO_GetInfo()

        Dim _Channel As BASS_ASIO_CHANNELINFO

        If Not IsNothing(info) Then

            If Not mono Then

                Dim outputCount = 1

                ' Stereo steps by two and labels each pair by its first channel's name: 8 outputs
                ' give values 0, 2, 4 and 6, shown as output pairs 1 to 4.
                For i As Integer = 0 To info.outputs - 1 Step 2

                    _Channel = BassAsio.BASS_ASIO_ChannelGetInfo(False, i)
                    comboASIOSpeakers.Items.Add(i, $"Output pair {outputCount} ({_Channel.name})")
                    outputCount += 1

                Next

            Else
                Dim outputCount = 1

                ' Mono lists every output channel by itself, so value and channel index are the
                ' same: 8 outputs give values 0 to 7, shown as outputs 1 to 8.
                For i As Integer = 0 To info.outputs - 1

                    _Channel = BassAsio.BASS_ASIO_ChannelGetInfo(False, i)
                    comboASIOSpeakers.Items.Add(i, $"Output {outputCount} ({_Channel.name})")
                    outputCount += 1

                Next

            End If

        End If

        ' Free only what this call initialised; a driver that was already current stays open for
        ' whoever opened it.
        If bInit Then
            BassAsio.BASS_ASIO_Free()
        End If

    End Sub

    ''' <summary>
    ''' Adds each enabled BASS output device to both the zone device list and the editor device
    ''' list, keyed by its BASS device number. Input devices and disabled devices are left out, so a
    ''' stored device number for a device that is now disabled has no matching item.
    ''' </summary>
    Private Sub Load_WASAPI_Devices()

        Dim info As New BASS_DEVICEINFO
        Dim total As Integer = 0

        ' Set up the screen
        comboDevices.Items.Clear()

        total = Bass.BASS_GetDeviceCount()

        ' Numbers run from 1 up to the count returned by BASS_GetDeviceCount, so device number 0
        ' is not offered.
        For a = 1 To total

            Bass.BASS_SetDevice(a)

            ' Get information for the device
            If Bass.BASS_GetDeviceInfo(a, info) Then

                ' Skip input devices
                If info.type <> BASSDeviceInfo.BASS_DEVICE_INPUT Then

                    If info.IsEnabled Then
                        comboDevices.Items.Add(a, $"Device [{a}] / {info.name}")
                        comboWDMDevices.Items.Add(a, $"Device [{a}] / {info.name}")
                    End If

                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' The category drop-down is filled before the folder rows because the grid's category column
    ''' shows its values through comboMessageCategories.
    ''' </summary>
    Private Sub LoadImportGrid()

        NonMusicItems.MessageCategoriesToGridCombo(comboMessageCategories)
        NonMusicItems.ImportFoldersToGrid(IGridImportFolders)

    End Sub

    ''' <summary>
    ''' Loads every update schedule row sorted by name. FillWithData raises FillWithDataRowAdded for
    ''' each row, where the English text and colour of the expression are set. Load errors are
    ''' logged, not shown to the user.
    ''' </summary>
    Private Sub LoadUpdateGrid()

        Using dbConnection = New SqlConnection

            If Open_Database_Connection(dbConnection) Then

                Using dbCommand = New SqlCommand("SELECT * FROM updateConfig
                            ORDER BY Name ASC", dbConnection)

                    Try
                        IGridUpdateSchedule.FillWithData(dbCommand, True)
                    Catch ex As Exception
                        _logger.Error(ex)
                    End Try

                End Using

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Defines the import folder columns; their keys are the message_import_folders field names
    ''' that the AfterCommitEdit handler reads. The saved layout is applied once the columns exist.
    ''' </summary>
    Private Sub SetupImportGrid()

        With IGridImportFolders

            ' The hidden id carries the row's database key, or Guid.Empty for a row not yet
            ' inserted.
            .Cols.Add("id", "id").Visible = False

            Dim col = .Cols.Add("FolderPath", "Path")
            col.CellStyle.Type = iGCellType.Text
            ' The ellipsis button opens a folder browser in
            ' IGridImportFolders_CellEllipsisButtonClick.
            col.CellStyle.TypeFlags = iGCellTypeFlags.HasEllipsisButton


            Dim newCol = .Cols.Add("fk_message_categories_id", "Category")
            newCol.CellStyle.Type = iGCellType.Text
            newCol.CellStyle.DropDownControl = comboMessageCategories

        End With

        Tools.GridLayout.Load_Grid_Settings(IGridImportFolders)


    End Sub

    ''' <summary>
    ''' Builds the update schedule columns and the Include choices, whose values are 0, 1, 2 and 4.
    ''' Column keys match the updateConfig fields loaded by FillWithData, and Expression lands at
    ''' column index 2, which IGridUpdateSchedule_MouseUp uses to decide when to show the cron
    ''' preset menu.
    ''' </summary>
    Private Sub SetupUpdateGrid()

        With comboUpdateOptions

            .Items.Add(0, "Everything")
            .Items.Add(1, "Music Only")
            .Items.Add(2, "Commercials Only")
            .Items.Add(4, "Time Schedule Only")

        End With

        With IGridUpdateSchedule

            .Cols.Add("id", "id").Visible = False

            Dim newCol = .Cols.Add("name", "Name")
            newCol.CellStyle.Type = iGCellType.Text

            newCol = .Cols.Add("Expression", "Schedule Expression")
            newCol.CellStyle.Type = iGCellType.Text

            ' English is not written to the database; the row-added, commit and preset handlers
            ' fill it from the expression.
            .Cols.Add("English", "English")

            newCol = .Cols.Add("Include", "Include")
            newCol.CellStyle.DropDownControl = comboUpdateOptions

        End With

        Tools.GridLayout.Load_Grid_Settings(IGridUpdateSchedule)

    End Sub

    ''' <summary>
    ''' Builds the application settings grid with Option, Setting and a hidden Group column at
    ''' indexes 0, 1 and 2; LoadSettings writes into these by index and key, and saveSettings reads
    ''' column 1. Grouping on the hidden column turns each row's Group text into a section heading.
    ''' </summary>
    Private Sub setupSettingsGrid()

        _logger.Info("Loading settings grid")

        ' Can be used to change the default appearance
        With IGrid1

            .Appearance = iGControlPaintAppearance.Office12
            .UseXPStyles = False

            .ScrollBarSettings.Appearance = iGControlPaintAppearance.Office12

            .FocusRect = False

        End With

        ' Add columns Option and Setting
        With IGrid1.Cols.Add("Option", "Option")

            ' Keeping the label column out of selection leaves the highlight on the editable
            ' value.
            .IncludeInSelect = False
            .Width = 150

            .CellStyle.TypeFlags = iGCellTypeFlags.NoTextEdit

        End With

        IGrid1.Cols.Add("Setting", "Setting").Width = 500

        ' Add a column Group that is invisible and is used to group the grid
        IGrid1.Cols.Add("Group", "Group").Visible = False

        ' Set additional Grid properties
        With IGrid1

            .SelectionMode = iGSelectionMode.One
            .ReadOnly = False
            .DefaultRow.Height = .GetPreferredRowHeight(True, False)
            ' Makes it possible to make selection per rows
            .RowMode = True
            ' Remove the dotted lines
            .GridLines.Mode = iGGridLinesMode.None

        End With

        ' Group on column Group
        IGrid1.GroupObject.Add("Group")

        Tools.GridLayout.Load_Grid_Settings(IGrid1)

    End Sub

    ''' <summary>
    ''' Builds the zone grid with Option, Setting, Setting2 and a hidden Group column at indexes 0
    ''' to 3. Setting holds each zone value; Setting2 is used on the device row for the ASIO speaker
    ''' choice and on the VST config row for the editor button.
    ''' </summary>
    Private Sub setupZoneGrid()

        ' Can be used to change the default appearance
        With IGridZoneConfig

            .Appearance = iGControlPaintAppearance.Office12
            .UseXPStyles = False

            .ScrollBarSettings.Appearance = iGControlPaintAppearance.Office12

            .FocusRect = False

        End With

        ' Add columns Option and Setting1 - 3
        With IGridZoneConfig.Cols.Add("Option", "Option")

            .IncludeInSelect = False
            .Width = 150

            .CellStyle.TypeFlags = iGCellTypeFlags.NoTextEdit

        End With

        IGridZoneConfig.Cols.Add("Setting", "Setting").Width = 250
        IGridZoneConfig.Cols.Add("Setting2", "Setting2").Width = 250


        ' Add a column Group that is invisible and is used to group the grid
        IGridZoneConfig.Cols.Add("Group", "Group").Visible = False

        ' Group on column Group
        IGridZoneConfig.GroupObject.Add("Group")

        ' Set additional Grid properties
        With IGridZoneConfig
            .SelectionMode = iGSelectionMode.One
            .ReadOnly = False
            .DefaultRow.Height = .GetPreferredRowHeight(True, False)
            ' Makes it possible to make selection per rows
            .RowMode = True
            ' Remove the dotted lines
            .GridLines.Mode = iGGridLinesMode.None


        End With

        Tools.GridLayout.Load_Grid_Settings(IGridZoneConfig)

    End Sub

    ''' <summary>
    ''' Copies each settings grid row, found by its row key, from column 1 into My.Settings and then
    ''' saves. It runs from FormClosing, so it depends on the rows LoadSettings added. The secret
    ''' key and proxy password are shown decrypted in the grid and are encrypted again here before
    ''' being stored.
    ''' </summary>
    Private Sub saveSettings()

        _logger.Info("Saving settings")

        With IGrid1

            ' Convert.ToByte turns the drop-down key back into the Byte these two settings hold.
            My.Settings.AudioSystemType = Convert.ToByte(.Cells("audiosystem", 1).Value)
            My.Settings.EncryptionType = Convert.ToByte(.Cells("encryption_method", 1).Value)
            My.Settings.AudioEditorDevice = .Cells("device", 1).Value
            My.Settings.updateBaseDirectory = .Cells("audiodirectory", 1).Value
            My.Settings.studioIntroDB = .Cells("intro", 1).Value
            My.Settings.studioOutroDB = .Cells("outro", 1).Value
            My.Settings.Override_Player_Offset = .Cells("override_db", 1).Value
            ' Text that is not a GUID leaves the stored key as it was; the other settings are
            ' still saved.
            Dim apiKey As Guid
            If Guid.TryParse(.Cells("apikey", 1).Value, apiKey) Then My.Settings.EndPointCode = apiKey
            My.Settings.SecretKey = Encrypt.EncryptData(.Cells("secretkey", 1).Value)
            My.Settings.EngineSampleRate = .Cells("samplerate", 1).Value
            My.Settings.EndPointAddress = .Cells("apiendpoint", 1).Value
            My.Settings.ProxyHost = .Cells("proxyserver", 1).Value
            My.Settings.ProxyUsername = .Cells("proxyusername", 1).Value
            My.Settings.ProxyPassword = Encrypt.EncryptData(.Cells("proxypassword", 1).Value)
            My.Settings.ProxyPort = .Cells("proxyport", 1).Value
            My.Settings.QueueServer = .Cells("messagequeue", 1).Value
            My.Settings.Buffer_Audio_To_Memory = .Cells("cachetomem", 1).Value
            My.Settings.Database_Connection_String = .Cells("connectionstring", 1).Value
            My.Settings.AsyncFileReading = .Cells("asyncreading", 1).Value

            ' Same condition LoadSettings uses to add the standby row, so the row read here
            ' exists.
            If Get_Failover_Flag() = True Then
                My.Settings.Standby_Connection_String = .Cells("standbyconnectionstring", 1).Value
            End If

            'Save my settings
            My.Settings.Save()

        End With

    End Sub


    ''' <summary>
    ''' Soundcard type currently chosen in the zone grid; it can differ from mSettings.Endpoint_Type
    ''' until the zone is saved, and the device and speaker handlers branch on it.
    ''' </summary>
    Private CurrentSoundcardType As Integer

    ''' <summary>
    ''' Settings of the zone last clicked in iGridZones; Nothing until a zone is clicked, which the
    ''' save button checks.
    ''' </summary>
    Private mSettings As PlayerSettings

    ''' <summary>
    ''' Reads each zone grid row by key back into mSettings, saves it through Zones, then offers to
    ''' cascade the soundcard setup to other zones. The keys are the ones LoadZoneSettingGrid
    ''' assigned; the soundcard type and schedule rows are keyed 11 and 12 although they sit at
    ''' positions 6 and 7.
    ''' </summary>
    Private Sub SaveZoneSettings()

        With IGridZoneConfig

            mSettings.Endpoint_Device = .Cells("0", 1).Value
            ' Column 2 of the device row holds the ASIO channel chosen from comboASIOSpeakers; the
            ' non-ASIO branches of the edit handlers leave -1 or nothing there.
            mSettings.Flags = .Cells("0", 2).Value
            mSettings.Mono = .Cells("1", 1).Value
            mSettings.Panning = .Cells("2", 1).Value
            mSettings.AGC_Aggression = .Cells("3", 1).Value
            mSettings.Music_TargetDB = .Cells("4", 1).Value
            mSettings.Name = .Cells("5", 1).Value
            mSettings.Endpoint_Type = .Cells("11", 1).Value
            mSettings.Synchronise_Schedule = .Cells("12", 1).Value
            mSettings.VST_File = .Cells("vst_file", 1).Value
            mSettings.VST_Config = .Cells("vst_config", 1).Value

        End With

        ' Saving happens before the cascade so zone 1's own values are stored even if the cascade
        ' is declined.
        Zones.Save_Zone_Settings(mSettings)

        ' Are we asked to auto-config the devices
        AutoConfigDevice()

        IsDirty = True

    End Sub

    ''' <summary>
    ''' Refills the zone grid from mSettings with ten rows whose keys SaveZoneSettings and the edit
    ''' handlers look up. For ASIO the device and speaker lists are built for the stored device and
    ''' mono flag; for WASAPI the speaker cell gets no list or button. Each row's Group text places
    ''' it in a section once .Group() runs.
    ''' </summary>
    Private Sub LoadZoneSettingGrid()

        With IGridZoneConfig

            .Rows.Clear()
            ' Setting the count to 10 creates every row addressed below; another zone setting
            ' needs this count raised and a new key.
            .Rows.Count = 10

            ' Device
            .Rows(0).Key = "0"
            .Cells(0, 1).DropDownControl = comboDevices
            .Cells(0, 0).Value = "Audio Endpoint"

            ' Seeds the type the edit handlers branch on from the stored zone, before any change
            ' in the grid.
            CurrentSoundcardType = mSettings.Endpoint_Type

            If mSettings.Endpoint_Type = PlayerSettings.SoundcardType.ASIO Then

                Load_ASIO_Devices()
                ' The stored Mono decides whether channels are listed as pairs or singly, so the
                ' stored Flags value refers to an item of the same kind.
                Load_ASIO_Speakers(mSettings.Endpoint_Device, mSettings.Mono)

                ' ASIO Speakers
                .Cells(0, 2).DropDownControl = comboASIOSpeakers
                .Cells(0, 2).Value = mSettings.Flags
                .Cells(0, 2).TypeFlags = iGCellTypeFlags.HasEllipsisButton

            ElseIf mSettings.Endpoint_Type = PlayerSettings.SoundcardType.WASAPI Then

                Load_WASAPI_Devices()
                ' WASAPI speakers
                .Cells(0, 2).DropDownControl = Nothing
                .Cells(0, 2).TypeFlags = iGCellTypeFlags.None

            End If

            ' Assigned after the device list is filled so the stored device number has an item to
            ' match.
            .Cells(0, 1).Value = mSettings.Endpoint_Device
            .Cells(0, "Group").Value = "Audio Output"

            ' Mono (true / false)
            .Rows(1).Key = "1"
            .Cells(1, 0).Value = "Mono"
            .Cells(1, 1).Type = iGCellType.Check
            .Cells(1, 1).SingleClickEdit = iGBool.NotSet
            .Cells(1, 1).Value = mSettings.Mono
            .Cells(1, "Group").Value = "Audio Output"

            ' Panning
            .Rows(2).Key = "2"
            .Cells(2, 0).Value = "Output Routing"
            .Cells(2, 1).DropDownControl = comboLeftRight
            .Cells(2, 1).Value = mSettings.Panning
            .Cells(2, "Group").Value = "Audio Output"

            ' AGC Agression
            .Rows(3).Key = "3"
            .Cells(3, 0).Value = "AGC Agression"
            .Cells(3, 1).DropDownControl = comboAGCType
            .Cells(3, 1).Value = mSettings.AGC_Aggression
            .Cells(3, "Group").Value = "Audio Processing"

            ' Target Music dB
            .Rows(4).Key = "4"
            .Cells(4, 0).Value = "Target music dBv"
            ' One decimal place: a target of -18 shows as -18.0.
            .Cells(4, 1).FormatString = "{0:0.0}"
            .Cells(4, 1).Value = mSettings.Music_TargetDB
            .Cells(4, "Group").Value = "Audio Processing"

            ' Name
            .Rows(5).Key = "5"
            .Cells(5, 0).Value = "Zone title"
            .Cells(5, 1).Type = iGCellType.Text
            .Cells(5, 1).TypeFlags = iGCellTypeFlags.None
            .Cells(5, 1).Value = mSettings.Name
            .Cells(5, "Group").Value = "Zone config"

            ' Soundcard Type
            .Rows(6).Key = "11"
            .Cells(6, 0).Value = "Soundcard Type"
            .Cells(6, 1).DropDownControl = comboSoundcardTypes
            .Cells(6, 1).Value = mSettings.Endpoint_Type
            .Cells(6, "Group").Value = "Audio Output"

            .Rows(7).Key = "12"
            .Cells(7, 0).Value = "Synchronise Schedule"
            .Cells(7, 1).Type = iGCellType.Check
            .Cells(7, 1).Value = mSettings.Synchronise_Schedule
            .Cells(7, "Group").Value = "General"

            ' VST Config
            .Rows(8).Key = "vst_file"
            .Cells(8, 0).Value = "VST File"
            .Cells(8, 1).Type = iGCellType.Text
            .Cells(8, 1).Value = mSettings.VST_File
            .Cells(8, 1).TypeFlags = iGCellTypeFlags.HasEllipsisButton
            .Cells(8, "Group").Value = "External Effect"

            .Rows(9).Key = "vst_config"
            ' On this row the column 2 ellipsis opens the VST editor and the column 1 ellipsis
            ' opens a file picker; see IGridZoneConfig_CellEllipsisButtonClick.
            .Cells(9, 2).TypeFlags = iGCellTypeFlags.HasEllipsisButton
            .Cells(9, 1).TypeFlags = iGCellTypeFlags.HasEllipsisButton
            .Cells(9, 0).Value = "VST Config File"
            .Cells(9, 1).Type = iGCellType.Text
            .Cells(9, 1).Value = mSettings.VST_Config
            .Cells(9, "Group").Value = "External Effect"

            .Group()
        End With


    End Sub


    ''' <summary>
    ''' Adds one settings grid row per stored setting, each with a key that saveSettings uses to
    ''' read it back. Column 0 holds the label, column 1 the value and the Group column the section
    ''' heading. Values stored encrypted are decrypted for display and their cells are shown as
    ''' password fields.
    ''' </summary>
    Private Sub LoadSettings()

        _logger.Info("Loading settings")

        With IGrid1

            Dim NewRow As iGRow

            ' Audio System (WDM/WASAPI, or ASIO
            NewRow = .Rows.Add
            NewRow.Key = "audiosystem"
            NewRow.Cells(0).Value = "Audio Editor Device"
            NewRow.Cells(1).Type = iGCellType.Text
            NewRow.Cells(1).DropDownControl = outputDriver
            NewRow.Cells(1).Value = My.Settings.AudioSystemType
            ' Cells(2) is the Group column, the same cell that later rows reach as Cells("Group").
            NewRow.Cells(2).Value = "Devices"

            ' Editor Audio Output Device
            NewRow = .Rows.Add
            NewRow.Key = "device"
            NewRow.Cells(0).Value = "Audio Editor Device"
            NewRow.Cells(1).Type = iGCellType.Text
            NewRow.Cells(1).DropDownControl = comboWDMDevices
            NewRow.Cells(1).Value = My.Settings.AudioEditorDevice
            NewRow.Cells(2).Value = "Devices"

            ' Audio Base Directory
            NewRow = .Rows.Add
            NewRow.Key = "audiodirectory"
            NewRow.Cells(0).Value = "Default audio directory"
            NewRow.Cells(1).Type = iGCellType.Text
            NewRow.Cells(1).DropDownControl = Nothing
            NewRow.Cells(1).Type = iGCellType.Text
            NewRow.Cells(1).TypeFlags = iGCellTypeFlags.HasEllipsisButton
            NewRow.Cells(1).Value = My.Settings.updateBaseDirectory
            NewRow.Cells("Group").Value = "Locations"

            ' Studio default intro loudness
            NewRow = .Rows.Add
            NewRow.Key = "intro"
            NewRow.Cells(0).Value = "Intro dB detection"
            ' Two integer digits and one decimal: 5 shows as 05.0 and -12.5 as -12.5.
            NewRow.Cells(1).FormatString = "{0:00.0}"
            NewRow.Cells(1).Type = iGCellType.Text
            NewRow.Cells(1).DropDownControl = Nothing
            NewRow.Cells(1).Value = My.Settings.studioIntroDB
            NewRow.Cells("Group").Value = "Levels"


            ' Studio default mix in output in dB
            NewRow = .Rows.Add
            NewRow.Key = "outro"
            NewRow.Cells(0).Value = "Outro dB detection"
            NewRow.Cells(1).FormatString = "{0:00.0}"
            NewRow.Cells(1).Type = iGCellType.Text
            NewRow.Cells(1).DropDownControl = Nothing
            NewRow.Cells(1).Value = My.Settings.studioOutroDB
            NewRow.Cells("Group").Value = "Levels"


            ' APIKEY
            NewRow = .Rows.Add
            NewRow.Key = "apikey"
            NewRow.Cells(0).Value = "API Key"
            ' The GUID is shown as text; saveSettings parses it back and keeps the stored key when
            ' the text is not a GUID.
            NewRow.Cells(1).Value = My.Settings.EndPointCode.ToString
            NewRow.Cells(1).Type = iGCellType.Text
            NewRow.Cells("Group").Value = "Updating"

            ' API SECRETKEY
            NewRow = .Rows.Add
            NewRow.Key = "secretkey"
            NewRow.Cells(0).Value = "API Secret Key"
            NewRow.Cells(1).Value = Encrypt.DecryptString(My.Settings.SecretKey)
            NewRow.Cells(1).Type = iGCellType.Text
            NewRow.Cells(1).TypeFlags = iGCellTypeFlags.Password
            NewRow.Cells("Group").Value = "Updating"

            ' Server address
            NewRow = .Rows.Add
            NewRow.Key = "apiendpoint"
            NewRow.Cells(0).Value = "MLM Server Address"
            NewRow.Cells(1).Value = My.Settings.EndPointAddress
            NewRow.Cells(1).Type = iGCellType.Text
            NewRow.Cells("Group").Value = "Updating"

            ' Proxy Server
            NewRow = .Rows.Add
            NewRow.Key = "proxyserver"
            NewRow.Cells(0).Value = "Proxy Server"
            NewRow.Cells(1).Value = My.Settings.ProxyHost
            NewRow.Cells(1).Type = iGCellType.Text
            NewRow.Cells("Group").Value = "Updating"

            ' Proxy UserName
            NewRow = .Rows.Add
            NewRow.Key = "proxyusername"
            NewRow.Cells(0).Value = "Proxy Username"
            NewRow.Cells(1).Value = My.Settings.ProxyUsername
            NewRow.Cells(1).Type = iGCellType.Text
            NewRow.Cells("Group").Value = "Updating"

            ' ProxyPassword
            NewRow = .Rows.Add
            NewRow.Key = "proxypassword"
            NewRow.Cells(0).Value = "Proxy Password"
            NewRow.Cells(1).Value = Encrypt.DecryptString(My.Settings.ProxyPassword)
            NewRow.Cells(1).Type = iGCellType.Text
            NewRow.Cells(1).TypeFlags = iGCellTypeFlags.Password
            NewRow.Cells("Group").Value = "Updating"

            ' Proxy Port
            NewRow = .Rows.Add
            NewRow.Key = "proxyport"
            NewRow.Cells(0).Value = "Proxy Port"
            NewRow.Cells(1).Value = My.Settings.ProxyPort
            NewRow.Cells(1).Type = iGCellType.Text
            NewRow.Cells("Group").Value = "Updating"

            ' Samplerate
            NewRow = .Rows.Add
            NewRow.Key = "samplerate"
            NewRow.Cells(0).Value = "System Samplerate"
            NewRow.Cells(1).DropDownControl = comboSampleRate
            ' Stored as the drop-down's Single key, such as 44100 for the 44.1 kHz item.
            NewRow.Cells(1).Value = My.Settings.EngineSampleRate
            NewRow.Cells("Group").Value = "Devices"

            ' Async Reading
            NewRow = .Rows.Add
            NewRow.Key = "asyncreading"
            NewRow.Cells(0).Value = "Async File Reading"
            NewRow.Cells(1).Type = iGCellType.Check
            NewRow.Cells(1).Value = My.Settings.AsyncFileReading
            NewRow.Cells("Group").Value = "Devices"

            ' Message Queue Server (IP/Port) in format ipaddress:port
            NewRow = .Rows.Add
            NewRow.Key = "messagequeue"
            NewRow.Cells(0).Value = "Message Queue Server"
            NewRow.Cells(1).Value = My.Settings.QueueServer
            NewRow.Cells("Group").Value = "Queue Server"

            ' Buffer to memory, so we can read files while other are playing
            NewRow = .Rows.Add
            NewRow.Key = "cachetomem"
            NewRow.Cells(0).Value = "Cache audio to memory?"
            NewRow.Cells(1).Value = My.Settings.Buffer_Audio_To_Memory
            NewRow.Cells(1).Type = iGCellType.Check
            NewRow.Cells("Group").Value = "Locations"

            ' Encryption method
            NewRow = .Rows.Add
            NewRow.Key = "encryption_method"
            NewRow.Cells(0).Value = "Encryption Method"
            NewRow.Cells(1).Type = iGCellType.Text
            NewRow.Cells(1).DropDownControl = comboEncryptionMethod
            NewRow.Cells(1).Value = My.Settings.EncryptionType
            NewRow.Cells("Group").Value = "Updating"


            ' Should the player add an override to the playout based on the recording normalization
            NewRow = .Rows.Add
            NewRow.Key = "override_db"
            NewRow.Cells(0).Value = "Override dB adjustment"
            NewRow.Cells(1).FormatString = "{0:00.0}"
            NewRow.Cells(1).Type = iGCellType.Text
            NewRow.Cells(1).DropDownControl = Nothing
            NewRow.Cells(1).Value = My.Settings.Override_Player_Offset
            NewRow.Cells("Group").Value = "Levels"



            ' Database conn for using the DB to mark things as played / For Realtime notifications of system status
            NewRow = .Rows.Add
            NewRow.Key = "connectionstring"
            ' From here rows address cells by column key; Option and Setting are columns 0 and 1,
            ' so saveSettings still finds the value in column 1.
            NewRow.Cells("Option").Value = "Primary Database Connection String"
            NewRow.Cells("Setting").TypeFlags = iGCellTypeFlags.HasEllipsisButton
            NewRow.Cells("Setting").Value = My.Settings.Database_Connection_String
            NewRow.Cells("Group").Value = "Database"

            ' The standby row is added only when the failover flag is set; saveSettings tests the
            ' same flag before reading it.
            If Get_Failover_Flag() = True Then

                NewRow = .Rows.Add
                NewRow.Key = "standbyconnectionstring"
                NewRow.Cells("Option").Value = "Standby Database Connection String"
                NewRow.Cells("Setting").TypeFlags = iGCellTypeFlags.HasEllipsisButton
                NewRow.Cells("Setting").Value = My.Settings.Standby_Connection_String
                NewRow.Cells("Group").Value = "Database"

            End If

            ' Automagically group
            .Group()
            .Cols.AutoWidth()
        End With

    End Sub


    ''' <summary>
    ''' Application settings are written on each close, whether or not IsDirty is set; zone settings
    ''' are saved only by the save button. The layout of each of the four grids is stored
    ''' afterwards.
    ''' </summary>
    Private Sub frmSettings_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Save the settings before exiting
        saveSettings()
        'Save the grid settings
        Tools.GridLayout.Save_Grid_Settings(IGrid1)
        Tools.GridLayout.Save_Grid_Settings(IGridZoneConfig)
        Tools.GridLayout.Save_Grid_Settings(IGridUpdateSchedule)
        Tools.GridLayout.Save_Grid_Settings(IGridImportFolders)

    End Sub

    ''' <summary>
    ''' Channel choices for the mixin grid's channel column; it has no Not set entry, and the mixin
    ''' BeforeCommitEdit rejects Guid.Empty as a channel.
    ''' </summary>
    Private ReadOnly _setDropDown As New iGDropDownList

    ''' <summary>
    ''' Fills _setDropDown from the channel table keyed by channel ID; it stays empty when no
    ''' connection opens.
    ''' </summary>
    Private Sub Setup_Mixins_Dropdown_SetList()

        _setDropDown.Items.Clear()

        Using dbConnection = New SqlConnection

            If Open_Database_Connection(dbConnection) Then

                Dim sSQL As String = "SELECT ID, Name FROM channel"

                Using dAdapter As New SqlDataAdapter(sSQL, dbConnection)

                    Dim dSet As New DataSet
                    dAdapter.Fill(dSet)

                    If dSet.Tables(0).Rows.Count > 0 Then

                        For Each row As DataRow In dSet.Tables(0).Rows
                            _setDropDown.Items.Add(row("ID"), row("Name"))
                        Next

                    End If

                End Using

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Builds the mixin grid; the channel list is loaded first because the channel column uses it
    ''' as its drop-down. Column keys match the seasonal_mixins fields used by FillWithData and by
    ''' the insert and update statements.
    ''' </summary>
    Private Sub Setup_Mixins_Grid()

        Setup_Mixins_Dropdown_SetList()

        With iGridMixins

            .GridLines.Mode = iGGridLinesMode.Vertical
            ' Make the row the same height as the date picker
            .DefaultRow.Height = UltraDateTimeEditor.Height
            .RowMode = True ' Select the entire row?

            .Cols.Add("id", "id").Visible = False
            .Cols.Add("name", "Name").Width = 200

            Dim setColumn = .Cols.Add("fk_channel_id", "Channel")
            setColumn.Width = 200
            setColumn.CellStyle.DropDownControl = _setDropDown

            ' The interval shows as at least two digits, so 7 appears as 07.
            .Cols.Add("interval", "Every").CellStyle.FormatString = "{0:00}"
            ' A numeric 901 displays as 0901, matching the four-digit text the date editor writes
            ' into these columns.
            .Cols.Add("mmdd_start", "Start").CellStyle.FormatString = "{0:0000}"
            .Cols.Add("mmdd_end", "End").CellStyle.FormatString = "{0:0000}"
            ' The two specific date columns are edited through UltraDateTimeEditor, set up in
            ' iGridMixins_RequestEdit.
            .Cols.Add("specific_start_date", "Start Date", 200).CellStyle.FormatString = "{0:yyyy/MM/dd HH:mm:ss}"
            .Cols.Add("specific_end_date", "End Date", 200).CellStyle.FormatString = "{0:yyyy/MM/dd HH:mm:ss}"
        End With

        Tools.GridLayout.Load_Grid_Settings(iGridMixins)

    End Sub

    ''' <summary>
    ''' Loads a VST plug-in as a DSP on channel 0 rather than on a playing stream, shows its editor
    ''' in a modal window sized for it, and offers to save its parameters to a config file whose
    ''' path is put into the zone grid's vst_config row. Once a handle is obtained, both the editor
    ''' and the no-editor paths remove and free it before returning.
    ''' </summary>
    Private Sub Show_VST_Editor(vstEffectFile As String)

        ' 1. Init the VST addon
        BassVst.LoadMe() 'needs to be called only once

        ' 2. Add VST as DSP effects to the playing music stream (handle)
        Dim vstHandle As Integer = BassVst.BASS_VST_ChannelSetDSP(0, vstEffectFile, BASSVSTDsp.BASS_VST_DEFAULT, 1)

        ' A handle of 0 means the plug-in was not loaded; only the format error gets a message,
        ' about needing a 64-bit plug-in, and other failures return without one.
        If vstHandle = 0 Then ' an error happend
            If Bass.BASS_ErrorGetCode = BASSError.BASS_ERROR_FORMAT Then
                MsgBox("BMS is a 64bit host and requires 64bit VST files", MsgBoxStyle.Exclamation)
            End If

            Exit Sub

        Else

            ' A scope failure is logged only; the editor is still shown.
            If Not BassVst.BASS_VST_SetScope(vstHandle, 0) Then
                ' Set session scope failed
                Dim errorCode = Bass.BASS_ErrorGetCode()
                _logger.Error("Unable to set the VST Session Scope: {0}", errorCode)
            End If

            ' 3. Display the VST effect GUI
            Dim _vstInfo = New BASS_VST_INFO

            BassVst.BASS_VST_GetInfo(vstHandle, _vstInfo)

            If _vstInfo.hasEditor Then

                Using form = New Form()

                    ' Pads the form so its client area can hold the editor, 6 pixels wider and 36
                    ' taller for frame and caption: a 400 by 300 editor gives a 406 by 336 form.
                    form.Width = _vstInfo.editorWidth + 6
                    form.Height = _vstInfo.editorHeight + 36
                    form.Text = $"Configure {_vstInfo.effectName}"

                    BassVst.BASS_VST_EmbedEditor(vstHandle, form.Handle)

                    form.ShowDialog()

                    Try
                        ' Detaches the editor from the form's window before the form is disposed;
                        ' an access violation while detaching is logged so the method can go on to
                        ' free the DSP.
                        BassVst.BASS_VST_EmbedEditor(vstHandle, IntPtr.Zero)
                    Catch ex As AccessViolationException
                        _logger.Error(ex)
                    End Try

                End Using

                If MsgBox("Would you like to save the effect configuration?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Save config") = vbYes Then

                    Dim SFD As New SaveFileDialog

                    With SFD
                        .AddExtension = True
                        .DefaultExt = ".config"
                    End With

                    If SFD.ShowDialog() = DialogResult.OK Then
                        ' Parameters are read here while the handle is still live, before
                        ' ChannelRemoveDSP and ChannelFree run below.
                        Save_VST_settings(SFD.FileName, vstHandle)
                        Me.IGridZoneConfig.Cells("vst_config", 1).Value = SFD.FileName
                    End If

                End If

            Else

                MsgBox("This VST effect has no editor window for configuration")

            End If


            BassVst.BASS_VST_ChannelRemoveDSP(0, vstHandle)
            BassVst.BASS_VST_ChannelFree(vstHandle)

        End If

    End Sub

    ''' <summary>
    ''' Writes each parameter value of the VST instance to the file, one per line in index order
    ''' from 0, replacing any existing file. With no parameters no file is written, while the caller
    ''' still stores the chosen path.
    ''' </summary>
    Private Sub Save_VST_settings(file As String, vstHandle As Integer)

        Dim _vstInfo = New BASS_VST_INFO

        BassVst.BASS_VST_GetInfo(vstHandle, _vstInfo)

        If BassVst.BASS_VST_GetParamCount(vstHandle) > 0 Then

            Using Writer As New System.IO.StreamWriter(file)

                For paramIdx = 0 To BassVst.BASS_VST_GetParamCount(vstHandle) - 1

                    Writer.WriteLine(BassVst.BASS_VST_GetParam(vstHandle, paramIdx))

                Next

            End Using

        End If

    End Sub

    Private Sub frmSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.IsDirty = False

    End Sub

    ''' <summary>
    ''' Ellipsis clicks on the settings grid: the directory row opens a folder browser, and the two
    ''' connection string rows open the connection dialog seeded with the current string and
    ''' captioned with which server it is for. Other rows do nothing.
    ''' </summary>
    Private Sub IGrid1_CellEllipsisButtonClick(sender As Object, e As iGEllipsisButtonClickEventArgs) Handles IGrid1.CellEllipsisButtonClick

        Select Case IGrid1.Rows(e.RowIndex).Key

            Case "audiodirectory"

                FolderBrowserDialog1.Description = "Select path"

                If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                    IGrid1.Rows(e.RowIndex).Cells(1).Value = FolderBrowserDialog1.SelectedPath
                End If

            Case "connectionstring", "standbyconnectionstring"

                If IGrid1.Rows(e.RowIndex).Key = "connectionstring" Then
                    IGrid1.Rows(e.RowIndex).Cells(1).Value = Database.ConfigManager.SqlDialog.GetUserConnectionString(IGrid1.Rows(e.RowIndex).Cells(1).Value, "Configure primary database server")
                Else
                    IGrid1.Rows(e.RowIndex).Cells(1).Value = Database.ConfigManager.SqlDialog.GetUserConnectionString(IGrid1.Rows(e.RowIndex).Cells(1).Value, "Configure standby database server")
                End If

            Case Else

                Exit Sub

        End Select

    End Sub

    ''' <summary>
    ''' Adds the zone list columns and loads the zones of the machine named by
    ''' Machine_Configuration.Machine_Name, in zone_number order. With no matching machine the
    ''' subquery yields NULL, no zone matches and the list stays empty. Load errors are logged only.
    ''' </summary>
    Private Sub LoadZoneConfigList()

        With iGridZones

            .Cols.Add("ID", "ID").Visible = False
            .Cols.Add("Name", "Name", 400).Visible = True
            .HScrollBar.Visibility = iGScrollBarVisibility.Show

            Using dbConnection = New SqlConnection

                If Open_Database_Connection(dbConnection) Then

                    Using dbCommand = New SqlCommand("SELECT ID, Name FROM zones 
                            WHERE fk_machine_id = (SELECT TOP 1 ID FROM machines WHERE [name] = @Name)
                            ORDER BY zones.zone_number ASC", dbConnection)

                        dbCommand.Parameters.AddWithValue("@Name", Machine_Configuration.Machine_Name)

                        Try
                            iGridZones.FillWithData(dbCommand, True)
                        Catch ex As Exception
                            _logger.Error(ex)
                        End Try

                    End Using

                End If

            End Using

        End With

    End Sub

    ''' <summary>
    ''' For zone 1 only, asks whether to copy its device, type, mono flag, level and AGC to the
    ''' workstation's zones, giving each zone the next output channel. Panning, name and VST
    ''' settings are not copied. Zones are saved one at a time in the order the database returns
    ''' them.
    ''' </summary>
    Private Sub AutoConfigDevice()

        If mSettings.Zone_Number = 1 Then

            If System.Windows.Forms.MessageBox.Show(Me, "Cascade this soundcard setting to all zones", "Mass change?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                Dim soundDevice = mSettings.Endpoint_Device
                Dim soundType = mSettings.Endpoint_Type
                ' The starting channel; each zone in turn receives the current value before it is
                ' advanced.
                Dim soundFlags = mSettings.Flags
                Dim isMono = mSettings.Mono
                Dim targetDb = mSettings.Music_TargetDB
                Dim agcAgression = mSettings.AGC_Aggression

                ' Load the remaining zones
                Dim allZoneSettings = Database.zonesDb.Select_Workstation_Zones(Database.machinesDb.Select_Workstation_Id(My.Computer.Name))

                ' Each zone returned is overwritten with the copied values, and its Flags takes
                ' the next channel in sequence.
                For Each z In allZoneSettings

                    ' Auto-configure the soundcards
                    With z

                        .Endpoint_Device = soundDevice
                        .Endpoint_Type = soundType
                        .Mono = isMono
                        .Flags = soundFlags
                        .Music_TargetDB = targetDb
                        .AGC_Aggression = agcAgression

                    End With

                    Zones.Save_Zone_Settings(z)

                    ' Move on to the next output channel
                    If isMono Then
                        soundFlags = soundFlags + 1
                    Else
                        soundFlags = soundFlags + 2
                    End If

                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Reacts to committed zone grid edits that change which speaker channels exist: the device,
    ''' the mono flag or the soundcard type. Each case rebuilds the matching lists and the speaker
    ''' cell, then refreshes the grid.
    ''' </summary>
    Private Sub IGridZoneConfig_AfterCommitEdit(sender As Object, e As iGAfterCommitEditEventArgs) Handles IGridZoneConfig.AfterCommitEdit

        'This event occurs after you have typed in some text or changed a value.
        'Perfect place to check if the value /text is valid - simply wrong patern
        'or out of range

        Select Case IGridZoneConfig.Rows(e.RowIndex).Key

            Case "0"
                ' Device
                If e.ColIndex = 1 Then

                    If CurrentSoundcardType = PlayerSettings.SoundcardType.ASIO Then
                        ' The mono flag is taken from the grid, so a change not yet saved still
                        ' shapes the list; the speaker cell goes back to the zone's stored Flags.
                        Load_ASIO_Speakers(IGridZoneConfig.Cells("0", 1).Value, IGridZoneConfig.Cells("1", 1).Value)
                        ' ASIO Speakers
                        IGridZoneConfig.Cells("0", 2).DropDownControl = comboASIOSpeakers
                        IGridZoneConfig.Cells("0", 2).Value = mSettings.Flags
                        IGridZoneConfig.Cells("0", 2).TypeFlags = iGCellTypeFlags.HasEllipsisButton
                        IGridZoneConfig.Refresh()
                    End If

                End If

            ' Reached only when the driver and speaker list for the current device need
            ' rebuilding; for WASAPI nothing changes here.
            Case "1"
                'MONO
                Dim cellValue = IGridZoneConfig.Cells(e.RowIndex, e.ColIndex).Value

                If CurrentSoundcardType = PlayerSettings.SoundcardType.ASIO Then

                    Load_ASIO_Speakers(IGridZoneConfig.Cells("0", 1).Value, cellValue)

                    ' ASIO Speakers
                    IGridZoneConfig.Cells("0", 2).DropDownControl = comboASIOSpeakers
                    ' Switching between pairs and single channels changes what each value means,
                    ' so the speaker choice resets to channel 0.
                    IGridZoneConfig.Cells("0", 2).Value = 0
                    IGridZoneConfig.Cells("0", 2).TypeFlags = iGCellTypeFlags.HasEllipsisButton
                    IGridZoneConfig.Refresh()

                End If

            Case "11"

                If e.ColIndex = 1 Then
                    ' The chosen key becomes the type the device and speaker handlers branch on
                    ' from here on, even before the zone is saved.
                    CurrentSoundcardType = IGridZoneConfig.Cells(e.RowIndex, e.ColIndex).Value

                    If CurrentSoundcardType = PlayerSettings.SoundcardType.ASIO Then
                        Load_ASIO_Devices()
                        ' ASIO Speakers
                        IGridZoneConfig.Cells("0", 2).DropDownControl = comboASIOSpeakers
                        IGridZoneConfig.Cells("0", 2).Value = 0
                        IGridZoneConfig.Cells("0", 2).TypeFlags = iGCellTypeFlags.HasEllipsisButton
                    ElseIf CurrentSoundcardType = PlayerSettings.SoundcardType.WASAPI Then
                        ' WASAPI speakers
                        Load_WASAPI_Devices()
                        IGridZoneConfig.Cells("0", 2).DropDownControl = Nothing
                        ' WASAPI has no speaker choice here, so the cell is emptied and loses its
                        ' drop-down and button.
                        IGridZoneConfig.Cells("0", 2).Value = Nothing
                        IGridZoneConfig.Cells("0", 2).TypeFlags = iGCellTypeFlags.None
                    End If

                    IGridZoneConfig.Refresh()
                End If

        End Select

    End Sub
    ''' <summary>
    ''' Ellipsis clicks on the zone grid: the device row opens the ASIO driver's control panel, the
    ''' VST file row picks a DLL, and the VST config row either picks a config file in column 1 or
    ''' opens the plug-in editor in column 2.
    ''' </summary>
    Private Sub IGridZoneConfig_CellEllipsisButtonClick(sender As Object, e As iGEllipsisButtonClickEventArgs) Handles IGridZoneConfig.CellEllipsisButtonClick

        'This event occurs when you click the elipsis button. The elipsis button is the ... button
        'that appears when you are in text editing mode.

        Select Case IGridZoneConfig.Rows(e.RowIndex).Key

            ' On this row the ellipsis is set on the speaker cell in the ASIO branches, so column
            ' 1 holds an ASIO driver index when this runs.
            Case "0"
                'Show the Audio device driver settings
                ' Device
                Dim device = IGridZoneConfig.Cells("0", 1).Value

                ' Initialize new device
                Dim bInit = False

                ' As in Load_ASIO_Speakers, the driver is initialised only when it is not already
                ' current and freed afterwards only in that case; a failed initialisation ends the
                ' handler before any free.
                If Not BassAsio.BASS_ASIO_SetDevice(device) Then
                    bInit = True
                    If Not BassAsio.BASS_ASIO_Init(device, BASSASIOInit.BASS_ASIO_THREAD) Then
                        MsgBox("Unable to Initialize the output device, cannot open the settings", vbExclamation, "Soundcard not available")
                        Exit Sub
                    End If
                End If

                If Not BassAsio.BASS_ASIO_ControlPanel() Then
                    MsgBox($"Unable to load the settings dialog for this device: {Bass.BASS_ErrorGetCode}", vbInformation, "Unable to show settings")
                End If

                If bInit Then
                    BassAsio.BASS_ASIO_Free()
                End If

            Case "vst_file"

                ' Select the VST file

                Dim ofd As New OpenFileDialog

                With ofd

                    .Filter = "VST Effect File(*.dll)|*.DLL"
                    .Multiselect = False

                    If .ShowDialog = DialogResult.OK Then
                        IGridZoneConfig.Cells("vst_file", 1).Value = .FileName
                    End If

                End With

                ' The dialog is disposed explicitly because it is created for this click only.
                ofd.Dispose()

            Case "vst_config"

                Select Case e.ColIndex

                    Case 1
                        ' Select the VST config file for the zone

                        Dim ofd As New OpenFileDialog

                        With ofd

                            .Filter = "VST Config File(*.config)|*.config"
                            .Multiselect = False

                            If .ShowDialog = DialogResult.OK Then
                                IGridZoneConfig.Cells("vst_config", 1).Value = .FileName
                            End If

                        End With

                        ofd.Dispose()

                    Case 2

                        ' Opens the editor for the file currently in the VST File row, whether or
                        ' not the zone has been saved.
                        Show_VST_Editor(IGridZoneConfig.Cells("vst_file", 1).Value)

                End Select

        End Select

    End Sub

    Private Sub ButtonSaveZoneConfig_Click(sender As Object, e As EventArgs) Handles ButtonSaveZoneConfig.Click
        ' Until a zone is chosen in the list there are no zone settings to save.
        If mSettings IsNot Nothing Then SaveZoneSettings()
    End Sub

    ''' <summary>
    ''' Runs when a device is picked in the zone grid's drop-down, so the speaker cell follows the
    ''' choice at once. ASIO rebuilds the channel list for the picked driver using the grid's mono
    ''' flag and restores the stored Flags; Windows and WASAPI set the speaker cell to -1 without a
    ''' list or button.
    ''' </summary>
    Private Sub comboDevices_SelectedItemChanged(sender As Object, e As iGSelectedItemChangedEventArgs) Handles comboDevices.SelectedItemChanged

        If Not IsNothing(e.SelectedItem) Then

            If CurrentSoundcardType = PlayerSettings.SoundcardType.ASIO Then
                Load_ASIO_Speakers(e.SelectedItem.Value, IGridZoneConfig.Cells("1", 1).Value)
                IGridZoneConfig.Cells("0", 2).DropDownControl = comboASIOSpeakers
                IGridZoneConfig.Cells("0", 2).Value = mSettings.Flags
                IGridZoneConfig.Cells("0", 2).TypeFlags = iGCellTypeFlags.HasEllipsisButton
                IGridZoneConfig.Refresh()
            ElseIf CurrentSoundcardType = PlayerSettings.SoundcardType.Windows Then
                IGridZoneConfig.Cells("0", 2).DropDownControl = Nothing
                IGridZoneConfig.Cells("0", 2).Value = -1
                IGridZoneConfig.Cells("0", 2).TypeFlags = iGCellTypeFlags.None
                IGridZoneConfig.Refresh()
            ElseIf CurrentSoundcardType = PlayerSettings.SoundcardType.WASAPI Then
                IGridZoneConfig.Cells("0", 2).DropDownControl = Nothing
                IGridZoneConfig.Cells("0", 2).Value = -1
                IGridZoneConfig.Cells("0", 2).TypeFlags = iGCellTypeFlags.None
                IGridZoneConfig.Refresh()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Zone last clicked in iGridZones; new and edited mixins are stored against it.
    ''' </summary>
    Private LoadedZoneId As Guid = Guid.Empty

    ''' <summary>
    ''' Loads the clicked zone into mSettings first, because LoadZoneSettingGrid reads from it, then
    ''' loads that zone's mixins and records the zone ID for later mixin writes.
    ''' </summary>
    Private Sub iGridZones_CellClick(sender As Object, e As iGCellClickEventArgs) Handles iGridZones.CellClick

        mSettings = Zones.Get_Zone_Settings(iGridZones.Cells(e.RowIndex, "ID").Value)
        LoadZoneSettingGrid()

        ' Get the current zone ID and load the mixins

        Load_Mixins(iGridZones.Cells(e.RowIndex, "ID").Value)

        ' If a value has changed, notify the user that it needs to be saved.
        LoadedZoneId = iGridZones.Cells(e.RowIndex, "ID").Value

    End Sub

    ''' <summary>
    ''' Replaces the mixin grid contents with the seasonal_mixins rows of one zone; errors are
    ''' logged only.
    ''' </summary>
    Private Sub Load_Mixins(zoneId As Guid)

        Using dbConnection = New SqlConnection

            If Open_Database_Connection(dbConnection) Then

                Using dbCommand = New SqlCommand("SELECT * FROM seasonal_mixins WHERE fk_zone_id = @id", dbConnection)
                    dbCommand.Parameters.AddWithValue("@id", zoneId)

                    Try
                        iGridMixins.FillWithData(dbCommand, True)
                    Catch ex As Exception
                        _logger.Error(ex)
                    End Try

                End Using

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Deletes each selected mixin from seasonal_mixins and then removes the same rows from the
    ''' grid. A failed DELETE is logged and its row is still removed from the grid. Indexes are
    ''' collected first and removed after the loop so SelectedRows is not altered while being
    ''' enumerated.
    ''' </summary>
    Private Sub RemoveMixins()

        Dim deletedIndexes As New List(Of Integer)

        If iGridMixins.Rows.Count > 0 Then

            Dim dbConnection As New SqlConnection
            Dim sSQL As String

            If Open_Database_Connection(dbConnection) Then

                For Each row As iGRow In iGridMixins.SelectedRows

                    sSQL = "DELETE FROM seasonal_mixins WHERE id = @id"

                    Using dbCommand = New SqlCommand(sSQL, dbConnection)

                        dbCommand.Parameters.Add(New SqlParameter("@id", row.Cells("id").Value))

                        Try

                            dbCommand.ExecuteNonQuery()

                        Catch ex As Exception

                            _logger.Error(ex)

                        End Try

                    End Using

                    deletedIndexes.Add(row.Index)

                Next

                Dim deletedRows = 0

                For Each index As Integer In deletedIndexes
                    ' Each removal shifts later rows up by one, so subtracting the number already
                    ' removed reaches the selected row when indexes arrive in ascending order:
                    ' selected rows 2 and 5 become RemoveAt(2) then RemoveAt(4).
                    iGridMixins.Rows.RemoveAt(index - deletedRows)
                    deletedRows += 1
                Next

                dbConnection.Close()

            End If

        End If

    End Sub

    ''' <summary>
    ''' New mixin rows start with id Guid.Empty so the next commit on the row runs an INSERT.
    ''' </summary>
    Private Sub ToolStripButton_AddMixin_Click(sender As Object, e As EventArgs) Handles ToolStripButton_AddMixin.Click
        iGridMixins.Rows.Add()
        iGridMixins.Cells(iGridMixins.Rows.Count - 1, "id").Value = Guid.Empty
        iGridMixins.SetCurCell(iGridMixins.Rows.Count - 1, "name")
    End Sub

    Private Sub ToolStripButton_RemoveMixin_Click(sender As Object, e As EventArgs) Handles ToolStripButton_RemoveMixin.Click
        RemoveMixins()
    End Sub

    ''' <summary>
    ''' Writes the whole mixin row after any cell commit. An id of Guid.Empty means insert under a
    ''' new GUID, which is put back in the row so later commits update it; empty cells become
    ''' DBNull. UltraDateTimeEditor_Leave also calls this directly for the two date columns.
    ''' </summary>
    Private Sub iGridMixins_AfterCommitEdit(sender As Object, e As iGAfterCommitEditEventArgs) Handles iGridMixins.AfterCommitEdit

        Dim rowId As Guid = iGridMixins.Cells(e.RowIndex, "id").Value
        Dim sSQL As String

        If rowId = Guid.Empty Then
            sSQL = "INSERT INTO seasonal_mixins (id, fk_zone_ID, fk_channel_id, interval, mmdd_start, mmdd_end, name, specific_start_date, specific_end_date)
                     VALUES (@id, @zoneID, @fk_channel_id, @interval, @mmdd_start, @mmdd_end, @name, @specific_start_date, @specific_end_date)"
            ' The new id goes into the row before the statement runs, so this and later commits on
            ' the row use the same key.
            rowId = Guid.NewGuid()
            iGridMixins.Cells(e.RowIndex, "id").Value = rowId
        Else
            sSQL = "UPDATE seasonal_mixins SET fk_zone_ID = @zoneID, fk_channel_id = @fk_channel_id, 
                     interval = @interval, mmdd_start = @mmdd_start, mmdd_end = @mmdd_end, name = @name, specific_start_date=@specific_start_date, specific_end_date = @specific_end_date WHERE id=@id"
        End If

        Using dbConnection = New SqlConnection

            If Open_Database_Connection(dbConnection) Then

                Using dbCommand As New SqlCommand(sSQL, dbConnection)

                    ' Mixins are stored against the zone last clicked in iGridZones.
                    ' LoadedZoneId is Guid.Empty until a zone has been clicked.
                    dbCommand.Parameters.AddWithValue("@zoneID", LoadedZoneId)
                    dbCommand.Parameters.AddWithValue("@fk_channel_id", iGridMixins.Cells(e.RowIndex, "fk_channel_id").Value)
                    dbCommand.Parameters.AddWithValue("@interval", iGridMixins.Cells(e.RowIndex, "interval").Value)
                    dbCommand.Parameters.AddWithValue("@mmdd_start", iGridMixins.Cells(e.RowIndex, "mmdd_start").Value)
                    dbCommand.Parameters.AddWithValue("@mmdd_end", iGridMixins.Cells(e.RowIndex, "mmdd_end").Value)
                    dbCommand.Parameters.AddWithValue("@specific_start_date", iGridMixins.Cells(e.RowIndex, "specific_start_date").Value)
                    dbCommand.Parameters.AddWithValue("@specific_end_date", iGridMixins.Cells(e.RowIndex, "specific_end_date").Value)
                    dbCommand.Parameters.AddWithValue("@name", iGridMixins.Cells(e.RowIndex, "name").Value)
                    dbCommand.Parameters.AddWithValue("@id", rowId)

                    ' Grid cells that are empty become DBNull, since a parameter holding Nothing
                    ' is not sent as a SQL NULL.
                    For Each p As SqlClient.SqlParameter In dbCommand.Parameters
                        If Is_Null_Or_Nothing(p.Value) Then
                            p.Value = DBNull.Value
                        End If
                    Next

                    Try
                        dbCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        _logger.Error(ex)
                        MsgBox("Unable to perform the requested edit, please try again", vbExclamation, "Error!")
                    End Try

                End Using

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Validates a mixin cell before it is committed; a rejected edit keeps the old value. Names
    ''' may hold at most 30 characters, the channel must not be Guid.Empty, the interval must be
    ''' above 0, and both mmdd columns must be month-then-day text.
    ''' </summary>
    Private Sub iGridMixins_BeforeCommitEdit(sender As Object, e As iGBeforeCommitEditEventArgs) Handles iGridMixins.BeforeCommitEdit

        'This event occurs before you press enter and commit the edit. This is the
        'only place where you can still cancel the data that you change

        Select Case iGridMixins.Cols(e.ColIndex).Key

            Case "name" ' mixin's name

                If e.NewText.Length > 30 Then
                    MsgBox("Exceeds maximum name length (30 characters)", vbInformation)
                    e.Result = iGEditResult.Reject
                    Exit Sub
                End If

            Case "fk_channel_id" ' The channel used for the mixin

                If CType(e.NewValue, Guid) = Guid.Empty Then
                    MsgBox("Invalid mixin channel", vbInformation)
                    e.Result = iGEditResult.Reject
                    Exit Sub
                End If

            Case "interval" ' Escheduled mixin once every so many days

                If e.NewValue <= 0 Then
                    MsgBox("Frequency of mixin should be greater than 0", vbInformation)
                    e.Result = iGEditResult.Reject
                    Exit Sub
                End If

            Case "mmdd_start" ' Dates between which the mixin is active like 09/01 - 11/31

                ' Month 1 to 12 then day 1 to 31, each with an optional leading zero: 0901, 915
                ' and 1231 all match.
                Dim myRegex As New Regex("^(0?[1-9]|1[0-2])(0?[1-9]|[12][0-9]|3[01])$")

                If Not myRegex.IsMatch(e.NewText) Then
                    MsgBox("Invalid date format (mmdd)", vbInformation)
                    e.Result = iGEditResult.Reject
                    Exit Sub
                End If

            Case "mmdd_end"

                Dim myRegex As New Regex("^(0?[1-9]|1[0-2])(0?[1-9]|[12][0-9]|3[01])$")

                If Not myRegex.IsMatch(e.NewText) Then
                    MsgBox("Invalid date format (mmdd)", vbInformation)
                    e.Result = iGEditResult.Reject
                    Exit Sub
                End If


        End Select

        e.Result = iGEditResult.Accept

    End Sub

    ''' <summary>
    ''' Delete removes the selected mixins at once, like the toolbar button.
    ''' </summary>
    Private Sub iGridMixins_KeyDown(sender As Object, e As KeyEventArgs) Handles iGridMixins.KeyDown

        If e.KeyCode = Keys.Delete Then
            RemoveMixins()
        End If

    End Sub

    ''' <summary>
    ''' Returns focus to the grid when a custom edit ends.
    ''' </summary>
    Private Sub iGridMixins_QuitCustomEdit(sender As Object, e As EventArgs) Handles iGridMixins.QuitCustomEdit
        iGridMixins.Focus()
    End Sub

    ''' <summary>
    ''' Cell being edited through the overlaid date editor; set in RequestEdit and written in
    ''' UltraDateTimeEditor_Leave.
    ''' </summary>
    Private fCell As iGCell
    ''' <summary>
    ''' Whether leaving the date editor stores its value; Escape clears it to discard the edit.
    ''' </summary>
    Private fAccept As Boolean

    ''' <summary>
    ''' For the two specific date columns, replaces the grid's own editor with UltraDateTimeEditor
    ''' placed over the cell. Bounds are the cell minus gridlines, clipped to the visible cells area
    ''' and then shifted by the grid's location. An empty cell opens at the current time; other
    ''' columns edit normally.
    ''' </summary>
    Private Sub iGridMixins_RequestEdit(sender As Object, e As iGRequestEditEventArgs) Handles iGridMixins.RequestEdit

        If iGridMixins.Cols(e.ColIndex).Key = "specific_start_date" Then

            e.DoDefault = False

            fCell = iGridMixins.Cells(e.RowIndex, e.ColIndex)
            fCell.EnsureVisible()

            ' Get the cell bounds but removing the space occupied by the gridlines
            Dim editorBounds As Rectangle = fCell.Bounds
            ' A 200 by 22 cell with 1-pixel gridlines gives a 199 by 21 editor.
            editorBounds.Width -= iGridMixins.GridLines.Vertical.Width
            editorBounds.Height -= iGridMixins.GridLines.Horizontal.Width

            If (editorBounds.Width > 0) AndAlso (editorBounds.Height > 0) Then

                ' And make sure it is visible in the cells area
                Dim cellsAreaBounds As Rectangle = iGridMixins.CellsAreaBounds
                ' With the cell's right edge at 650 and the cells area ending at 600, the width is
                ' cut by 50 so the editor stays inside the grid.
                If (editorBounds.Right > cellsAreaBounds.Right) Then
                    editorBounds.Width -= (editorBounds.Right - cellsAreaBounds.Right)
                End If
                If (editorBounds.Bottom > cellsAreaBounds.Bottom) Then
                    editorBounds.Height -= (editorBounds.Bottom - cellsAreaBounds.Bottom)
                End If

                ' Set the bounds of the control to the bounds of fCell
                editorBounds.Offset(iGridMixins.Location)
                UltraDateTimeEditor.Bounds = editorBounds

                If Not Is_Null_Or_Nothing(fCell.Value) Then
                    UltraDateTimeEditor.Value = CDate(fCell.Value)
                Else
                    UltraDateTimeEditor.Value = Now()
                End If

                UltraDateTimeEditor.Visible = True
                UltraDateTimeEditor.Focus()
                ' Set only once the editor is shown, so a cell too small to hold it leaves no
                ' pending commit.
                fAccept = True

            End If

        ElseIf iGridMixins.Cols(e.ColIndex).Key = "specific_end_date" Then

            e.DoDefault = False

            fCell = iGridMixins.Cells(e.RowIndex, e.ColIndex)
            fCell.EnsureVisible()

            ' Get the cell bounds but removing the space occupied by the gridlines
            Dim editorBounds As Rectangle = fCell.Bounds
            editorBounds.Width -= iGridMixins.GridLines.Vertical.Width
            editorBounds.Height -= iGridMixins.GridLines.Horizontal.Width

            If (editorBounds.Width > 0) AndAlso (editorBounds.Height > 0) Then

                ' And make sure it is visible in the cells area
                Dim cellsAreaBounds As Rectangle = iGridMixins.CellsAreaBounds
                If (editorBounds.Right > cellsAreaBounds.Right) Then
                    editorBounds.Width -= (editorBounds.Right - cellsAreaBounds.Right)
                End If
                If (editorBounds.Bottom > cellsAreaBounds.Bottom) Then
                    editorBounds.Height -= (editorBounds.Bottom - cellsAreaBounds.Bottom)
                End If

                ' Set the bounds of the control to the bounds of fCell
                editorBounds.Offset(iGridMixins.Location)
                UltraDateTimeEditor.Bounds = editorBounds

                If Not Is_Null_Or_Nothing(fCell.Value) Then
                    UltraDateTimeEditor.Value = CDate(fCell.Value)
                Else
                    UltraDateTimeEditor.Value = Now()
                End If

                UltraDateTimeEditor.Visible = True
                UltraDateTimeEditor.Focus()
                fAccept = True

            End If

        End If

    End Sub

    ''' <summary>
    ''' Enter and Escape both move focus to the grid, which raises Leave; Escape clears fAccept
    ''' first so Leave discards the value.
    ''' </summary>
    Private Sub UltraDateTimeEditor_KeyDown(sender As Object, e As KeyEventArgs) Handles UltraDateTimeEditor.KeyDown

        Select Case e.KeyCode
            Case Keys.Enter
                iGridMixins.Focus()
            Case Keys.Escape
                fAccept = False
                iGridMixins.Focus()
        End Select

    End Sub

    ''' <summary>
    ''' Stores the overlay's date in fCell when focus leaves with fAccept set, derives the matching
    ''' mmdd column, and then calls the mixin commit handler directly because this edit does not go
    ''' through the grid's own commit events. The Visible check makes a second Leave do nothing.
    ''' </summary>
    Private Sub UltraDateTimeEditor_Leave(sender As Object, e As EventArgs) Handles UltraDateTimeEditor.Leave

        If UltraDateTimeEditor.Visible Then

            UltraDateTimeEditor.Visible = False

            If fAccept Then

                fCell.Value = UltraDateTimeEditor.Value

                ' Update the month/day column
                If Not IsNothing(fCell.Value) Then

                    Try

                        Dim _date As Date = UltraDateTimeEditor.Value

                        If iGridMixins.Cols(fCell.ColIndex).Key = "specific_start_date" Then
                            ' A start date on 1 September writes 0901 to mmdd_start, keeping the
                            ' recurring range in step with the chosen date.
                            iGridMixins.Cells(fCell.RowIndex, "mmdd_start").Value = _date.ToString("MMdd")
                        ElseIf iGridMixins.Cols(fCell.ColIndex).Key = "specific_end_date" Then
                            iGridMixins.Cells(fCell.RowIndex, "mmdd_end").Value = _date.ToString("MMdd")
                        End If

                    Catch ex As Exception
                        _logger.Error(ex)
                    End Try

                Else

                    ' An empty editor value is stored as DBNull.
                    fCell.Value = DBNull.Value

                End If

                iGridMixins_AfterCommitEdit(iGridMixins, New iGAfterCommitEditEventArgs(fCell.RowIndex, fCell.ColIndex))

            End If

        End If

    End Sub

    ''' <summary>
    ''' Fills the fixed drop-down lists, then builds and loads the grids. Lists come first because
    ''' rows take their drop-downs when added; setupSettingsGrid must run before LoadSettings, which
    ''' writes into its columns, and Load_WASAPI_Devices fills the editor device list LoadSettings
    ''' attaches. Zone settings and mixins load later, when a zone is clicked.
    ''' </summary>
    Private Sub frmSettings_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        'Setup the grid lists which are populated at the start with pre-defined
        'settings.

        ' Populate the comboboxes on the grid.
        ' The strings represent the displayed value
        ' Sample rates
        comboSampleRate.Items.Add(32000F, "32 kHz")
        comboSampleRate.Items.Add(44100F, "44.1 kHz")
        comboSampleRate.Items.Add(48000F, "48 kHz")
        comboSampleRate.Items.Add(96000F, "96 kHz")


        ' comboType list
        comboFormats.Items.Add("MP3", "MP3")
        comboFormats.Items.Add("WAV", "WAV")

        ' comboBitrate list
        comboBitrates.Items.Add(128, "128 kbps")
        comboBitrates.Items.Add(192, "192 kbps")
        comboBitrates.Items.Add(256, "256 kbps")
        comboBitrates.Items.Add(384, "384 kbps")

        comboOutputType.Items.Add(1, "Soundcard")
        comboOutputType.Items.Add(2, "Icecast Server")

        comboEncodingType.Items.Add(1, "MP3")
        comboEncodingType.Items.Add(2, "OGG")


        comboEncodingBitrate.Items.Add(32, "32 kbps")
        comboEncodingBitrate.Items.Add(48, "48 kbps")
        comboEncodingBitrate.Items.Add(64, "64 kbps")
        comboEncodingBitrate.Items.Add(96, "96 kbps")
        comboEncodingBitrate.Items.Add(112, "112 kbps")
        comboEncodingBitrate.Items.Add(128, "128 kbps")
        comboEncodingBitrate.Items.Add(160, "160 kbps")
        comboEncodingBitrate.Items.Add(192, "192 kbps")

        comboAGCType.Items.Add(0, "Deactivated")
        comboAGCType.Items.Add(1, "Soft")
        comboAGCType.Items.Add(2, "Medium")
        comboAGCType.Items.Add(3, "Hard")
        comboAGCType.Items.Add(4, "Very Hard")

        ' Keys are cast to Byte to match the Byte settings these rows display and the
        ' Convert.ToByte in saveSettings.
        outputDriver.Items.Add(CType(PlayerSettings.OutputDriver.Windows, Byte), "Windows")
        outputDriver.Items.Add(CType(PlayerSettings.OutputDriver.ASIO, Byte), "ASIO")

        comboEncryptionMethod.Items.Add(CType(PlayerSettings.EncryptionMethod.Legacy_Windows, Byte), "Legacy")
        comboEncryptionMethod.Items.Add(CType(PlayerSettings.EncryptionMethod.Current, Byte), "Current")

        ' Keys are Integer so a chosen value can be assigned to CurrentSoundcardType.
        comboSoundcardTypes.Items.Add(CInt(PlayerSettings.SoundcardType.WASAPI), "Windows")
        comboSoundcardTypes.Items.Add(CInt(PlayerSettings.SoundcardType.ASIO), "ASIO")

        LoadLeftRightCombo()
        setupSettingsGrid()
        SetupUpdateGrid()
        SetupImportGrid()
        setupZoneGrid()
        Load_WASAPI_Devices()
        LoadChannelList()
        LoadZoneConfigList()
        LoadSettings()
        LoadUpdateGrid()
        LoadImportGrid()
        Setup_Mixins_Grid()

    End Sub

    Private Sub frmSettings_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave

    End Sub

    Private Sub iGridZones_Click(sender As Object, e As EventArgs) Handles iGridZones.Click

    End Sub

    Private Sub iGridMixins_Click(sender As Object, e As EventArgs) Handles iGridMixins.Click

    End Sub

    ''' <summary>
    ''' Marks the form changed before any settings grid value is committed; the edit itself is not
    ''' checked here.
    ''' </summary>
    Private Sub IGrid1_BeforeCommitEdit(sender As Object, e As iGBeforeCommitEditEventArgs) Handles IGrid1.BeforeCommitEdit

        ' Set the form dirty
        IsDirty = True

    End Sub

    Private Sub IGrid1_Click(sender As Object, e As EventArgs) Handles IGrid1.Click

    End Sub

    Private Sub iGridZones_CellEllipsisButtonClick(sender As Object, e As iGEllipsisButtonClickEventArgs) Handles iGridZones.CellEllipsisButtonClick

    End Sub

    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

    End Sub

#Region "Handle update scheduling"

    ''' <summary>
    ''' New schedule rows start with id Guid.Empty so the first commit inserts them, and the cursor
    ''' moves to the name cell.
    ''' </summary>
    Private Sub ToolStripButtonNewUpdate_Click(sender As Object, e As EventArgs) Handles ToolStripButtonNewUpdate.Click

        IGridUpdateSchedule.Rows.Add()
        IGridUpdateSchedule.Cells(IGridUpdateSchedule.Rows.Count - 1, "id").Value = Guid.Empty
        IGridUpdateSchedule.SetCurCell(IGridUpdateSchedule.Rows.Count - 1, "name")

    End Sub

    ''' <summary>
    ''' Limits names to 100 characters and checks cron expressions with Quartz as they are
    ''' committed. A valid expression fills the English column and turns the cell green; an invalid
    ''' one turns it red but is not rejected, so it is still saved.
    ''' </summary>
    Private Sub IGridUpdateSchedule_BeforeCommitEdit(ByVal sender As System.Object, ByVal e As TenTec.Windows.iGridLib.iGBeforeCommitEditEventArgs) Handles IGridUpdateSchedule.BeforeCommitEdit

        ' This event occurs before you press enter and commit the edit. This is the
        ' only place where you can still cancel the data that you change

        Select Case IGridUpdateSchedule.Cols(e.ColIndex).Key

            Case "name"

                If e.NewText.Length > 100 Then
                    MsgBox("Exceeds maximum name length (100 characters)", vbInformation)
                    e.Result = iGEditResult.Reject
                End If

            Case "Expression"

                If Quartz.CronExpression.IsValidExpression(e.NewValue.ToString) Then
                    IGridUpdateSchedule.Cells(e.RowIndex, "English").Value = CronExpressionDescriptor.ExpressionDescriptor.GetDescription(e.NewValue.ToString)
                    IGridUpdateSchedule.Cells(e.RowIndex, e.ColIndex).BackColor = Color.Green
                Else
                    IGridUpdateSchedule.Cells(e.RowIndex, e.ColIndex).BackColor = Color.Red
                End If

        End Select

    End Sub

    Private Sub IGridUpdateSchedule_BeforeRowStateChanged(ByVal sender As System.Object, ByVal e As TenTec.Windows.iGridLib.iGBeforeRowStateChangedEventArgs) _
  Handles IGridUpdateSchedule.BeforeRowStateChanged

    End Sub

    ''' <summary>
    ''' Saves the schedule row after any commit: an id of Guid.Empty inserts under a fresh GUID
    ''' written back to the row, otherwise the row is updated. Empty cells become DBNull. The cron
    ''' preset menu items call this directly after setting an expression.
    ''' </summary>
    Private Sub IGridUpdateSchedule_AfterCommitEdit(sender As Object, e As iGAfterCommitEditEventArgs) Handles IGridUpdateSchedule.AfterCommitEdit

        Dim rowId As Guid = IGridUpdateSchedule.Cells(e.RowIndex, "id").Value
        Dim sSQL As String

        If rowId = Guid.Empty Then
            sSQL = "INSERT INTO updateConfig (id, Name, Expression, Include)
                     VALUES (@id, @name, @expression, @include)"
            rowId = Guid.NewGuid()
            IGridUpdateSchedule.Cells(e.RowIndex, "id").Value = rowId
        Else
            sSQL = "UPDATE updateConfig SET Name = @name, Expression = @expression, Include = @include WHERE id=@id"
        End If

        Using dbConnection = New SqlConnection

            If Open_Database_Connection(dbConnection) Then

                Using dbCommand As New SqlCommand(sSQL, dbConnection)

                    dbCommand.Parameters.AddWithValue("@include", IGridUpdateSchedule.Cells(e.RowIndex, "Include").Value)
                    dbCommand.Parameters.AddWithValue("@expression", IGridUpdateSchedule.Cells(e.RowIndex, "Expression").Value)
                    dbCommand.Parameters.AddWithValue("@name", IGridUpdateSchedule.Cells(e.RowIndex, "Name").Value)
                    dbCommand.Parameters.AddWithValue("@id", rowId)

                    For Each p As SqlClient.SqlParameter In dbCommand.Parameters
                        If Is_Null_Or_Nothing(p.Value) Then
                            p.Value = DBNull.Value
                        End If
                    Next

                    Try
                        dbCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        _logger.Error(ex)
                        MsgBox("Unable to perform the requested edit, please try again", vbExclamation, "Error!")
                    End Try

                End Using

            End If

        End Using

        IsDirty = True

    End Sub

    ''' <summary>
    ''' Deletes the selected schedule rows from updateConfig and then from the grid, with the same
    ''' index shift as RemoveMixins: selected rows 1 and 3 are removed as RemoveAt(1) then
    ''' RemoveAt(2).
    ''' </summary>
    Private Sub RemoveUpdateConfig()

        Dim deletedIndexes As New List(Of Integer)

        If IGridUpdateSchedule.Rows.Count > 0 Then

            Dim dbConnection As New SqlConnection
            Dim sSQL As String

            If Open_Database_Connection(dbConnection) Then

                For Each row As iGRow In IGridUpdateSchedule.SelectedRows

                    sSQL = "DELETE FROM updateConfig WHERE id = @id"

                    Using dbCommand = New SqlCommand(sSQL, dbConnection)

                        dbCommand.Parameters.Add(New SqlParameter("@id", row.Cells("id").Value))

                        Try
                            dbCommand.ExecuteNonQuery()
                        Catch ex As Exception
                            _logger.Error(ex)
                        End Try

                    End Using

                    deletedIndexes.Add(row.Index)

                Next

                Dim deletedRows = 0

                For Each index As Integer In deletedIndexes

                    IGridUpdateSchedule.Rows.RemoveAt(index - deletedRows)
                    deletedRows += 1

                Next

                dbConnection.Close()
                IsDirty = True

            End If

        End If

    End Sub

    Private Sub ToolStripButtonDeleteupdate_Click(sender As Object, e As EventArgs) Handles ToolStripButtonDeleteupdate.Click
        RemoveUpdateConfig()
    End Sub

    Private Sub IGridUpdateSchedule_Click(sender As Object, e As EventArgs) Handles IGridUpdateSchedule.Click

    End Sub

    ''' <summary>
    ''' Runs for each row as LoadUpdateGrid fills the grid: reads the stored expression from the
    ''' data reader and, for a valid cron string, fills the English text and colours it green, else
    ''' red. A NULL expression is left uncoloured.
    ''' </summary>
    Private Sub IGridUpdateSchedule_FillWithDataRowAdded(sender As Object, e As iGFillWithDataRowAddedEventArgs) Handles IGridUpdateSchedule.FillWithDataRowAdded

        Dim scheduleIndex As Integer = e.DataReader.GetOrdinal("Expression")

        If Not e.DataReader.IsDBNull(scheduleIndex) Then

            Dim scheduleExpression = e.DataReader.GetString(scheduleIndex)

            If Quartz.CronExpression.IsValidExpression(scheduleExpression) Then
                IGridUpdateSchedule.Cells(e.RowIndex, "English").Value = CronExpressionDescriptor.ExpressionDescriptor.GetDescription(scheduleExpression)
                IGridUpdateSchedule.Cells(e.RowIndex, "Expression").BackColor = Color.Green
            Else
                IGridUpdateSchedule.Cells(e.RowIndex, "Expression").BackColor = Color.Red
            End If

        End If

    End Sub

    ''' <summary>
    ''' Daily preset at 03:00: writes the expression and its description into the row RowIndex
    ''' points to, then calls the commit handler directly to store it.
    ''' </summary>
    Private Sub EveryDayAt3amToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EveryDayAt3amToolStripMenuItem.Click

        If Me.RowIndex <> -1 Then
            IGridUpdateSchedule.Cells(RowIndex, "Expression").Value = CronEspresso.NETCore.CronGenerator.GenerateDailyCronExpression(New TimeSpan(3, 0, 0))
            IGridUpdateSchedule.Cells(RowIndex, "English").Value = CronExpressionDescriptor.ExpressionDescriptor.GetDescription(IGridUpdateSchedule.Cells(RowIndex, "Expression").Value)
            IGridUpdateSchedule.Cells(RowIndex, "Expression").BackColor = Color.Green
            IGridUpdateSchedule_AfterCommitEdit(IGridUpdateSchedule, New iGAfterCommitEditEventArgs(RowIndex, IGridUpdateSchedule.Cells(RowIndex, "Expression").ColIndex))
        End If

    End Sub

    Private Sub IGridUpdateSchedule_CurRowChanged(sender As Object, e As EventArgs) Handles IGridUpdateSchedule.CurRowChanged

        ' Keeps RowIndex on the current row so the cron presets apply to it.
        Me.RowIndex = Me.IGridUpdateSchedule.CurRow.Index

    End Sub

    ''' <summary>
    ''' Preset for every 15 minutes, stored the same way as the daily preset.
    ''' </summary>
    Private Sub Every15MinutesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Every15MinutesToolStripMenuItem.Click

        If RowIndex <> -1 Then
            IGridUpdateSchedule.Cells(RowIndex, "Expression").Value = CronEspresso.NETCore.CronGenerator.GenerateMinutesCronExpression(15)
            IGridUpdateSchedule.Cells(RowIndex, "English").Value = CronExpressionDescriptor.ExpressionDescriptor.GetDescription(IGridUpdateSchedule.Cells(RowIndex, "Expression").Value)
            IGridUpdateSchedule.Cells(RowIndex, "Expression").BackColor = Color.Green
            IGridUpdateSchedule_AfterCommitEdit(IGridUpdateSchedule, New iGAfterCommitEditEventArgs(RowIndex, IGridUpdateSchedule.Cells(RowIndex, "Expression").ColIndex))
        End If

    End Sub

    ''' <summary>
    ''' Preset for Mondays at 05:00, stored the same way.
    ''' </summary>
    Private Sub MondayAt5amToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MondayAt5amToolStripMenuItem.Click

        If RowIndex <> -1 Then
            IGridUpdateSchedule.Cells(RowIndex, "Expression").Value = CronEspresso.NETCore.CronGenerator.GenerateSetDayCronExpression(New TimeSpan(5, 0, 0), DayOfWeek.Monday)
            IGridUpdateSchedule.Cells(RowIndex, "English").Value = CronExpressionDescriptor.ExpressionDescriptor.GetDescription(IGridUpdateSchedule.Cells(RowIndex, "Expression").Value)
            IGridUpdateSchedule.Cells(RowIndex, "Expression").BackColor = Color.Green
            IGridUpdateSchedule_AfterCommitEdit(IGridUpdateSchedule, New iGAfterCommitEditEventArgs(RowIndex, IGridUpdateSchedule.Cells(RowIndex, "Expression").ColIndex))
        End If

    End Sub

    ''' <summary>
    ''' Preset for the last Friday of each month at 15:00, stored the same way.
    ''' </summary>
    Private Sub LastFridayOfTheMonthAt3pmToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LastFridayOfTheMonthAt3pmToolStripMenuItem.Click

        If Me.RowIndex <> -1 Then
            IGridUpdateSchedule.Cells(RowIndex, "Expression").Value = CronEspresso.NETCore.CronGenerator.GenerateSetDayMonthlyCronExpression(New TimeSpan(15, 0, 0), CronEspresso.NETCore.Enums.TimeOfMonthToRun.Last, DayOfWeek.Friday, 1)
            IGridUpdateSchedule.Cells(RowIndex, "English").Value = CronExpressionDescriptor.ExpressionDescriptor.GetDescription(IGridUpdateSchedule.Cells(RowIndex, "Expression").Value)
            IGridUpdateSchedule.Cells(RowIndex, "Expression").BackColor = Color.Green
            IGridUpdateSchedule_AfterCommitEdit(IGridUpdateSchedule, New iGAfterCommitEditEventArgs(RowIndex, IGridUpdateSchedule.Cells(RowIndex, "Expression").ColIndex))
        End If

    End Sub

    ''' <summary>
    ''' Any click on a cell makes its row the target of the presets; a right-click on column 2, the
    ''' Expression column built in SetupUpdateGrid, also opens the preset menu at the pointer.
    ''' </summary>
    Private Sub IGridUpdateSchedule_MouseUp(sender As Object, e As MouseEventArgs) Handles IGridUpdateSchedule.MouseUp

        Dim selectCell = IGridUpdateSchedule.Cells.FromPoint(e.X, e.Y)
        Dim selectColIndex As Integer

        If Not selectCell Is Nothing Then

            selectColIndex = selectCell.ColIndex
            Me.RowIndex = selectCell.RowIndex

            If e.Button = Windows.Forms.MouseButtons.Right Then

                If selectColIndex = 2 Then
                    ContextMenuCommonCron.Show(DirectCast(sender, Control), e.X, e.Y)
                End If

            End If

        End If

    End Sub

#End Region


#Region "Message Importing"

    ''' <summary>
    ''' New folder rows start with id Guid.Empty so their first complete commit inserts them, and
    ''' the cursor moves to the path cell.
    ''' </summary>
    Private Sub ToolStripButtonAddImportFolder_Click(sender As Object, e As EventArgs) Handles ToolStripButtonAddImportFolder.Click

        IGridImportFolders.Rows.Add()
        IGridImportFolders.Cells(IGridImportFolders.Rows.Count - 1, "Id").Value = Guid.Empty
        IGridImportFolders.SetCurCell(IGridImportFolders.Rows.Count - 1, "FolderPath")

    End Sub

    Private Sub IGridImportFolders_Click(sender As Object, e As EventArgs) Handles IGridImportFolders.Click

    End Sub

    ''' <summary>
    ''' Stores an import folder only once both its category and path are set; until then the row
    ''' stays unsaved with id Guid.Empty. The first save inserts under a new GUID written back to
    ''' the row, later saves update.
    ''' </summary>
    Private Sub IGridImportFolders_AfterCommitEdit(sender As Object, e As iGAfterCommitEditEventArgs) Handles IGridImportFolders.AfterCommitEdit

        'This event occurs after you have typed in some text or changed a value.
        'Perfect place to check if the value /text is valid - simply wrong patern
        'or out of range

        If IGridImportFolders.Cells(e.RowIndex, "fk_message_categories_id").Value Is Nothing Then Exit Sub
        If IGridImportFolders.Cells(e.RowIndex, "FolderPath").Value Is Nothing Then Exit Sub

        Dim rowId As Guid = IGridImportFolders.Cells(e.RowIndex, "id").Value
        Dim sSQL As String

        If rowId = Guid.Empty Then
            sSQL = "INSERT INTO message_import_folders 
                            (id, FolderPath, fk_message_categories_id)
                     VALUES (@id, @folderpath, @category)"
            rowId = Guid.NewGuid()
            IGridImportFolders.Cells(e.RowIndex, "id").Value = rowId
        Else
            sSQL = "UPDATE message_import_folders 
                        SET FolderPath = @folderpath, 
                            fk_message_categories_id = @category
                        WHERE id=@id"
        End If

        Using dbConnection = New SqlConnection

            If Open_Database_Connection(dbConnection) Then

                Using dbCommand As New SqlCommand(sSQL, dbConnection)

                    dbCommand.Parameters.AddWithValue("@folderpath", IGridImportFolders.Cells(e.RowIndex, "folderpath").Value)
                    dbCommand.Parameters.AddWithValue("@category", IGridImportFolders.Cells(e.RowIndex, "fk_message_categories_id").Value)
                    dbCommand.Parameters.AddWithValue("@id", rowId)

                    For Each p As SqlClient.SqlParameter In dbCommand.Parameters
                        If Is_Null_Or_Nothing(p.Value) Then
                            p.Value = DBNull.Value
                        End If
                    Next

                    Try
                        dbCommand.ExecuteNonQuery()
                    Catch ex As Exception
                        _logger.Error(ex)
                        MsgBox("Unable to perform the requested edit, please try again", vbExclamation, "Error!")
                    End Try

                End Using

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Rejects an empty folder path or an unset category, so those edits keep the cell's previous
    ''' value.
    ''' </summary>
    Private Sub IGridImportFolders_BeforeCommitEdit(sender As Object, e As iGBeforeCommitEditEventArgs) Handles IGridImportFolders.BeforeCommitEdit

        'This event occurs before you press enter and commit the edit. This is the
        'only place where you can still cancel the data that you change

        Select Case IGridImportFolders.Cols(e.ColIndex).Key

            Case "FolderPath"

                If Len(e.NewText) = 0 Then
                    e.Result = iGEditResult.Reject
                End If

            Case "fk_message_categories_id"

                If e.NewValue Is Nothing Then
                    e.Result = iGEditResult.Reject
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Puts the chosen folder in the path cell, then starts and commits an edit on the current cell
    ''' so the commit handlers run and the folder is saved.
    ''' </summary>
    Private Sub IGridImportFolders_CellEllipsisButtonClick(sender As Object, e As iGEllipsisButtonClickEventArgs) Handles IGridImportFolders.CellEllipsisButtonClick

        FolderBrowserDialog1.Description = "Select import path"

        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            IGridImportFolders.Rows(e.RowIndex).Cells("FolderPath").Value = FolderBrowserDialog1.SelectedPath
            IGridImportFolders.RequestEditCurCell()
            IGridImportFolders.CommitEditCurCell()
        End If

    End Sub

    Private Sub IGridImportFolders_AdjustTreeButtonLocation(sender As Object, e As iGAdjustTreeButtonLocationEventArgs) Handles IGridImportFolders.AdjustTreeButtonLocation

    End Sub

#End Region

    Private Sub IGridZoneConfig_Click(sender As Object, e As EventArgs) Handles IGridZoneConfig.Click

    End Sub
End Class
