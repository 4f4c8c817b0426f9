<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MassSoundcardChanger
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MassSoundcardChanger))
        Me.comboDriverType = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboSoundcard = New System.Windows.Forms.ComboBox()
        Me.LabelSoundcard = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'comboDriverType
        '
        Me.comboDriverType.FormattingEnabled = True
        Me.comboDriverType.Location = New System.Drawing.Point(111, 12)
        Me.comboDriverType.Name = "comboDriverType"
        Me.comboDriverType.Size = New System.Drawing.Size(96, 21)
        Me.comboDriverType.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(23, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Driver Type"
        '
        'ComboSoundcard
        '
        Me.ComboSoundcard.FormattingEnabled = True
        Me.ComboSoundcard.Location = New System.Drawing.Point(111, 40)
        Me.ComboSoundcard.Name = "ComboSoundcard"
        Me.ComboSoundcard.Size = New System.Drawing.Size(351, 21)
        Me.ComboSoundcard.TabIndex = 2
        '
        'LabelSoundcard
        '
        Me.LabelSoundcard.AutoSize = True
        Me.LabelSoundcard.Location = New System.Drawing.Point(26, 47)
        Me.LabelSoundcard.Name = "LabelSoundcard"
        Me.LabelSoundcard.Size = New System.Drawing.Size(60, 13)
        Me.LabelSoundcard.TabIndex = 3
        Me.LabelSoundcard.Text = "SoundCard"
        '
        'MassSoundcardChanger
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(504, 195)
        Me.Controls.Add(Me.LabelSoundcard)
        Me.Controls.Add(Me.ComboSoundcard)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.comboDriverType)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MassSoundcardChanger"
        Me.Text = "Mass Soundcard Changer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents comboDriverType As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents ComboSoundcard As ComboBox
    Friend WithEvents LabelSoundcard As Label
End Class
