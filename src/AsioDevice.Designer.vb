<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AsioDevice
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.labelDeviceName = New System.Windows.Forms.Label()
        Me.LabelOnlineFor = New System.Windows.Forms.Label()
        Me.timerRefresh = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'labelDeviceName
        '
        Me.labelDeviceName.Location = New System.Drawing.Point(4, 4)
        Me.labelDeviceName.Name = "labelDeviceName"
        Me.labelDeviceName.Size = New System.Drawing.Size(267, 35)
        Me.labelDeviceName.TabIndex = 0
        Me.labelDeviceName.Text = "- Device Name -"
        '
        'LabelOnlineFor
        '
        Me.LabelOnlineFor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelOnlineFor.Location = New System.Drawing.Point(246, 5)
        Me.LabelOnlineFor.Name = "LabelOnlineFor"
        Me.LabelOnlineFor.Size = New System.Drawing.Size(86, 34)
        Me.LabelOnlineFor.TabIndex = 2
        Me.LabelOnlineFor.Text = "00:00:00"
        Me.LabelOnlineFor.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'timerRefresh
        '
        Me.timerRefresh.Enabled = True
        Me.timerRefresh.Interval = 1000
        '
        'AsioDevice
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.LabelOnlineFor)
        Me.Controls.Add(Me.labelDeviceName)
        Me.Name = "AsioDevice"
        Me.Size = New System.Drawing.Size(339, 46)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents labelDeviceName As Label
    Friend WithEvents LabelOnlineFor As Label
    Friend WithEvents timerRefresh As Timer
End Class
