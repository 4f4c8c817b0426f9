' Stand-in for 10Tec iGrid.NET (TenTec.Windows.iGridLib): the drop-down list a grid cell edits
' with. A cell using it stores the picked item's value and shows that item's text.

Namespace TenTec.Windows.iGridLib

    ''' <summary>What a cell's DropDownControl can be; iGDropDownList is the one kind there is.</summary>
    Public Interface IiGDropDownControl
    End Interface

    Public Class iGDropDownListItem
        Friend Sub New(value As Object, text As String)
            Me.Value = value
            Me.Text = text
        End Sub

        Public ReadOnly Property Value As Object
        Public ReadOnly Property Text As String
    End Class

    Public Class iGDropDownListItemCollection
        Friend ReadOnly List As New List(Of iGDropDownListItem)

        Public Function Add(value As Object, text As String) As iGDropDownListItem
            Dim item As New iGDropDownListItem(value, text)
            List.Add(item)
            Return item
        End Function

        Public Sub Clear()
            List.Clear()
        End Sub
    End Class

    Public Class iGDropDownList
        Inherits Component
        Implements IiGDropDownControl

        Public ReadOnly Property Items As New iGDropDownListItemCollection

        ''' <summary>Raised when a person picks an item of this list in a grid cell.</summary>
        Public Event SelectedItemChanged As EventHandler(Of iGSelectedItemChangedEventArgs)

        ''' <summary>Replaces the items with one per record: value and text from the named fields.</summary>
        Public Sub FillWithData(command As IDbCommand, valueField As String, textField As String)
            Items.Clear()
            Using reader = command.ExecuteReader()
                Dim valueIndex = reader.GetOrdinal(valueField)
                Dim textIndex = reader.GetOrdinal(textField)
                While reader.Read()
                    Items.Add(reader.GetValue(valueIndex), Convert.ToString(reader.GetValue(textIndex)))
                End While
            End Using
        End Sub

        ''' <summary>The item holding a value. Numbers match by amount whatever their type, other
        ''' values by their text, and Nothing matches the DBNull item.</summary>
        Friend Function FindItem(value As Object) As iGDropDownListItem
            If value Is Nothing Then value = DBNull.Value
            Dim found = Items.List.Find(Function(i) Object.Equals(i.Value, value))
            If found IsNot Nothing OrElse TypeOf value Is DBNull Then Return found
            If IsNumber(value) Then
                Return Items.List.Find(Function(i) IsNumber(i.Value) AndAlso Convert.ToDouble(i.Value) = Convert.ToDouble(value))
            End If
            Return Items.List.Find(Function(i) i.Value IsNot Nothing AndAlso String.Equals(i.Value.ToString(), value.ToString(), StringComparison.OrdinalIgnoreCase))
        End Function

        Private Shared Function IsNumber(value As Object) As Boolean
            Return TypeOf value Is IConvertible AndAlso Not TypeOf value Is String AndAlso Not TypeOf value Is Boolean _
                AndAlso Not TypeOf value Is Date AndAlso Not TypeOf value Is DBNull AndAlso Not TypeOf value Is Char
        End Function

        Friend Sub OnSelectedItemChanged(item As iGDropDownListItem)
            RaiseEvent SelectedItemChanged(Me, New iGSelectedItemChangedEventArgs(item))
        End Sub
    End Class

End Namespace
