''' <summary>
''' Holds one commercial message as plain data: an audio file with cue and level values, a commence
''' and expire date range, weekday flags, and time-of-day and seasonal bounds.
''' </summary>
Public Class CommercialMessage
    Public Property ID As Guid
    Public Property fk_message_categories_id As Guid
    Public Property Title As String
    Public Property AudioFilename As String
    Public Property CueMarkerStart As Double
    Public Property CueMarkerMix As Double
    Public Property LevelReference As Double
    Public Property commenceDate As DateTime
    Public Property expireDate As DateTime
    ''' <summary>
    ''' Each weekday is a separate flag, and nothing here requires any of them to be set.
    ''' </summary>
    Public Property Monday As Boolean
    Public Property Tuesday As Boolean
    Public Property Wednesday As Boolean
    Public Property Thursday As Boolean
    Public Property Friday As Boolean
    Public Property Saturday As Boolean
    Public Property Sunday As Boolean
    ''' <summary>
    ''' These bounds are plain Integers, and the class does not check their range or order.
    ''' </summary>
    Public Property todStart As Integer
    Public Property todEnd As Integer
    Public Property seasonalDateStart As Integer
    Public Property seasonalDateEnd As Integer
End Class
