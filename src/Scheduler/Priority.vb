' Groups five plain values, Tally, Score, WhenPlayed, OK2Play and FeaturesInChannel, behind
' read-write properties whose setters only store the value. Callers either build an empty instance
' and set the properties, or pass all five to the full constructor.
Namespace Scheduler
Public Class Priority
    Private _Tally As Integer
    Private _Score As Integer
    Private _WhenPlayed As Double
    Private _OK2Play As Boolean
    Private _FeaturesInChannel As Boolean

    Public Property Tally() As Integer
        Get
            Return _Tally
        End Get
        Set(value As Integer)
            _Tally = value
        End Set
    End Property

    Public Property Score() As Integer
        Get
            Return _Score
        End Get
        Set(value As Integer)
            _Score = value
        End Set
    End Property

    Public Property WhenPlayed() As Double
        Get
            Return _WhenPlayed
        End Get
        Set(value As Double)
            _WhenPlayed = value
        End Set
    End Property

    Public Property OK2Play() As Boolean
        Get
            Return _OK2Play
        End Get
        Set(value As Boolean)
            _OK2Play = value
        End Set
    End Property

    Public Property FeaturesInChannel() As Boolean
        Get
            Return _FeaturesInChannel
        End Get
        Set(value As Boolean)
            _FeaturesInChannel = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves every field at its default: 0 for Tally and Score, 0.0 for WhenPlayed and False for
    ''' both flags.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' WhenPlayed arrives as an Integer and is widened to Double, so 7 is stored as 7.0, and a
    ''' fractional value can only be set through the property.
    ''' </summary>
    Public Sub New(Tally As Integer, Score As Integer, WhenPlayed As Integer, OK2Play As Boolean, FeaturesInChannel As Boolean)
        ' Assigns through the properties, whose setters do nothing beyond storing, so the result
        ' equals setting the fields.
        Me.Tally = Tally
        Me.Score = Score
        Me.WhenPlayed = WhenPlayed
        Me.OK2Play = OK2Play
        Me.FeaturesInChannel = FeaturesInChannel
    End Sub

End Class
End Namespace
