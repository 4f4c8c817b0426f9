<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetListEditor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetListEditor))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.iGridSets = New TenTec.Windows.iGridLib.iGrid()
        Me.TabChannelSettings = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.iGridResults = New TenTec.Windows.iGridLib.iGrid()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.FlowLayoutPanelSettings = New System.Windows.Forms.FlowLayoutPanel()
        Me.CharacteristicSettings1 = New CharacteristicSettings()
        Me.CharacteristicSettings2 = New CharacteristicSettings()
        Me.CharacteristicSettings3 = New CharacteristicSettings()
        Me.CharacteristicSettings4 = New CharacteristicSettings()
        Me.UltraCheckEditorSeasonal = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraCheckEditorTime = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraCheckEditorDay = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.GroupBoxYesterdayRules = New System.Windows.Forms.GroupBox()
        Me.YesterdaySongMinutes = New Infragistics.Win.UltraWinEditors.UltraTrackBar()
        Me.YesterdayArtistMinutes = New Infragistics.Win.UltraWinEditors.UltraTrackBar()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.RuleYesterdaySongActive = New System.Windows.Forms.CheckBox()
        Me.RuleYesterdayArtistActive = New System.Windows.Forms.CheckBox()
        Me.GroupBoxLastPlaySongRules = New System.Windows.Forms.GroupBox()
        Me.LastPlayDaysMinutes = New Infragistics.Win.UltraWinEditors.UltraTrackBar()
        Me.LastPlayDays = New Infragistics.Win.UltraWinEditors.UltraTrackBar()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RuleLastPlaySongActive = New System.Windows.Forms.CheckBox()
        Me.ButtonSaveChannel = New System.Windows.Forms.Button()
        Me.imageListButtons = New System.Windows.Forms.ImageList(Me.components)
        Me.IGrid1DefaultCellStyle = New TenTec.Windows.iGridLib.iGCellStyle(True)
        Me.IGrid1DefaultColHdrStyle = New TenTec.Windows.iGridLib.iGColHdrStyle(True)
        Me.IGrid1RowTextColCellStyle = New TenTec.Windows.iGridLib.iGCellStyle(True)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButtonAddChannel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonRemoveChannel = New System.Windows.Forms.ToolStripButton()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.iGridSets, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabChannelSettings.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.iGridResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage1.SuspendLayout()
        Me.FlowLayoutPanelSettings.SuspendLayout()
        CType(Me.UltraCheckEditorSeasonal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCheckEditorTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCheckEditorDay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxYesterdayRules.SuspendLayout()
        CType(Me.YesterdaySongMinutes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YesterdayArtistMinutes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxLastPlaySongRules.SuspendLayout()
        CType(Me.LastPlayDaysMinutes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LastPlayDays, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip3.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 31)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.iGridSets)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TabChannelSettings)
        Me.SplitContainer1.Size = New System.Drawing.Size(1028, 675)
        Me.SplitContainer1.SplitterDistance = 337
        Me.SplitContainer1.TabIndex = 1
        '
        'iGridSets
        '
        Me.iGridSets.Dock = System.Windows.Forms.DockStyle.Fill
        Me.iGridSets.Location = New System.Drawing.Point(0, 0)
        Me.iGridSets.Name = "iGridSets"
        Me.iGridSets.Size = New System.Drawing.Size(337, 675)
        Me.iGridSets.TabIndex = 7
        '
        'TabChannelSettings
        '
        Me.TabChannelSettings.Controls.Add(Me.TabPage2)
        Me.TabChannelSettings.Controls.Add(Me.TabPage1)
        Me.TabChannelSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabChannelSettings.Location = New System.Drawing.Point(0, 0)
        Me.TabChannelSettings.Name = "TabChannelSettings"
        Me.TabChannelSettings.SelectedIndex = 0
        Me.TabChannelSettings.Size = New System.Drawing.Size(687, 675)
        Me.TabChannelSettings.TabIndex = 56
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.iGridResults)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(679, 649)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Channel Song List"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'iGridResults
        '
        Me.iGridResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.iGridResults.Location = New System.Drawing.Point(3, 3)
        Me.iGridResults.Name = "iGridResults"
        Me.iGridResults.Size = New System.Drawing.Size(673, 643)
        Me.iGridResults.TabIndex = 8
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.FlowLayoutPanelSettings)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(679, 649)
        Me.TabPage1.TabIndex = 2
        Me.TabPage1.Text = "Channel Settings"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'FlowLayoutPanelSettings
        '
        Me.FlowLayoutPanelSettings.AutoScroll = True
        Me.FlowLayoutPanelSettings.Controls.Add(Me.CharacteristicSettings1)
        Me.FlowLayoutPanelSettings.Controls.Add(Me.CharacteristicSettings2)
        Me.FlowLayoutPanelSettings.Controls.Add(Me.CharacteristicSettings3)
        Me.FlowLayoutPanelSettings.Controls.Add(Me.CharacteristicSettings4)
        Me.FlowLayoutPanelSettings.Controls.Add(Me.UltraCheckEditorSeasonal)
        Me.FlowLayoutPanelSettings.Controls.Add(Me.UltraCheckEditorTime)
        Me.FlowLayoutPanelSettings.Controls.Add(Me.UltraCheckEditorDay)
        Me.FlowLayoutPanelSettings.Controls.Add(Me.GroupBoxYesterdayRules)
        Me.FlowLayoutPanelSettings.Controls.Add(Me.GroupBoxLastPlaySongRules)
        Me.FlowLayoutPanelSettings.Controls.Add(Me.ButtonSaveChannel)
        Me.FlowLayoutPanelSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanelSettings.Location = New System.Drawing.Point(3, 3)
        Me.FlowLayoutPanelSettings.Name = "FlowLayoutPanelSettings"
        Me.FlowLayoutPanelSettings.Size = New System.Drawing.Size(673, 643)
        Me.FlowLayoutPanelSettings.TabIndex = 0
        '
        'CharacteristicSettings1
        '
        Me.CharacteristicSettings1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CharacteristicSettings1.Breakable = False
        Me.CharacteristicSettings1.Location = New System.Drawing.Point(3, 3)
        Me.CharacteristicSettings1.MaxSequence = 0
        Me.CharacteristicSettings1.Name = "CharacteristicSettings1"
        Me.CharacteristicSettings1.Size = New System.Drawing.Size(250, 63)
        Me.CharacteristicSettings1.TabIndex = 0
        '
        'CharacteristicSettings2
        '
        Me.CharacteristicSettings2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CharacteristicSettings2.Breakable = False
        Me.CharacteristicSettings2.Location = New System.Drawing.Point(259, 3)
        Me.CharacteristicSettings2.MaxSequence = 0
        Me.CharacteristicSettings2.Name = "CharacteristicSettings2"
        Me.CharacteristicSettings2.Size = New System.Drawing.Size(250, 63)
        Me.CharacteristicSettings2.TabIndex = 1
        '
        'CharacteristicSettings3
        '
        Me.CharacteristicSettings3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CharacteristicSettings3.Breakable = False
        Me.CharacteristicSettings3.Location = New System.Drawing.Point(3, 72)
        Me.CharacteristicSettings3.MaxSequence = 0
        Me.CharacteristicSettings3.Name = "CharacteristicSettings3"
        Me.CharacteristicSettings3.Size = New System.Drawing.Size(250, 63)
        Me.CharacteristicSettings3.TabIndex = 2
        '
        'CharacteristicSettings4
        '
        Me.CharacteristicSettings4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CharacteristicSettings4.Breakable = False
        Me.FlowLayoutPanelSettings.SetFlowBreak(Me.CharacteristicSettings4, True)
        Me.CharacteristicSettings4.Location = New System.Drawing.Point(259, 72)
        Me.CharacteristicSettings4.MaxSequence = 0
        Me.CharacteristicSettings4.Name = "CharacteristicSettings4"
        Me.CharacteristicSettings4.Size = New System.Drawing.Size(250, 63)
        Me.CharacteristicSettings4.TabIndex = 3
        '
        'UltraCheckEditorSeasonal
        '
        Me.UltraCheckEditorSeasonal.Location = New System.Drawing.Point(3, 141)
        Me.UltraCheckEditorSeasonal.Name = "UltraCheckEditorSeasonal"
        Me.UltraCheckEditorSeasonal.Size = New System.Drawing.Size(146, 20)
        Me.UltraCheckEditorSeasonal.TabIndex = 4
        Me.UltraCheckEditorSeasonal.Text = "Seasonal Restrictions"
        '
        'UltraCheckEditorTime
        '
        Me.UltraCheckEditorTime.Location = New System.Drawing.Point(155, 141)
        Me.UltraCheckEditorTime.Name = "UltraCheckEditorTime"
        Me.UltraCheckEditorTime.Size = New System.Drawing.Size(168, 20)
        Me.UltraCheckEditorTime.TabIndex = 5
        Me.UltraCheckEditorTime.Text = "Time-of-day Restrictions"
        '
        'UltraCheckEditorDay
        '
        Me.FlowLayoutPanelSettings.SetFlowBreak(Me.UltraCheckEditorDay, True)
        Me.UltraCheckEditorDay.Location = New System.Drawing.Point(329, 141)
        Me.UltraCheckEditorDay.Name = "UltraCheckEditorDay"
        Me.UltraCheckEditorDay.Size = New System.Drawing.Size(180, 20)
        Me.UltraCheckEditorDay.TabIndex = 6
        Me.UltraCheckEditorDay.Text = "Day-of-week Restrictions"
        '
        'GroupBoxYesterdayRules
        '
        Me.GroupBoxYesterdayRules.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.GroupBoxYesterdayRules.Controls.Add(Me.YesterdaySongMinutes)
        Me.GroupBoxYesterdayRules.Controls.Add(Me.YesterdayArtistMinutes)
        Me.GroupBoxYesterdayRules.Controls.Add(Me.Label4)
        Me.GroupBoxYesterdayRules.Controls.Add(Me.Label3)
        Me.GroupBoxYesterdayRules.Controls.Add(Me.RuleYesterdaySongActive)
        Me.GroupBoxYesterdayRules.Controls.Add(Me.RuleYesterdayArtistActive)
        Me.FlowLayoutPanelSettings.SetFlowBreak(Me.GroupBoxYesterdayRules, True)
        Me.GroupBoxYesterdayRules.Location = New System.Drawing.Point(8, 171)
        Me.GroupBoxYesterdayRules.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.GroupBoxYesterdayRules.Name = "GroupBoxYesterdayRules"
        Me.GroupBoxYesterdayRules.Padding = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.GroupBoxYesterdayRules.Size = New System.Drawing.Size(501, 170)
        Me.GroupBoxYesterdayRules.TabIndex = 85
        Me.GroupBoxYesterdayRules.TabStop = False
        Me.GroupBoxYesterdayRules.Text = "Yesterday Rules"
        '
        'YesterdaySongMinutes
        '
        Me.YesterdaySongMinutes.LargeChange = 60
        Me.YesterdaySongMinutes.Location = New System.Drawing.Point(147, 123)
        Me.YesterdaySongMinutes.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.YesterdaySongMinutes.MaxValue = 360
        Me.YesterdaySongMinutes.MinValue = 10
        Me.YesterdaySongMinutes.Name = "YesterdaySongMinutes"
        Me.YesterdaySongMinutes.Size = New System.Drawing.Size(338, 31)
        Me.YesterdaySongMinutes.TabIndex = 89
        Me.YesterdaySongMinutes.TickmarkSettingsMajor.Frequency = 10
        Me.YesterdaySongMinutes.TickmarkSettingsMajor.Visible = Infragistics.Win.DefaultableBoolean.[True]
        Me.YesterdaySongMinutes.TickmarkSettingsMinor.Visible = Infragistics.Win.DefaultableBoolean.[False]
        Me.YesterdaySongMinutes.Value = 10
        Me.YesterdaySongMinutes.ValueObject = 10
        '
        'YesterdayArtistMinutes
        '
        Me.YesterdayArtistMinutes.LargeChange = 60
        Me.YesterdayArtistMinutes.Location = New System.Drawing.Point(147, 48)
        Me.YesterdayArtistMinutes.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.YesterdayArtistMinutes.MaxValue = 360
        Me.YesterdayArtistMinutes.MinValue = 10
        Me.YesterdayArtistMinutes.Name = "YesterdayArtistMinutes"
        Me.YesterdayArtistMinutes.Size = New System.Drawing.Size(338, 31)
        Me.YesterdayArtistMinutes.TabIndex = 88
        Me.YesterdayArtistMinutes.TickmarkSettingsMajor.Frequency = 10
        Me.YesterdayArtistMinutes.TickmarkSettingsMajor.Visible = Infragistics.Win.DefaultableBoolean.[True]
        Me.YesterdayArtistMinutes.TickmarkSettingsMinor.Visible = Infragistics.Win.DefaultableBoolean.[False]
        Me.YesterdayArtistMinutes.Value = 10
        Me.YesterdayArtistMinutes.ValueObject = 10
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(144, 103)
        Me.Label4.Margin = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(188, 13)
        Me.Label4.TabIndex = 86
        Me.Label4.Text = "Preferred minutes either side to protect"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(144, 28)
        Me.Label3.Margin = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(188, 13)
        Me.Label3.TabIndex = 85
        Me.Label3.Text = "Preferred minutes either side to protect"
        '
        'RuleYesterdaySongActive
        '
        Me.RuleYesterdaySongActive.AutoSize = True
        Me.RuleYesterdaySongActive.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.RuleYesterdaySongActive.Location = New System.Drawing.Point(16, 123)
        Me.RuleYesterdaySongActive.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.RuleYesterdaySongActive.Name = "RuleYesterdaySongActive"
        Me.RuleYesterdaySongActive.Size = New System.Drawing.Size(101, 17)
        Me.RuleYesterdaySongActive.TabIndex = 83
        Me.RuleYesterdaySongActive.Text = "Yesterday Song"
        Me.RuleYesterdaySongActive.UseVisualStyleBackColor = True
        '
        'RuleYesterdayArtistActive
        '
        Me.RuleYesterdayArtistActive.AutoSize = True
        Me.RuleYesterdayArtistActive.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.RuleYesterdayArtistActive.Location = New System.Drawing.Point(16, 45)
        Me.RuleYesterdayArtistActive.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.RuleYesterdayArtistActive.Name = "RuleYesterdayArtistActive"
        Me.RuleYesterdayArtistActive.Size = New System.Drawing.Size(99, 17)
        Me.RuleYesterdayArtistActive.TabIndex = 82
        Me.RuleYesterdayArtistActive.Text = "Yesterday Artist"
        Me.RuleYesterdayArtistActive.UseVisualStyleBackColor = True
        '
        'GroupBoxLastPlaySongRules
        '
        Me.GroupBoxLastPlaySongRules.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxLastPlaySongRules.Controls.Add(Me.LastPlayDaysMinutes)
        Me.GroupBoxLastPlaySongRules.Controls.Add(Me.LastPlayDays)
        Me.GroupBoxLastPlaySongRules.Controls.Add(Me.Label2)
        Me.GroupBoxLastPlaySongRules.Controls.Add(Me.Label1)
        Me.GroupBoxLastPlaySongRules.Controls.Add(Me.RuleLastPlaySongActive)
        Me.FlowLayoutPanelSettings.SetFlowBreak(Me.GroupBoxLastPlaySongRules, True)
        Me.GroupBoxLastPlaySongRules.Location = New System.Drawing.Point(8, 355)
        Me.GroupBoxLastPlaySongRules.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.GroupBoxLastPlaySongRules.Name = "GroupBoxLastPlaySongRules"
        Me.GroupBoxLastPlaySongRules.Padding = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.GroupBoxLastPlaySongRules.Size = New System.Drawing.Size(499, 208)
        Me.GroupBoxLastPlaySongRules.TabIndex = 84
        Me.GroupBoxLastPlaySongRules.TabStop = False
        Me.GroupBoxLastPlaySongRules.Text = "Last Play Song Rule"
        '
        'LastPlayDaysMinutes
        '
        Me.LastPlayDaysMinutes.LargeChange = 7
        Me.LastPlayDaysMinutes.Location = New System.Drawing.Point(147, 155)
        Me.LastPlayDaysMinutes.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.LastPlayDaysMinutes.MaxValue = 1440
        Me.LastPlayDaysMinutes.Name = "LastPlayDaysMinutes"
        Me.LastPlayDaysMinutes.Size = New System.Drawing.Size(336, 31)
        Me.LastPlayDaysMinutes.TabIndex = 91
        Me.LastPlayDaysMinutes.TickmarkSettingsMajor.Frequency = 60
        Me.LastPlayDaysMinutes.TickmarkSettingsMajor.Visible = Infragistics.Win.DefaultableBoolean.[True]
        Me.LastPlayDaysMinutes.TickmarkSettingsMinor.Visible = Infragistics.Win.DefaultableBoolean.[False]
        Me.LastPlayDaysMinutes.Value = 10
        Me.LastPlayDaysMinutes.ValueObject = 10
        '
        'LastPlayDays
        '
        Me.LastPlayDays.LargeChange = 7
        Me.LastPlayDays.Location = New System.Drawing.Point(147, 54)
        Me.LastPlayDays.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.LastPlayDays.MaxValue = 28
        Me.LastPlayDays.MinValue = 1
        Me.LastPlayDays.Name = "LastPlayDays"
        Me.LastPlayDays.Size = New System.Drawing.Size(336, 31)
        Me.LastPlayDays.TabIndex = 90
        Me.LastPlayDays.TickmarkSettingsMajor.Frequency = 10
        Me.LastPlayDays.TickmarkSettingsMajor.Visible = Infragistics.Win.DefaultableBoolean.[True]
        Me.LastPlayDays.TickmarkSettingsMinor.Visible = Infragistics.Win.DefaultableBoolean.[False]
        Me.LastPlayDays.Value = 10
        Me.LastPlayDays.ValueObject = 10
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(144, 109)
        Me.Label2.Margin = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(235, 26)
        Me.Label2.TabIndex = 84
        Me.Label2.Text = "Preferred minutes either side to protect on day 1 " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(this taper" &
    "s off on subsequent days)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(144, 34)
        Me.Label1.Margin = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(106, 13)
        Me.Label1.TabIndex = 82
        Me.Label1.Text = "Days back to protect"
        '
        'RuleLastPlaySongActive
        '
        Me.RuleLastPlaySongActive.AutoSize = True
        Me.RuleLastPlaySongActive.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.RuleLastPlaySongActive.Location = New System.Drawing.Point(30, 54)
        Me.RuleLastPlaySongActive.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.RuleLastPlaySongActive.Name = "RuleLastPlaySongActive"
        Me.RuleLastPlaySongActive.Size = New System.Drawing.Size(62, 17)
        Me.RuleLastPlaySongActive.TabIndex = 81
        Me.RuleLastPlaySongActive.Text = "Active?"
        Me.RuleLastPlaySongActive.UseVisualStyleBackColor = True
        '
        'ButtonSaveChannel
        '
        Me.ButtonSaveChannel.Location = New System.Drawing.Point(3, 573)
        Me.ButtonSaveChannel.Name = "ButtonSaveChannel"
        Me.ButtonSaveChannel.Size = New System.Drawing.Size(146, 23)
        Me.ButtonSaveChannel.TabIndex = 86
        Me.ButtonSaveChannel.Text = "Save Channel Settings"
        Me.ButtonSaveChannel.UseVisualStyleBackColor = True
        '
        'imageListButtons
        '
        Me.imageListButtons.ImageStream = CType(resources.GetObject("imageListButtons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageListButtons.TransparentColor = System.Drawing.Color.Transparent
        Me.imageListButtons.Images.SetKeyName(0, "Minus (2).ico")
        Me.imageListButtons.Images.SetKeyName(1, "Plus (2).ico")
        Me.imageListButtons.Images.SetKeyName(2, "SaveStandard32.png")
        '
        'ToolTip1
        '
        Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        '
        'ToolStrip3
        '
        Me.ToolStrip3.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ToolStrip3.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonAddChannel, Me.ToolStripButtonRemoveChannel})
        Me.ToolStrip3.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolStrip3.Size = New System.Drawing.Size(1028, 31)
        Me.ToolStrip3.TabIndex = 18
        Me.ToolStrip3.Text = "ToolStrip3"
        '
        'ToolStripButtonAddChannel
        '
        Me.ToolStripButtonAddChannel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonAddChannel.Image = My.Resources.Resources.PlusButton
        Me.ToolStripButtonAddChannel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonAddChannel.Name = "ToolStripButtonAddChannel"
        Me.ToolStripButtonAddChannel.Size = New System.Drawing.Size(28, 28)
        Me.ToolStripButtonAddChannel.Text = "Add new mixin"
        '
        'ToolStripButtonRemoveChannel
        '
        Me.ToolStripButtonRemoveChannel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonRemoveChannel.Image = My.Resources.Resources.DeleteCrossIcon
        Me.ToolStripButtonRemoveChannel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonRemoveChannel.Name = "ToolStripButtonRemoveChannel"
        Me.ToolStripButtonRemoveChannel.Size = New System.Drawing.Size(28, 28)
        Me.ToolStripButtonRemoveChannel.Text = "Remove mixin"
        '
        'frmSetListEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1028, 706)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.ToolStrip3)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSetListEditor"
        Me.Text = "Channel List Editor"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.iGridSets, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabChannelSettings.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        CType(Me.iGridResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage1.ResumeLayout(False)
        Me.FlowLayoutPanelSettings.ResumeLayout(False)
        CType(Me.UltraCheckEditorSeasonal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCheckEditorTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCheckEditorDay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxYesterdayRules.ResumeLayout(False)
        Me.GroupBoxYesterdayRules.PerformLayout()
        CType(Me.YesterdaySongMinutes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YesterdayArtistMinutes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxLastPlaySongRules.ResumeLayout(False)
        Me.GroupBoxLastPlaySongRules.PerformLayout()
        CType(Me.LastPlayDaysMinutes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LastPlayDays, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents imageListButtons As System.Windows.Forms.ImageList
    Friend WithEvents IGrid1DefaultCellStyle As TenTec.Windows.iGridLib.iGCellStyle
    Friend WithEvents IGrid1DefaultColHdrStyle As TenTec.Windows.iGridLib.iGColHdrStyle
    Friend WithEvents IGrid1RowTextColCellStyle As TenTec.Windows.iGridLib.iGCellStyle
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TabChannelSettings As System.Windows.Forms.TabControl
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Private WithEvents iGridSets As TenTec.Windows.iGridLib.iGrid
    Private WithEvents iGridResults As TenTec.Windows.iGridLib.iGrid
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents FlowLayoutPanelSettings As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents CharacteristicSettings1 As CharacteristicSettings
    Friend WithEvents CharacteristicSettings2 As CharacteristicSettings
    Friend WithEvents CharacteristicSettings3 As CharacteristicSettings
    Friend WithEvents CharacteristicSettings4 As CharacteristicSettings
    Friend WithEvents UltraCheckEditorSeasonal As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraCheckEditorTime As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraCheckEditorDay As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents GroupBoxYesterdayRules As System.Windows.Forms.GroupBox
    Friend WithEvents YesterdaySongMinutes As Infragistics.Win.UltraWinEditors.UltraTrackBar
    Friend WithEvents YesterdayArtistMinutes As Infragistics.Win.UltraWinEditors.UltraTrackBar
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents RuleYesterdaySongActive As System.Windows.Forms.CheckBox
    Friend WithEvents RuleYesterdayArtistActive As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBoxLastPlaySongRules As System.Windows.Forms.GroupBox
    Friend WithEvents LastPlayDaysMinutes As Infragistics.Win.UltraWinEditors.UltraTrackBar
    Friend WithEvents LastPlayDays As Infragistics.Win.UltraWinEditors.UltraTrackBar
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RuleLastPlaySongActive As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonSaveChannel As System.Windows.Forms.Button
    Friend WithEvents ToolStrip3 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButtonAddChannel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonRemoveChannel As System.Windows.Forms.ToolStripButton
End Class
