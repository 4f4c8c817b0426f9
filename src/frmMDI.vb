' Main MDI window of the background music application; it starts the system, keeps the status bar
' current and tears everything down on exit. Load runs the startup in a fixed order: it registers
' the workstation, configures zones, starts the audio engine and opens the zone player child form.
' It then schedules Quartz updater jobs from the updateConfig table, starts import folder
' monitors, subscribes to cross-process updater messages, logs in the default user and enables
' toolbar items by that user's permissions. A timer re-checks the license and refreshes uptime,
' database and CPU status. Changing the license or settings recreates the zone player form, and a
' settings change also reschedules the jobs. Closing stops the monitors and the scheduler, closes
' the other open forms and releases the audio devices.
Imports System.Data.SqlClient
Imports System.IO
Imports Infragistics.Win.UltraWinTabbedMdi
Imports Quartz
Imports Quartz.Impl
Imports XDMessaging
Imports BackgroundMusicSystem.Import
Imports BackgroundMusicSystem.Security
Imports BackgroundMusicSystem.Database.Model

''' <summary>
''' Holds the single zone player form, the optional override player, the Quartz scheduler and the
''' folder monitors for the application's lifetime. Each piece is created during Load and released
''' in FormClosed.
''' </summary>
Public Class frmMDI
    ReadOnly _logger As NLog.Logger = NLog.LogManager.GetLogger("MDI")
    ''' <summary>
    ''' Gives other code read access to the one zone player form; it is Nothing until
    ''' CreatePlayerForm has run, and briefly during a license or settings reset.
    ''' </summary>
    Public ReadOnly Property ZonePlayerForm As frmChannels
        Get
            Return _frmZonePlayer
        End Get
    End Property
    Dim _frmZonePlayer As frmChannels = Nothing


    ''' <summary>
    ''' One factory for the form's lifetime; SetupScheduleJob asks it for a scheduler each time it
    ''' schedules a job.
    ''' </summary>
    ReadOnly _schedulerFactory As ISchedulerFactory = New StdSchedulerFactory()
    ''' <summary>
    ''' Stays Nothing until at least one valid cron row has been scheduled, and ShutdownJobScheduler
    ''' relies on that to skip the shutdown; .Result blocks until the scheduler exists.
    ''' </summary>
    Dim _scheduler As Task(Of IScheduler)
    ''' <summary>
    ''' Matches the two-argument UpdateSplashMessage overload so the one-argument version can
    ''' marshal the call onto the splash screen's thread.
    ''' </summary>
    Public Delegate Sub SetTextCallback(splash As SplashScreen, text As String)
    ''' <summary>
    ''' Clock ticks taken at Load; the timer subtracts them from the current ticks to show how long
    ''' the program has been running.
    ''' </summary>
    Dim _initialTick As Long


    ''' <summary>
    ''' At most one override player is tracked; OverrideFormClosed resets this to Nothing so
    ''' HandleMessage can open another.
    ''' </summary>
    Dim _frmActiveOverride As frmOverridePlayer = Nothing

    ''' <summary>
    ''' Declared WithEvents so the Started, Finished and progress handlers below follow whichever
    ''' Updater instance is assigned here, including the one created by the manual update menu item.
    ''' </summary>
    Private WithEvents _contentUpdate As New Updater.Updater
    ''' <summary>
    ''' Every monitor started by SetupFolderMonitoring is kept here so StopFolderMonitoring can
    ''' finish each one on close.
    ''' </summary>
    Private _folderMonitoring As New List(Of MonitorFolder)
    Private Delegate Sub UpdateProgressMessage(filename As String, progress As Integer, total As Integer)
    Private Delegate Sub UpdateEvent()
    Public Delegate Sub _HandleMessage(message As OverrideMessage)


    ''' <summary>
    ''' Listens for XDMessaging broadcasts on the "updater" and "api" channels and mirrors updater
    ''' progress in the UpdaterStatus label.
    ''' </summary>
    Private Sub SetupUpdatedSubscription()
        Dim _client As IXDListener
        _client = New XDMessagingClient().Listeners.GetListenerForMode(XDTransportMode.HighPerformanceUI)
        _client.RegisterChannel("updater")
        _client.RegisterChannel("api")
        AddHandler _client.MessageReceived, (Sub(sender, args)

                                                ' "Started" shows the label, "Finished" hides it,
                                                ' and any other text on this channel becomes the
                                                ' label text, such as a progress line.
                                                If args.DataGram.Channel.Equals("updater") Then
                                                    Select Case args.DataGram.Message
                                                        Case "Started"
                                                            UpdaterStatus.Visible = True
                                                        Case "Finished"
                                                            UpdaterStatus.Visible = False
                                                        Case Else
                                                            UpdaterStatus.Text = args.DataGram.Message
                                                    End Select
                                                End If

                                                If args.DataGram.Channel.Equals("api") Then
                                                End If

                                            End Sub)
    End Sub

    ''' <summary>
    ''' Applies override start and stop requests received as OverrideMessage values, re-invoking
    ''' itself on the UI thread when called from another thread.
    ''' </summary>
    Private Sub HandleMessage(message As OverrideMessage)
        If InvokeRequired Then
            Dim myDelegate As New _HandleMessage(AddressOf HandleMessage)
            Invoke(myDelegate, message)
        Else
            ' Messages whose origin is this machine are ignored, so a machine does not act on its
            ' own broadcast.
            If Not message.OriginComputer = Machine_Configuration.Machine_Name Then
                Select Case message.Action
                    Case OverrideMessage.OverrideAction.StartPlayback
                        ' Only one override player may be open; a second start request is logged
                        ' and dropped.
                        If Not IsNothing(_frmActiveOverride) Then
                            _logger.Debug("Unable to launch another override player, one is already open")
                            Return
                        End If
                        _logger.Debug("This override has been sent by another machine, process this message")
                        ' The FormClosed hookup clears _frmActiveOverride once the player closes,
                        ' which allows the next start request to open a new player.
                        _frmActiveOverride = New frmOverridePlayer
                        AddHandler _frmActiveOverride.FormClosed, AddressOf OverrideFormClosed
                        _frmActiveOverride.PreloadSettings_And_Play = message
                        _frmActiveOverride.Show()
                    Case OverrideMessage.OverrideAction.EndPlayback
                        ' An end request with no open player does nothing.
                        If Not IsNothing(_frmActiveOverride) Then
                            _frmActiveOverride.CloseOverride()
                        End If
                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' Updates the startup splash text if a splash screen is still showing; from another thread it
    ''' hands off to the two-argument overload through Invoke.
    ''' </summary>
    Private Sub UpdateSplashMessage(Text As String)
        Dim frmSplash As SplashScreen = My.Application.SplashScreen
        If Not frmSplash Is Nothing Then
            If frmSplash.InvokeRequired Then
                Dim d As SetTextCallback = New SetTextCallback(AddressOf UpdateSplashMessage)
                frmSplash.Invoke(d, New Object() {frmSplash, Text})
            Else
                frmSplash.UpdateStatus = Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on the splash screen's thread when reached through the SetTextCallback delegate; a
    ''' Nothing splash is ignored.
    ''' </summary>
    Private Sub UpdateSplashMessage(splash As SplashScreen, text As String)
        If Not splash Is Nothing Then
            splash.UpdateStatus = text
        End If
    End Sub

    ''' <summary>
    ''' Creates and starts one MonitorFolder for each import folder row. Each monitor imports into
    ''' that row's message category, using the configured base audio directory and connection
    ''' string.
    ''' </summary>
    Private Sub SetupFolderMonitoring()
        Dim _listAllFolders As List(Of import_folder) = NonMusicItems.Select_Import_Lists()
        For Each folder As import_folder In _listAllFolders

            Dim _monitor As New MonitorFolder
            _monitor.AudioFolder = My.Settings.updateBaseDirectory
            _monitor.DatabaseConnectionString = My.Settings.Database_Connection_String
            _monitor.FolderPath = folder.FolderPath
            _monitor.ImportCategory = folder.fk_message_categories_id

            ' Each monitor is started before it is added to the list, so the list only holds
            ' running monitors.
            _monitor.StartMonitoring()
            _folderMonitoring.Add(_monitor)

        Next
    End Sub

    ''' <summary>
    ''' Finishes every monitor, then empties the list so a later SetupFolderMonitoring call starts
    ''' from nothing.
    ''' </summary>
    Private Sub StopFolderMonitoring()
        For Each nextMonitor As MonitorFolder In _folderMonitoring
            nextMonitor.FinishMonitoring()
        Next
        _folderMonitoring.Clear()
    End Sub

    ''' <summary>
    ''' Turns each updateConfig row with a valid cron expression into a scheduled Updater job.
    ''' Everything the job needs is copied into its JobDataMap at this point, so later settings
    ''' changes only reach the jobs after the settings reset calls this again.
    ''' </summary>
    Private Sub SetupScheduleJob()
        ' First we must get a reference to a scheduler

        Using _connection As New SqlConnection
            If DatabaseConnection.Open_Database_Connection(_connection) Then
                ' Rows are scheduled in Name order; a table with no rows schedules nothing and
                ' leaves _scheduler untouched.
                Using _command As New SqlCommand("SELECT * FROM updateConfig
                            ORDER BY Name ASC", _connection)
                    Using _reader As SqlDataReader = _command.ExecuteReader
                        If _reader.HasRows Then
                            While _reader.Read
                                Dim _scheduledExpressionOrdinal As Integer = _reader.GetOrdinal("Expression")
                                Dim _activeOrdinal As Integer = _reader.GetOrdinal("Include")
                                Dim _idOrdinal As Integer = _reader.GetOrdinal("id")
                                ' Rows with a NULL Expression are skipped without logging; rows
                                ' with an invalid expression are logged at debug level and
                                ' skipped.
                                If Not _reader.IsDBNull(_scheduledExpressionOrdinal) Then
                                    Dim _strCronString As String = _reader.GetString(_scheduledExpressionOrdinal)
                                    If CronExpression.IsValidExpression(_strCronString) Then
                                        Dim _readableString As String = CronExpressionDescriptor.ExpressionDescriptor.GetDescription(_strCronString)
                                        _logger.Info("Creating the updater schedule: {0}", _readableString)

                                        ' The scheduler is fetched and started inside the row
                                        ' loop, so it only starts once there is at least one valid
                                        ' row.
                                        _scheduler = _schedulerFactory.GetScheduler
                                        _scheduler.Result.Start()


                                        ' The job identity is the row's id GUID in "group1"; the
                                        ' trigger below reuses the same id string as its name.
                                        Dim _job As IJobDetail = JobBuilder.Create(GetType(BackgroundMusicSystem.Updater.Updater)).
                                            WithIdentity(_reader.GetGuid(_idOrdinal).ToString, "group1").
                                            Build()

                                        _job.JobDataMap("audioFolder") = File_Handling.FileLocator.Find_Master_Folder
                                        _job.JobDataMap("ConnectionString") = My.Settings.Database_Connection_String
                                        _job.JobDataMap("SiteId") = My.Settings.EndPointCode
                                        Dim _secretKey As Guid
                                        ' The stored secret key is decrypted and parsed as a Guid;
                                        ' if it does not parse, Guid.Empty is stored so the key is
                                        ' always present in the map.
                                        If Guid.TryParse(DecryptString(My.Settings.SecretKey), _secretKey) Then
                                            _job.JobDataMap("SecretKey") = _secretKey
                                        Else
                                            _job.JobDataMap("SecretKey") = Guid.Empty
                                        End If

                                        _job.JobDataMap("EndPointURL") = My.Settings.EndPointAddress
                                        ' UpdateParts is only set when the Include column is not
                                        ' NULL, so jobs from rows without it carry no UpdateParts
                                        ' entry.
                                        If Not _reader.IsDBNull(_activeOrdinal) Then
                                            _job.JobDataMap("UpdateParts") = _reader.GetInt32(_activeOrdinal)
                                        End If

                                        ' The job also carries the row id as a Guid under
                                        ' "updateJobId"; the debug log line below reads it back
                                        ' from there.
                                        _job.JobDataMap("updateJobId") = _reader.GetGuid(_idOrdinal)

                                        ' The trigger fires on the row's cron expression and is
                                        ' made with StartNow, so it takes effect as soon as it is
                                        ' scheduled.
                                        Dim _trigger As ICronTrigger = CType(TriggerBuilder.Create().
                                            WithIdentity(_reader.GetGuid(_idOrdinal).ToString).
                                            WithCronSchedule(_strCronString).
                                            StartNow().
                                            Build, ICronTrigger)

                                        ' Tell Quartz to schedule the job using our trigger
                                        _scheduler.Result.ScheduleJob(_job, _trigger)
                                        _logger.Debug("Scheduled job has been added for ID {0}", _job.JobDataMap("updateJobId"))
                                    Else
                                        _logger.Debug("Invalid CRON expression for time schedule")
                                    End If
                                End If
                            End While
                        End If
                    End Using
                End Using
            End If
        End Using


    End Sub

    ''' <summary>
    ''' Creates the zone player only when none exists, then makes it an MDI child and shows it.
    ''' Reset paths set _frmZonePlayer to Nothing first so that a new instance is built.
    ''' </summary>
    Private Sub CreatePlayerForm()
        If _frmZonePlayer Is Nothing Then
            _frmZonePlayer = New frmChannels
        End If
        _frmZonePlayer.MdiParent = Me
        _frmZonePlayer.Show()
    End Sub

    ''' <summary>
    ''' Shutdown(True) tells Quartz to wait for running jobs to finish, and Wait blocks the calling
    ''' thread until that completes.
    ''' </summary>
    Private Sub ShutdownJobScheduler()
        If Not _scheduler Is Nothing Then
            _logger.Info("Shutting down the job scheduler")
            _scheduler.Result.Shutdown(True).Wait()
        End If
    End Sub

    ''' <summary>
    ''' Runs after FormClosing has allowed the close; monitors and scheduled jobs are stopped before
    ''' the other forms and the audio devices are closed.
    ''' </summary>
    Private Sub frmMDI_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        _logger.Info("BMS is about to close")

        StopFolderMonitoring()
        ShutdownJobScheduler()

        Try
            ' Walks backwards because each Close removes a form from Application.OpenForms, which
            ' would shift the indexes of a forward loop; index 0 is left out of the loop.
            For i As Integer = Application.OpenForms.Count - 1 To 1 Step -1
                With Application.OpenForms(i) : .Close() : .Dispose() : End With
            Next
        Catch ex As Exception
            _logger.Error(ex)
        End Try

        ' Audio devices are released last, after every form that might still be using them has
        ' closed.
        CloseAllAudioDevices()
        _logger.Info("Exiting BMS, bye bye")
    End Sub

    ''' <summary>
    ''' Windows shutdown and Application.Exit calls close the window without asking; any other
    ''' reason, such as the user closing the window, asks for confirmation and cancels the close on
    ''' No.
    ''' </summary>
    Private Sub frmMDI_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.WindowsShutDown Then
            _logger.Info("!!!!! Windows is shutting down so application is closing !!!!!")
            e.Cancel = False
        ElseIf e.CloseReason = CloseReason.ApplicationExitCall Then
            _logger.Info("!!!!! Application exit call !!!!!!!")
            e.Cancel = False
        Else
            If MsgBox(My.Resources.Languages.CloseConfirm, MsgBoxStyle.Question + vbYesNo, "Close software") = MsgBoxResult.Yes Then
                _logger.Info("!!!!! User has chosen to close down the software, they chose the YES option on the messagebox")
                e.Cancel = False
            Else
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the basic site setup dialog only when the base directory and secret key are both empty
    ''' and the site code is an empty Guid. On OK it stores the dialog's folder and site ID in
    ''' settings and stores the key encrypted.
    ''' </summary>
    Private Sub CheckIfNewInstall()
        If String.IsNullOrEmpty(My.MySettings.Default.updateBaseDirectory) AndAlso
                String.IsNullOrEmpty(My.MySettings.Default.SecretKey) Then
            If My.MySettings.Default.EndPointCode.Equals(Guid.Empty) Then
                Using dlgBasicSetup As New ConfigureBasicSite
                    If dlgBasicSetup.ShowDialog = Windows.Forms.DialogResult.OK Then
                        My.MySettings.Default.updateBaseDirectory = dlgBasicSetup.AudioFolder
                        My.MySettings.Default.EndPointCode = dlgBasicSetup.SiteID
                        ' The key is encrypted on the way in, which is why SetupScheduleJob and
                        ' the manual update decrypt it before parsing.
                        My.MySettings.Default.SecretKey = EncryptData(dlgBasicSetup.SecretKey.ToString)
                    End If
                End Using

            End If
        End If
    End Sub

    ''' <summary>
    ''' Startup order matters here: zones are configured before the audio engine starts and the
    ''' player form is created. The default user is logged in before MapEnabledBySecurity reads the
    ''' current user.
    ''' </summary>
    Private Sub frmMDI_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Elapsed time is shown in the status bar from here. For example, 36,000,000,000 ticks
        ' later the span is one hour.
        _initialTick = Date.Now.Ticks

        UpdateSplashMessage(My.Resources.Languages.frmMDI_frmMDI_Load_Loading_____)
        UpdateSplashMessage(My.Resources.Languages.frmMDI_frmMDI_Load_Registering_machine_on_the_network)

        ' Registers this workstation and adds its licensed zones that are missing, before the audio engine starts.
        Register_Workstation(Get_HotSpareFlag, Get_Start_Zone, Get_End_Zone)
        Zones.Zones_Configure_Zones_FirstTime()

        UpdateSplashMessage(My.Resources.Languages.frmMDI_frmMDI_Load_Starting_audio_engine)
        Init_Audio_Engine()

        UpdateSplashMessage(My.Resources.Languages.frmMDI_frmMDI_Load_Creating_zone_players)
        CreatePlayerForm()

        UpdateSplashMessage(My.Resources.Languages.frmMDI_frmMDI_Load_Setting_up_cron_scheduler_for_updates)
        SetupScheduleJob()

        UpdateSplashMessage("Starting to monitor folders for import audio")
        SetupFolderMonitoring()
        SetupUpdatedSubscription()

        ' Without a current user after this call, MapEnabledBySecurity leaves the toolbar items as
        ' the designer set them.
        LoginDefault.LoginDefaultUser()
        MapEnabledBySecurity()

        ' The timer starts last, so its first tick sees a fully started system.
        tmrMemoryReduce.Enabled = True
    End Sub

    ''' <summary>
    ''' The zone player tab cannot be closed and is drawn in white on red; the window title is then
    ''' reset to the product and licensee names.
    ''' </summary>
    Private Sub UltraTabbedMdiManager1_InitializeTab(sender As Object, e As MdiTabEventArgs) Handles UltraTabbedMdiManager1.InitializeTab
        Me.Text = e.Tab.Form.Name

        If e.Tab.Form.Name = "frmChannels" Then
            e.Tab.Settings.AllowClose = Infragistics.Win.DefaultableBoolean.False
            e.Tab.Settings.TabAppearance.BackColor = Color.Red
            e.Tab.Settings.TabAppearance.ForeColor = Color.White
        End If

        Me.Text = String.Format("{0} {1}", Get_Product_Name, GetLicenseeName())
    End Sub

    ''' <summary>
    ''' Despite its name, this timer does no memory work. On each tick it re-checks the license,
    ''' refreshes the running time, shows whether the primary or backup database is in use and puts
    ''' the CPU usage in the title.
    ''' </summary>
    Private Sub tmrMemoryReduce_Tick(sender As Object, e As EventArgs) Handles tmrMemoryReduce.Tick
        CheckLicenseKey()
        ' Running time is the tick difference since Load; for example, 54,000,000,000 ticks give a
        ' span of 1 hour 30 minutes.
        Dim _timeRunning As TimeSpan = New TimeSpan(Date.Now.Ticks - _initialTick)
        ToolStripStatusLabel.Text = String.Format("{0} {1}", My.Resources.Languages.RunningFor, FormatTimeSpan(_timeRunning, True))

        ' A backup database connection is shown in red with a warning icon; otherwise the label is
        ' green with a server icon. Both show the connected server name.
        If DatabaseConnection.IsConnectedToBackupDb Then
            ToolStripStatusLabel1.BackColor = Color.Red
            ToolStripStatusLabel1.ForeColor = Color.White
            ToolStripStatusLabel1.Image = My.Resources.Resources.Warning_Message
            ToolStripStatusLabel1.ImageAlign = ContentAlignment.MiddleLeft
            ToolStripStatusLabel1.Text = String.Format(My.Resources.Languages.frmMDI_tmrMemoryReduce_Tick_Backup_database____0_, DatabaseConnection.ConnectedDbServerName)
        Else
            ToolStripStatusLabel1.BackColor = Color.LimeGreen
            ToolStripStatusLabel1.ForeColor = Color.Black
            ToolStripStatusLabel1.ImageAlign = ContentAlignment.MiddleLeft
            ToolStripStatusLabel1.Image = My.Resources.Resources.Server
            ToolStripStatusLabel1.Text = String.Format(My.Resources.Languages.frmMDI_tmrMemoryReduce_Tick_Connected_to_database___0_, DatabaseConnection.ConnectedDbServerName)
        End If

        ' The Windows driver shows BASS CPU only. Any other value also reads the ASIO CPU, which
        ' assumes the ASIO engine is in use.
        If My.Settings.AudioSystemType = PlayerSettings.OutputDriver.Windows Then
            Me.Text = String.Format("{0} {1}.  Current CPU Usage {2:0.0}%", Get_Product_Name, GetLicenseeName, Un4seen.Bass.Bass.BASS_GetCPU)
        Else
            Me.Text = String.Format("{0} {1}.  Current CPU Usage {2:0.0}%, ASIO Engine Usage {3:0.0}%", Get_Product_Name, GetLicenseeName, Un4seen.Bass.Bass.BASS_GetCPU, Un4seen.BassAsio.BassAsio.BASS_ASIO_GetCPU)
        End If

    End Sub

    ''' <summary>
    ''' Builds a comma-separated uptime string from largest unit to smallest, subtracting each unit
    ''' once it has been written. For example, 1 day 2 hours 5 minutes 30 seconds gives the day
    ''' part, the hours part, "5 minutes" and "30 " plus the seconds text.
    ''' </summary>
    Private Function FormatTimeSpan(time_span As TimeSpan, Optional whole_seconds As Boolean = True) As String
        Dim result As String = ""
        ' A day count above 1 uses the plural resource and exactly 1 uses the singular; zero days
        ' writes nothing. Hours and minutes below follow the same rule.
        If time_span.Days > 1 Then
            result &= ", " & time_span.Days.ToString & My.Resources.Languages.frmMDI_FormatTimeSpan__days
            time_span = time_span.Subtract(New TimeSpan(time_span.Days, 0, 0, 0))
        ElseIf time_span.Days = 1 Then
            result &= ", " & time_span.Days.ToString & My.Resources.Languages.frmMDI_FormatTimeSpan__day
            time_span = time_span.Subtract(New TimeSpan(time_span.Days, 0, 0, 0))
        End If

        If time_span.Hours > 1 Then
            result &= ", " & time_span.Hours.ToString & My.Resources.Languages.frmMDI_FormatTimeSpan__hours
            time_span = time_span.Subtract(New TimeSpan(0, time_span.Hours, 0, 0))
        ElseIf time_span.Hours = 1 Then
            result &= ", " & time_span.Hours.ToString & My.Resources.Languages.frmMDI_FormatTimeSpan__hour
            time_span = time_span.Subtract(New TimeSpan(0, time_span.Hours, 0, 0))
        End If

        If time_span.Minutes > 1 Then
            result &= ", " & time_span.Minutes.ToString & " minutes"
            time_span = time_span.Subtract(New TimeSpan(0, 0, time_span.Minutes, 0))
        ElseIf time_span.Minutes = 1 Then
            result &= ", " & time_span.Minutes.ToString & " minute"
            time_span = time_span.Subtract(New TimeSpan(0, 0, time_span.Minutes, 0))
        End If

        ' The minutes were subtracted just above, so Minutes is zero at this point and the seconds
        ' are always considered. With whole_seconds, zero seconds adds nothing; otherwise
        ' TotalSeconds includes the fraction.
        If time_span.Minutes = 0 Then
            If whole_seconds Then
                If time_span.Seconds > 0 Then
                    result &= ", " & time_span.Seconds.ToString & " " & My.Resources.Languages.frmMDI_FormatTimeSpan_seconds
                End If
            Else
                result &= ", " & time_span.TotalSeconds.ToString & " " & My.Resources.Languages.frmMDI_FormatTimeSpan_seconds
            End If
        End If

        ' Every part begins with ", ", so dropping the first two characters removes the leading
        ' separator; a zero span leaves the result empty and skips this.
        If result.Length > 0 Then result = result.Substring(2)

        Return result
    End Function

    ''' <summary>
    ''' Each toolbar library or editor button opens a new MDI child each time it is clicked; no
    ''' existing instance is reused.
    ''' </summary>
    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        Dim AudioForm As New AudioLibrary
        AudioForm.MdiParent = Me
        AudioForm.Show()
    End Sub

    Private Sub ToolStripButton4_Click(sender As Object, e As EventArgs) Handles ToolStripButton4.Click
        Dim _frmSetList As New frmSetListEditor
        _frmSetList.MdiParent = Me
        _frmSetList.Show()
    End Sub

    Private Sub ToolStripButton5_Click(sender As Object, e As EventArgs) Handles ToolStripButton5.Click
        Dim _frmTimedEvents As New frmSetTimeController
        _frmTimedEvents.MdiParent = Me
        _frmTimedEvents.Show()
    End Sub




    ''' <summary>
    ''' The audit form opens modally, outside the MDI tabs.
    ''' </summary>
    Private Sub ToolStripButton7_Click(sender As Object, e As EventArgs) Handles ToolStripButton7.Click
        Dim _frmExport As New frmAudit
        _frmExport.ShowDialog()
    End Sub

    ''' <summary>
    ''' On OK the user may reset the player: the zone player is discarded, the license re-checked,
    ''' zones reconfigured and a new player created. If the license dialog returns anything but OK,
    ''' the audio devices are closed and the application exits.
    ''' </summary>
    Private Sub LicenceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LicenceToolStripMenuItem.Click
        Dim _licDlg As New DialogLicense
        If _licDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            If MsgBox(My.Resources.Languages.frmMDI_LicenceToolStripMenuItem_Click_Would_you_like_to_reset_the_BMS_system___This_is_required_if_you_ve_changed_the_license_settings, vbQuestion + vbYesNo, "Reset") = vbYes Then
                Try

                    ' The player form is closed and released before CreatePlayerForm runs, because
                    ' CreatePlayerForm reuses any instance that is not Nothing.
                    _frmZonePlayer.Close()
                    _frmZonePlayer.Dispose()
                    _frmZonePlayer = Nothing
                    If Not CheckLicenseKey() Then
                        'Even though the application terminates, Windows drops dialog for ASIO drivers to presented, wait with handle dialogs with keypress
                        Application.Exit()
                    End If
                    ' Zones are reconfigured before the new player is created so that the player
                    ' picks up the zones for the new license.
                    Zones.Zones_Configure_Zones_FirstTime()
                    CreatePlayerForm()
                Catch ex As Exception
                    ' Any failure during the reset goes to the audit log rather than a message
                    ' box.
                    WriteAudit("Cound not reset player")
                End Try

            End If


        Else
            CommonAudioFunctions.CloseAllAudioDevices()
            'Windows drops dialog for ASIO drivers to presented, wait with handle dialogs with keypress
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Opens the settings dialog modally. If the dialog reports changes and the user agrees to a
    ''' reset, it rebuilds the zone player with fresh BASS parameters and reschedules the update
    ''' jobs.
    ''' </summary>
    Private Sub SettingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SettingsToolStripMenuItem.Click
        Using _frmSettings As New frmSettings
            ' Argument and invalid-operation errors from showing the dialog are logged, and the
            ' method returns without any reset.
            Try
                _frmSettings.ShowDialog(Me)
            Catch ex As ArgumentException
                _logger.Error(ex)
                Return
            Catch ex As InvalidOperationException
                _logger.Error(ex)
                Return
            End Try
            If _frmSettings.IsDirty Then
                If MsgBox(My.Resources.Languages.frmMDI_SettingsToolStripMenuItem_Click_Would_you_like_to_reset_the_BMS_system_, vbQuestion + vbYesNo, "Reset") = vbYes Then
                    Try
                        _frmZonePlayer.Close()
                        _frmZonePlayer.Dispose()
                        _frmZonePlayer = Nothing
                        ' BASS parameters are applied before the new player form is created, so
                        ' the new player runs with them.
                        SetBASSConfigParams()
                        CreatePlayerForm()

                        ' The jobs are shut down and scheduled again because their JobDataMap
                        ' values were copied from settings when they were first scheduled.
                        ShutdownJobScheduler()
                        SetupScheduleJob()

                    Catch ex As Exception
                        _logger.Error(ex)
                    End Try
                End If
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Opens an override player by hand and hooks the same close handler used for remote override
    ''' requests.
    ''' </summary>
    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        _frmActiveOverride = New frmOverridePlayer
        AddHandler _frmActiveOverride.FormClosed, AddressOf OverrideFormClosed
        _frmActiveOverride.Show()
    End Sub
    ''' <summary>
    ''' Only the currently tracked player is disposed and cleared. A different override form closing
    ''' leaves the tracked reference alone.
    ''' </summary>
    Private Sub OverrideFormClosed(sender As Object, e As FormClosedEventArgs)
        If sender Is _frmActiveOverride Then
            _frmActiveOverride.Dispose()
            _frmActiveOverride = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Starts a full content update on demand. The new Updater replaces the WithEvents field, so
    ''' the status handlers below report its progress.
    ''' </summary>
    Private Sub CheckForUpdateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CheckForUpdateToolStripMenuItem.Click
        _contentUpdate = New Updater.Updater _
            With {.AudioFolder = File_Handling.FileLocator.Find_Master_Folder, .SiteId = My.Settings.EndPointCode}
        Dim _strSecret As String = DecryptString(My.Settings.SecretKey)
        Dim _secretGUId As Guid

        ' If the decrypted secret key does not parse as a Guid, the update is not started and
        ' nothing is shown.
        If (Guid.TryParse(_strSecret, _secretGUId)) Then
            _contentUpdate.SecretKey = _secretGUId
            _contentUpdate.ConnectionString = My.Settings.Database_Connection_String
            _contentUpdate.EndPointURL = My.Settings.EndPointAddress
            _contentUpdate.UpdateParts = Updater.Updater.UpdateElements.AllContent
            _contentUpdate.StartUpdater()
        End If

    End Sub

    Private Sub AboutGalmedexBMSToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutGalmedexBMSToolStripMenuItem.Click
        Dim _frmAbout As New AboutBox
        _frmAbout.ShowDialog()
    End Sub

    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        Dim MessageForm As New MessageLibrary
        MessageForm.MdiParent = Me
        MessageForm.Show()
    End Sub

    ''' <summary>
    ''' The Updater events may arrive off the UI thread. Each handler checks InvokeRequired and
    ''' re-invokes itself on the form's thread before touching UpdaterStatus.
    ''' </summary>
    Private Sub _contentUpdate_Started() Handles _contentUpdate.Started
        If Me.InvokeRequired Then
            Dim myDelegate As New UpdateEvent(AddressOf _contentUpdate_Started)
            Invoke(myDelegate)
        Else
            UpdaterStatus.Visible = True
        End If
    End Sub
    Private Sub _contentUpdate_Finished() Handles _contentUpdate.Finished
        If Me.InvokeRequired Then
            Dim myDelegate As New UpdateEvent(AddressOf _contentUpdate_Finished)
            Invoke(myDelegate)
        Else
            UpdaterStatus.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Shows synchronisation progress as a count. For example, progress 3 and total 10 for a.mp3
    ''' gives "Updating 3/10 a.mp3".
    ''' </summary>
    Private Sub _contentUpdate_SyncronisingFile(filename As String, progress As Integer, total As Integer) Handles _contentUpdate.SyncronisingFile
        If Me.InvokeRequired Then
            Dim myDelegate As New UpdateProgressMessage(AddressOf _contentUpdate_SyncronisingFile)
            Invoke(myDelegate, filename, progress, total)
        Else
            UpdaterStatus.Text = String.Format("Updating {0}/{1} {2}", progress, total, filename)
        End If
    End Sub

    ''' <summary>
    ''' Enables each toolbar button and menu item according to one permission of the current user;
    ''' with no current user nothing is changed.
    ''' </summary>
    Private Sub MapEnabledBySecurity()
        If Not Security.Current.CurrentUser Is Nothing Then
            ToolStripButton2.Enabled = Security.Current.CurrentUser.CheckPermission(User.ePermissionType.CanEditAudioLibrary)
            ToolStripButton3.Enabled = Security.Current.CurrentUser.CheckPermission(User.ePermissionType.CanEditMessageLibrary)
            ToolStripButton1.Enabled = Security.Current.CurrentUser.CheckPermission(User.ePermissionType.CanManageOverrides)
            ToolStripButton5.Enabled = Security.Current.CurrentUser.CheckPermission(User.ePermissionType.CanEditScheduledEvents)
            ToolStripButton4.Enabled = Security.Current.CurrentUser.CheckPermission(User.ePermissionType.CanEditSetLists)
            SettingsToolStripMenuItem.Enabled = Security.Current.CurrentUser.CheckPermission(User.ePermissionType.CanEditSettings)
            ManageUsersToolStripMenuItem.Enabled = Security.Current.CurrentUser.CheckPermission(User.ePermissionType.CanEditUsers)
            LicenceToolStripMenuItem.Enabled = Security.Current.CurrentUser.CheckPermission(User.ePermissionType.CanManageLicense)
        End If
    End Sub

    ''' <summary>
    ''' Opens user management only for users with the CanEditUsers permission, then reloads the
    ''' current user and refreshes the toolbar.
    ''' </summary>
    Private Sub ManageUsersToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ManageUsersToolStripMenuItem.Click
        If Not Security.Current.CurrentUser Is Nothing Then
            If Security.Current.CurrentUser.CheckPermission(User.ePermissionType.CanEditUsers) Then
                Using _frmUsers As New ManageUsers
                    _frmUsers.ShowDialog(Me)
                    ' Read again, with the rights the dialog may have saved for this user.
                    Current.CurrentUser = LoadUser.GetUser(Current.CurrentUser.Name)
                    MapEnabledBySecurity()
                End Using
            End If

        End If
    End Sub

    ''' <summary>
    ''' Replaces the current user only when the user exists and the password validates. An unknown
    ''' user and a wrong password show the same error message.
    ''' </summary>
    Private Sub LoginToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LoginToolStripMenuItem.Click
        Dim _frm As New LoginForm
        _frm.ShowDialog(Me)
        If _frm.DialogResult = Windows.Forms.DialogResult.OK Then
            Dim _loginUser As User = LoadUser.GetUser(_frm.UserName)
            If Not _loginUser Is Nothing Then
                If Not _loginUser.ValidateUser(_frm.Password) Then
                    MessageBox.Show("Unable to login using details provided, try again", "Invalid user login", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    Current.CurrentUser = _loginUser
                    MapEnabledBySecurity()
                End If

            Else
                MessageBox.Show("Unable to login using details provided, try again", "Invalid user login", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the first-install check only after the window is shown, so the whole Load sequence has
    ''' already run with the settings as they were.
    ''' </summary>
    Private Sub frmMDI_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        CheckIfNewInstall()
    End Sub

    ''' <summary>
    ''' Download progress is shown as a percentage of the current file. For example, progress 45 for
    ''' a.mp3 gives "Downloading a.mp3 45%", and the total is not shown.
    ''' </summary>
    Private Sub _contentUpdate_DownloadingFile(filename As String, progress As Integer, total As Integer) Handles _contentUpdate.DownloadingFile
        If Me.InvokeRequired Then
            Dim myDelegate As New UpdateProgressMessage(AddressOf _contentUpdate_DownloadingFile)
            Invoke(myDelegate, filename, progress, total)
        Else
            UpdaterStatus.Text = String.Format("Downloading {0} {1}%", filename, progress)
        End If
    End Sub
End Class
