' Carries one position on a message wheel. It links to a wheel, message category and channel, and
' holds condition settings and estimated start and end times. It also holds the metadata of
' whatever song or message fills the slot. It is plain data with no logic.
Namespace Database.Models

    ''' <summary>
    ''' Serializable lets the runtime's serializers copy or persist whole instances.
    ''' </summary>
    <Serializable()>
    Public Class WheelSpoke

        Public Property Id As Guid
        ''' <summary>
        ''' The foreign keys are nullable, so a spoke may have no wheel, category or channel.
        ''' </summary>
        Public Property fk_message_wheel_id As Nullable(Of Guid)
        Public Property fk_message_categories_id As Nullable(Of Guid)
        Public Property fk_channel_id As Nullable(Of Guid)
        Public Property Position As Integer
        Public Property ConditionColumn As String
        Public Property ConditionArgs As String
        Public Property ConditionPrevious As Nullable(Of Boolean)
        Public Property ConditionOperator As Nullable(Of Short)
        Public Property EstimatedStartTime As Date
        Public Property EstimatedEndTime As Date
        Public Property isScheduled As Boolean = False
        Public Property isDropIn As Boolean = False
        ''' <summary>
        ''' songID and messageID both default to Nothing, and nothing here stops both from being set
        ''' at once.
        ''' </summary>
        Public Property songID As Nullable(Of Guid) = Nothing
        Public Property messageID As Nullable(Of Guid) = Nothing
        ''' <summary>
        ''' Numeric fields default to 0 and text fields to String.Empty, so unset metadata reads as
        ''' zero or empty rather than Nothing.
        ''' </summary>
        Public Property CueMarkerStart As Double = 0
        Public Property CueMarkerMix As Double = 0
        Public Property LevelReference As Single = 0
        Public Property Title As String = String.Empty
        Public Property Artist1 As String = String.Empty
        Public Property Artist2 As String = String.Empty
        Public Property Artist3 As String = String.Empty
        Public Property AudioFilename As String = String.Empty
        Public Property Year As Integer = 0
        Public Property UserDef1 As String = String.Empty
        Public Property UserDef2 As String = String.Empty
        Public Property UserDef3 As String = String.Empty
        Public Property UserDef4 As String = String.Empty
        Public Property UserDef5 As String = String.Empty
        Public Property UserDef6 As String = String.Empty
        Public Property UserDef7 As String = String.Empty
        Public Property UserDef8 As String = String.Empty
        Public Property UserDef9 As String = String.Empty
        Public Property UserDef10 As String = String.Empty

    End Class

End Namespace
