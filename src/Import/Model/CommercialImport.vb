Namespace Import.Model
''' <summary>
''' One commercial as described by the JSON of a .mxf file beside its audio in an import folder.
''' A disabled commercial is withdrawn: its message row and audio file are removed.
''' </summary>
Public Class CommercialImport

    ''' <summary>
    ''' The audio file's name, relative to the import folder (and later to the audio folder).
    ''' </summary>
    Public Property AudioFilename As String
    Public Property Enabled As Boolean
    Public Property Title As String

    ''' <summary>
    ''' A missing date is stored as NULL, which sets no limit.
    ''' </summary>
    Public Property StartDate As Date?
    Public Property EndDate As Date?

    ''' <summary>
    ''' Time of day as "hh:mm"; stored as an HHmm number.
    ''' </summary>
    Public Property StartTime As String
    Public Property EndTime As String

    Public Property Monday As Boolean
    Public Property Tuesday As Boolean
    Public Property Wednesday As Boolean
    Public Property Thursday As Boolean
    Public Property Friday As Boolean
    Public Property Saturday As Boolean
    Public Property Sunday As Boolean

    ''' <summary>
    ''' Left out of the JSON, these stay Nothing and the stored procedure's NULL defaults apply.
    ''' </summary>
    Public Property TargetPlaysPerDay As Integer?
    Public Property MinimumSeparationMinutes As Integer?
    Public Property MaximumPlaysTotal As Integer?

    ''' <summary>
    ''' Times of day ("hh:mm") at which the commercial plays as an exact-time event.
    ''' </summary>
    Public Property ExactPlayTimes As New List(Of String)

End Class
End Namespace
