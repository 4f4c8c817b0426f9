Namespace My
Partial Class MyApplication
    ''' <summary>
    ''' start up tasks which happen before the main window is displayed
    ''' </summary>
    ''' <param name="sender">not used</param>
    ''' <param name="e">we can use e if there is a need to quit the application before MainWindow is shown</param>
    Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
        Dim logStartup As NLog.Logger = NLog.LogManager.GetLogger("Application Startup")

        logStartup.Info("---------------------------------------------------------------------------------------------------")
        logStartup.Info("  ")
        logStartup.Info("  ")
        logStartup.Info(" _______  __   __  _______ ")
        logStartup.Info(" |  _    ||  |_|  ||       |")
        logStartup.Info(" | |_|   ||       ||  _____|")
        logStartup.Info(" |       ||       || |_____ ")
        logStartup.Info(" |  _   | |       ||_____  |")
        logStartup.Info(" | |_|   || ||_|| | _____| |")
        logStartup.Info(" |_______||_|   |_||_______|")
        logStartup.Info("   ")
        logStartup.Info("   ")
        ' Version 3.5, revision 1234 is logged as "v3.05.001234". The build number is not shown.
        logStartup.Info("     Version:           " & $"v{My.Application.Info.Version.Major}.{My.Application.Info.Version.Minor:00}.{My.Application.Info.Version.Revision:000000}")
        logStartup.Info("     Operating System:  " & My.Computer.Info.OSFullName)
        logStartup.Info("     OS Version:        " & My.Computer.Info.OSVersion)
        logStartup.Info("     OS Platform:       " & GetOSArchitecture())
        logStartup.Info("     .NET version:      " & Environment.Version.ToString())


        Try

            ' Code to automatically upgrade settings when the assembly version
            ' changes.  Note this must be done here, in the Startup event handler,
            ' as otherwise MySettings does not exist.

            Dim assemblyVersion As String = System.Reflection.Assembly.GetExecutingAssembly().GetName.Version.ToString()

            ' The first run of a new build copies the previous version's settings forward. Saving
            ' straight away means this is not repeated if the program fails before exit.
            If My.Settings.ApplicationVersion <> assemblyVersion Then
                logStartup.Info("Upgrading application settings as this is the first run of a new software assembly version")
                My.Settings.Upgrade()
                My.Settings.ApplicationVersion = assemblyVersion   ' this is the NEW build number which maps to the current assembly version
                My.Settings.Save()
                logStartup.Info("Upgrade complete")
            End If

        Catch ex As Exception
            ' A failed settings upgrade is only logged, and startup carries on.
            logStartup.Error(ex)
        End Try


        ' check the SQL connection string can be opened to a database server
        If Not Database.CheckConnection.CanConnect(False) Then
            ' cannot connect, so we need to configure a connection string before we can start
            CloseSplashScreen()

            ' cant connect to the SQL.
            If MessageBox.Show(My.Resources.Languages.MyApplication_MyApplication_Startup_Unable_to_connect_to_the_SQL_database__click_Yes_to_configure_connection_string, My.Resources.Languages.MyApplication_MyApplication_Startup_Unable_to_connect, MessageBoxButtons.YesNo, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Yes Then
                ' The connection is not checked again after configuring, and startup moves on to
                ' the licence check.
                Database.ConfigManager.InitialCheck.CheckDbIsConfigured(True)
            Else
                ' quit the application
                e.Cancel = True
                Return
            End If

        End If

        ' does the user have a current license?
        If Not modLicenseSystem.IsLicenseValid() Then
            ' Closed first so the licence dialog is not hidden behind the splash screen.
            CloseSplashScreen()
            If Not modLicenseSystem.CheckLicenseKey() Then
                e.Cancel = True
                Return
            Else

                ' this IS A NEW license...
                ' so - its zones are set up by frmMDI_Load, once the schema exists and this workstation is registered.


            End If
        End If
        ' This runs on every start, even when the licence was already valid or a new key was just
        ' accepted above; a failed check still cancels startup.
        If Not modLicenseSystem.CheckLicenseKey() Then
            e.Cancel = True
            Return
        End If


        ' check the database is fully upgraded
        Dim Upgrade As New Database.CheckUpgrade
        Upgrade.ConnectionString = My.Settings.Database_Connection_String
        ' Upgrade scripts are read from beside the executable, not from the working directory.
        Upgrade.UpdateDirectory = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sqlschema")
        Try
            Upgrade.UpgradeDatabase()
        Catch ex As Exception
            ' A failed schema upgrade stops the start, as the program can't run on a schema it
            ' doesn't have.
            logStartup.Error(ex)
            CloseSplashScreen()
            MessageBox.Show(ex.Message, "Database upgrade", MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
            Return
        End Try


        If modLicenseSystem.Get_HotSpareFlag() Then
            Dim ArgsList As String() = CommandLineHelper.CreateArgs(Environment.CommandLine)
            ' Two entries mean the program path plus a single argument, taken as the name of the
            ' workstation whose role this machine inherits.
            If ArgsList.Count() = 2 Then
                ' application is in HOTSPARE run-time mode

                'are we too slow to close the splash screen?
                CloseSplashScreen()

                logStartup.Debug("This machine is assuming the role of the machine {0}", ArgsList(1))
                Machine_Configuration.Machine_Name = ArgsList(1)
                If Machine_Configuration.Machine_Name.Contains("""") Then
                    ' remove quotes from name, saves us having to deal with this later
                    Machine_Configuration.Machine_Name = Machine_Configuration.Machine_Name.Replace("""", String.Empty)
                End If

                If MessageBox.Show(String.Format("Would you like to launch this machine to inherit the settings of workstation '{0}'?", Machine_Configuration.Machine_Name), "Hotspare mode", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.No Then
                    e.Cancel = True
                    Return
                End If


            Else
                'are we too slow to close the splash screen?
                CloseSplashScreen()

                If MessageBox.Show($"This machine is has a hot-spare license key enabled.  {Environment.NewLine}You have not supplied the correct parameters to launch the application.  Click cancel to launch the license dialog", "Hotspare inactive", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation) = DialogResult.Cancel Then
                    Using dlg As New DialogLicense
                        dlg.ShowDialog()
                    End Using
                End If
                ' Startup is cancelled whatever button was pressed, so a hot-spare licence never
                ' starts without a workstation name.
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub CloseSplashScreen()
        ' the splash screen may already have been closed by an earlier step
        If Me.SplashScreen Is Nothing OrElse Me.SplashScreen.IsDisposed Then Return

        ' close the startup splash screen
        Me.SplashScreen.Invoke(New MethodInvoker(
                Sub()
                    ' Closing and disposing here makes later calls return early on the IsDisposed
                    ' check. Invoke is used because the splash screen runs on its own thread.
                    Me.SplashScreen.Close()
                    Me.SplashScreen.Dispose()
                End Sub
            ))
    End Sub

    Private Sub MyApplication_UnhandledException(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
        Dim logApplication = NLog.LogManager.GetLogger("UnhandledException")

        logApplication.Fatal("BMS encountered an unhandled exception")
        logApplication.Fatal(e.Exception)

        ' Keeps the program running after the error is logged, instead of the framework's default
        ' of closing it.
        e.ExitApplication = False
    End Sub
End Class
End Namespace
