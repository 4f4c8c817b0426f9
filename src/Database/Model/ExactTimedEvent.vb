' Holds one timed event tied to a zone and, optionally, to a message and a message category. The
' event time is kept both as the text it was set with and as a parsed seconds value.
Namespace Database.Model
    Public Class ExactTimedEvent

        Public Property id As Guid
        Public Property name As String
        Public Property fk_zone_id As Guid
        ''' <summary>
        ''' Guid.Empty marks that no message or category has been assigned.
        ''' </summary>
        Public Property fk_message_id As Guid = Guid.Empty
        Public Property fk_message_category As Guid = Guid.Empty

        Public Property event_time As String
            Set(value As String)
                _event_time = value
                Dim ts As TimeSpan
                ' If the text doesn't parse, the seconds value keeps its previous value, which is
                ' 0 on a new object. For example, "01:30:00" gives 5400.
                If TimeSpan.TryParse(value, ts) Then
                    _event_time_seconds = ts.TotalSeconds()
                End If

            End Set
            Get
                Return _event_time
            End Get
        End Property
        Dim _event_time As String
        Dim _event_time_seconds As Double
        Public ReadOnly Property event_time_seconds As Double
            Get
                Return _event_time_seconds
            End Get
        End Property
        Public Property background_fade_dB As Double
        Public Property pad_message_seconds As Double
        Public Property day_of_week As Integer
        Public Property immediate As Boolean

    End Class
End Namespace
