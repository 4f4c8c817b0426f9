' Adds up, for every channel handle in _currentHandles, the seconds each BASS channel has left to
' play before its end, and returns the total.
Imports System.Threading
Imports NLog
Imports System.Timers
Imports Un4seen.Bass
Imports Un4seen.Bass.Misc

Namespace Zone_Player
Partial Public Class ZonePlayer
    Inherits System.Windows.Forms.UserControl

    Private WithEvents iGridSetList As TenTec.Windows.iGridLib.iGrid
    Private WithEvents PanelManualChoice As ComponentFactory.Krypton.Toolkit.KryptonPanel

#Region "Member DSP"

    ' DSP procedure to peak measure all samples

#End Region


#Region "Private support functions"

    ''' <summary>
    ''' Calculates duration in seconds from all current handles within _currentHandles list
    ''' </summary>
    Private Function GetCurrentRemainingDuration() As Double
        ' Starting at zero means an empty _currentHandles list returns 0.
        Dim cumulativeDuration As Double = 0
        For Each currentHandleId As Integer In _currentHandles
            ' Length and position are converted to seconds per channel, so channels with different
            ' formats sum in one unit.
            Dim currentLength As Double = Bass.BASS_ChannelBytes2Seconds(currentHandleId, Bass.BASS_ChannelGetLength(currentHandleId))
            Dim currentPosition As Double = Bass.BASS_ChannelBytes2Seconds(currentHandleId, Bass.BASS_ChannelGetPosition(currentHandleId))
            ' For example, a length of 180 s and a position of 45 s adds 135 s.
            cumulativeDuration += ((currentLength) - currentPosition)
        Next

        Return cumulativeDuration
    End Function


#End Region

End Class
End Namespace
