Namespace Zone_Player
Partial Class ZonePlayer
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ZonePlayer))
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim EditorButton1 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.lblSetTitle = New System.Windows.Forms.Label()
        Me.lblChannelInfo = New System.Windows.Forms.Label()
        Me.lblDownTime = New System.Windows.Forms.Label()
        Me.ProgressBarAudio = New Infragistics.Win.UltraWinProgressBar.UltraProgressBar()
        Me.PopupSetList = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.iGridSetList = New TenTec.Windows.iGridLib.iGrid()
        Me.tmrUpdateDisplay = New System.Windows.Forms.Timer(Me.components)
        Me.UltraPopupControlContainer1 = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.tmrSchedule = New System.Windows.Forms.Timer(Me.components)
        Me.tmrEnableButton = New System.Windows.Forms.Timer(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelManualChoice = New ComponentFactory.Krypton.Toolkit.KryptonPanel()
        Me.Button_ChangeUntilNextSchedule = New System.Windows.Forms.Button()
        Me.Button_60Minutes = New System.Windows.Forms.Button()
        Me.Button_30Minutes = New System.Windows.Forms.Button()
        Me.Button_15Minutes = New System.Windows.Forms.Button()
        Me.PopupTimeChooser = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.UltraPanelManualSelection = New Infragistics.Win.Misc.UltraPanel()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.Button15Minutes = New Infragistics.Win.Misc.UltraButton()
        Me.UltraDateTimeChannelEnd = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor()
        Me.LabelUntilDate = New System.Windows.Forms.Label()
        Me.Button30Minutes = New Infragistics.Win.Misc.UltraButton()
        Me.Button1Hour = New Infragistics.Win.Misc.UltraButton()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanelHeader = New System.Windows.Forms.TableLayoutPanel()
        Me.panelVUs = New System.Windows.Forms.Panel()
        Me.PeakMeterRight = New BackgroundMusicSystem.UI.PeakMeter()
        Me.PeakMeterLeft = New BackgroundMusicSystem.UI.PeakMeter()
        Me.LabelGain = New System.Windows.Forms.Label()
        Me.TableLayoutPanelControlButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.btnPlay = New Infragistics.Win.Misc.UltraButton()
        Me.btnNext = New Infragistics.Win.Misc.UltraButton()
        Me.btnStop = New Infragistics.Win.Misc.UltraButton()
        Me.btnSelectChannel = New Infragistics.Win.Misc.UltraButton()
        Me.IGridPlaylist = New TenTec.Windows.iGridLib.iGrid()
        Me.IGrid1DefaultCellStyle = New TenTec.Windows.iGridLib.iGCellStyle(True)
        Me.IGrid1DefaultColHdrStyle = New TenTec.Windows.iGridLib.iGColHdrStyle(True)
        Me.UltraProgressScheduling = New Infragistics.Win.UltraWinProgressBar.UltraProgressBar()
        Me.tmrReloadExactList = New System.Windows.Forms.Timer(Me.components)
        Me.tmrExactMessagePlayer = New System.Windows.Forms.Timer(Me.components)
        Me.tmrAGC = New System.Windows.Forms.Timer(Me.components)
        Me.IGrid1DefaultCellStyle2 = New TenTec.Windows.iGridLib.iGCellStyle(True)
        Me.IGrid1DefaultColHdrStyle2 = New TenTec.Windows.iGridLib.iGColHdrStyle(True)
        Me.IGrid1RowTextColCellStyle = New TenTec.Windows.iGridLib.iGCellStyle(True)
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelZoneName = New System.Windows.Forms.Label()
        Me.LabelSoundcardOutput = New System.Windows.Forms.Label()
        Me.LabelCurrentlyScheduled = New System.Windows.Forms.Label()
        CType(Me.iGridSetList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelManualChoice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelManualChoice.SuspendLayout()
        Me.UltraPanelManualSelection.ClientArea.SuspendLayout()
        Me.UltraPanelManualSelection.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        CType(Me.UltraDateTimeChannelEnd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanelHeader.SuspendLayout()
        Me.panelVUs.SuspendLayout()
        Me.TableLayoutPanelControlButtons.SuspendLayout()
        CType(Me.IGridPlaylist, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblSetTitle
        '
        Me.lblSetTitle.AutoEllipsis = True
        Me.lblSetTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSetTitle.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSetTitle.ForeColor = System.Drawing.Color.Lime
        Me.lblSetTitle.Location = New System.Drawing.Point(3, 20)
        Me.lblSetTitle.Name = "lblSetTitle"
        Me.lblSetTitle.Size = New System.Drawing.Size(302, 20)
        Me.lblSetTitle.TabIndex = 2
        Me.lblSetTitle.Text = "- No Schedule -"
        Me.lblSetTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblChannelInfo
        '
        Me.lblChannelInfo.AutoEllipsis = True
        Me.lblChannelInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblChannelInfo.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblChannelInfo.ForeColor = System.Drawing.Color.Lime
        Me.lblChannelInfo.Location = New System.Drawing.Point(3, 0)
        Me.lblChannelInfo.Name = "lblChannelInfo"
        Me.lblChannelInfo.Size = New System.Drawing.Size(302, 20)
        Me.lblChannelInfo.TabIndex = 1
        Me.lblChannelInfo.Text = "Channel n"
        Me.lblChannelInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDownTime
        '
        Me.lblDownTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDownTime.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDownTime.ForeColor = System.Drawing.Color.Lime
        Me.lblDownTime.Location = New System.Drawing.Point(311, 0)
        Me.lblDownTime.Name = "lblDownTime"
        Me.lblDownTime.Size = New System.Drawing.Size(44, 20)
        Me.lblDownTime.TabIndex = 0
        Me.lblDownTime.Text = "00:00"
        Me.lblDownTime.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ProgressBarAudio
        '
        Appearance1.BackColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer))
        Appearance1.BackColorAlpha = Infragistics.Win.Alpha.Opaque
        Appearance1.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance1.ForeColor = System.Drawing.Color.White
        Me.ProgressBarAudio.Appearance = Appearance1
        Me.ProgressBarAudio.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.ProgressBarAudio.Dock = System.Windows.Forms.DockStyle.Fill
        Appearance2.BackColor = System.Drawing.Color.Black
        Appearance2.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Appearance2.BackColorAlpha = Infragistics.Win.Alpha.Opaque
        Appearance2.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Me.ProgressBarAudio.FillAppearance = Appearance2
        Me.ProgressBarAudio.Location = New System.Drawing.Point(1, 41)
        Me.ProgressBarAudio.Margin = New System.Windows.Forms.Padding(1, 1, 70, 1)
        Me.ProgressBarAudio.Name = "ProgressBarAudio"
        Me.ProgressBarAudio.Size = New System.Drawing.Size(308, 18)
        Me.ProgressBarAudio.TabIndex = 5
        Me.ProgressBarAudio.Text = "[Formatted]"
        Me.ProgressBarAudio.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'PopupSetList
        '
        Me.PopupSetList.PopupControl = Me.iGridSetList
        '
        'iGridSetList
        '
        Me.iGridSetList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.iGridSetList.BackColor = System.Drawing.Color.Green
        Me.iGridSetList.DefaultAutoGroupRow.Height = 24
        Me.iGridSetList.DefaultRow.Height = 24
        Me.iGridSetList.DefaultRow.NormalCellHeight = 24
        Me.iGridSetList.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.iGridSetList.Header.Height = 25
        Me.iGridSetList.Location = New System.Drawing.Point(1, 35)
        Me.iGridSetList.Name = "iGridSetList"
        Me.iGridSetList.Size = New System.Drawing.Size(312, 216)
        Me.iGridSetList.TabIndex = 7
        Me.iGridSetList.Visible = False
        '
        'tmrUpdateDisplay
        '
        Me.tmrUpdateDisplay.Interval = 500
        '
        'UltraPopupControlContainer1
        '
        '
        'tmrSchedule
        '
        Me.tmrSchedule.Interval = 3000
        '
        'tmrEnableButton
        '
        Me.tmrEnableButton.Interval = 2100
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "compact-disc.png")
        Me.ImageList1.Images.SetKeyName(1, "megaphone.png")
        '
        'PanelManualChoice
        '
        Me.PanelManualChoice.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.PanelManualChoice.Controls.Add(Me.Button_ChangeUntilNextSchedule)
        Me.PanelManualChoice.Controls.Add(Me.Button_60Minutes)
        Me.PanelManualChoice.Controls.Add(Me.Button_30Minutes)
        Me.PanelManualChoice.Controls.Add(Me.Button_15Minutes)
        Me.PanelManualChoice.Controls.Add(Me.iGridSetList)
        Me.PanelManualChoice.Location = New System.Drawing.Point(-122, 87)
        Me.PanelManualChoice.Name = "PanelManualChoice"
        Me.PanelManualChoice.PaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Office2010Black
        Me.PanelManualChoice.Size = New System.Drawing.Size(459, 251)
        Me.PanelManualChoice.TabIndex = 13
        Me.PanelManualChoice.Visible = False
        '
        'Button_ChangeUntilNextSchedule
        '
        Me.Button_ChangeUntilNextSchedule.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_ChangeUntilNextSchedule.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Button_ChangeUntilNextSchedule.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.Button_ChangeUntilNextSchedule.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_ChangeUntilNextSchedule.Location = New System.Drawing.Point(4, 191)
        Me.Button_ChangeUntilNextSchedule.Name = "Button_ChangeUntilNextSchedule"
        Me.Button_ChangeUntilNextSchedule.Size = New System.Drawing.Size(452, 39)
        Me.Button_ChangeUntilNextSchedule.TabIndex = 21
        Me.Button_ChangeUntilNextSchedule.Text = "Until next schedule change"
        Me.Button_ChangeUntilNextSchedule.UseVisualStyleBackColor = False
        '
        'Button_60Minutes
        '
        Me.Button_60Minutes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_60Minutes.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Button_60Minutes.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.Button_60Minutes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_60Minutes.Location = New System.Drawing.Point(4, 146)
        Me.Button_60Minutes.Name = "Button_60Minutes"
        Me.Button_60Minutes.Size = New System.Drawing.Size(452, 39)
        Me.Button_60Minutes.TabIndex = 20
        Me.Button_60Minutes.Text = "60 minutes"
        Me.Button_60Minutes.UseVisualStyleBackColor = False
        '
        'Button_30Minutes
        '
        Me.Button_30Minutes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_30Minutes.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Button_30Minutes.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.Button_30Minutes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_30Minutes.Location = New System.Drawing.Point(4, 101)
        Me.Button_30Minutes.Name = "Button_30Minutes"
        Me.Button_30Minutes.Size = New System.Drawing.Size(452, 39)
        Me.Button_30Minutes.TabIndex = 19
        Me.Button_30Minutes.Text = "30 minutes"
        Me.Button_30Minutes.UseVisualStyleBackColor = False
        '
        'Button_15Minutes
        '
        Me.Button_15Minutes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_15Minutes.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Button_15Minutes.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.Button_15Minutes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_15Minutes.Location = New System.Drawing.Point(4, 56)
        Me.Button_15Minutes.Name = "Button_15Minutes"
        Me.Button_15Minutes.Size = New System.Drawing.Size(452, 39)
        Me.Button_15Minutes.TabIndex = 18
        Me.Button_15Minutes.Text = "15 minutes"
        Me.Button_15Minutes.UseVisualStyleBackColor = False
        '
        'PopupTimeChooser
        '
        Me.PopupTimeChooser.PopupControl = Me.UltraPanelManualSelection
        '
        'UltraPanelManualSelection
        '
        Appearance3.BackColor = System.Drawing.Color.GreenYellow
        Me.UltraPanelManualSelection.Appearance = Appearance3
        '
        'UltraPanelManualSelection.ClientArea
        '
        Me.UltraPanelManualSelection.ClientArea.Controls.Add(Me.TableLayoutPanel4)
        Me.UltraPanelManualSelection.Location = New System.Drawing.Point(388, 5)
        Me.UltraPanelManualSelection.Name = "UltraPanelManualSelection"
        Me.UltraPanelManualSelection.Size = New System.Drawing.Size(200, 340)
        Me.UltraPanelManualSelection.TabIndex = 19
        Me.UltraPanelManualSelection.Visible = False
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 1
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.Button15Minutes, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.UltraDateTimeChannelEnd, 0, 4)
        Me.TableLayoutPanel4.Controls.Add(Me.LabelUntilDate, 0, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.Button30Minutes, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.Button1Hour, 0, 2)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 5
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(200, 340)
        Me.TableLayoutPanel4.TabIndex = 5
        '
        'Button15Minutes
        '
        Me.Button15Minutes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button15Minutes.Location = New System.Drawing.Point(3, 3)
        Me.Button15Minutes.Name = "Button15Minutes"
        Me.Button15Minutes.Size = New System.Drawing.Size(194, 62)
        Me.Button15Minutes.TabIndex = 1
        Me.Button15Minutes.Text = "15 Minutes"
        '
        'UltraDateTimeChannelEnd
        '
        Me.UltraDateTimeChannelEnd.AutoFillDate = Infragistics.Win.UltraWinMaskedEdit.AutoFillDate.MonthAndYear
        Me.UltraDateTimeChannelEnd.AutoFillTime = CType(1, Infragistics.Win.UltraWinMaskedEdit.AutoFillTime)
        EditorButton1.Text = "Set"
        Me.UltraDateTimeChannelEnd.ButtonsRight.Add(EditorButton1)
        Me.UltraDateTimeChannelEnd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraDateTimeChannelEnd.Location = New System.Drawing.Point(3, 275)
        Me.UltraDateTimeChannelEnd.MaskInput = "{date} {time}"
        Me.UltraDateTimeChannelEnd.Name = "UltraDateTimeChannelEnd"
        Me.UltraDateTimeChannelEnd.Size = New System.Drawing.Size(194, 21)
        Me.UltraDateTimeChannelEnd.TabIndex = 0
        '
        'LabelUntilDate
        '
        Me.LabelUntilDate.AutoSize = True
        Me.LabelUntilDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelUntilDate.Location = New System.Drawing.Point(3, 204)
        Me.LabelUntilDate.Name = "LabelUntilDate"
        Me.LabelUntilDate.Size = New System.Drawing.Size(194, 68)
        Me.LabelUntilDate.TabIndex = 4
        Me.LabelUntilDate.Text = "Until Selected Date"
        Me.LabelUntilDate.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Button30Minutes
        '
        Me.Button30Minutes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button30Minutes.Location = New System.Drawing.Point(3, 71)
        Me.Button30Minutes.Name = "Button30Minutes"
        Me.Button30Minutes.Size = New System.Drawing.Size(194, 62)
        Me.Button30Minutes.TabIndex = 2
        Me.Button30Minutes.Text = "30 Minutes"
        '
        'Button1Hour
        '
        Me.Button1Hour.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button1Hour.Location = New System.Drawing.Point(3, 139)
        Me.Button1Hour.Name = "Button1Hour"
        Me.Button1Hour.Size = New System.Drawing.Size(194, 62)
        Me.Button1Hour.TabIndex = 3
        Me.Button1Hour.Text = "1 Hour"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanelHeader, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanelControlButtons, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.ProgressBarAudio, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.IGridPlaylist, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.UltraProgressScheduling, 0, 4)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(379, 377)
        Me.TableLayoutPanel1.TabIndex = 18
        '
        'TableLayoutPanelHeader
        '
        Me.TableLayoutPanelHeader.ColumnCount = 3
        Me.TableLayoutPanelHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanelHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 21.0!))
        Me.TableLayoutPanelHeader.Controls.Add(Me.lblDownTime, 1, 0)
        Me.TableLayoutPanelHeader.Controls.Add(Me.panelVUs, 2, 0)
        Me.TableLayoutPanelHeader.Controls.Add(Me.LabelGain, 1, 1)
        Me.TableLayoutPanelHeader.Controls.Add(Me.lblSetTitle, 0, 1)
        Me.TableLayoutPanelHeader.Controls.Add(Me.lblChannelInfo, 0, 0)
        Me.TableLayoutPanelHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelHeader.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanelHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanelHeader.Name = "TableLayoutPanelHeader"
        Me.TableLayoutPanelHeader.RowCount = 2
        Me.TableLayoutPanelHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelHeader.Size = New System.Drawing.Size(379, 40)
        Me.TableLayoutPanelHeader.TabIndex = 19
        '
        'panelVUs
        '
        Me.panelVUs.Controls.Add(Me.PeakMeterRight)
        Me.panelVUs.Controls.Add(Me.PeakMeterLeft)
        Me.panelVUs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelVUs.Location = New System.Drawing.Point(359, 1)
        Me.panelVUs.Margin = New System.Windows.Forms.Padding(1)
        Me.panelVUs.Name = "panelVUs"
        Me.panelVUs.Padding = New System.Windows.Forms.Padding(1)
        Me.TableLayoutPanelHeader.SetRowSpan(Me.panelVUs, 2)
        Me.panelVUs.Size = New System.Drawing.Size(19, 38)
        Me.panelVUs.TabIndex = 21
        '
        'PeakMeterRight
        '
        Me.PeakMeterRight.Location = New System.Drawing.Point(10, 0)
        Me.PeakMeterRight.Name = "PeakMeterRight"
        Me.PeakMeterRight.PeakFallSpeed = 5
        Me.PeakMeterRight.Preset = BackgroundMusicSystem.UI.PeakMeter.LayoutPresets.Custom
        Me.PeakMeterRight.Size = New System.Drawing.Size(10, 38)
        Me.PeakMeterRight.TabIndex = 1
        Me.PeakMeterRight.ValueDB = -999.0R
        Me.PeakMeterRight.ValueFloat = 0.0!
        '
        'PeakMeterLeft
        '
        Me.PeakMeterLeft.Location = New System.Drawing.Point(0, 0)
        Me.PeakMeterLeft.Name = "PeakMeterLeft"
        Me.PeakMeterLeft.PeakFallSpeed = 5
        Me.PeakMeterLeft.Preset = BackgroundMusicSystem.UI.PeakMeter.LayoutPresets.Custom
        Me.PeakMeterLeft.Size = New System.Drawing.Size(10, 38)
        Me.PeakMeterLeft.TabIndex = 0
        Me.PeakMeterLeft.ValueDB = -999.0R
        Me.PeakMeterLeft.ValueFloat = 0.0!
        '
        'LabelGain
        '
        Me.LabelGain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelGain.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelGain.ForeColor = System.Drawing.Color.DeepPink
        Me.LabelGain.Location = New System.Drawing.Point(311, 20)
        Me.LabelGain.Name = "LabelGain"
        Me.LabelGain.Size = New System.Drawing.Size(44, 20)
        Me.LabelGain.TabIndex = 22
        Me.LabelGain.Text = "0.0dB"
        Me.LabelGain.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TableLayoutPanelControlButtons
        '
        Me.TableLayoutPanelControlButtons.ColumnCount = 4
        Me.TableLayoutPanelControlButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelControlButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelControlButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelControlButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelControlButtons.Controls.Add(Me.btnPlay, 0, 0)
        Me.TableLayoutPanelControlButtons.Controls.Add(Me.btnNext, 1, 0)
        Me.TableLayoutPanelControlButtons.Controls.Add(Me.btnStop, 2, 0)
        Me.TableLayoutPanelControlButtons.Controls.Add(Me.btnSelectChannel, 3, 0)
        Me.TableLayoutPanelControlButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelControlButtons.Location = New System.Drawing.Point(1, 61)
        Me.TableLayoutPanelControlButtons.Margin = New System.Windows.Forms.Padding(1)
        Me.TableLayoutPanelControlButtons.Name = "TableLayoutPanelControlButtons"
        Me.TableLayoutPanelControlButtons.RowCount = 1
        Me.TableLayoutPanelControlButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelControlButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.TableLayoutPanelControlButtons.Size = New System.Drawing.Size(377, 48)
        Me.TableLayoutPanelControlButtons.TabIndex = 17
        '
        'btnPlay
        '
        Appearance4.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Appearance4.BackColor2 = System.Drawing.Color.DimGray
        Appearance4.BorderColor = System.Drawing.Color.Silver
        Appearance4.Image = My.Resources.Resources.play_button_1
        Appearance4.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance4.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me.btnPlay.Appearance = Appearance4
        Me.btnPlay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnPlay.ImageSize = New System.Drawing.Size(36, 36)
        Me.btnPlay.Location = New System.Drawing.Point(1, 1)
        Me.btnPlay.Margin = New System.Windows.Forms.Padding(1)
        Me.btnPlay.Name = "btnPlay"
        Me.btnPlay.Size = New System.Drawing.Size(92, 46)
        Me.btnPlay.TabIndex = 18
        Me.btnPlay.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'btnNext
        '
        Appearance5.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Appearance5.BackColor2 = System.Drawing.Color.DimGray
        Appearance5.BorderColor = System.Drawing.Color.Silver
        Appearance5.Image = My.Resources.Resources.fast_forward_1
        Appearance5.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance5.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me.btnNext.Appearance = Appearance5
        Me.btnNext.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnNext.ImageSize = New System.Drawing.Size(36, 36)
        Me.btnNext.Location = New System.Drawing.Point(95, 1)
        Me.btnNext.Margin = New System.Windows.Forms.Padding(1)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(92, 46)
        Me.btnNext.TabIndex = 19
        Me.btnNext.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'btnStop
        '
        Appearance6.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Appearance6.BackColor2 = System.Drawing.Color.DimGray
        Appearance6.BorderColor = System.Drawing.Color.Silver
        Appearance6.Image = My.Resources.Resources.stop_1
        Appearance6.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance6.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me.btnStop.Appearance = Appearance6
        Me.btnStop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnStop.ImageSize = New System.Drawing.Size(36, 36)
        Me.btnStop.Location = New System.Drawing.Point(189, 1)
        Me.btnStop.Margin = New System.Windows.Forms.Padding(1)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(92, 46)
        Me.btnStop.TabIndex = 20
        Me.btnStop.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'btnSelectChannel
        '
        Appearance7.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Appearance7.BackColor2 = System.Drawing.Color.DimGray
        Appearance7.BorderColor = System.Drawing.Color.Silver
        Appearance7.Image = My.Resources.Resources.music_player_2
        Appearance7.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance7.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me.btnSelectChannel.Appearance = Appearance7
        Me.btnSelectChannel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnSelectChannel.ImageSize = New System.Drawing.Size(36, 36)
        Me.btnSelectChannel.Location = New System.Drawing.Point(283, 1)
        Me.btnSelectChannel.Margin = New System.Windows.Forms.Padding(1)
        Me.btnSelectChannel.Name = "btnSelectChannel"
        Me.btnSelectChannel.Size = New System.Drawing.Size(93, 46)
        Me.btnSelectChannel.TabIndex = 21
        Me.btnSelectChannel.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'IGridPlaylist
        '
        Me.IGridPlaylist.BackColor = System.Drawing.Color.Black
        Me.IGridPlaylist.BorderStyle = TenTec.Windows.iGridLib.iGBorderStyle.Custom
        Me.IGridPlaylist.CellCtrlBackColor = System.Drawing.Color.Black
        Me.IGridPlaylist.CellCtrlForeColor = System.Drawing.Color.White
        Me.IGridPlaylist.DefaultCol.CellStyle = Me.IGrid1DefaultCellStyle
        Me.IGridPlaylist.DefaultCol.ColHdrStyle = Me.IGrid1DefaultColHdrStyle
        Me.IGridPlaylist.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IGridPlaylist.FocusRect = False
        Me.IGridPlaylist.ForeColor = System.Drawing.Color.White
        Me.IGridPlaylist.Header.Visible = False
        Me.IGridPlaylist.Location = New System.Drawing.Point(3, 113)
        Me.IGridPlaylist.Name = "IGridPlaylist"
        Me.IGridPlaylist.Size = New System.Drawing.Size(373, 261)
        Me.IGridPlaylist.TabIndex = 20
        '
        'UltraProgressScheduling
        '
        Appearance8.BackColor = System.Drawing.Color.Black
        Appearance8.BackColor2 = System.Drawing.Color.Black
        Appearance8.BackColorDisabled = System.Drawing.Color.Black
        Appearance8.BackColorDisabled2 = System.Drawing.Color.Black
        Appearance8.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance8.ForeColor = System.Drawing.Color.White
        Me.UltraProgressScheduling.Appearance = Appearance8
        Me.UltraProgressScheduling.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.UltraProgressScheduling.Dock = System.Windows.Forms.DockStyle.Fill
        Appearance9.BackColor = System.Drawing.Color.Green
        Appearance9.BackColor2 = System.Drawing.Color.Green
        Appearance9.BackColorAlpha = Infragistics.Win.Alpha.Opaque
        Me.UltraProgressScheduling.FillAppearance = Appearance9
        Me.UltraProgressScheduling.Location = New System.Drawing.Point(3, 380)
        Me.UltraProgressScheduling.Name = "UltraProgressScheduling"
        Me.UltraProgressScheduling.Size = New System.Drawing.Size(373, 1)
        Me.UltraProgressScheduling.TabIndex = 21
        Me.UltraProgressScheduling.Text = "Scheduling [Percent]%"
        Me.UltraProgressScheduling.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraProgressScheduling.Visible = False
        '
        'tmrReloadExactList
        '
        Me.tmrReloadExactList.Interval = 10000
        '
        'tmrExactMessagePlayer
        '
        Me.tmrExactMessagePlayer.Interval = 800
        '
        'tmrAGC
        '
        Me.tmrAGC.Enabled = True
        Me.tmrAGC.Interval = 2000
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 4
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel5.Controls.Add(Me.LabelZoneName, 0, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.LabelSoundcardOutput, 0, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.LabelCurrentlyScheduled, 0, 2)
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(394, 351)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 4
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(343, 100)
        Me.TableLayoutPanel5.TabIndex = 20
        Me.TableLayoutPanel5.Visible = False
        '
        'LabelZoneName
        '
        Me.LabelZoneName.AutoSize = True
        Me.TableLayoutPanel5.SetColumnSpan(Me.LabelZoneName, 4)
        Me.LabelZoneName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelZoneName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelZoneName.ForeColor = System.Drawing.Color.White
        Me.LabelZoneName.Location = New System.Drawing.Point(3, 0)
        Me.LabelZoneName.Name = "LabelZoneName"
        Me.LabelZoneName.Size = New System.Drawing.Size(337, 20)
        Me.LabelZoneName.TabIndex = 0
        Me.LabelZoneName.Text = "Zone Name"
        Me.LabelZoneName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelSoundcardOutput
        '
        Me.LabelSoundcardOutput.AutoSize = True
        Me.TableLayoutPanel5.SetColumnSpan(Me.LabelSoundcardOutput, 4)
        Me.LabelSoundcardOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelSoundcardOutput.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSoundcardOutput.ForeColor = System.Drawing.Color.White
        Me.LabelSoundcardOutput.Location = New System.Drawing.Point(3, 20)
        Me.LabelSoundcardOutput.Name = "LabelSoundcardOutput"
        Me.LabelSoundcardOutput.Size = New System.Drawing.Size(337, 20)
        Me.LabelSoundcardOutput.TabIndex = 1
        Me.LabelSoundcardOutput.Text = "Soundcard Output Description"
        Me.LabelSoundcardOutput.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelCurrentlyScheduled
        '
        Me.LabelCurrentlyScheduled.AutoSize = True
        Me.TableLayoutPanel5.SetColumnSpan(Me.LabelCurrentlyScheduled, 4)
        Me.LabelCurrentlyScheduled.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelCurrentlyScheduled.ForeColor = System.Drawing.Color.White
        Me.LabelCurrentlyScheduled.Location = New System.Drawing.Point(3, 40)
        Me.LabelCurrentlyScheduled.Name = "LabelCurrentlyScheduled"
        Me.LabelCurrentlyScheduled.Size = New System.Drawing.Size(337, 20)
        Me.LabelCurrentlyScheduled.TabIndex = 2
        Me.LabelCurrentlyScheduled.Text = "- No Schedule -"
        Me.LabelCurrentlyScheduled.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ZonePlayer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer))
        Me.Controls.Add(Me.TableLayoutPanel5)
        Me.Controls.Add(Me.UltraPanelManualSelection)
        Me.Controls.Add(Me.PanelManualChoice)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "ZonePlayer"
        Me.Size = New System.Drawing.Size(759, 449)
        CType(Me.iGridSetList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelManualChoice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelManualChoice.ResumeLayout(False)
        Me.UltraPanelManualSelection.ClientArea.ResumeLayout(False)
        Me.UltraPanelManualSelection.ResumeLayout(False)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        CType(Me.UltraDateTimeChannelEnd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanelHeader.ResumeLayout(False)
        Me.panelVUs.ResumeLayout(False)
        Me.TableLayoutPanelControlButtons.ResumeLayout(False)
        CType(Me.IGridPlaylist, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
