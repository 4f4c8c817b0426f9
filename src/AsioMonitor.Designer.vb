<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AsioMonitor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AsioMonitor))
        Me.tmrProgress = New System.Windows.Forms.Timer(Me.components)
        Me.FlowLayoutDevices = New System.Windows.Forms.FlowLayoutPanel()
        Me.SuspendLayout()
        '
        'tmrProgress
        '
        Me.tmrProgress.Interval = 10000
        '
        'FlowLayoutDevices
        '
        Me.FlowLayoutDevices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutDevices.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutDevices.Name = "FlowLayoutDevices"
        Me.FlowLayoutDevices.Size = New System.Drawing.Size(527, 357)
        Me.FlowLayoutDevices.TabIndex = 0
        '
        'AsioMonitor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(527, 357)
        Me.Controls.Add(Me.FlowLayoutDevices)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "AsioMonitor"
        Me.Text = "Device Monitor"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tmrProgress As Timer
    Friend WithEvents FlowLayoutDevices As FlowLayoutPanel
End Class
