<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ManageUsers
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ManageUsers))
        Dim Appearance = New Infragistics.Win.Appearance()
        Dim UltraGridBand1 = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
        Dim UltraGridColumn1 = New Infragistics.Win.UltraWinGrid.UltraGridColumn("ID", -1, Nothing, 0, Infragistics.Win.UltraWinGrid.SortIndicator.Ascending, False)
        Dim UltraGridColumn2 = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Name")
        Dim Appearance2 = New Infragistics.Win.Appearance()
        Dim Appearance3 = New Infragistics.Win.Appearance()
        Dim Appearance4 = New Infragistics.Win.Appearance()
        Dim Appearance5 = New Infragistics.Win.Appearance()
        Dim Appearance6 = New Infragistics.Win.Appearance()
        Dim Appearance7 = New Infragistics.Win.Appearance()
        Dim Appearance8 = New Infragistics.Win.Appearance()
        Dim Appearance9 = New Infragistics.Win.Appearance()
        Dim Appearance10 = New Infragistics.Win.Appearance()
        Dim Appearance11 = New Infragistics.Win.Appearance()
        Dim Appearance12 = New Infragistics.Win.Appearance()
        Dim UltraToolbar1 = New Infragistics.Win.UltraWinToolbars.UltraToolbar("UltraToolbar1")
        Dim ButtonTool1 = New Infragistics.Win.UltraWinToolbars.ButtonTool("Add User")
        Dim ButtonTool2 = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete User")
        Dim ButtonTool8 = New Infragistics.Win.UltraWinToolbars.ButtonTool("Add User")
        Dim Appearance15 = New Infragistics.Win.Appearance()
        Dim ButtonTool9 = New Infragistics.Win.UltraWinToolbars.ButtonTool("Delete User")
        Dim Appearance16 = New Infragistics.Win.Appearance()
        Dim ControlContainerTool2 = New Infragistics.Win.UltraWinToolbars.ControlContainerTool("ControlContainerTool1")
        Me.UltraGridUsers = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.UltraGroupBox1 = New Infragistics.Win.Misc.UltraGroupBox()
        Me.UltraCheckEditor14 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraButtonChangePassword = New Infragistics.Win.Misc.UltraButton()
        Me.UltraButtonSaveUser = New Infragistics.Win.Misc.UltraButton()
        Me.UltraCheckEditor13 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraCheckEditor12 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraCheckEditor11 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraCheckEditor10 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraCheckEditor9 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraCheckEditor8 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraCheckEditor7 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraCheckEditor6 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraCheckEditor5 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraCheckEditor4 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraCheckEditor3 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraCheckEditor2 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraCheckEditor1 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.ManageUsers_Fill_Panel = New Infragistics.Win.Misc.UltraPanel()
        Me._ManageUsers_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._ManageUsers_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._ManageUsers_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._ManageUsers_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        CType(Me.UltraGridUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraGroupBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraGroupBox1.SuspendLayout()
        CType(Me.UltraCheckEditor14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCheckEditor13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCheckEditor12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCheckEditor11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCheckEditor10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCheckEditor9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCheckEditor8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCheckEditor7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCheckEditor6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCheckEditor5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCheckEditor4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCheckEditor3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCheckEditor2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCheckEditor1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ManageUsers_Fill_Panel.ClientArea.SuspendLayout()
        Me.ManageUsers_Fill_Panel.SuspendLayout()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UltraGridUsers
        '
        resources.ApplyResources(Me.UltraGridUsers, "UltraGridUsers")
        Appearance.BackColor = System.Drawing.SystemColors.Window
        Appearance.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.UltraGridUsers.DisplayLayout.Appearance = Appearance
        Me.UltraGridUsers.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
        UltraGridColumn1.Header.VisiblePosition = 0
        UltraGridColumn1.Hidden = True
        UltraGridColumn2.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        UltraGridColumn2.Header.VisiblePosition = 1
        UltraGridBand1.Columns.AddRange(New Object() {UltraGridColumn1, UltraGridColumn2})
        Me.UltraGridUsers.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
        Me.UltraGridUsers.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UltraGridUsers.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance2.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance2.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance2.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance2.BorderColor = System.Drawing.SystemColors.Window
        Me.UltraGridUsers.DisplayLayout.GroupByBox.Appearance = Appearance2
        Appearance3.ForeColor = System.Drawing.SystemColors.GrayText
        Me.UltraGridUsers.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance3
        Me.UltraGridUsers.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance4.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance4.BackColor2 = System.Drawing.SystemColors.Control
        Appearance4.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance4.ForeColor = System.Drawing.SystemColors.GrayText
        Me.UltraGridUsers.DisplayLayout.GroupByBox.PromptAppearance = Appearance4
        Me.UltraGridUsers.DisplayLayout.MaxColScrollRegions = 1
        Me.UltraGridUsers.DisplayLayout.MaxRowScrollRegions = 1
        Appearance5.BackColor = System.Drawing.SystemColors.Window
        Appearance5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.UltraGridUsers.DisplayLayout.Override.ActiveCellAppearance = Appearance5
        Appearance6.BackColor = System.Drawing.SystemColors.Highlight
        Appearance6.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.UltraGridUsers.DisplayLayout.Override.ActiveRowAppearance = Appearance6
        Me.UltraGridUsers.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
        Me.UltraGridUsers.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraGridUsers.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraGridUsers.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraGridUsers.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.UltraGridUsers.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance7.BackColor = System.Drawing.SystemColors.Window
        Me.UltraGridUsers.DisplayLayout.Override.CardAreaAppearance = Appearance7
        Appearance8.BorderColor = System.Drawing.Color.Silver
        Appearance8.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.UltraGridUsers.DisplayLayout.Override.CellAppearance = Appearance8
        Me.UltraGridUsers.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
        Me.UltraGridUsers.DisplayLayout.Override.CellPadding = 0
        Appearance9.BackColor = System.Drawing.SystemColors.Control
        Appearance9.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance9.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance9.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance9.BorderColor = System.Drawing.SystemColors.Window
        Me.UltraGridUsers.DisplayLayout.Override.GroupByRowAppearance = Appearance9
        resources.ApplyResources(Appearance10, "Appearance10")
        Me.UltraGridUsers.DisplayLayout.Override.HeaderAppearance = Appearance10
        Me.UltraGridUsers.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.UltraGridUsers.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance11.BackColor = System.Drawing.SystemColors.Window
        Appearance11.BorderColor = System.Drawing.Color.Silver
        Me.UltraGridUsers.DisplayLayout.Override.RowAppearance = Appearance11
        Me.UltraGridUsers.DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
        Me.UltraGridUsers.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[True]
        Me.UltraGridUsers.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.UltraGridUsers.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.UltraGridUsers.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.[Single]
        Appearance12.BackColor = System.Drawing.SystemColors.ControlLight
        Me.UltraGridUsers.DisplayLayout.Override.TemplateAddRowAppearance = Appearance12
        Me.UltraGridUsers.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.UltraGridUsers.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.UltraGridUsers.Name = "UltraGridUsers"
        '
        'UltraGroupBox1
        '
        resources.ApplyResources(Me.UltraGroupBox1, "UltraGroupBox1")
        Me.UltraGroupBox1.Controls.Add(Me.UltraCheckEditor14)
        Me.UltraGroupBox1.Controls.Add(Me.UltraButtonChangePassword)
        Me.UltraGroupBox1.Controls.Add(Me.UltraButtonSaveUser)
        Me.UltraGroupBox1.Controls.Add(Me.UltraCheckEditor13)
        Me.UltraGroupBox1.Controls.Add(Me.UltraCheckEditor12)
        Me.UltraGroupBox1.Controls.Add(Me.UltraCheckEditor11)
        Me.UltraGroupBox1.Controls.Add(Me.UltraCheckEditor10)
        Me.UltraGroupBox1.Controls.Add(Me.UltraCheckEditor9)
        Me.UltraGroupBox1.Controls.Add(Me.UltraCheckEditor8)
        Me.UltraGroupBox1.Controls.Add(Me.UltraCheckEditor7)
        Me.UltraGroupBox1.Controls.Add(Me.UltraCheckEditor6)
        Me.UltraGroupBox1.Controls.Add(Me.UltraCheckEditor5)
        Me.UltraGroupBox1.Controls.Add(Me.UltraCheckEditor4)
        Me.UltraGroupBox1.Controls.Add(Me.UltraCheckEditor3)
        Me.UltraGroupBox1.Controls.Add(Me.UltraCheckEditor2)
        Me.UltraGroupBox1.Controls.Add(Me.UltraCheckEditor1)
        Me.UltraGroupBox1.Name = "UltraGroupBox1"
        '
        'UltraCheckEditor14
        '
        resources.ApplyResources(Me.UltraCheckEditor14, "UltraCheckEditor14")
        Me.UltraCheckEditor14.Name = "UltraCheckEditor14"
        '
        'UltraButtonChangePassword
        '
        resources.ApplyResources(Me.UltraButtonChangePassword, "UltraButtonChangePassword")
        Me.UltraButtonChangePassword.Name = "UltraButtonChangePassword"
        '
        'UltraButtonSaveUser
        '
        resources.ApplyResources(Me.UltraButtonSaveUser, "UltraButtonSaveUser")
        Me.UltraButtonSaveUser.Name = "UltraButtonSaveUser"
        '
        'UltraCheckEditor13
        '
        resources.ApplyResources(Me.UltraCheckEditor13, "UltraCheckEditor13")
        Me.UltraCheckEditor13.Name = "UltraCheckEditor13"
        '
        'UltraCheckEditor12
        '
        resources.ApplyResources(Me.UltraCheckEditor12, "UltraCheckEditor12")
        Me.UltraCheckEditor12.Name = "UltraCheckEditor12"
        '
        'UltraCheckEditor11
        '
        resources.ApplyResources(Me.UltraCheckEditor11, "UltraCheckEditor11")
        Me.UltraCheckEditor11.Name = "UltraCheckEditor11"
        '
        'UltraCheckEditor10
        '
        resources.ApplyResources(Me.UltraCheckEditor10, "UltraCheckEditor10")
        Me.UltraCheckEditor10.Name = "UltraCheckEditor10"
        '
        'UltraCheckEditor9
        '
        resources.ApplyResources(Me.UltraCheckEditor9, "UltraCheckEditor9")
        Me.UltraCheckEditor9.Name = "UltraCheckEditor9"
        '
        'UltraCheckEditor8
        '
        resources.ApplyResources(Me.UltraCheckEditor8, "UltraCheckEditor8")
        Me.UltraCheckEditor8.Name = "UltraCheckEditor8"
        '
        'UltraCheckEditor7
        '
        resources.ApplyResources(Me.UltraCheckEditor7, "UltraCheckEditor7")
        Me.UltraCheckEditor7.Name = "UltraCheckEditor7"
        '
        'UltraCheckEditor6
        '
        resources.ApplyResources(Me.UltraCheckEditor6, "UltraCheckEditor6")
        Me.UltraCheckEditor6.Name = "UltraCheckEditor6"
        '
        'UltraCheckEditor5
        '
        resources.ApplyResources(Me.UltraCheckEditor5, "UltraCheckEditor5")
        Me.UltraCheckEditor5.Name = "UltraCheckEditor5"
        '
        'UltraCheckEditor4
        '
        resources.ApplyResources(Me.UltraCheckEditor4, "UltraCheckEditor4")
        Me.UltraCheckEditor4.Name = "UltraCheckEditor4"
        '
        'UltraCheckEditor3
        '
        resources.ApplyResources(Me.UltraCheckEditor3, "UltraCheckEditor3")
        Me.UltraCheckEditor3.Name = "UltraCheckEditor3"
        '
        'UltraCheckEditor2
        '
        resources.ApplyResources(Me.UltraCheckEditor2, "UltraCheckEditor2")
        Me.UltraCheckEditor2.Name = "UltraCheckEditor2"
        '
        'UltraCheckEditor1
        '
        resources.ApplyResources(Me.UltraCheckEditor1, "UltraCheckEditor1")
        Me.UltraCheckEditor1.Name = "UltraCheckEditor1"
        '
        'ManageUsers_Fill_Panel
        '
        '
        'ManageUsers_Fill_Panel.ClientArea
        '
        Me.ManageUsers_Fill_Panel.ClientArea.Controls.Add(Me.UltraGroupBox1)
        Me.ManageUsers_Fill_Panel.ClientArea.Controls.Add(Me.UltraGridUsers)
        Me.ManageUsers_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.ManageUsers_Fill_Panel, "ManageUsers_Fill_Panel")
        Me.ManageUsers_Fill_Panel.Name = "ManageUsers_Fill_Panel"
        '
        '_ManageUsers_Toolbars_Dock_Area_Left
        '
        Me._ManageUsers_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ManageUsers_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._ManageUsers_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._ManageUsers_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me._ManageUsers_Toolbars_Dock_Area_Left, "_ManageUsers_Toolbars_Dock_Area_Left")
        Me._ManageUsers_Toolbars_Dock_Area_Left.Name = "_ManageUsers_Toolbars_Dock_Area_Left"
        Me._ManageUsers_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        Me.UltraToolbarsManager1.MiniToolbar.AutoShow = Infragistics.Win.UltraWinToolbars.MiniToolbarAutoShow.Never
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        UltraToolbar1.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1, ButtonTool2})
        resources.ApplyResources(UltraToolbar1, "UltraToolbar1")
        Me.UltraToolbarsManager1.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        Appearance15.Image = My.Resources.Add32
        ButtonTool8.SharedPropsInternal.AppearancesSmall.Appearance = Appearance15
        resources.ApplyResources(ButtonTool8.SharedPropsInternal, "ButtonTool8.SharedPropsInternal")
        ButtonTool8.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars
        ButtonTool8.ForceApplyResources = "SharedPropsInternal"
        Appearance16.Image = My.Resources.Delete32
        ButtonTool9.SharedPropsInternal.AppearancesSmall.Appearance = Appearance16
        resources.ApplyResources(ButtonTool9.SharedPropsInternal, "ButtonTool9.SharedPropsInternal")
        ButtonTool9.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars
        ButtonTool9.ForceApplyResources = "SharedPropsInternal"
        resources.ApplyResources(ControlContainerTool2.SharedPropsInternal, "ControlContainerTool2.SharedPropsInternal")
        ControlContainerTool2.ForceApplyResources = "SharedPropsInternal"
        Me.UltraToolbarsManager1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool8, ButtonTool9, ControlContainerTool2})
        '
        '_ManageUsers_Toolbars_Dock_Area_Right
        '
        Me._ManageUsers_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ManageUsers_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._ManageUsers_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._ManageUsers_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me._ManageUsers_Toolbars_Dock_Area_Right, "_ManageUsers_Toolbars_Dock_Area_Right")
        Me._ManageUsers_Toolbars_Dock_Area_Right.Name = "_ManageUsers_Toolbars_Dock_Area_Right"
        Me._ManageUsers_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_ManageUsers_Toolbars_Dock_Area_Top
        '
        Me._ManageUsers_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ManageUsers_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._ManageUsers_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._ManageUsers_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me._ManageUsers_Toolbars_Dock_Area_Top, "_ManageUsers_Toolbars_Dock_Area_Top")
        Me._ManageUsers_Toolbars_Dock_Area_Top.Name = "_ManageUsers_Toolbars_Dock_Area_Top"
        Me._ManageUsers_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_ManageUsers_Toolbars_Dock_Area_Bottom
        '
        Me._ManageUsers_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ManageUsers_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._ManageUsers_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._ManageUsers_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me._ManageUsers_Toolbars_Dock_Area_Bottom, "_ManageUsers_Toolbars_Dock_Area_Bottom")
        Me._ManageUsers_Toolbars_Dock_Area_Bottom.Name = "_ManageUsers_Toolbars_Dock_Area_Bottom"
        Me._ManageUsers_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'ManageUsers
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ManageUsers_Fill_Panel)
        Me.Controls.Add(Me._ManageUsers_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._ManageUsers_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._ManageUsers_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._ManageUsers_Toolbars_Dock_Area_Top)
        Me.Name = "ManageUsers"
        CType(Me.UltraGridUsers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraGroupBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraGroupBox1.ResumeLayout(False)
        CType(Me.UltraCheckEditor14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCheckEditor13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCheckEditor12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCheckEditor11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCheckEditor10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCheckEditor9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCheckEditor8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCheckEditor7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCheckEditor6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCheckEditor5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCheckEditor4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCheckEditor3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCheckEditor2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCheckEditor1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ManageUsers_Fill_Panel.ClientArea.ResumeLayout(False)
        Me.ManageUsers_Fill_Panel.ResumeLayout(False)
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents UltraGridUsers As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents UltraGroupBox1 As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents ManageUsers_Fill_Panel As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _ManageUsers_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ManageUsers_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ManageUsers_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ManageUsers_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents UltraCheckEditor1 As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraCheckEditor13 As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraCheckEditor12 As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraCheckEditor11 As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraCheckEditor10 As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraCheckEditor9 As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraCheckEditor8 As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraCheckEditor7 As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraCheckEditor6 As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraCheckEditor5 As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraCheckEditor4 As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraCheckEditor3 As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraCheckEditor2 As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraButtonChangePassword As Infragistics.Win.Misc.UltraButton
    Friend WithEvents UltraButtonSaveUser As Infragistics.Win.Misc.UltraButton
    Friend WithEvents UltraCheckEditor14 As Infragistics.Win.UltraWinEditors.UltraCheckEditor
End Class
