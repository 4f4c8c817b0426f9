' Plain data classes for a wheel and its spokes, holding identifiers, a position and condition
' fields, with no behaviour of their own.
Namespace Updater.Models
Public Class Wheel
    Public Property ID As Guid
    Public Property Name As String
    Public Property fk_CustomerID As Guid
    ''' <summary>
    ''' Stays Nothing until assigned, and as an IEnumerable it offers no count or indexing.
    ''' </summary>
    Public Property Spokes As IEnumerable(Of WheelSpoke)
End Class

Public Class WheelSpoke
    Public Property ID As Guid
    Public Property fk_wheelID As Guid
    Public Property fk_CustomerID As Guid
    Public Property fk_MessageCategoryID As Guid
    Public Property Position As Integer
    Public Property fk_ChannelID As Nullable(Of Guid)
    Public Property ConditionColumn As String
    Public Property ConditionArgs As String
    Public Property ConditionPrevious As Nullable(Of Boolean)
    Public Property ConditionOperator As Nullable(Of Short)
End Class

End Namespace
