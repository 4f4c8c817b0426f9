<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
        Me.IGrid1 = New TenTec.Windows.iGridLib.iGrid()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.IGridUpdateSchedule = New TenTec.Windows.iGridLib.iGrid()
        Me.IGrid2DefaultCellStyle = New TenTec.Windows.iGridLib.iGCellStyle(True)
        Me.IGrid2DefaultColHdrStyle = New TenTec.Windows.iGridLib.iGColHdrStyle(True)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButtonNewUpdate = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonDeleteupdate = New System.Windows.Forms.ToolStripButton()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.IGridImportFolders = New TenTec.Windows.iGridLib.iGrid()
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButtonAddImportFolder = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.tabControlZoneSettings = New System.Windows.Forms.TabControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.IGridZoneConfig = New TenTec.Windows.iGridLib.iGrid()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.UltraDateTimeEditor = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor()
        Me.iGridMixins = New TenTec.Windows.iGridLib.iGrid()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton_AddMixin = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_RemoveMixin = New System.Windows.Forms.ToolStripButton()
        Me.iGridZones = New TenTec.Windows.iGridLib.iGrid()
        Me.ButtonSaveZoneConfig = New System.Windows.Forms.Button()
        Me.IGrid1DefaultColHdrStyle = New TenTec.Windows.iGridLib.iGColHdrStyle(True)
        Me.IGrid1DefaultCellStyle = New TenTec.Windows.iGridLib.iGCellStyle(True)
        Me.IGrid1RowTextColCellStyle = New TenTec.Windows.iGridLib.iGCellStyle(True)
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.IGrid2RowTextColCellStyle = New TenTec.Windows.iGridLib.iGCellStyle(True)
        Me.ContextMenuCommonCron = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EveryDayAt3amToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Every15MinutesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MondayAt5amToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LastFridayOfTheMonthAt3pmToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.IGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        CType(Me.IGridUpdateSchedule, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        CType(Me.IGridImportFolders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip3.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.tabControlZoneSettings.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.IGridZoneConfig, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage4.SuspendLayout()
        CType(Me.UltraDateTimeEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.iGridMixins, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip2.SuspendLayout()
        CType(Me.iGridZones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuCommonCron.SuspendLayout()
        Me.SuspendLayout()
        '
        'IGrid1
        '
        Me.IGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IGrid1.Location = New System.Drawing.Point(3, 3)
        Me.IGrid1.Name = "IGrid1"
        Me.IGrid1.Size = New System.Drawing.Size(787, 562)
        Me.IGrid1.TabIndex = 0
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(801, 594)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.IGrid1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(793, 568)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Application Settings"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.IGridUpdateSchedule)
        Me.TabPage5.Controls.Add(Me.ToolStrip1)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(793, 568)
        Me.TabPage5.TabIndex = 2
        Me.TabPage5.Text = "Update Scheduling"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'IGridUpdateSchedule
        '
        Me.IGridUpdateSchedule.DefaultCol.CellStyle = Me.IGrid2DefaultCellStyle
        Me.IGridUpdateSchedule.DefaultCol.ColHdrStyle = Me.IGrid2DefaultColHdrStyle
        Me.IGridUpdateSchedule.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IGridUpdateSchedule.Location = New System.Drawing.Point(3, 34)
        Me.IGridUpdateSchedule.Name = "IGridUpdateSchedule"
        Me.IGridUpdateSchedule.Size = New System.Drawing.Size(787, 531)
        Me.IGridUpdateSchedule.TabIndex = 0
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonNewUpdate, Me.ToolStripButtonDeleteupdate})
        Me.ToolStrip1.Location = New System.Drawing.Point(3, 3)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(787, 31)
        Me.ToolStrip1.TabIndex = 15
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButtonNewUpdate
        '
        Me.ToolStripButtonNewUpdate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonNewUpdate.Image = My.Resources.Resources.PlusButton
        Me.ToolStripButtonNewUpdate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonNewUpdate.Name = "ToolStripButtonNewUpdate"
        Me.ToolStripButtonNewUpdate.Size = New System.Drawing.Size(28, 28)
        Me.ToolStripButtonNewUpdate.Text = "Add new mixin"
        '
        'ToolStripButtonDeleteupdate
        '
        Me.ToolStripButtonDeleteupdate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonDeleteupdate.Image = My.Resources.Resources.DeleteCrossIcon
        Me.ToolStripButtonDeleteupdate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonDeleteupdate.Name = "ToolStripButtonDeleteupdate"
        Me.ToolStripButtonDeleteupdate.Size = New System.Drawing.Size(28, 28)
        Me.ToolStripButtonDeleteupdate.Text = "Remove mixin"
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.IGridImportFolders)
        Me.TabPage6.Controls.Add(Me.ToolStrip3)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage6.Size = New System.Drawing.Size(793, 568)
        Me.TabPage6.TabIndex = 3
        Me.TabPage6.Text = "Message Importing"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'IGridImportFolders
        '
        Me.IGridImportFolders.DefaultCol.CellStyle = Me.IGrid2DefaultCellStyle
        Me.IGridImportFolders.DefaultCol.ColHdrStyle = Me.IGrid2DefaultColHdrStyle
        Me.IGridImportFolders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IGridImportFolders.Location = New System.Drawing.Point(3, 34)
        Me.IGridImportFolders.Name = "IGridImportFolders"
        Me.IGridImportFolders.Size = New System.Drawing.Size(787, 531)
        Me.IGridImportFolders.TabIndex = 16
        '
        'ToolStrip3
        '
        Me.ToolStrip3.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ToolStrip3.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonAddImportFolder, Me.ToolStripButton2})
        Me.ToolStrip3.Location = New System.Drawing.Point(3, 3)
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolStrip3.Size = New System.Drawing.Size(787, 31)
        Me.ToolStrip3.TabIndex = 17
        Me.ToolStrip3.Text = "ToolStrip3"
        '
        'ToolStripButtonAddImportFolder
        '
        Me.ToolStripButtonAddImportFolder.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonAddImportFolder.Image = My.Resources.Resources.PlusButton
        Me.ToolStripButtonAddImportFolder.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonAddImportFolder.Name = "ToolStripButtonAddImportFolder"
        Me.ToolStripButtonAddImportFolder.Size = New System.Drawing.Size(28, 28)
        Me.ToolStripButtonAddImportFolder.Text = "Add new mixin"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = My.Resources.Resources.DeleteCrossIcon
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(28, 28)
        Me.ToolStripButton2.Text = "Remove mixin"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.tabControlZoneSettings)
        Me.TabPage2.Controls.Add(Me.iGridZones)
        Me.TabPage2.Controls.Add(Me.ButtonSaveZoneConfig)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(793, 568)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Zone Configuration"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'tabControlZoneSettings
        '
        Me.tabControlZoneSettings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabControlZoneSettings.Controls.Add(Me.TabPage3)
        Me.tabControlZoneSettings.Controls.Add(Me.TabPage4)
        Me.tabControlZoneSettings.Location = New System.Drawing.Point(153, 3)
        Me.tabControlZoneSettings.Name = "tabControlZoneSettings"
        Me.tabControlZoneSettings.SelectedIndex = 0
        Me.tabControlZoneSettings.Size = New System.Drawing.Size(637, 530)
        Me.tabControlZoneSettings.TabIndex = 5
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.IGridZoneConfig)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(629, 504)
        Me.TabPage3.TabIndex = 0
        Me.TabPage3.Text = "Settings"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'IGridZoneConfig
        '
        Me.IGridZoneConfig.Appearance = TenTec.Windows.iGridLib.iGControlPaintAppearance.Office12
        Me.IGridZoneConfig.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IGridZoneConfig.Location = New System.Drawing.Point(3, 3)
        Me.IGridZoneConfig.Name = "IGridZoneConfig"
        Me.IGridZoneConfig.Size = New System.Drawing.Size(623, 498)
        Me.IGridZoneConfig.TabIndex = 1
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.UltraDateTimeEditor)
        Me.TabPage4.Controls.Add(Me.iGridMixins)
        Me.TabPage4.Controls.Add(Me.ToolStrip2)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(629, 504)
        Me.TabPage4.TabIndex = 1
        Me.TabPage4.Text = "Mixins"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'UltraDateTimeEditor
        '
        Me.UltraDateTimeEditor.DateTime = New Date(2018, 3, 30, 0, 0, 0, 0)
        Me.UltraDateTimeEditor.Location = New System.Drawing.Point(18, 76)
        Me.UltraDateTimeEditor.MaskInput = "{date} {time}"
        Me.UltraDateTimeEditor.Name = "UltraDateTimeEditor"
        Me.UltraDateTimeEditor.Size = New System.Drawing.Size(141, 21)
        Me.UltraDateTimeEditor.TabIndex = 16
        Me.UltraDateTimeEditor.Value = New Date(2018, 3, 30, 0, 0, 0, 0)
        Me.UltraDateTimeEditor.Visible = False
        '
        'iGridMixins
        '
        Me.iGridMixins.Dock = System.Windows.Forms.DockStyle.Fill
        Me.iGridMixins.Location = New System.Drawing.Point(3, 34)
        Me.iGridMixins.Name = "iGridMixins"
        Me.iGridMixins.Size = New System.Drawing.Size(623, 467)
        Me.iGridMixins.TabIndex = 15
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ToolStrip2.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton_AddMixin, Me.ToolStripButton_RemoveMixin})
        Me.ToolStrip2.Location = New System.Drawing.Point(3, 3)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(623, 31)
        Me.ToolStrip2.TabIndex = 14
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'ToolStripButton_AddMixin
        '
        Me.ToolStripButton_AddMixin.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_AddMixin.Image = My.Resources.Resources.PlusButton
        Me.ToolStripButton_AddMixin.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_AddMixin.Name = "ToolStripButton_AddMixin"
        Me.ToolStripButton_AddMixin.Size = New System.Drawing.Size(28, 28)
        Me.ToolStripButton_AddMixin.Text = "Add new mixin"
        '
        'ToolStripButton_RemoveMixin
        '
        Me.ToolStripButton_RemoveMixin.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_RemoveMixin.Image = My.Resources.Resources.DeleteCrossIcon
        Me.ToolStripButton_RemoveMixin.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_RemoveMixin.Name = "ToolStripButton_RemoveMixin"
        Me.ToolStripButton_RemoveMixin.Size = New System.Drawing.Size(28, 28)
        Me.ToolStripButton_RemoveMixin.Text = "Remove mixin"
        '
        'iGridZones
        '
        Me.iGridZones.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.iGridZones.Appearance = TenTec.Windows.iGridLib.iGControlPaintAppearance.Office12
        Me.iGridZones.Location = New System.Drawing.Point(0, 3)
        Me.iGridZones.Name = "iGridZones"
        Me.iGridZones.Size = New System.Drawing.Size(156, 562)
        Me.iGridZones.TabIndex = 4
        '
        'ButtonSaveZoneConfig
        '
        Me.ButtonSaveZoneConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSaveZoneConfig.Location = New System.Drawing.Point(687, 539)
        Me.ButtonSaveZoneConfig.Name = "ButtonSaveZoneConfig"
        Me.ButtonSaveZoneConfig.Size = New System.Drawing.Size(103, 23)
        Me.ButtonSaveZoneConfig.TabIndex = 3
        Me.ButtonSaveZoneConfig.Text = "Save Zone Config"
        Me.ButtonSaveZoneConfig.UseVisualStyleBackColor = True
        '
        'BackgroundWorker1
        '
        '
        'ContextMenuCommonCron
        '
        Me.ContextMenuCommonCron.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EveryDayAt3amToolStripMenuItem, Me.Every15MinutesToolStripMenuItem, Me.MondayAt5amToolStripMenuItem, Me.LastFridayOfTheMonthAt3pmToolStripMenuItem})
        Me.ContextMenuCommonCron.Name = "ContextMenuCommonCron"
        Me.ContextMenuCommonCron.Size = New System.Drawing.Size(244, 92)
        '
        'EveryDayAt3amToolStripMenuItem
        '
        Me.EveryDayAt3amToolStripMenuItem.Name = "EveryDayAt3amToolStripMenuItem"
        Me.EveryDayAt3amToolStripMenuItem.Size = New System.Drawing.Size(243, 22)
        Me.EveryDayAt3amToolStripMenuItem.Text = "Every day at 3am"
        '
        'Every15MinutesToolStripMenuItem
        '
        Me.Every15MinutesToolStripMenuItem.Name = "Every15MinutesToolStripMenuItem"
        Me.Every15MinutesToolStripMenuItem.Size = New System.Drawing.Size(243, 22)
        Me.Every15MinutesToolStripMenuItem.Text = "Every 15 minutes"
        '
        'MondayAt5amToolStripMenuItem
        '
        Me.MondayAt5amToolStripMenuItem.Name = "MondayAt5amToolStripMenuItem"
        Me.MondayAt5amToolStripMenuItem.Size = New System.Drawing.Size(243, 22)
        Me.MondayAt5amToolStripMenuItem.Text = "Monday at 5am"
        '
        'LastFridayOfTheMonthAt3pmToolStripMenuItem
        '
        Me.LastFridayOfTheMonthAt3pmToolStripMenuItem.Name = "LastFridayOfTheMonthAt3pmToolStripMenuItem"
        Me.LastFridayOfTheMonthAt3pmToolStripMenuItem.Size = New System.Drawing.Size(243, 22)
        Me.LastFridayOfTheMonthAt3pmToolStripMenuItem.Text = "Last Friday of the month at 3pm"
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(801, 594)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings"
        CType(Me.IGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        CType(Me.IGridUpdateSchedule, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage6.PerformLayout()
        CType(Me.IGridImportFolders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.tabControlZoneSettings.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        CType(Me.IGridZoneConfig, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        CType(Me.UltraDateTimeEditor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.iGridMixins, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        CType(Me.iGridZones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuCommonCron.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents IGrid1 As TenTec.Windows.iGridLib.iGrid
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents IGridZoneConfig As TenTec.Windows.iGridLib.iGrid
    Friend WithEvents ButtonSaveZoneConfig As System.Windows.Forms.Button
    Friend WithEvents IGrid1DefaultColHdrStyle As TenTec.Windows.iGridLib.iGColHdrStyle
    Friend WithEvents IGrid1DefaultCellStyle As TenTec.Windows.iGridLib.iGCellStyle
    Friend WithEvents IGrid1RowTextColCellStyle As TenTec.Windows.iGridLib.iGCellStyle
    Friend WithEvents iGridZones As TenTec.Windows.iGridLib.iGrid
    Friend WithEvents tabControlZoneSettings As System.Windows.Forms.TabControl
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Private WithEvents iGridMixins As TenTec.Windows.iGridLib.iGrid
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton_AddMixin As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_RemoveMixin As System.Windows.Forms.ToolStripButton
    Friend WithEvents UltraDateTimeEditor As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents IGridUpdateSchedule As TenTec.Windows.iGridLib.iGrid
    Friend WithEvents IGrid2DefaultCellStyle As TenTec.Windows.iGridLib.iGCellStyle
    Friend WithEvents IGrid2DefaultColHdrStyle As TenTec.Windows.iGridLib.iGColHdrStyle
    Friend WithEvents IGrid2RowTextColCellStyle As TenTec.Windows.iGridLib.iGCellStyle
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButtonNewUpdate As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonDeleteupdate As System.Windows.Forms.ToolStripButton
    Friend WithEvents ContextMenuCommonCron As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EveryDayAt3amToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Every15MinutesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MondayAt5amToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LastFridayOfTheMonthAt3pmToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents IGridImportFolders As TenTec.Windows.iGridLib.iGrid
    Friend WithEvents ToolStrip3 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButtonAddImportFolder As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
End Class
