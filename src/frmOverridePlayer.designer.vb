<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOverridePlayer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOverridePlayer))
        Me.IGrid1 = New TenTec.Windows.iGridLib.iGrid()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.iGridZones = New TenTec.Windows.iGridLib.iGrid()
        Me.IGrid2DefaultCellStyle = New TenTec.Windows.iGridLib.iGCellStyle(True)
        Me.IGrid2DefaultColHdrStyle = New TenTec.Windows.iGridLib.iGColHdrStyle(True)
        Me.chkAllZones = New System.Windows.Forms.CheckBox()
        Me.btnDeletePlaylist = New Infragistics.Win.Misc.UltraButton()
        Me.btnCreateNewPlaylist = New Infragistics.Win.Misc.UltraButton()
        Me.btnLaunch = New Infragistics.Win.Misc.UltraButton()
        Me.UltraLabel1 = New Infragistics.Win.Misc.UltraLabel()
        Me.UltraLabel2 = New Infragistics.Win.Misc.UltraLabel()
        Me.btnAddSong = New Infragistics.Win.Misc.UltraButton()
        Me.btnDeleteSong = New Infragistics.Win.Misc.UltraButton()
        Me.UltraComboChannels = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.PeakMeterLeft = New BackgroundMusicSystem.UI.PeakMeter()
        Me.PeakMeterRight = New BackgroundMusicSystem.UI.PeakMeter()
        Me.IGrid2RowTextColCellStyle = New TenTec.Windows.iGridLib.iGCellStyle(True)
        CType(Me.IGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.iGridZones, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraComboChannels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'IGrid1
        '
        Me.IGrid1.AllowDrop = True
        Me.IGrid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IGrid1.Location = New System.Drawing.Point(3, 3)
        Me.IGrid1.Name = "IGrid1"
        Me.IGrid1.Size = New System.Drawing.Size(367, 161)
        Me.IGrid1.TabIndex = 11
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Sound16.png")
        '
        'iGridZones
        '
        Me.iGridZones.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.iGridZones.DefaultCol.CellStyle = Me.IGrid2DefaultCellStyle
        Me.iGridZones.DefaultCol.ColHdrStyle = Me.IGrid2DefaultColHdrStyle
        Me.iGridZones.Location = New System.Drawing.Point(3, 37)
        Me.iGridZones.Name = "iGridZones"
        Me.iGridZones.Size = New System.Drawing.Size(362, 163)
        Me.iGridZones.TabIndex = 16
        '
        'chkAllZones
        '
        Me.chkAllZones.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAllZones.AutoSize = True
        Me.chkAllZones.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAllZones.Location = New System.Drawing.Point(295, 5)
        Me.chkAllZones.Name = "chkAllZones"
        Me.chkAllZones.Size = New System.Drawing.Size(70, 17)
        Me.chkAllZones.TabIndex = 17
        Me.chkAllZones.Text = "All Zones"
        Me.chkAllZones.UseVisualStyleBackColor = True
        '
        'btnDeletePlaylist
        '
        Me.btnDeletePlaylist.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeletePlaylist.Location = New System.Drawing.Point(117, 68)
        Me.btnDeletePlaylist.Margin = New System.Windows.Forms.Padding(1)
        Me.btnDeletePlaylist.Name = "btnDeletePlaylist"
        Me.btnDeletePlaylist.Size = New System.Drawing.Size(124, 25)
        Me.btnDeletePlaylist.TabIndex = 21
        Me.btnDeletePlaylist.Text = "Delete Playlist"
        '
        'btnCreateNewPlaylist
        '
        Me.btnCreateNewPlaylist.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreateNewPlaylist.Location = New System.Drawing.Point(244, 68)
        Me.btnCreateNewPlaylist.Margin = New System.Windows.Forms.Padding(1)
        Me.btnCreateNewPlaylist.Name = "btnCreateNewPlaylist"
        Me.btnCreateNewPlaylist.Size = New System.Drawing.Size(124, 25)
        Me.btnCreateNewPlaylist.TabIndex = 22
        Me.btnCreateNewPlaylist.Text = "Create New Playlist"
        '
        'btnLaunch
        '
        Me.btnLaunch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLaunch.Location = New System.Drawing.Point(3, 204)
        Me.btnLaunch.Margin = New System.Windows.Forms.Padding(1)
        Me.btnLaunch.Name = "btnLaunch"
        Me.btnLaunch.Size = New System.Drawing.Size(362, 34)
        Me.btnLaunch.TabIndex = 23
        Me.btnLaunch.Tag = "0"
        Me.btnLaunch.Text = "Launch"
        '
        'UltraLabel1
        '
        Me.UltraLabel1.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel1.Location = New System.Drawing.Point(1, 1)
        Me.UltraLabel1.Margin = New System.Windows.Forms.Padding(1)
        Me.UltraLabel1.Name = "UltraLabel1"
        Me.UltraLabel1.Size = New System.Drawing.Size(141, 27)
        Me.UltraLabel1.TabIndex = 24
        Me.UltraLabel1.Text = "Select Playlist"
        '
        'UltraLabel2
        '
        Me.UltraLabel2.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel2.Location = New System.Drawing.Point(3, 5)
        Me.UltraLabel2.Margin = New System.Windows.Forms.Padding(1)
        Me.UltraLabel2.Name = "UltraLabel2"
        Me.UltraLabel2.Size = New System.Drawing.Size(139, 27)
        Me.UltraLabel2.TabIndex = 25
        Me.UltraLabel2.Text = "Select Zones"
        '
        'btnAddSong
        '
        Me.btnAddSong.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddSong.Location = New System.Drawing.Point(243, 168)
        Me.btnAddSong.Margin = New System.Windows.Forms.Padding(1)
        Me.btnAddSong.Name = "btnAddSong"
        Me.btnAddSong.Size = New System.Drawing.Size(124, 24)
        Me.btnAddSong.TabIndex = 26
        Me.btnAddSong.Text = "Add song"
        '
        'btnDeleteSong
        '
        Me.btnDeleteSong.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteSong.Location = New System.Drawing.Point(117, 168)
        Me.btnDeleteSong.Margin = New System.Windows.Forms.Padding(1)
        Me.btnDeleteSong.Name = "btnDeleteSong"
        Me.btnDeleteSong.Size = New System.Drawing.Size(124, 24)
        Me.btnDeleteSong.TabIndex = 27
        Me.btnDeleteSong.Text = "Delete song"
        '
        'UltraComboChannels
        '
        Me.UltraComboChannels.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UltraComboChannels.Location = New System.Drawing.Point(1, 30)
        Me.UltraComboChannels.Margin = New System.Windows.Forms.Padding(1)
        Me.UltraComboChannels.Name = "UltraComboChannels"
        Me.UltraComboChannels.Size = New System.Drawing.Size(366, 21)
        Me.UltraComboChannels.TabIndex = 28
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel3, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel4, 0, 3)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 246.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 11.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(374, 586)
        Me.TableLayoutPanel1.TabIndex = 29
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.UltraComboChannels)
        Me.Panel1.Controls.Add(Me.btnDeletePlaylist)
        Me.Panel1.Controls.Add(Me.UltraLabel1)
        Me.Panel1.Controls.Add(Me.btnCreateNewPlaylist)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(368, 94)
        Me.Panel1.TabIndex = 0
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.IGrid1)
        Me.Panel2.Controls.Add(Me.btnDeleteSong)
        Me.Panel2.Controls.Add(Me.btnAddSong)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(3, 103)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(368, 194)
        Me.Panel2.TabIndex = 1
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.iGridZones)
        Me.Panel3.Controls.Add(Me.UltraLabel2)
        Me.Panel3.Controls.Add(Me.chkAllZones)
        Me.Panel3.Controls.Add(Me.btnLaunch)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(3, 303)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(368, 240)
        Me.Panel3.TabIndex = 2
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.PeakMeterLeft)
        Me.Panel4.Controls.Add(Me.PeakMeterRight)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(3, 549)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(368, 34)
        Me.Panel4.TabIndex = 3
        '
        'PeakMeterLeft
        '
        Me.PeakMeterLeft.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PeakMeterLeft.Location = New System.Drawing.Point(2, 3)
        Me.PeakMeterLeft.Name = "PeakMeterLeft"
        Me.PeakMeterLeft.Orientation = BackgroundMusicSystem.UI.PeakMeter.OrientationStyle.Horizontal_LeftToRight
        Me.PeakMeterLeft.Preset = BackgroundMusicSystem.UI.PeakMeter.LayoutPresets.Custom
        Me.PeakMeterLeft.Size = New System.Drawing.Size(363, 10)
        Me.PeakMeterLeft.TabIndex = 19
        Me.PeakMeterLeft.ValueDB = -999.0R
        Me.PeakMeterLeft.ValueFloat = 0.0!
        '
        'PeakMeterRight
        '
        Me.PeakMeterRight.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PeakMeterRight.Location = New System.Drawing.Point(3, 16)
        Me.PeakMeterRight.Name = "PeakMeterRight"
        Me.PeakMeterRight.Orientation = BackgroundMusicSystem.UI.PeakMeter.OrientationStyle.Horizontal_LeftToRight
        Me.PeakMeterRight.Preset = BackgroundMusicSystem.UI.PeakMeter.LayoutPresets.Custom
        Me.PeakMeterRight.Size = New System.Drawing.Size(362, 10)
        Me.PeakMeterRight.TabIndex = 18
        Me.PeakMeterRight.ValueDB = -999.0R
        Me.PeakMeterRight.ValueFloat = 0.0!
        '
        'frmOverridePlayer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(374, 586)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmOverridePlayer"
        Me.Text = "Override Player"
        CType(Me.IGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.iGridZones, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraComboChannels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents IGrid1 As TenTec.Windows.iGridLib.iGrid
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents iGridZones As TenTec.Windows.iGridLib.iGrid
    Friend WithEvents IGrid2DefaultCellStyle As TenTec.Windows.iGridLib.iGCellStyle
    Friend WithEvents IGrid2DefaultColHdrStyle As TenTec.Windows.iGridLib.iGColHdrStyle
    Friend WithEvents IGrid2RowTextColCellStyle As TenTec.Windows.iGridLib.iGCellStyle
    Friend WithEvents chkAllZones As System.Windows.Forms.CheckBox
    Friend WithEvents PeakMeterRight As UI.PeakMeter
    Friend WithEvents PeakMeterLeft As UI.PeakMeter
    Friend WithEvents btnDeletePlaylist As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnCreateNewPlaylist As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnLaunch As Infragistics.Win.Misc.UltraButton
    Friend WithEvents UltraLabel1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel2 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents btnAddSong As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnDeleteSong As Infragistics.Win.Misc.UltraButton
    Friend WithEvents UltraComboChannels As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Panel4 As Panel
End Class
