' Plain data holders for songs, messages, message categories, schedule entries,
' song-to-characteristic pairings and play records, with auto-implemented properties and no logic
' of their own. No class holds an instance of another; every cross-reference is a Guid property,
' so relations are resolved only by whoever matches those values. Unset value-type properties read
' as their defaults (0, False, Guid.Empty), so a zero cannot be told apart from a missing value,
' while nullable dates, strings and sequences start as Nothing. Song and Message carry similar
' scheduling fields under different casing.
Namespace Updater.Models
    Public Class Song
        Public Property SongId As Guid
        Public Property Title As String
        Public Property Artist1 As String
        Public Property Artist2 As String
        Public Property Artist3 As String
        Public Property AudioFileName As String
        Public Property CueMarkerStart As Double
        Public Property CueMarkerIntro As Double
        Public Property CueMarkerMix As Double
        Public Property CueMarkerDJStart As Double
        Public Property CueMarkerDJMix As Double
        ''' <summary>
        ''' Single here but Double on Message, so a value copied from a Message into a Song is
        ''' narrowed and can lose precision.
        ''' </summary>
        Public Property LevelReference As Single
        Public Property Priority As Integer
        Public Property Year As Integer
        ''' <summary>
        ''' Nullable, so Nothing means no date was given; reading Value without checking HasValue
        ''' throws when it is Nothing.
        ''' </summary>
        Public Property CommenceDate As Date?
        Public Property ExpireDate As Date?
        Public Property TodStart As Integer
        Public Property TodEnd As Integer
        Public Property SeasonalDateStart As Integer
        Public Property SeasonalDateEnd As Integer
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
        Public Property dowMonday As Boolean
        Public Property dowTuesday As Boolean
        Public Property dowWednesday As Boolean
        Public Property dowThursday As Boolean
        Public Property dowFriday As Boolean
        Public Property dowSaturday As Boolean
        Public Property dowSunday As Boolean
        Public Property AudioChecksum As String
        ''' <summary>
        ''' Starts as Nothing rather than an empty sequence, so enumerating Characteristics or
        ''' Channels before they are assigned throws.
        ''' </summary>
        Public Property Characteristics As IEnumerable(Of Guid)
        Public Property Channels As IEnumerable(Of Guid)
        Public Property PresignedURL As String
    End Class

    Public Class Message
        Public Property ID As Guid
        Public Property fk_messageCategoryID As Guid
        Public Property Title As String
        Public Property AudioFileName As String
        Public Property CueMarkerStart As Double
        Public Property CueMarkerMix As Double
        Public Property LevelReference As Double
        Public Property commenceDate As Date?
        Public Property expireDate As Date?
        Public Property Monday As Boolean
        Public Property Tuesday As Boolean
        Public Property Wednesday As Boolean
        Public Property Thursday As Boolean
        Public Property Friday As Boolean
        Public Property Saturday As Boolean
        Public Property Sunday As Boolean
        Public Property todStart As Integer
        Public Property todEnd As Integer
        Public Property seasonalDateStart As Integer
        Public Property seasonalDateEnd As Integer
        Public Property targetPlaysPerDay As Integer
        Public Property minimumSeperationMinutes As Integer
        Public Property CreationDate As DateTime?
        Public Property CreationMachine As String
        Public Property AudioChecksum As String
        Public Property PresignedURL As String
    End Class


    Public Class message_category
        Public Property ID As Guid
        Public Property Name As String
        Public Property VolumeOffset As Double
        Public Property fk_CustomerID As Guid
        ''' <summary>
        ''' Not nullable, unlike the CreationDate on Message and schedule, so an unset value reads
        ''' as DateTime.MinValue rather than Nothing.
        ''' </summary>
        Public Property CreationDate As DateTime
        Public Property CreationMachine As String
    End Class

    Public Class schedule
        Public Property scheduleID As Guid
        Public Property fk_setID As Guid
        Public Property fk_wheelID As Guid
        Public Property zone As Integer
        Public Property day_of_week As Integer
        Public Property hhmm As Integer
        Public Property exact As Boolean
        Public Property CreationDate As DateTime?
        Public Property CreationMachine As String
    End Class

    Public Class song_characteristic
        Public Property ID As Guid
        Public Property fk_characteristicID As Guid
        ''' <summary>
        ''' One instance holds one pairing; nothing in this class prevents two instances from
        ''' carrying the same pair of ids.
        ''' </summary>
        Public Property fk_songID As Guid
    End Class

    ''' <summary>
    ''' Has no id of its own, so two plays with the same song id, playdate and playerID are
    ''' indistinguishable.
    ''' </summary>
    Public Class SongPlay
        Public Property fk_songID As Guid
        Public Property playdate As DateTime
        Public Property playerID As Integer
    End Class
End Namespace
