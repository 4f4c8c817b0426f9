<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogLicense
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
        Me.LabelLicensee = New System.Windows.Forms.Label()
        Me.LabelLicenseeValue = New System.Windows.Forms.Label()
        Me.LabelProduct = New System.Windows.Forms.Label()
        Me.LabelProductValue = New System.Windows.Forms.Label()
        Me.LabelZones = New System.Windows.Forms.Label()
        Me.LabelZonesValue = New System.Windows.Forms.Label()
        Me.LabelOptions = New System.Windows.Forms.Label()
        Me.LabelOptionsValue = New System.Windows.Forms.Label()
        Me.LabelStatus = New System.Windows.Forms.Label()
        Me.LabelStatusValue = New System.Windows.Forms.Label()
        Me.LabelKey = New System.Windows.Forms.Label()
        Me.TextLicenseKey = New System.Windows.Forms.TextBox()
        Me.LabelKeyRefused = New System.Windows.Forms.Label()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(302, 286)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 1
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
        'LabelLicensee
        '
        Me.LabelLicensee.Location = New System.Drawing.Point(12, 15)
        Me.LabelLicensee.Name = "LabelLicensee"
        Me.LabelLicensee.Size = New System.Drawing.Size(90, 20)
        Me.LabelLicensee.TabIndex = 2
        Me.LabelLicensee.Text = "Licensed to:"
        '
        'LabelLicenseeValue
        '
        Me.LabelLicenseeValue.Location = New System.Drawing.Point(108, 15)
        Me.LabelLicenseeValue.Name = "LabelLicenseeValue"
        Me.LabelLicenseeValue.Size = New System.Drawing.Size(340, 20)
        Me.LabelLicenseeValue.TabIndex = 3
        '
        'LabelProduct
        '
        Me.LabelProduct.Location = New System.Drawing.Point(12, 40)
        Me.LabelProduct.Name = "LabelProduct"
        Me.LabelProduct.Size = New System.Drawing.Size(90, 20)
        Me.LabelProduct.TabIndex = 4
        Me.LabelProduct.Text = "Product:"
        '
        'LabelProductValue
        '
        Me.LabelProductValue.Location = New System.Drawing.Point(108, 40)
        Me.LabelProductValue.Name = "LabelProductValue"
        Me.LabelProductValue.Size = New System.Drawing.Size(340, 20)
        Me.LabelProductValue.TabIndex = 5
        '
        'LabelZones
        '
        Me.LabelZones.Location = New System.Drawing.Point(12, 65)
        Me.LabelZones.Name = "LabelZones"
        Me.LabelZones.Size = New System.Drawing.Size(90, 20)
        Me.LabelZones.TabIndex = 6
        Me.LabelZones.Text = "Zones:"
        '
        'LabelZonesValue
        '
        Me.LabelZonesValue.Location = New System.Drawing.Point(108, 65)
        Me.LabelZonesValue.Name = "LabelZonesValue"
        Me.LabelZonesValue.Size = New System.Drawing.Size(340, 20)
        Me.LabelZonesValue.TabIndex = 7
        '
        'LabelOptions
        '
        Me.LabelOptions.Location = New System.Drawing.Point(12, 90)
        Me.LabelOptions.Name = "LabelOptions"
        Me.LabelOptions.Size = New System.Drawing.Size(90, 20)
        Me.LabelOptions.TabIndex = 8
        Me.LabelOptions.Text = "Options:"
        '
        'LabelOptionsValue
        '
        Me.LabelOptionsValue.Location = New System.Drawing.Point(108, 90)
        Me.LabelOptionsValue.Name = "LabelOptionsValue"
        Me.LabelOptionsValue.Size = New System.Drawing.Size(340, 20)
        Me.LabelOptionsValue.TabIndex = 9
        '
        'LabelStatus
        '
        Me.LabelStatus.Location = New System.Drawing.Point(12, 115)
        Me.LabelStatus.Name = "LabelStatus"
        Me.LabelStatus.Size = New System.Drawing.Size(90, 20)
        Me.LabelStatus.TabIndex = 10
        Me.LabelStatus.Text = "Status:"
        '
        'LabelStatusValue
        '
        Me.LabelStatusValue.Location = New System.Drawing.Point(108, 115)
        Me.LabelStatusValue.Name = "LabelStatusValue"
        Me.LabelStatusValue.Size = New System.Drawing.Size(340, 20)
        Me.LabelStatusValue.TabIndex = 11
        '
        'LabelKey
        '
        Me.LabelKey.Location = New System.Drawing.Point(12, 150)
        Me.LabelKey.Name = "LabelKey"
        Me.LabelKey.Size = New System.Drawing.Size(436, 20)
        Me.LabelKey.TabIndex = 12
        Me.LabelKey.Text = "Licence key:"
        '
        'TextLicenseKey
        '
        Me.TextLicenseKey.Location = New System.Drawing.Point(12, 173)
        Me.TextLicenseKey.Multiline = True
        Me.TextLicenseKey.Name = "TextLicenseKey"
        Me.TextLicenseKey.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextLicenseKey.Size = New System.Drawing.Size(436, 75)
        Me.TextLicenseKey.TabIndex = 0
        '
        'LabelKeyRefused
        '
        Me.LabelKeyRefused.ForeColor = System.Drawing.Color.Red
        Me.LabelKeyRefused.Location = New System.Drawing.Point(12, 255)
        Me.LabelKeyRefused.Name = "LabelKeyRefused"
        Me.LabelKeyRefused.Size = New System.Drawing.Size(436, 20)
        Me.LabelKeyRefused.TabIndex = 13
        '
        'DialogLicense
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(460, 327)
        Me.Controls.Add(Me.LabelKeyRefused)
        Me.Controls.Add(Me.TextLicenseKey)
        Me.Controls.Add(Me.LabelKey)
        Me.Controls.Add(Me.LabelStatusValue)
        Me.Controls.Add(Me.LabelStatus)
        Me.Controls.Add(Me.LabelOptionsValue)
        Me.Controls.Add(Me.LabelOptions)
        Me.Controls.Add(Me.LabelZonesValue)
        Me.Controls.Add(Me.LabelZones)
        Me.Controls.Add(Me.LabelProductValue)
        Me.Controls.Add(Me.LabelProduct)
        Me.Controls.Add(Me.LabelLicenseeValue)
        Me.Controls.Add(Me.LabelLicensee)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogLicense"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Licence"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents LabelLicensee As System.Windows.Forms.Label
    Friend WithEvents LabelLicenseeValue As System.Windows.Forms.Label
    Friend WithEvents LabelProduct As System.Windows.Forms.Label
    Friend WithEvents LabelProductValue As System.Windows.Forms.Label
    Friend WithEvents LabelZones As System.Windows.Forms.Label
    Friend WithEvents LabelZonesValue As System.Windows.Forms.Label
    Friend WithEvents LabelOptions As System.Windows.Forms.Label
    Friend WithEvents LabelOptionsValue As System.Windows.Forms.Label
    Friend WithEvents LabelStatus As System.Windows.Forms.Label
    Friend WithEvents LabelStatusValue As System.Windows.Forms.Label
    Friend WithEvents LabelKey As System.Windows.Forms.Label
    Friend WithEvents TextLicenseKey As System.Windows.Forms.TextBox
    Friend WithEvents LabelKeyRefused As System.Windows.Forms.Label
End Class
