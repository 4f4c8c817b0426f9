' Plain data classes made only of auto-implemented properties, with no behaviour. Channel holds an
' ID, a name, four numbered amount and breakable pairs, restriction flags, rule switches with
' their day and minute values, and a sequence of channel_characteristic entries.
Namespace Updater.Models
    Public Class Channel

        Property ID As Guid
        Property Name As String
        Property setAttrib_1_amount As Integer
        Property setAttrib_2_amount As Integer
        Property setAttrib_3_amount As Integer
        Property setAttrib_4_amount As Integer

        Property setAttrib_1_breakable As Boolean
        Property setAttrib_2_breakable As Boolean
        Property setAttrib_3_breakable As Boolean
        Property setAttrib_4_breakable As Boolean

        Property seasonalRestriction_breakable As Boolean
        Property dayRestrictions_breakable As Boolean
        Property timeRestrictions_breakable As Boolean

        Property last_play_song_rule_on As Boolean
        Property last_play_song_rule_days As Integer
        Property last_play_song_rule_minutes As Integer
        Property yesterday_artist_rule_on As Boolean
        Property yesterday_artist_rule_mins As Integer
        Property yesterday_song_rule_on As Boolean
        Property yesterday_song_rule_mins As Integer

        ''' <summary>
        ''' Declared as IEnumerable, so any sequence can be assigned; it stays Nothing until set.
        ''' </summary>
        Property Characteristics As IEnumerable(Of channel_characteristic)
    End Class

    Public Class channel_characteristic
        Property ID As Guid
        Property fk_categoryID As Guid
        Property attributeNumber As Integer
    End Class

    ''' <summary>
    ''' Carries its own attributeNumber like channel_characteristic.
    ''' </summary>
    Public Class characteristic
        Property ID As Guid
        Property Name As String
        Property attributeNumber As Integer
        ''' <summary>
        ''' Nullable, so an unset date is Nothing rather than Date.MinValue.
        ''' </summary>
        Property CreationDate As Date?
    End Class
End Namespace
