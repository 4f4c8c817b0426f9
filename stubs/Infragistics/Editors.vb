' Stand-in for the Infragistics WinForms editors (Infragistics.Win.UltraWinEditors): UltraCheckEditor,
' UltraTextEditor, UltraComboEditor with its value list, UltraTrackBar and UltraDateTimeEditor, built on
' CheckBox, TextBox, ComboBox, TrackBar and DateTimePicker.

Namespace Infragistics.Win
    ''' <summary>One entry of a combo's list: the value it stands for and the text shown.</summary>
    Public Class ValueListItem
        Public Sub New(dataValue As Object, displayText As String)
            Me.DataValue = dataValue
            Me.DisplayText = displayText
        End Sub

        Public Property DataValue As Object
        Public Property DisplayText As String

        Public Overrides Function ToString() As String
            Return DisplayText
        End Function
    End Class

    ''' <summary>The items of an UltraComboEditor, kept in the combo box's own list.</summary>
    Public Class ValueListItemsCollection
        Private ReadOnly _list As ComboBox.ObjectCollection

        Friend Sub New(list As ComboBox.ObjectCollection)
            _list = list
        End Sub

        Public Function Add(dataValue As Object, displayText As String) As ValueListItem
            Dim item As New ValueListItem(dataValue, displayText)
            _list.Add(item)
            Return item
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ValueListItem
            Get
                Return CType(_list(index), ValueListItem)
            End Get
        End Property
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinEditors
    Public Class UltraCheckEditor
        Inherits CheckBox
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class UltraTextEditor
        Inherits TextBox
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>
    ''' A drop-down list of ValueListItems, added one by one or made from a data source's rows
    ''' (DisplayMember shown, ValueMember as the item's DataValue). Value is the chosen item's DataValue.
    ''' </summary>
    Public Class UltraComboEditor
        Inherits ComboBox
        Implements ISupportInitialize

        Private ReadOnly _items As ValueListItemsCollection
        Private _dataSource As Object
        Private _dataMember As String

        Public Event ValueChanged As EventHandler

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
            _items = New ValueListItemsCollection(MyBase.Items)
        End Sub

        Public Shadows ReadOnly Property Items As ValueListItemsCollection
            Get
                Return _items
            End Get
        End Property

        Public Shadows Property DisplayMember As String
        Public Shadows Property ValueMember As String

        Public Shadows Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                FillFromDataSource()
            End Set
        End Property

        Public Sub SetDataBinding(dataSource As Object, dataMember As String)
            _dataMember = dataMember
            Me.DataSource = dataSource
        End Sub

        Public Shadows Property SelectedItem As ValueListItem
            Get
                Return TryCast(MyBase.SelectedItem, ValueListItem)
            End Get
            Set(value As ValueListItem)
                MyBase.SelectedItem = value
            End Set
        End Property

        Public Property Value As Object
            Get
                Dim item = SelectedItem
                Return If(item Is Nothing, Nothing, item.DataValue)
            End Get
            Set(value As Object)
                SelectedIndex = -1
                For i = 0 To _items.Count - 1
                    If Object.Equals(_items(i).DataValue, value) Then SelectedIndex = i : Exit For
                Next
            End Set
        End Property

        Private Sub FillFromDataSource()
            BeginUpdate()
            MyBase.Items.Clear()
            If _dataSource IsNot Nothing Then
                Dim list = ListBindingHelper.GetList(_dataSource, _dataMember)
                For Each row In CType(list, IEnumerable)
                    _items.Add(Member(row, ValueMember), CStr(If(Member(row, DisplayMember), "")))
                Next
            End If
            EndUpdate()
        End Sub

        Private Shared Function Member(row As Object, name As String) As Object
            If String.IsNullOrEmpty(name) Then Return row
            Dim prop = TypeDescriptor.GetProperties(row).Find(name, True)
            Return If(prop Is Nothing, Nothing, prop.GetValue(row))
        End Function

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class TickmarkSettings
        Private ReadOnly _owner As TrackBar
        Private ReadOnly _major As Boolean

        Friend Sub New(owner As TrackBar, major As Boolean)
            _owner = owner
            _major = major
        End Sub

        ''' <summary>
        ''' In this stub the minor settings ignore writes and read back the single track bar's tick
        ''' frequency and tick visibility, which the major settings set. The Infragistics track bar
        ''' keeps separate major and minor tick marks.
        ''' </summary>
        Public Property Frequency As Integer
            Get
                Return _owner.TickFrequency
            End Get
            Set(value As Integer)
                If _major Then _owner.TickFrequency = value
            End Set
        End Property

        Public Property Visible As DefaultableBoolean
            Get
                Return If(_owner.TickStyle = TickStyle.None, DefaultableBoolean.False, DefaultableBoolean.True)
            End Get
            Set(value As DefaultableBoolean)
                If _major Then _owner.TickStyle = If(value = DefaultableBoolean.False, TickStyle.None, TickStyle.BottomRight)
            End Set
        End Property
    End Class

    ''' <summary>A track bar between MinValue and MaxValue; a Value outside them is brought to the nearer end.</summary>
    Public Class UltraTrackBar
        Inherits TrackBar

        Public Sub New()
            TickmarkSettingsMajor = New TickmarkSettings(Me, True)
            TickmarkSettingsMinor = New TickmarkSettings(Me, False)
        End Sub

        Public ReadOnly Property TickmarkSettingsMajor As TickmarkSettings
        Public ReadOnly Property TickmarkSettingsMinor As TickmarkSettings

        Public Property MinValue As Integer
            Get
                Return Minimum
            End Get
            Set(value As Integer)
                Minimum = value
            End Set
        End Property

        Public Property MaxValue As Integer
            Get
                Return Maximum
            End Get
            Set(value As Integer)
                Maximum = value
            End Set
        End Property

        Public Shadows Property Value As Integer
            Get
                Return MyBase.Value
            End Get
            Set(value As Integer)
                MyBase.Value = Math.Max(Minimum, Math.Min(Maximum, value))
            End Set
        End Property

        Public Property ValueObject As Object
            Get
                Return Value
            End Get
            Set(value As Object)
                Me.Value = CInt(value)
            End Set
        End Property
    End Class

    Public Class EditorButton
        Public Property Text As String
    End Class

    Public Class EditorButtonEventArgs
        Inherits EventArgs

        Public Sub New(button As EditorButton)
            Me.Button = button
        End Sub

        Public ReadOnly Property Button As EditorButton
    End Class

    ''' <summary>A date and time editor; MaskInput's {date} and {time} stand for the culture's short patterns.</summary>
    Public Class UltraDateTimeEditor
        Inherits DateTimePicker
        Implements ISupportInitialize

        Private _maskInput As String

        Public Sub New()
            Format = DateTimePickerFormat.Custom
            MaskInput = "{date} {time}"
        End Sub

        Public ReadOnly Property ButtonsRight As New List(Of EditorButton)

        ''' <summary>Raised when one of the ButtonsRight, shown at the editor's right edge, is clicked.</summary>
        Public Event EditorButtonClick(sender As Object, e As EditorButtonEventArgs)

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            ' The buttons are made only once, when the control is created, so in this stub a
            ' button added to ButtonsRight later is never shown, unlike the Infragistics editor.
            For Each editorButton In ButtonsRight
                Dim shown As New Button With {.Text = editorButton.Text, .Dock = DockStyle.Right, .Width = 40}
                AddHandler shown.Click, Sub() RaiseEvent EditorButtonClick(Me, New EditorButtonEventArgs(editorButton))
                Controls.Add(shown)
            Next
        End Sub
        ''' <summary>
        ''' In this stub AutoFillDate and AutoFillTime are only stored. Nothing fills in a partly
        ''' typed date or time as the Infragistics editor does.
        ''' </summary>
        Public Property AutoFillDate As UltraWinMaskedEdit.AutoFillDate
        Public Property AutoFillTime As UltraWinMaskedEdit.AutoFillTime

        Public Property MaskInput As String
            Get
                Return _maskInput
            End Get
            Set(value As String)
                _maskInput = value
                Dim patterns = CultureInfo.CurrentCulture.DateTimeFormat
                CustomFormat = value.Replace("{date}", patterns.ShortDatePattern).Replace("{time}", patterns.ShortTimePattern)
            End Set
        End Property

        Public Property DateTime As Date
            Get
                Return Value
            End Get
            Set(value As Date)
                Me.Value = value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
