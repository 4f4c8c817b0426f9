' Stand-in for the Infragistics WinForms tool-tip manager (Infragistics.Win.UltraWinToolTip): a component of
' the form that holds its ContainingControl; the program gives it no tool tips to show.

Namespace Infragistics.Win.UltraWinToolTip
    Public Class UltraToolTipManager
        Inherits Component

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property ContainingControl As ContainerControl
    End Class
End Namespace
