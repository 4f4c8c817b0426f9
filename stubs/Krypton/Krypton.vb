' Stand-in for the Krypton Toolkit controls (ComponentFactory.Krypton.Toolkit): KryptonLabel, whose text is
' set through Values.Text, and KryptonPanel, whose Office 2010 black palette gives it a dark background.

Namespace ComponentFactory.Krypton.Toolkit
    Public Enum PaletteMode
        Office2010Black
    End Enum

    Public Class LabelValues
        Private ReadOnly _label As Label

        Friend Sub New(label As Label)
            _label = label
        End Sub

        Public Property Text As String
            Get
                Return _label.Text
            End Get
            Set(value As String)
                _label.Text = value
            End Set
        End Property
    End Class

    Public Class KryptonLabel
        Inherits Label

        Public Sub New()
            Values = New LabelValues(Me)
        End Sub

        Public ReadOnly Property Values As LabelValues
    End Class

    Public Class KryptonPanel
        Inherits Panel
        Implements ISupportInitialize

        Private _paletteMode As PaletteMode

        Public Property PaletteMode As PaletteMode
            Get
                Return _paletteMode
            End Get
            Set(value As PaletteMode)
                _paletteMode = value
                ' Only the back colour changes here, to one fixed grey, whereas Krypton draws the
                ' whole panel from its Office 2010 black palette.
                If value = PaletteMode.Office2010Black Then BackColor = Color.FromArgb(37, 37, 37)
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
