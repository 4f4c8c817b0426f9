''' <summary>
''' Holds one channel row's settings as public fields; DBRoutines fills it through Dapper from
''' SELECT * and writes the fields back in Save_Channel, matching field names to column names, so
''' renaming a field breaks that mapping.
''' </summary>
Public Class channel

Public Id As Guid
Public Name As String
Public setAttrib_1_amount As Integer
Public setAttrib_2_amount As Integer
Public setAttrib_3_amount As Integer
Public setAttrib_4_amount As Integer
Public setAttrib_1_breakable As Boolean
Public setAttrib_2_breakable As Boolean
Public setAttrib_3_breakable As Boolean
Public setAttrib_4_breakable As Boolean
Public seasonalRestriction_breakable As Boolean
Public dayRestrictions_breakable As Boolean
Public timeRestrictions_breakable As Boolean
Public last_play_song_rule_on As Boolean
Public last_play_song_rule_days As Integer
Public last_play_song_rule_mins As Integer
Public yesterday_artist_rule_on As Boolean
Public yesterday_artist_rule_mins As Integer
Public yesterday_song_rule_on As Boolean
Public yesterday_song_rule_mins As Integer

End Class
