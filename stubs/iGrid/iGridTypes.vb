' Stand-in for 10Tec iGrid.NET (TenTec.Windows.iGridLib): the enumerations and event argument
' classes the program uses with the grid.

Namespace TenTec.Windows.iGridLib

    Public Enum iGSelectionMode
        One
        MultiSimple
        MultiExtended
    End Enum

    Public Enum iGGridLinesMode
        None
        Horizontal
        Vertical
        Both
    End Enum

    Public Enum iGSearchAsTypeMode
        None
        Seek
        SearchCol
    End Enum

    ''' <summary>0 means "not set": the column's style, or plain text, applies.</summary>
    Public Enum iGCellType
        Text = 1
        Check = 2
    End Enum

    ''' <summary>Value 4 has no meaning here and changes nothing.</summary>
    <Flags>
    Public Enum iGCellTypeFlags
        None = 0
        NoTextEdit = 1
        HasEllipsisButton = 2
        Password = 8
    End Enum

    Public Enum iGBool
        NotSet
        [True]
        [False]
    End Enum

    Public Enum iGEditResult
        Accept
        Reject
        Revert
    End Enum

    Public Enum iGCheckState
        Unchecked
        Checked
        Indeterminate
    End Enum

    ''' <summary>Values match System.Drawing.ContentAlignment; 0 means "not set".</summary>
    Public Enum iGContentAlignment
        MiddleLeft = 16
        MiddleRight = 64
    End Enum

    Public Enum iGSortOrder
        Ascending
    End Enum

    ''' <summary>0 means "not set": values are compared as they are; Alpha compares their text.</summary>
    Public Enum iGSortType
        Alpha = 1
    End Enum

    Public Enum iGAutoWidthColMode
        None
        HeaderAndCells
    End Enum

    Public Enum iGScrollBarVisibility
        Show
        Hide
        Hidden
    End Enum

    Public Enum iGControlPaintAppearance
        Office12 = 1
    End Enum

    Public Enum iGBorderStyle
        Custom = 1
    End Enum

    Public Enum iGActions
        PasteCurrentItem = 1
    End Enum

    Public Class iGAfterCommitEditEventArgs
        Inherits EventArgs
        Public Sub New(rowIndex As Integer, colIndex As Integer)
            Me.RowIndex = rowIndex
            Me.ColIndex = colIndex
        End Sub
        Public ReadOnly Property RowIndex As Integer
        Public ReadOnly Property ColIndex As Integer
    End Class

    Public Class iGBeforeCommitEditEventArgs
        Inherits EventArgs
        Friend Sub New(rowIndex As Integer, colIndex As Integer, newText As String, newValue As Object)
            Me.RowIndex = rowIndex
            Me.ColIndex = colIndex
            Me.NewText = newText
            Me.NewValue = newValue
        End Sub
        Public ReadOnly Property RowIndex As Integer
        Public ReadOnly Property ColIndex As Integer
        Public ReadOnly Property NewText As String
        Public ReadOnly Property NewValue As Object
        Public Property Result As iGEditResult = iGEditResult.Accept
    End Class

    ''' <summary>Group rows here cannot be collapsed, so this event is never raised.</summary>
    Public Class iGBeforeRowStateChangedEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>Group rows here have no tree buttons, so this event is never raised.</summary>
    Public Class iGAdjustTreeButtonLocationEventArgs
        Inherits EventArgs
    End Class

    Public Class iGCellClickEventArgs
        Inherits EventArgs
        Friend Sub New(rowIndex As Integer)
            Me.RowIndex = rowIndex
        End Sub
        Public ReadOnly Property RowIndex As Integer
    End Class

    Public Class iGCellDoubleClickEventArgs
        Inherits EventArgs
        Friend Sub New(rowIndex As Integer)
            Me.RowIndex = rowIndex
        End Sub
        Public ReadOnly Property RowIndex As Integer
    End Class

    Public Class iGEllipsisButtonClickEventArgs
        Inherits EventArgs
        Friend Sub New(rowIndex As Integer, colIndex As Integer)
            Me.RowIndex = rowIndex
            Me.ColIndex = colIndex
        End Sub
        Public ReadOnly Property RowIndex As Integer
        Public ReadOnly Property ColIndex As Integer
    End Class

    Public Class iGFillWithDataRowAddedEventArgs
        Inherits EventArgs
        Friend Sub New(rowIndex As Integer, reader As IDataReader)
            Me.RowIndex = rowIndex
            DataReader = reader
        End Sub
        Public ReadOnly Property RowIndex As Integer
        ''' <summary>The reader positioned on the record the row was filled from.</summary>
        Public ReadOnly Property DataReader As IDataReader
    End Class

    Public Class iGRequestEditEventArgs
        Inherits EventArgs
        Friend Sub New(rowIndex As Integer, colIndex As Integer)
            Me.RowIndex = rowIndex
            Me.ColIndex = colIndex
        End Sub
        Public ReadOnly Property RowIndex As Integer
        Public ReadOnly Property ColIndex As Integer
        ''' <summary>Set to False to edit the cell with an editor of your own.</summary>
        Public Property DoDefault As Boolean = True
    End Class

    Public Class iGStartDragCellEventArgs
        Inherits EventArgs
        Friend Sub New(rowIndex As Integer)
            Me.RowIndex = rowIndex
        End Sub
        Public ReadOnly Property RowIndex As Integer
    End Class

    Public Class iGSelectedItemChangedEventArgs
        Inherits EventArgs
        Friend Sub New(item As iGDropDownListItem)
            SelectedItem = item
        End Sub
        Public ReadOnly Property SelectedItem As iGDropDownListItem
    End Class

End Namespace
