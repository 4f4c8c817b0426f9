' Describes one playable song: its artists, audio file, cue points and level, the dates, weekdays,
' times of day and season it may play in, ten user-defined fields and its scheduling state. A new
' song starts with FeaturesInChannel and OKToPlay false and Score at zero.
Option Strict On
Imports System.ComponentModel
Namespace newScheduler.Models
<CLSCompliant(True)>
Public Class song
    Public Property Id As Guid
    Public Property Title As String
    Public Property Artist1 As String
    Public Property Artist2 As String
    Public Property Artist3 As String
    Public Property AudioFilename As String
    Public Property CueMarkerStart As Double ' Length Start Seconds
    Public Property CueMarkerMix As Double  ' Length End Seconds
    Public Property LevelReference As Double ' This is the dbFS value of the file on loading calculated during the import process
    Public Property Priority As Integer ' from the Category Definitions
    Public Property commenceDate As Date
    Public Property expireDate As Date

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

    Public Property FeaturesInChannel As Boolean = False
    Public Property OKToPlay As Boolean = False
    Public Property Score As Double = 0.0

    ''' <summary>
    ''' The play length is the mix cue minus the start cue, so cues at 2.5 and 182.5 give 180, and
    ''' the Double comes back boxed as an Object.
    ''' </summary>
    ReadOnly Property FileLengthSeconds As Object
        Get
            Return CueMarkerMix - CueMarkerStart
        End Get
    End Property
End Class
End Namespace
