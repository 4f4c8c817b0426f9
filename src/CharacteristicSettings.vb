Public Class CharacteristicSettings
    ''' <summary>
    ''' Write-only; the label only displays the name.
    ''' </summary>
    Public WriteOnly Property CharacteristicName As String
        Set(value As String)
            LabelName.Text = value
        End Set
    End Property

    Public Property Breakable As Boolean
        Get
            Return checkBreakable.Checked
        End Get
        Set(value As Boolean)
            checkBreakable.Checked = value
        End Set
    End Property

    Public Property MaxSequence As Integer
        Get
            Return CInt(NumericUpMax.Value)
        End Get
        Set(value As Integer)
            ' NumericUpDown throws outside its Minimum to Maximum range, which the designer leaves
            ' at 0 to 100, so a stored value outside it is shown at the nearer end.
            NumericUpMax.Value = Math.Max(NumericUpMax.Minimum, Math.Min(NumericUpMax.Maximum, value))
        End Set
    End Property

    Private Sub CharacteristicSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
