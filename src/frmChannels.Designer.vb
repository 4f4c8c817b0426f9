<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChannels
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChannels))
        Me.FlowPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.SuspendLayout()
        '
        'FlowPanel1
        '
        Me.FlowPanel1.AutoScroll = True
        Me.FlowPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlowPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowPanel1.Name = "FlowPanel1"
        Me.FlowPanel1.Size = New System.Drawing.Size(957, 742)
        Me.FlowPanel1.TabIndex = 0
        '
        'frmChannels
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(957, 742)
        Me.Controls.Add(Me.FlowPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmChannels"
        Me.Text = "Zone Players"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FlowPanel1 As FlowLayoutPanel
End Class
