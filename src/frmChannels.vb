Public Class frmChannels

    ''' <summary>
    ''' Media/Zone Player Padding, this makes the players appear evenly distanced between themselves
    ''' </summary>
    ''' <remarks></remarks>
    Const ZonePlayerPadding As Integer = 1

    ''' <summary>
    ''' Logger for this form
    ''' </summary>
    ''' <remarks></remarks>
    Dim Logger As NLog.Logger = NLog.LogManager.GetLogger("Zone Player Form")


    Public Sub Insert_Commercial_To_Top(ByVal zoneId As Guid, audioFilename As String)
        ' This and the other lookups cast every control in FlowPanel1 to ZonePlayer, so the panel
        ' must hold only zone players or the loop throws.
        ' Guid.Empty, as the folder import passes, inserts it into every zone.
        For Each zonePlayer As Zone_Player.ZonePlayer In FlowPanel1.Controls
            If zoneId.Equals(Guid.Empty) OrElse zonePlayer.ZoneId.Equals(zoneId) Then
                Dim commercial As CommercialMessage = NonMusicItems.Select_Message(audioFilename)
                zonePlayer.Insert_Message_Into_Playlist(commercial)
            End If
        Next
    End Sub

    Public Function Remove_Commercial_From_Players(audioFilename As String) As Boolean
        'Remove the commercial from all the playlists
        For Each zonePlayer As Zone_Player.ZonePlayer In FlowPanel1.Controls
            zonePlayer.Remove_Message_From_Players(audioFilename)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns Nothing when no player has this zone.
    ''' </summary>
    Function API_Current_Playing(zoneId As Guid) As Server.Models.NowPlaying
        For Each zonePlayer As Zone_Player.ZonePlayer In FlowPanel1.Controls
            If zonePlayer.ZoneId.Equals(zoneId) Then
                Return zonePlayer.CurrentPlayingItem
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' If no player has this zone, the function falls through and returns its default of False.
    ''' </summary>
    Function Fade_Player_Seconds(zoneId As Guid, seconds As Double) As Boolean
        For Each zonePlayer As Zone_Player.ZonePlayer In FlowPanel1.Controls
            If zonePlayer.ZoneId.Equals(zoneId) Then
                Return zonePlayer.DuckPlayerMasterOutput(seconds)
            End If
        Next
    End Function

    ''' <summary>
    ''' Only the first player with the zone is stopped, and False means no player matched.
    ''' </summary>
    Function Stop_Player(zoneId As Guid) As Boolean
        For Each zonePlayer As Zone_Player.ZonePlayer In FlowPanel1.Controls
            If zonePlayer.ZoneId.Equals(zoneId) Then
                zonePlayer.API_StopPlayer()
                Return True
            End If
        Next
        Return False
    End Function
    Function Start_Player(zoneId As Guid) As Boolean
        For Each zonePlayer As Zone_Player.ZonePlayer In FlowPanel1.Controls
            If zonePlayer.ZoneId.Equals(zoneId) Then
                zonePlayer.API_StartPlayer()
                Return True
            End If
        Next
        Return False
    End Function
    Function Next_Player(zoneId As Guid) As Boolean
        For Each zonePlayer As Zone_Player.ZonePlayer In FlowPanel1.Controls
            If zonePlayer.ZoneId.Equals(zoneId) Then
                zonePlayer.API_Next()
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Fades all of the audio output from player objects in the current mms
    ''' </summary>
    ''' <remarks>Used to fade the players, mainly for the mic function</remarks>
    Public Sub fadePlayers(bFadeOut As Boolean, IncludedZones As List(Of Guid))

        'loop through each player and fade as appropriate
        For Each chPlayer As Zone_Player.ZonePlayer In FlowPanel1.Controls

            ''If in included zones then fade output
            If IncludedZones.Contains(chPlayer.ZoneId) Then
                chPlayer.FadePlayer(bFadeOut)
            End If

        Next

    End Sub
    Private Sub createPlayerObjects()

        FlowPanel1.SuspendLayout()

        ' This size is only a placeholder until the Layout handler resizes the player.
        Dim PlayerSize As New System.Drawing.Size(100, 100)

        'Get the workstationId associated with this computer
        Dim workstationId As Guid = Database.machinesDb.Select_Workstation_Id(Machine_Configuration.Machine_Name)

        'Check a valid workstation was found
        If Not workstationId.Equals(Guid.Empty) Then

            'Get the audio path zones associated with the workstation
            Dim workstationZones As List(Of PlayerSettings) = Database.zonesDb.Select_Workstation_Zones(workstationId)

            'Loop through the zones
            Dim count As Integer = 0
            For Each zoneSettings As PlayerSettings In workstationZones

                'Create the control which plays the audio path and responds to remote procedure calls
                Dim player As New Zone_Player.ZonePlayer With {
                    .Size = PlayerSize,
                    .Location = New Point(0, 0),
                    .Name = "ZonePlayer" & count,
                    .ZoneId = zoneSettings.Id,
                    .TabIndex = count,
                    .Margin = New System.Windows.Forms.Padding(ZonePlayerPadding)}

                'Initialise the zone player values
                player.Init()

                'Add the control to the form
                FlowPanel1.Controls.Add(player)

                count += 1

                'Respect the license
                If count >= LicensedZoneCount Then
                    Exit For
                End If

            Next
        End If

        FlowPanel1.ResumeLayout()

        'Start the ASIO ports
        ASIO_Output.StartEnabledASIODevices()

    End Sub

    Private Sub frmChannels_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        ' When the main window closes, Mono disposes its MDI children (and so the players) before
        ' their FormClosed is raised.
        If IsDisposed Then Return

        ''close all the sub-players (through Dispose)
        BackgroundMusicSystem.Tools.DrawingControl.SuspendDrawing(FlowPanel1)

        ' Go backwards because disposing a control also removes it from FlowPanel1.Controls; a
        ' forward loop would skip every other player.
        For i As Integer = FlowPanel1.Controls.Count - 1 To 0 Step -1
            Dim ctrl As Zone_Player.ZonePlayer = TryCast(FlowPanel1.Controls.Item(i), Zone_Player.ZonePlayer)
            If Not ctrl Is Nothing Then
                'release the control object properly
                ctrl.Dispose()
            End If
        Next i
        BackgroundMusicSystem.Tools.DrawingControl.ResumeDrawing(FlowPanel1)

    End Sub

    Private Sub frmChannels_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The title shows the licensed count, which can be more than the number of players
        ' created.
        Me.Text = String.Format("Zone Players ({0})", LicensedZoneCount)

        Me.Invalidate()

        createPlayerObjects()
    End Sub

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Players are sized from LicensedZoneCount, not from how many were created, so fewer zones
    ''' than licensed leaves empty grid cells.
    ''' </summary>
    Private Sub FlowPanel1_Layout(sender As Object, e As LayoutEventArgs) Handles FlowPanel1.Layout

        ' Suspending here makes every player's resize apply as one batch instead of a fresh layout
        ' after each one.
        FlowPanel1.SuspendLayout()

        Dim pnlSize As Size = New System.Drawing.Size(10, 10)
        Dim pHeight, pWidth As Integer

        ' The 10 pixels are kept back from the client area. With the designer size of 957x742 and
        ' two zones, each player is Convert.ToInt32(947 / 2) = 474 wide, less 2 = 472.
        pHeight = FlowPanel1.ClientSize.Height - 10
        pWidth = FlowPanel1.ClientSize.Width - 10

        Select Case LicensedZoneCount
            Case 1
                ''''FULL SCREEN
                pnlSize.Height = pHeight
                pnlSize.Width = pWidth
            Case 2
                ' '2 Columns
                pnlSize.Height = pHeight
                pnlSize.Width = Convert.ToInt32(pWidth / 2)
            Case 3
                ' '3 Columns (Landscape)
                pnlSize.Height = pHeight
                pnlSize.Width = Convert.ToInt32(pWidth / 3)
            Case 4
                ''' 2 x 2
                pnlSize.Height = Convert.ToInt32(pHeight / 2)
                pnlSize.Width = Convert.ToInt32(pWidth / 2)
            Case 5
                '  '2 Rows, 3 Columns
                pnlSize.Height = Convert.ToInt32(pHeight / 2)
                pnlSize.Width = Convert.ToInt32(pWidth / 3)
            Case 6
                ' '2 Rows, 3 Columns
                pnlSize.Height = Convert.ToInt32(pHeight / 2)
                pnlSize.Width = Convert.ToInt32(pWidth / 3)
            Case 12
                'restaurant
                pnlSize.Height = Convert.ToInt32(pHeight / 2)
                pnlSize.Width = Convert.ToInt32(pWidth / 6)
            ' Three rows by two columns shows six players at a time; the panel's AutoScroll
            ' reaches the rest.
            Case 16
                '3 rows x 2 columns
                pnlSize.Height = Convert.ToInt32(pHeight / 3)
                pnlSize.Width = Convert.ToInt32(pWidth / 2)
            Case 30
                '  '2 rows, 3 columns
                pnlSize.Height = Convert.ToInt32(pHeight / 2)
                pnlSize.Width = Convert.ToInt32(pWidth / 3)
            ' Counts without a grid of their own get a fixed 293x258 player, 291x256 after the
            ' margin.
            Case Else
                ' static default size 
                pnlSize.Height = 258
                pnlSize.Width = 293
        End Select

        ' The 2 pixels leave room for the 1 pixel margin on each side of every player, so cells
        ' line up evenly.
        pnlSize.Width = pnlSize.Width - 2
        pnlSize.Height = pnlSize.Height - 2

        ' set all the zones to the correct size
        For Each ctrl As Control In FlowPanel1.Controls
            ctrl.Size = pnlSize
        Next

        FlowPanel1.ResumeLayout()

    End Sub

End Class
