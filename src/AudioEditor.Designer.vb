<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AudioEditor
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
        Me.LabelArtist1 = New System.Windows.Forms.Label()
        Me.txtArtist1 = New System.Windows.Forms.TextBox()
        Me.LabelArtist2 = New System.Windows.Forms.Label()
        Me.txtArtist2 = New System.Windows.Forms.TextBox()
        Me.LabelArtist3 = New System.Windows.Forms.Label()
        Me.txtArtist3 = New System.Windows.Forms.TextBox()
        Me.LabelPriority = New System.Windows.Forms.Label()
        Me.NumericPriority = New System.Windows.Forms.NumericUpDown()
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
        Me.LabelChannels = New System.Windows.Forms.Label()
        Me.ListChannels = New System.Windows.Forms.CheckedListBox()
        Me.LabelCharacteristics = New System.Windows.Forms.Label()
        Me.ListCharacteristics = New System.Windows.Forms.CheckedListBox()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.NumericPriority, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(294, 511)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 34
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
        'LabelArtist1
        '
        Me.LabelArtist1.AutoSize = True
        Me.LabelArtist1.Location = New System.Drawing.Point(12, 41)
        Me.LabelArtist1.Name = "LabelArtist1"
        Me.LabelArtist1.Size = New System.Drawing.Size(90, 13)
        Me.LabelArtist1.TabIndex = 2
        Me.LabelArtist1.Text = "Artist 1"
        '
        'txtArtist1
        '
        Me.txtArtist1.Location = New System.Drawing.Point(110, 38)
        Me.txtArtist1.Name = "txtArtist1"
        Me.txtArtist1.Size = New System.Drawing.Size(330, 20)
        Me.txtArtist1.TabIndex = 3
        '
        'LabelArtist2
        '
        Me.LabelArtist2.AutoSize = True
        Me.LabelArtist2.Location = New System.Drawing.Point(12, 67)
        Me.LabelArtist2.Name = "LabelArtist2"
        Me.LabelArtist2.Size = New System.Drawing.Size(90, 13)
        Me.LabelArtist2.TabIndex = 4
        Me.LabelArtist2.Text = "Artist 2"
        '
        'txtArtist2
        '
        Me.txtArtist2.Location = New System.Drawing.Point(110, 64)
        Me.txtArtist2.Name = "txtArtist2"
        Me.txtArtist2.Size = New System.Drawing.Size(330, 20)
        Me.txtArtist2.TabIndex = 5
        '
        'LabelArtist3
        '
        Me.LabelArtist3.AutoSize = True
        Me.LabelArtist3.Location = New System.Drawing.Point(12, 93)
        Me.LabelArtist3.Name = "LabelArtist3"
        Me.LabelArtist3.Size = New System.Drawing.Size(90, 13)
        Me.LabelArtist3.TabIndex = 6
        Me.LabelArtist3.Text = "Artist 3"
        '
        'txtArtist3
        '
        Me.txtArtist3.Location = New System.Drawing.Point(110, 90)
        Me.txtArtist3.Name = "txtArtist3"
        Me.txtArtist3.Size = New System.Drawing.Size(330, 20)
        Me.txtArtist3.TabIndex = 7
        '
        'LabelPriority
        '
        Me.LabelPriority.AutoSize = True
        Me.LabelPriority.Location = New System.Drawing.Point(12, 119)
        Me.LabelPriority.Name = "LabelPriority"
        Me.LabelPriority.Size = New System.Drawing.Size(90, 13)
        Me.LabelPriority.TabIndex = 8
        Me.LabelPriority.Text = "Priority"
        '
        'NumericPriority
        '
        Me.NumericPriority.Maximum = New Decimal(New Integer() {49, 0, 0, 0})
        Me.NumericPriority.Location = New System.Drawing.Point(110, 116)
        Me.NumericPriority.Name = "NumericPriority"
        Me.NumericPriority.Size = New System.Drawing.Size(60, 20)
        Me.NumericPriority.TabIndex = 9
        '
        'LabelDays
        '
        Me.LabelDays.AutoSize = True
        Me.LabelDays.Location = New System.Drawing.Point(12, 147)
        Me.LabelDays.Name = "LabelDays"
        Me.LabelDays.Size = New System.Drawing.Size(90, 13)
        Me.LabelDays.TabIndex = 10
        Me.LabelDays.Text = "Plays on"
        '
        'CheckMonday
        '
        Me.CheckMonday.AutoSize = True
        Me.CheckMonday.Location = New System.Drawing.Point(110, 146)
        Me.CheckMonday.Name = "CheckMonday"
        Me.CheckMonday.Size = New System.Drawing.Size(46, 17)
        Me.CheckMonday.TabIndex = 11
        Me.CheckMonday.Text = "Mon"
        '
        'CheckTuesday
        '
        Me.CheckTuesday.AutoSize = True
        Me.CheckTuesday.Location = New System.Drawing.Point(157, 146)
        Me.CheckTuesday.Name = "CheckTuesday"
        Me.CheckTuesday.Size = New System.Drawing.Size(46, 17)
        Me.CheckTuesday.TabIndex = 12
        Me.CheckTuesday.Text = "Tue"
        '
        'CheckWednesday
        '
        Me.CheckWednesday.AutoSize = True
        Me.CheckWednesday.Location = New System.Drawing.Point(204, 146)
        Me.CheckWednesday.Name = "CheckWednesday"
        Me.CheckWednesday.Size = New System.Drawing.Size(46, 17)
        Me.CheckWednesday.TabIndex = 13
        Me.CheckWednesday.Text = "Wed"
        '
        'CheckThursday
        '
        Me.CheckThursday.AutoSize = True
        Me.CheckThursday.Location = New System.Drawing.Point(251, 146)
        Me.CheckThursday.Name = "CheckThursday"
        Me.CheckThursday.Size = New System.Drawing.Size(46, 17)
        Me.CheckThursday.TabIndex = 14
        Me.CheckThursday.Text = "Thu"
        '
        'CheckFriday
        '
        Me.CheckFriday.AutoSize = True
        Me.CheckFriday.Location = New System.Drawing.Point(298, 146)
        Me.CheckFriday.Name = "CheckFriday"
        Me.CheckFriday.Size = New System.Drawing.Size(46, 17)
        Me.CheckFriday.TabIndex = 15
        Me.CheckFriday.Text = "Fri"
        '
        'CheckSaturday
        '
        Me.CheckSaturday.AutoSize = True
        Me.CheckSaturday.Location = New System.Drawing.Point(345, 146)
        Me.CheckSaturday.Name = "CheckSaturday"
        Me.CheckSaturday.Size = New System.Drawing.Size(46, 17)
        Me.CheckSaturday.TabIndex = 16
        Me.CheckSaturday.Text = "Sat"
        '
        'CheckSunday
        '
        Me.CheckSunday.AutoSize = True
        Me.CheckSunday.Location = New System.Drawing.Point(392, 146)
        Me.CheckSunday.Name = "CheckSunday"
        Me.CheckSunday.Size = New System.Drawing.Size(46, 17)
        Me.CheckSunday.TabIndex = 17
        Me.CheckSunday.Text = "Sun"
        '
        'LabelTime
        '
        Me.LabelTime.AutoSize = True
        Me.LabelTime.Location = New System.Drawing.Point(12, 173)
        Me.LabelTime.Name = "LabelTime"
        Me.LabelTime.Size = New System.Drawing.Size(90, 13)
        Me.LabelTime.TabIndex = 18
        Me.LabelTime.Text = "Time of day"
        '
        'PickerTimeStart
        '
        Me.PickerTimeStart.CustomFormat = "HH:mm"
        Me.PickerTimeStart.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.PickerTimeStart.ShowUpDown = True
        Me.PickerTimeStart.Location = New System.Drawing.Point(110, 170)
        Me.PickerTimeStart.Name = "PickerTimeStart"
        Me.PickerTimeStart.Size = New System.Drawing.Size(100, 20)
        Me.PickerTimeStart.TabIndex = 19
        '
        'LabelTimeTo
        '
        Me.LabelTimeTo.AutoSize = True
        Me.LabelTimeTo.Location = New System.Drawing.Point(216, 173)
        Me.LabelTimeTo.Name = "LabelTimeTo"
        Me.LabelTimeTo.Size = New System.Drawing.Size(16, 13)
        Me.LabelTimeTo.TabIndex = 20
        Me.LabelTimeTo.Text = "to"
        '
        'PickerTimeEnd
        '
        Me.PickerTimeEnd.CustomFormat = "HH:mm"
        Me.PickerTimeEnd.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.PickerTimeEnd.ShowUpDown = True
        Me.PickerTimeEnd.Location = New System.Drawing.Point(238, 170)
        Me.PickerTimeEnd.Name = "PickerTimeEnd"
        Me.PickerTimeEnd.Size = New System.Drawing.Size(100, 20)
        Me.PickerTimeEnd.TabIndex = 21
        '
        'LabelSeason
        '
        Me.LabelSeason.AutoSize = True
        Me.LabelSeason.Location = New System.Drawing.Point(12, 199)
        Me.LabelSeason.Name = "LabelSeason"
        Me.LabelSeason.Size = New System.Drawing.Size(90, 13)
        Me.LabelSeason.TabIndex = 22
        Me.LabelSeason.Text = "Season"
        '
        'PickerSeasonStart
        '
        Me.PickerSeasonStart.CustomFormat = "dd MMM"
        Me.PickerSeasonStart.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.PickerSeasonStart.Location = New System.Drawing.Point(110, 196)
        Me.PickerSeasonStart.Name = "PickerSeasonStart"
        Me.PickerSeasonStart.Size = New System.Drawing.Size(100, 20)
        Me.PickerSeasonStart.TabIndex = 23
        '
        'LabelSeasonTo
        '
        Me.LabelSeasonTo.AutoSize = True
        Me.LabelSeasonTo.Location = New System.Drawing.Point(216, 199)
        Me.LabelSeasonTo.Name = "LabelSeasonTo"
        Me.LabelSeasonTo.Size = New System.Drawing.Size(16, 13)
        Me.LabelSeasonTo.TabIndex = 24
        Me.LabelSeasonTo.Text = "to"
        '
        'PickerSeasonEnd
        '
        Me.PickerSeasonEnd.CustomFormat = "dd MMM"
        Me.PickerSeasonEnd.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.PickerSeasonEnd.Location = New System.Drawing.Point(238, 196)
        Me.PickerSeasonEnd.Name = "PickerSeasonEnd"
        Me.PickerSeasonEnd.Size = New System.Drawing.Size(100, 20)
        Me.PickerSeasonEnd.TabIndex = 25
        '
        'LabelCommence
        '
        Me.LabelCommence.AutoSize = True
        Me.LabelCommence.Location = New System.Drawing.Point(12, 225)
        Me.LabelCommence.Name = "LabelCommence"
        Me.LabelCommence.Size = New System.Drawing.Size(90, 13)
        Me.LabelCommence.TabIndex = 26
        Me.LabelCommence.Text = "Commence date"
        '
        'PickerCommence
        '
        Me.PickerCommence.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.PickerCommence.ShowCheckBox = True
        Me.PickerCommence.Checked = False
        Me.PickerCommence.Location = New System.Drawing.Point(110, 222)
        Me.PickerCommence.Name = "PickerCommence"
        Me.PickerCommence.Size = New System.Drawing.Size(150, 20)
        Me.PickerCommence.TabIndex = 27
        '
        'LabelExpire
        '
        Me.LabelExpire.AutoSize = True
        Me.LabelExpire.Location = New System.Drawing.Point(12, 251)
        Me.LabelExpire.Name = "LabelExpire"
        Me.LabelExpire.Size = New System.Drawing.Size(90, 13)
        Me.LabelExpire.TabIndex = 28
        Me.LabelExpire.Text = "Expire date"
        '
        'PickerExpire
        '
        Me.PickerExpire.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.PickerExpire.ShowCheckBox = True
        Me.PickerExpire.Checked = False
        Me.PickerExpire.Location = New System.Drawing.Point(110, 248)
        Me.PickerExpire.Name = "PickerExpire"
        Me.PickerExpire.Size = New System.Drawing.Size(150, 20)
        Me.PickerExpire.TabIndex = 29
        '
        'LabelChannels
        '
        Me.LabelChannels.AutoSize = True
        Me.LabelChannels.Location = New System.Drawing.Point(12, 277)
        Me.LabelChannels.Name = "LabelChannels"
        Me.LabelChannels.Size = New System.Drawing.Size(90, 13)
        Me.LabelChannels.TabIndex = 30
        Me.LabelChannels.Text = "Channels"
        '
        'ListChannels
        '
        Me.ListChannels.CheckOnClick = True
        Me.ListChannels.FormattingEnabled = True
        Me.ListChannels.Location = New System.Drawing.Point(110, 274)
        Me.ListChannels.Name = "ListChannels"
        Me.ListChannels.Size = New System.Drawing.Size(330, 94)
        Me.ListChannels.TabIndex = 31
        '
        'LabelCharacteristics
        '
        Me.LabelCharacteristics.AutoSize = True
        Me.LabelCharacteristics.Location = New System.Drawing.Point(12, 377)
        Me.LabelCharacteristics.Name = "LabelCharacteristics"
        Me.LabelCharacteristics.Size = New System.Drawing.Size(90, 13)
        Me.LabelCharacteristics.TabIndex = 32
        Me.LabelCharacteristics.Text = "Characteristics"
        '
        'ListCharacteristics
        '
        Me.ListCharacteristics.CheckOnClick = True
        Me.ListCharacteristics.FormattingEnabled = True
        Me.ListCharacteristics.Location = New System.Drawing.Point(110, 374)
        Me.ListCharacteristics.Name = "ListCharacteristics"
        Me.ListCharacteristics.Size = New System.Drawing.Size(330, 124)
        Me.ListCharacteristics.TabIndex = 33
        '
        'AudioEditor
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(452, 552)
        Me.Controls.Add(Me.ListCharacteristics)
        Me.Controls.Add(Me.LabelCharacteristics)
        Me.Controls.Add(Me.ListChannels)
        Me.Controls.Add(Me.LabelChannels)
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
        Me.Controls.Add(Me.NumericPriority)
        Me.Controls.Add(Me.LabelPriority)
        Me.Controls.Add(Me.txtArtist3)
        Me.Controls.Add(Me.LabelArtist3)
        Me.Controls.Add(Me.txtArtist2)
        Me.Controls.Add(Me.LabelArtist2)
        Me.Controls.Add(Me.txtArtist1)
        Me.Controls.Add(Me.LabelArtist1)
        Me.Controls.Add(Me.txtTitle)
        Me.Controls.Add(Me.LabelTitle)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AudioEditor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Song"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.NumericPriority, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents LabelTitle As Label
    Friend WithEvents txtTitle As TextBox
    Friend WithEvents LabelArtist1 As Label
    Friend WithEvents txtArtist1 As TextBox
    Friend WithEvents LabelArtist2 As Label
    Friend WithEvents txtArtist2 As TextBox
    Friend WithEvents LabelArtist3 As Label
    Friend WithEvents txtArtist3 As TextBox
    Friend WithEvents LabelPriority As Label
    Friend WithEvents NumericPriority As NumericUpDown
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
    Friend WithEvents LabelChannels As Label
    Friend WithEvents ListChannels As CheckedListBox
    Friend WithEvents LabelCharacteristics As Label
    Friend WithEvents ListCharacteristics As CheckedListBox
End Class
