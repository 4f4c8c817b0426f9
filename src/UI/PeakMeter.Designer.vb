Namespace UI

    Partial Class PeakMeter
        Inherits System.Windows.Forms.UserControl

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If _container IsNot Nothing Then _container.Dispose()
            End If
            _stringFormat.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        Private Sub InitializeComponent()
            SuspendLayout()
            ' 
            ' PeakMeter
            ' 
            Name = "PeakMeter"
            Size = New System.Drawing.Size(55, 150)
            ResumeLayout(False)
        End Sub

    End Class

End Namespace
