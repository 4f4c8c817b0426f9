<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExactManager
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExactManager))
        Me.IGridTimes = New TenTec.Windows.iGridLib.iGrid()
        Me.IGrid1DefaultCellStyle = New TenTec.Windows.iGridLib.iGCellStyle(True)
        Me.IGrid1DefaultColHdrStyle = New TenTec.Windows.iGridLib.iGColHdrStyle(True)
        Me.IGrid1RowTextColCellStyle = New TenTec.Windows.iGridLib.iGCellStyle(True)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButtonNewTime = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonDeleteTime = New System.Windows.Forms.ToolStripButton()
        CType(Me.IGridTimes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'IGridTimes
        '
        Me.IGridTimes.DefaultCol.CellStyle = Me.IGrid1DefaultCellStyle
        Me.IGridTimes.DefaultCol.ColHdrStyle = Me.IGrid1DefaultColHdrStyle
        Me.IGridTimes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IGridTimes.Location = New System.Drawing.Point(0, 31)
        Me.IGridTimes.Name = "IGridTimes"
        Me.IGridTimes.Size = New System.Drawing.Size(570, 327)
        Me.IGridTimes.TabIndex = 0
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonNewTime, Me.ToolStripButtonDeleteTime})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(570, 31)
        Me.ToolStrip1.TabIndex = 16
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButtonNewTime
        '
        Me.ToolStripButtonNewTime.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonNewTime.Image = My.Resources.Resources.PlusButton
        Me.ToolStripButtonNewTime.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonNewTime.Name = "ToolStripButtonNewTime"
        Me.ToolStripButtonNewTime.Size = New System.Drawing.Size(28, 28)
        Me.ToolStripButtonNewTime.Text = "Add new mixin"
        '
        'ToolStripButtonDeleteTime
        '
        Me.ToolStripButtonDeleteTime.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonDeleteTime.Image = My.Resources.Resources.DeleteCrossIcon
        Me.ToolStripButtonDeleteTime.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonDeleteTime.Name = "ToolStripButtonDeleteTime"
        Me.ToolStripButtonDeleteTime.Size = New System.Drawing.Size(28, 28)
        Me.ToolStripButtonDeleteTime.Text = "Remove mixin"
        '
        'ExactManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(570, 358)
        Me.Controls.Add(Me.IGridTimes)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ExactManager"
        Me.Text = "Exact Time Manager"
        CType(Me.IGridTimes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents IGridTimes As TenTec.Windows.iGridLib.iGrid
    Friend WithEvents IGrid1DefaultCellStyle As TenTec.Windows.iGridLib.iGCellStyle
    Friend WithEvents IGrid1DefaultColHdrStyle As TenTec.Windows.iGridLib.iGColHdrStyle
    Friend WithEvents IGrid1RowTextColCellStyle As TenTec.Windows.iGridLib.iGCellStyle
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ToolStripButtonNewTime As ToolStripButton
    Friend WithEvents ToolStripButtonDeleteTime As ToolStripButton
End Class
