' Stand-in for the Infragistics WinForms progress bar (Infragistics.Win.UltraWinProgressBar): a drawn bar
' filled to Value of Maximum in the FillAppearance colours, with its Text on top, where [Percent] stands for
' the percentage and [Formatted] for the percentage with a % sign.

Namespace Infragistics.Win.UltraWinProgressBar
    Public Class UltraProgressBar
        Inherits Control

        Private _maximum As Integer = 100
        Private _value As Integer
        Private _appearance As Appearance

        Public Sub New()
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Property Appearance As Appearance
            Get
                Return _appearance
            End Get
            Set(value As Appearance)
                _appearance = value
                ' The appearance's colours are copied onto the control only when the appearance is
                ' assigned, so later changes to it don't show here, unlike Infragistics, where an
                ' appearance's changes reach its control.
                If value IsNot Nothing Then value.ApplyTo(Me)
            End Set
        End Property

        Public Property FillAppearance As Appearance
        Public Property BorderStyle As UIElementBorderStyle
        Public Property UseOsThemes As DefaultableBoolean

        Public Property Maximum As Integer
            Get
                Return _maximum
            End Get
            Set(value As Integer)
                _maximum = value
                Me.Value = _value
            End Set
        End Property

        ''' <summary>Kept between 0 and Maximum.</summary>
        Public Property Value As Integer
            Get
                Return _value
            End Get
            Set(value As Integer)
                _value = Math.Max(0, Math.Min(_maximum, value))
                Invalidate()
            End Set
        End Property

        Public Sub IncrementValue(amount As Integer)
            Value = _value + amount
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim percent = If(_maximum > 0, CInt(_value * 100L \ _maximum), 0)
            Dim filled As New Rectangle(0, 0, CInt(Width * CLng(percent) \ 100), Height)
            If filled.Width > 0 AndAlso filled.Height > 0 Then
                Dim color1 = If(FillAppearance Is Nothing OrElse FillAppearance.BackColor.IsEmpty, SystemColors.Highlight, FillAppearance.BackColor)
                Dim color2 = If(FillAppearance Is Nothing OrElse FillAppearance.BackColor2.IsEmpty, color1, FillAppearance.BackColor2)
                Dim mode = If(FillAppearance IsNot Nothing AndAlso FillAppearance.BackGradientStyle = GradientStyle.Vertical, LinearGradientMode.Vertical, LinearGradientMode.Horizontal)
                Using brush As New LinearGradientBrush(New Rectangle(0, 0, Math.Max(1, Width), Math.Max(1, Height)), color1, color2, mode)
                    e.Graphics.FillRectangle(brush, filled)
                End Using
            End If
            ' Only the [Formatted] and [Percent] tokens are replaced in this stub, while the
            ' Infragistics bar also fills in other tokens such as [Value] and [Maximum].
            Dim shown = Text.Replace("[Formatted]", percent & "%").Replace("[Percent]", percent.ToString())
            TextRenderer.DrawText(e.Graphics, shown, Font, ClientRectangle, ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
            If BorderStyle <> UIElementBorderStyle.None Then ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        End Sub
    End Class
End Namespace
