' Stand-in for the Infragistics WinForms Misc controls (Infragistics.Win.Misc): UltraButton, UltraLabel,
' UltraPanel, UltraGroupBox and UltraPopupControlContainer, built on Button, Label, Panel, GroupBox and
' ToolStripDropDown.

Namespace Infragistics.Win.Misc
    Public Class UltraButton
        Inherits Button

        Private _appearance As Appearance
        Private _imageSize As Size = Size.Empty

        Public Property Appearance As Appearance
            Get
                Return _appearance
            End Get
            Set(value As Appearance)
                _appearance = value
                ShowAppearance()
            End Set
        End Property

        ''' <summary>The appearance's image is drawn at this size.</summary>
        Public Property ImageSize As Size
            Get
                Return _imageSize
            End Get
            Set(value As Size)
                _imageSize = value
                ShowAppearance()
            End Set
        End Property

        ''' <summary>
        ''' This is only stored in this stub, which draws the button the same whatever the value,
        ''' unlike Infragistics, where it chooses between themed and non-themed drawing.
        ''' </summary>
        Public Property UseOsThemes As DefaultableBoolean

        Private Sub ShowAppearance()
            If _appearance Is Nothing Then Return
            _appearance.ApplyTo(Me)
            If _appearance.Image IsNot Nothing AndAlso Not _imageSize.IsEmpty Then
                Image = New Bitmap(_appearance.Image, _imageSize)
            End If
        End Sub
    End Class

    Public Class UltraLabel
        Inherits Label

        Private _appearance As Appearance

        Public Property Appearance As Appearance
            Get
                Return _appearance
            End Get
            Set(value As Appearance)
                _appearance = value
                If value IsNot Nothing Then value.ApplyTo(Me)
            End Set
        End Property
    End Class

    ''' <summary>A panel whose child controls go into its ClientArea.</summary>
    Public Class UltraPanel
        Inherits Panel

        Private ReadOnly _clientArea As New Panel With {.Dock = DockStyle.Fill}
        Private _appearance As Appearance

        Public Sub New()
            Controls.Add(_clientArea)
        End Sub

        Public ReadOnly Property ClientArea As Panel
            Get
                Return _clientArea
            End Get
        End Property

        Public Property Appearance As Appearance
            Get
                Return _appearance
            End Get
            Set(value As Appearance)
                _appearance = value
                If value IsNot Nothing Then value.ApplyTo(Me)
            End Set
        End Property
    End Class

    Public Class UltraGroupBox
        Inherits GroupBox
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>
    ''' Shows its PopupControl in a drop-down window, under a control or at the mouse pointer, until it
    ''' is closed or the user clicks elsewhere.
    ''' </summary>
    Public Class UltraPopupControlContainer
        Inherits Component

        Private _dropDown As ToolStripDropDown

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property PopupControl As Control
        Public Property PreferredDropDownSize As Size = Size.Empty

        Public ReadOnly Property IsDisplayed As Boolean
            Get
                Return _dropDown IsNot Nothing AndAlso _dropDown.Visible
            End Get
        End Property

        Public Sub Show()
            ShowAt(Cursor.Position)
        End Sub

        Public Sub Show(owner As Control)
            ShowAt(owner.PointToScreen(New Point(0, owner.Height)))
        End Sub

        Public Sub Close()
            If _dropDown IsNot Nothing Then _dropDown.Close()
        End Sub

        Private Sub ShowAt(screenLocation As Point)
            If PopupControl Is Nothing Then Return
            If _dropDown Is Nothing Then
                _dropDown = New ToolStripDropDown With {.Padding = Padding.Empty}
                _dropDown.Items.Add(New ToolStripControlHost(PopupControl) With {.Margin = Padding.Empty, .Padding = Padding.Empty, .AutoSize = False})
            End If
            Dim host = _dropDown.Items(0)
            host.Size = If(PreferredDropDownSize.IsEmpty, PopupControl.Size, PreferredDropDownSize)
            PopupControl.Bounds = New Rectangle(Point.Empty, host.Size)
            PopupControl.Visible = True
            _dropDown.Show(screenLocation)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _dropDown IsNot Nothing Then _dropDown.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
