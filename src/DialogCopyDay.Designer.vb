<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogCopyDay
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.KryptonLabel1 = New ComponentFactory.Krypton.Toolkit.KryptonLabel()
        Me.KryptonLabel2 = New ComponentFactory.Krypton.Toolkit.KryptonLabel()
        Me.KryptonLabel3 = New ComponentFactory.Krypton.Toolkit.KryptonLabel()
        Me.comboZone = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.comboDay = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.comboDestination = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.comboZone, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboDay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboDestination, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(334, 570)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(389, 69)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(8, 7)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(178, 55)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(202, 7)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(179, 55)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'KryptonLabel1
        '
        Me.KryptonLabel1.Location = New System.Drawing.Point(48, 57)
        Me.KryptonLabel1.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.KryptonLabel1.Name = "KryptonLabel1"
        Me.KryptonLabel1.Size = New System.Drawing.Size(207, 46)
        Me.KryptonLabel1.TabIndex = 4
        Me.KryptonLabel1.Values.Text = "1. Select Zone"
        '
        'KryptonLabel2
        '
        Me.KryptonLabel2.Location = New System.Drawing.Point(48, 224)
        Me.KryptonLabel2.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.KryptonLabel2.Name = "KryptonLabel2"
        Me.KryptonLabel2.Size = New System.Drawing.Size(298, 46)
        Me.KryptonLabel2.TabIndex = 5
        Me.KryptonLabel2.Values.Text = "2. Select day to copy"
        '
        'KryptonLabel3
        '
        Me.KryptonLabel3.Location = New System.Drawing.Point(48, 391)
        Me.KryptonLabel3.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.KryptonLabel3.Name = "KryptonLabel3"
        Me.KryptonLabel3.Size = New System.Drawing.Size(347, 46)
        Me.KryptonLabel3.TabIndex = 6
        Me.KryptonLabel3.Values.Text = "3. Select destination day"
        '
        'comboZone
        '
        Me.comboZone.Location = New System.Drawing.Point(60, 113)
        Me.comboZone.Name = "comboZone"
        Me.comboZone.Size = New System.Drawing.Size(662, 41)
        Me.comboZone.TabIndex = 7
        '
        'comboDay
        '
        Me.comboDay.Location = New System.Drawing.Point(60, 294)
        Me.comboDay.Name = "comboDay"
        Me.comboDay.Size = New System.Drawing.Size(662, 41)
        Me.comboDay.TabIndex = 8
        '
        'comboDestination
        '
        Me.comboDestination.Location = New System.Drawing.Point(60, 460)
        Me.comboDestination.Name = "comboDestination"
        Me.comboDestination.Size = New System.Drawing.Size(662, 41)
        Me.comboDestination.TabIndex = 9
        '
        'DialogCopyDay
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(16.0!, 31.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(755, 668)
        Me.Controls.Add(Me.comboDestination)
        Me.Controls.Add(Me.comboDay)
        Me.Controls.Add(Me.comboZone)
        Me.Controls.Add(Me.KryptonLabel3)
        Me.Controls.Add(Me.KryptonLabel2)
        Me.Controls.Add(Me.KryptonLabel1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogCopyDay"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Copy schedule day"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.comboZone, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboDay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboDestination, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Private WithEvents KryptonLabel1 As ComponentFactory.Krypton.Toolkit.KryptonLabel
    Private WithEvents KryptonLabel2 As ComponentFactory.Krypton.Toolkit.KryptonLabel
    Private WithEvents KryptonLabel3 As ComponentFactory.Krypton.Toolkit.KryptonLabel
    Friend WithEvents comboZone As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents comboDay As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents comboDestination As Infragistics.Win.UltraWinEditors.UltraComboEditor
End Class
