<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfigureBasicSite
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
        Me.LabelAudioFolder = New System.Windows.Forms.Label()
        Me.TextAudioFolder = New System.Windows.Forms.TextBox()
        Me.ButtonBrowse = New System.Windows.Forms.Button()
        Me.LabelSiteID = New System.Windows.Forms.Label()
        Me.TextSiteID = New System.Windows.Forms.TextBox()
        Me.LabelSecretKey = New System.Windows.Forms.Label()
        Me.TextSecretKey = New System.Windows.Forms.TextBox()
        Me.LabelError = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(302, 196)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 4
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'LabelAudioFolder
        '
        Me.LabelAudioFolder.Location = New System.Drawing.Point(12, 15)
        Me.LabelAudioFolder.Name = "LabelAudioFolder"
        Me.LabelAudioFolder.Size = New System.Drawing.Size(436, 20)
        Me.LabelAudioFolder.TabIndex = 5
        Me.LabelAudioFolder.Text = "Audio folder"
        '
        'TextAudioFolder
        '
        Me.TextAudioFolder.Location = New System.Drawing.Point(12, 38)
        Me.TextAudioFolder.Name = "TextAudioFolder"
        Me.TextAudioFolder.Size = New System.Drawing.Size(398, 20)
        Me.TextAudioFolder.TabIndex = 0
        '
        'ButtonBrowse
        '
        Me.ButtonBrowse.Location = New System.Drawing.Point(416, 36)
        Me.ButtonBrowse.Name = "ButtonBrowse"
        Me.ButtonBrowse.Size = New System.Drawing.Size(32, 23)
        Me.ButtonBrowse.TabIndex = 1
        Me.ButtonBrowse.Text = "..."
        '
        'LabelSiteID
        '
        Me.LabelSiteID.Location = New System.Drawing.Point(12, 70)
        Me.LabelSiteID.Name = "LabelSiteID"
        Me.LabelSiteID.Size = New System.Drawing.Size(436, 20)
        Me.LabelSiteID.TabIndex = 6
        Me.LabelSiteID.Text = "Site ID"
        '
        'TextSiteID
        '
        Me.TextSiteID.Location = New System.Drawing.Point(12, 93)
        Me.TextSiteID.Name = "TextSiteID"
        Me.TextSiteID.Size = New System.Drawing.Size(436, 20)
        Me.TextSiteID.TabIndex = 2
        '
        'LabelSecretKey
        '
        Me.LabelSecretKey.Location = New System.Drawing.Point(12, 125)
        Me.LabelSecretKey.Name = "LabelSecretKey"
        Me.LabelSecretKey.Size = New System.Drawing.Size(436, 20)
        Me.LabelSecretKey.TabIndex = 7
        Me.LabelSecretKey.Text = "Secret key"
        '
        'TextSecretKey
        '
        Me.TextSecretKey.Location = New System.Drawing.Point(12, 148)
        Me.TextSecretKey.Name = "TextSecretKey"
        Me.TextSecretKey.Size = New System.Drawing.Size(436, 20)
        Me.TextSecretKey.TabIndex = 3
        '
        'LabelError
        '
        Me.LabelError.ForeColor = System.Drawing.Color.Red
        Me.LabelError.Location = New System.Drawing.Point(12, 173)
        Me.LabelError.Name = "LabelError"
        Me.LabelError.Size = New System.Drawing.Size(436, 20)
        Me.LabelError.TabIndex = 8
        '
        'ConfigureBasicSite
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(460, 237)
        Me.Controls.Add(Me.LabelError)
        Me.Controls.Add(Me.TextSecretKey)
        Me.Controls.Add(Me.LabelSecretKey)
        Me.Controls.Add(Me.TextSiteID)
        Me.Controls.Add(Me.LabelSiteID)
        Me.Controls.Add(Me.ButtonBrowse)
        Me.Controls.Add(Me.TextAudioFolder)
        Me.Controls.Add(Me.LabelAudioFolder)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ConfigureBasicSite"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configure this site"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents LabelAudioFolder As System.Windows.Forms.Label
    Friend WithEvents TextAudioFolder As System.Windows.Forms.TextBox
    Friend WithEvents ButtonBrowse As System.Windows.Forms.Button
    Friend WithEvents LabelSiteID As System.Windows.Forms.Label
    Friend WithEvents TextSiteID As System.Windows.Forms.TextBox
    Friend WithEvents LabelSecretKey As System.Windows.Forms.Label
    Friend WithEvents TextSecretKey As System.Windows.Forms.TextBox
    Friend WithEvents LabelError As System.Windows.Forms.Label
End Class
