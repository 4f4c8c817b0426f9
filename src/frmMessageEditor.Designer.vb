<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMessageEditor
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
        Me.LabelTitle = New System.Windows.Forms.Label()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.LabelCategory = New System.Windows.Forms.Label()
        Me.comboCategory = New System.Windows.Forms.ComboBox()
        Me.LabelDays = New System.Windows.Forms.Label()
        Me.CheckMonday = New System.Windows.Forms.CheckBox()
        Me.CheckTuesday = New System.Windows.Forms.CheckBox()
        Me.CheckWednesday = New System.Windows.Forms.CheckBox()
        Me.CheckThursday = New System.Windows.Forms.CheckBox()
        Me.CheckFriday = New System.Windows.Forms.CheckBox()
        Me.CheckSaturday = New System.Windows.Forms.CheckBox()
        Me.CheckSunday = New System.Windows.Forms.CheckBox()
        Me.LabelTime = New System.Windows.Forms.Label()
        Me.PickerTimeStart = New System.Windows.Forms.DateTimePicker()
        Me.LabelTimeTo = New System.Windows.Forms.Label()
        Me.PickerTimeEnd = New System.Windows.Forms.DateTimePicker()
        Me.LabelSeason = New System.Windows.Forms.Label()
        Me.PickerSeasonStart = New System.Windows.Forms.DateTimePicker()
        Me.LabelSeasonTo = New System.Windows.Forms.Label()
        Me.PickerSeasonEnd = New System.Windows.Forms.DateTimePicker()
        Me.LabelCommence = New System.Windows.Forms.Label()
        Me.PickerCommence = New System.Windows.Forms.DateTimePicker()
        Me.LabelExpire = New System.Windows.Forms.Label()
        Me.PickerExpire = New System.Windows.Forms.DateTimePicker()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(294, 203)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 24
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
        'LabelTitle
        '
        Me.LabelTitle.AutoSize = True
        Me.LabelTitle.Location = New System.Drawing.Point(12, 15)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.Size = New System.Drawing.Size(90, 13)
        Me.LabelTitle.TabIndex = 0
        Me.LabelTitle.Text = "Title"
        '
        'txtTitle
        '
        Me.txtTitle.Location = New System.Drawing.Point(110, 12)
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(330, 20)
        Me.txtTitle.TabIndex = 1
        '
        'LabelCategory
        '
        Me.LabelCategory.AutoSize = True
        Me.LabelCategory.Location = New System.Drawing.Point(12, 41)
        Me.LabelCategory.Name = "LabelCategory"
        Me.LabelCategory.Size = New System.Drawing.Size(90, 13)
        Me.LabelCategory.TabIndex = 2
        Me.LabelCategory.Text = "Category"
        '
        'comboCategory
        '
        Me.comboCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboCategory.FormattingEnabled = True
        Me.comboCategory.Location = New System.Drawing.Point(110, 38)
        Me.comboCategory.Name = "comboCategory"
        Me.comboCategory.Size = New System.Drawing.Size(330, 21)
        Me.comboCategory.TabIndex = 3
        '
        'LabelDays
        '
        Me.LabelDays.AutoSize = True
        Me.LabelDays.Location = New System.Drawing.Point(12, 69)
        Me.LabelDays.Name = "LabelDays"
        Me.LabelDays.Size = New System.Drawing.Size(90, 13)
        Me.LabelDays.TabIndex = 4
        Me.LabelDays.Text = "Plays on"
        '
        'CheckMonday
        '
        Me.CheckMonday.AutoSize = True
        Me.CheckMonday.Location = New System.Drawing.Point(110, 68)
        Me.CheckMonday.Name = "CheckMonday"
        Me.CheckMonday.Size = New System.Drawing.Size(46, 17)
        Me.CheckMonday.TabIndex = 5
        Me.CheckMonday.Text = "Mon"
        '
        'CheckTuesday
        '
        Me.CheckTuesday.AutoSize = True
        Me.CheckTuesday.Location = New System.Drawing.Point(157, 68)
        Me.CheckTuesday.Name = "CheckTuesday"
        Me.CheckTuesday.Size = New System.Drawing.Size(46, 17)
        Me.CheckTuesday.TabIndex = 6
        Me.CheckTuesday.Text = "Tue"
        '
        'CheckWednesday
        '
        Me.CheckWednesday.AutoSize = True
        Me.CheckWednesday.Location = New System.Drawing.Point(204, 68)
        Me.CheckWednesday.Name = "CheckWednesday"
        Me.CheckWednesday.Size = New System.Drawing.Size(46, 17)
        Me.CheckWednesday.TabIndex = 7
        Me.CheckWednesday.Text = "Wed"
        '
        'CheckThursday
        '
        Me.CheckThursday.AutoSize = True
        Me.CheckThursday.Location = New System.Drawing.Point(251, 68)
        Me.CheckThursday.Name = "CheckThursday"
        Me.CheckThursday.Size = New System.Drawing.Size(46, 17)
        Me.CheckThursday.TabIndex = 8
        Me.CheckThursday.Text = "Thu"
        '
        'CheckFriday
        '
        Me.CheckFriday.AutoSize = True
        Me.CheckFriday.Location = New System.Drawing.Point(298, 68)
        Me.CheckFriday.Name = "CheckFriday"
        Me.CheckFriday.Size = New System.Drawing.Size(46, 17)
        Me.CheckFriday.TabIndex = 9
        Me.CheckFriday.Text = "Fri"
        '
        'CheckSaturday
        '
        Me.CheckSaturday.AutoSize = True
        Me.CheckSaturday.Location = New System.Drawing.Point(345, 68)
        Me.CheckSaturday.Name = "CheckSaturday"
        Me.CheckSaturday.Size = New System.Drawing.Size(46, 17)
        Me.CheckSaturday.TabIndex = 10
        Me.CheckSaturday.Text = "Sat"
        '
        'CheckSunday
        '
        Me.CheckSunday.AutoSize = True
        Me.CheckSunday.Location = New System.Drawing.Point(392, 68)
        Me.CheckSunday.Name = "CheckSunday"
        Me.CheckSunday.Size = New System.Drawing.Size(46, 17)
        Me.CheckSunday.TabIndex = 11
        Me.CheckSunday.Text = "Sun"
        '
        'LabelTime
        '
        Me.LabelTime.AutoSize = True
        Me.LabelTime.Location = New System.Drawing.Point(12, 95)
        Me.LabelTime.Name = "LabelTime"
        Me.LabelTime.Size = New System.Drawing.Size(90, 13)
        Me.LabelTime.TabIndex = 12
        Me.LabelTime.Text = "Time of day"
        '
        'PickerTimeStart
        '
        Me.PickerTimeStart.CustomFormat = "HH:mm"
        Me.PickerTimeStart.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.PickerTimeStart.ShowUpDown = True
        Me.PickerTimeStart.Location = New System.Drawing.Point(110, 92)
        Me.PickerTimeStart.Name = "PickerTimeStart"
        Me.PickerTimeStart.Size = New System.Drawing.Size(100, 20)
        Me.PickerTimeStart.TabIndex = 13
        '
        'LabelTimeTo
        '
        Me.LabelTimeTo.AutoSize = True
        Me.LabelTimeTo.Location = New System.Drawing.Point(216, 95)
        Me.LabelTimeTo.Name = "LabelTimeTo"
        Me.LabelTimeTo.Size = New System.Drawing.Size(16, 13)
        Me.LabelTimeTo.TabIndex = 14
        Me.LabelTimeTo.Text = "to"
        '
        'PickerTimeEnd
        '
        Me.PickerTimeEnd.CustomFormat = "HH:mm"
        Me.PickerTimeEnd.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.PickerTimeEnd.ShowUpDown = True
        Me.PickerTimeEnd.Location = New System.Drawing.Point(238, 92)
        Me.PickerTimeEnd.Name = "PickerTimeEnd"
        Me.PickerTimeEnd.Size = New System.Drawing.Size(100, 20)
        Me.PickerTimeEnd.TabIndex = 15
        '
        'LabelSeason
        '
        Me.LabelSeason.AutoSize = True
        Me.LabelSeason.Location = New System.Drawing.Point(12, 121)
        Me.LabelSeason.Name = "LabelSeason"
        Me.LabelSeason.Size = New System.Drawing.Size(90, 13)
        Me.LabelSeason.TabIndex = 16
        Me.LabelSeason.Text = "Season"
        '
        'PickerSeasonStart
        '
        Me.PickerSeasonStart.CustomFormat = "dd MMM"
        Me.PickerSeasonStart.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.PickerSeasonStart.Location = New System.Drawing.Point(110, 118)
        Me.PickerSeasonStart.Name = "PickerSeasonStart"
        Me.PickerSeasonStart.Size = New System.Drawing.Size(100, 20)
        Me.PickerSeasonStart.TabIndex = 17
        '
        'LabelSeasonTo
        '
        Me.LabelSeasonTo.AutoSize = True
        Me.LabelSeasonTo.Location = New System.Drawing.Point(216, 121)
        Me.LabelSeasonTo.Name = "LabelSeasonTo"
        Me.LabelSeasonTo.Size = New System.Drawing.Size(16, 13)
        Me.LabelSeasonTo.TabIndex = 18
        Me.LabelSeasonTo.Text = "to"
        '
        'PickerSeasonEnd
        '
        Me.PickerSeasonEnd.CustomFormat = "dd MMM"
        Me.PickerSeasonEnd.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.PickerSeasonEnd.Location = New System.Drawing.Point(238, 118)
        Me.PickerSeasonEnd.Name = "PickerSeasonEnd"
        Me.PickerSeasonEnd.Size = New System.Drawing.Size(100, 20)
        Me.PickerSeasonEnd.TabIndex = 19
        '
        'LabelCommence
        '
        Me.LabelCommence.AutoSize = True
        Me.LabelCommence.Location = New System.Drawing.Point(12, 147)
        Me.LabelCommence.Name = "LabelCommence"
        Me.LabelCommence.Size = New System.Drawing.Size(90, 13)
        Me.LabelCommence.TabIndex = 20
        Me.LabelCommence.Text = "Commence date"
        '
        'PickerCommence
        '
        Me.PickerCommence.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.PickerCommence.ShowCheckBox = True
        Me.PickerCommence.Checked = False
        Me.PickerCommence.Location = New System.Drawing.Point(110, 144)
        Me.PickerCommence.Name = "PickerCommence"
        Me.PickerCommence.Size = New System.Drawing.Size(150, 20)
        Me.PickerCommence.TabIndex = 21
        '
        'LabelExpire
        '
        Me.LabelExpire.AutoSize = True
        Me.LabelExpire.Location = New System.Drawing.Point(12, 173)
        Me.LabelExpire.Name = "LabelExpire"
        Me.LabelExpire.Size = New System.Drawing.Size(90, 13)
        Me.LabelExpire.TabIndex = 22
        Me.LabelExpire.Text = "Expire date"
        '
        'PickerExpire
        '
        Me.PickerExpire.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.PickerExpire.ShowCheckBox = True
        Me.PickerExpire.Checked = False
        Me.PickerExpire.Location = New System.Drawing.Point(110, 170)
        Me.PickerExpire.Name = "PickerExpire"
        Me.PickerExpire.Size = New System.Drawing.Size(150, 20)
        Me.PickerExpire.TabIndex = 23
        '
        'frmMessageEditor
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(452, 244)
        Me.Controls.Add(Me.PickerExpire)
        Me.Controls.Add(Me.LabelExpire)
        Me.Controls.Add(Me.PickerCommence)
        Me.Controls.Add(Me.LabelCommence)
        Me.Controls.Add(Me.PickerSeasonEnd)
        Me.Controls.Add(Me.LabelSeasonTo)
        Me.Controls.Add(Me.PickerSeasonStart)
        Me.Controls.Add(Me.LabelSeason)
        Me.Controls.Add(Me.PickerTimeEnd)
        Me.Controls.Add(Me.LabelTimeTo)
        Me.Controls.Add(Me.PickerTimeStart)
        Me.Controls.Add(Me.LabelTime)
        Me.Controls.Add(Me.CheckSunday)
        Me.Controls.Add(Me.CheckSaturday)
        Me.Controls.Add(Me.CheckFriday)
        Me.Controls.Add(Me.CheckThursday)
        Me.Controls.Add(Me.CheckWednesday)
        Me.Controls.Add(Me.CheckTuesday)
        Me.Controls.Add(Me.CheckMonday)
        Me.Controls.Add(Me.LabelDays)
        Me.Controls.Add(Me.comboCategory)
        Me.Controls.Add(Me.LabelCategory)
        Me.Controls.Add(Me.txtTitle)
        Me.Controls.Add(Me.LabelTitle)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMessageEditor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Message"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents LabelTitle As Label
    Friend WithEvents txtTitle As TextBox
    Friend WithEvents LabelCategory As Label
    Friend WithEvents comboCategory As ComboBox
    Friend WithEvents LabelDays As Label
    Friend WithEvents CheckMonday As CheckBox
    Friend WithEvents CheckTuesday As CheckBox
    Friend WithEvents CheckWednesday As CheckBox
    Friend WithEvents CheckThursday As CheckBox
    Friend WithEvents CheckFriday As CheckBox
    Friend WithEvents CheckSaturday As CheckBox
    Friend WithEvents CheckSunday As CheckBox
    Friend WithEvents LabelTime As Label
    Friend WithEvents PickerTimeStart As DateTimePicker
    Friend WithEvents LabelTimeTo As Label
    Friend WithEvents PickerTimeEnd As DateTimePicker
    Friend WithEvents LabelSeason As Label
    Friend WithEvents PickerSeasonStart As DateTimePicker
    Friend WithEvents LabelSeasonTo As Label
    Friend WithEvents PickerSeasonEnd As DateTimePicker
    Friend WithEvents LabelCommence As Label
    Friend WithEvents PickerCommence As DateTimePicker
    Friend WithEvents LabelExpire As Label
    Friend WithEvents PickerExpire As DateTimePicker
End Class
