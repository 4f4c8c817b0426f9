' Stand-in for the Infragistics WinForms tabbed MDI manager (Infragistics.Win.UltraWinTabbedMdi): every MDI
' child of MdiParent gets a tab (a button of a ToolStrip above the MDI area) after InitializeTab has set it
' up; clicking a tab activates its form, the close button closes the active form when its tab allows it.

Namespace Infragistics.Win.UltraWinTabbedMdi
    Public Enum ViewStyle
        Office2007
    End Enum

    Public Class MdiTabSettings
        Public Property AllowClose As DefaultableBoolean = DefaultableBoolean.True
        Public ReadOnly Property TabAppearance As New Appearance
    End Class

    Public Class MdiTab
        Friend Button As ToolStripButton

        Friend Sub New(form As Form)
            Me.Form = form
        End Sub

        Public ReadOnly Property Form As Form
        Public ReadOnly Property Settings As New MdiTabSettings
    End Class

    Public Class MdiTabEventArgs
        Inherits EventArgs

        Public Sub New(tab As MdiTab)
            Me.Tab = tab
        End Sub

        Public ReadOnly Property Tab As MdiTab
    End Class

    Public Class UltraTabbedMdiManager
        Inherits Component
        Implements ISupportInitialize

        Private _mdiParent As Form
        Private ReadOnly _tabs As New List(Of MdiTab)
        Private _strip As ToolStrip
        Private _closeButton As ToolStripButton

        Public Event InitializeTab(sender As Object, e As MdiTabEventArgs)

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        ''' <summary>
        ''' ViewStyle is kept but changes nothing in this stub, whereas Infragistics draws the tabs
        ''' in the chosen style.
        ''' </summary>
        Public Property ViewStyle As ViewStyle

        Public Property MdiParent As Form
            Get
                Return _mdiParent
            End Get
            Set(value As Form)
                _mdiParent = value
                AddHandler value.MdiChildActivate, AddressOf Parent_MdiChildActivate
            End Set
        End Property

        Private Sub Parent_MdiChildActivate(sender As Object, e As EventArgs)
            Dim child = _mdiParent.ActiveMdiChild
            If child IsNot Nothing AndAlso _tabs.Find(Function(t) t.Form Is child) Is Nothing Then AddTab(child)
            For Each item In _tabs
                item.Button.Checked = item.Form Is child
            Next
            If _closeButton IsNot Nothing Then
                Dim active = _tabs.Find(Function(t) t.Form Is child)
                _closeButton.Enabled = active IsNot Nothing AndAlso active.Settings.AllowClose <> DefaultableBoolean.False
            End If
        End Sub

        Private Sub AddTab(child As Form)
            Dim tab As New MdiTab(child)
            RaiseEvent InitializeTab(Me, New MdiTabEventArgs(tab))
            If _strip Is Nothing Then MakeStrip()
            tab.Button = New ToolStripButton(child.Text)
            ' Only the tab appearance's BackColor and ForeColor reach the button in this stub,
            ' whereas Infragistics also draws its other settings, such as gradients and images.
            If Not tab.Settings.TabAppearance.BackColor.IsEmpty Then tab.Button.BackColor = tab.Settings.TabAppearance.BackColor
            If Not tab.Settings.TabAppearance.ForeColor.IsEmpty Then tab.Button.ForeColor = tab.Settings.TabAppearance.ForeColor
            AddHandler tab.Button.Click, Sub() child.Activate()
            AddHandler child.TextChanged, Sub() tab.Button.Text = child.Text
            AddHandler child.FormClosed,
                Sub()
                    _tabs.Remove(tab)
                    _strip.Items.Remove(tab.Button)
                    _strip.Visible = _tabs.Count > 0
                End Sub
            _tabs.Add(tab)
            _strip.Items.Insert(_strip.Items.Count - 1, tab.Button)
            _strip.Visible = True
            child.WindowState = FormWindowState.Maximized
        End Sub

        ''' <summary>First in the form's controls, the tab strip docks inside the form's own bars, just above the MDI area.</summary>
        Private Sub MakeStrip()
            _strip = New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
            _closeButton = New ToolStripButton("×") With {.Alignment = ToolStripItemAlignment.Right}
            AddHandler _closeButton.Click, Sub() If _mdiParent.ActiveMdiChild IsNot Nothing Then _mdiParent.ActiveMdiChild.Close()
            _strip.Items.Add(_closeButton)
            _mdiParent.Controls.Add(_strip)
            _mdiParent.Controls.SetChildIndex(_strip, 0)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
