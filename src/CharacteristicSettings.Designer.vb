<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CharacteristicSettings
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
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.checkBreakable = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.LabelName = New Infragistics.Win.Misc.UltraLabel()
        Me.LabelMaxInRow = New Infragistics.Win.Misc.UltraLabel()
        Me.NumericUpMax = New System.Windows.Forms.NumericUpDown()
        CType(Me.checkBreakable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpMax, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'checkBreakable
        '
        Me.checkBreakable.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.checkBreakable.Location = New System.Drawing.Point(5, 38)
        Me.checkBreakable.Name = "checkBreakable"
        Me.checkBreakable.Size = New System.Drawing.Size(86, 20)
        Me.checkBreakable.TabIndex = 0
        Me.checkBreakable.Text = "Breakable?"
        '
        'LabelName
        '
        Me.LabelName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance1.TextHAlignAsString = "Center"
        Appearance1.TextVAlignAsString = "Middle"
        Me.LabelName.Appearance = Appearance1
        Me.LabelName.Location = New System.Drawing.Point(3, 3)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(246, 23)
        Me.LabelName.TabIndex = 2
        Me.LabelName.Text = "-"
        '
        'LabelMaxInRow
        '
        Me.LabelMaxInRow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelMaxInRow.Location = New System.Drawing.Point(121, 41)
        Me.LabelMaxInRow.Name = "LabelMaxInRow"
        Me.LabelMaxInRow.Size = New System.Drawing.Size(71, 20)
        Me.LabelMaxInRow.TabIndex = 3
        Me.LabelMaxInRow.Text = "Max In Row"
        '
        'NumericUpMax
        '
        Me.NumericUpMax.Location = New System.Drawing.Point(189, 38)
        Me.NumericUpMax.Name = "NumericUpMax"
        Me.NumericUpMax.Size = New System.Drawing.Size(53, 20)
        Me.NumericUpMax.TabIndex = 4
        '
        'CharacteristicSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.NumericUpMax)
        Me.Controls.Add(Me.LabelMaxInRow)
        Me.Controls.Add(Me.LabelName)
        Me.Controls.Add(Me.checkBreakable)
        Me.Name = "CharacteristicSettings"
        Me.Size = New System.Drawing.Size(250, 63)
        CType(Me.checkBreakable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpMax, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents checkBreakable As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents LabelName As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents LabelMaxInRow As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents NumericUpMax As NumericUpDown
End Class
