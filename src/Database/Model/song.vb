' Plain property bag for one song row: title and artists, audio file and cue values, commence and
' expire dates, weekday flags, tod and seasonal integer ranges, and ten free-text user fields.
Namespace Database.Model
    <CLSCompliant(True)> Public Class song

        Public Property Id As Guid
        Public Property Title As String
        Public Property Artist1 As String
        Public Property Artist2 As String
        Public Property Artist3 As String
        Public Property AudioFilename As String
        ''' <summary>
        ''' Stored as Double with no unit or range enforced by this class.
        ''' </summary>
        Public Property CueMarkerStart As Double
        Public Property CueMarkerMix As Double
        Public Property LevelReference As Double
        Public Property Priority As Integer

        Public Property commenceDate As DateTime
        Public Property expireDate As DateTime

        ''' <summary>
        ''' Seven independent flags, one per weekday; nothing here prevents all of them being False.
        ''' </summary>
        Public Property Monday As Boolean
        Public Property Tuesday As Boolean
        Public Property Wednesday As Boolean
        Public Property Thursday As Boolean
        Public Property Friday As Boolean
        Public Property Saturday As Boolean
        Public Property Sunday As Boolean

        ''' <summary>
        ''' Each pair is two unrelated integers; this class does not require start to be below end.
        ''' </summary>
        Public Property todStart As Integer
        Public Property todEnd As Integer

        Public Property seasonalDateStart As Integer
        Public Property seasonalDateEnd As Integer
        Public Property CreationDate As DateTime

        Public Property UserDef1 As String
        Public Property UserDef2 As String
        Public Property UserDef3 As String
        Public Property UserDef4 As String
        Public Property UserDef5 As String
        Public Property UserDef6 As String
        Public Property UserDef7 As String
        Public Property UserDef8 As String
        Public Property UserDef9 As String
        Public Property UserDef10 As String

    End Class
End Namespace
