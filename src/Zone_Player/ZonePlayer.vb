' Declares the designer-managed child controls and the private state of a Windows Forms user
' control, along with its disposal override and constructor. The fields cover BASS audio handles
' and callbacks, schedule and selection state, and thread signalling objects that other members of
' the partial class use to coordinate work. The constructor builds the designer controls. Dispose
' releases the component container before handing off to the base control's cleanup.
Imports System.IO
Imports System.Threading
Imports BackgroundMusicSystem.Common
Imports BackgroundMusicSystem.Player
Imports Infragistics.Shared
Imports NLog
Imports Un4seen.Bass
Imports Un4seen.Bass.Misc
Imports BackgroundMusicSystem.Database.Model
Imports BackgroundMusicSystem.Database.Models
Imports BackgroundMusicSystem.Scheduler
Imports BackgroundMusicSystem.UI
Imports CronExpressionDescriptor
Imports ImageType = BackgroundMusicSystem.Common.ImageType
Imports ImageProcessor = BackgroundMusicSystem.Common.ImageProcessor

Namespace Zone_Player
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ZonePlayer
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes the base UserControl disposal run even if disposing the component
        ' container throws.
        Try
            ' Components are only disposed on an explicit Dispose call (disposing True), not
            ' during finalization. The Nothing check covers a designer that registered no
            ' components needing disposal.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handler methods in this class bind to these controls' events through Handles
    ''' clauses, and the binding follows the field if the control instance is replaced.
    ''' </summary>
    Friend WithEvents lblDownTime As Label
    Friend WithEvents ProgressBarAudio As Infragistics.Win.UltraWinProgressBar.UltraProgressBar
    Friend WithEvents lblChannelInfo As Label
    Friend WithEvents lblSetTitle As Label
    Friend WithEvents PopupSetList As Infragistics.Win.Misc.UltraPopupControlContainer
    Friend WithEvents tmrUpdateDisplay As System.Windows.Forms.Timer
    Friend WithEvents UltraPopupControlContainer1 As Infragistics.Win.Misc.UltraPopupControlContainer
    Friend WithEvents tmrSchedule As System.Windows.Forms.Timer
    Friend WithEvents tmrEnableButton As System.Windows.Forms.Timer
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents PopupTimeChooser As Infragistics.Win.Misc.UltraPopupControlContainer
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents TableLayoutPanelControlButtons As TableLayoutPanel
    Friend WithEvents TableLayoutPanelHeader As TableLayoutPanel
    Friend WithEvents Button_ChangeUntilNextSchedule As Button
    Friend WithEvents Button_60Minutes As Button
    Friend WithEvents Button_30Minutes As Button
    Friend WithEvents Button_15Minutes As Button
    Friend WithEvents IGrid1DefaultCellStyle2 As TenTec.Windows.iGridLib.iGCellStyle
    Friend WithEvents IGrid1DefaultColHdrStyle2 As TenTec.Windows.iGridLib.iGColHdrStyle
    Friend WithEvents panelVUs As Panel
    Friend WithEvents PeakMeterRight As UI.PeakMeter
    Friend WithEvents PeakMeterLeft As UI.PeakMeter
    Friend WithEvents IGridPlaylist As TenTec.Windows.iGridLib.iGrid
    Friend WithEvents IGrid1DefaultCellStyle As TenTec.Windows.iGridLib.iGCellStyle
    Friend WithEvents IGrid1DefaultColHdrStyle As TenTec.Windows.iGridLib.iGColHdrStyle
    Friend WithEvents IGrid1RowTextColCellStyle As TenTec.Windows.iGridLib.iGCellStyle
    Friend WithEvents UltraProgressScheduling As Infragistics.Win.UltraWinProgressBar.UltraProgressBar
    Friend WithEvents btnPlay As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnNext As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnStop As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnSelectChannel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents tmrReloadExactList As System.Windows.Forms.Timer
    Friend WithEvents tmrExactMessagePlayer As System.Windows.Forms.Timer
    Friend WithEvents UltraPanelManualSelection As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents LabelUntilDate As Label
    Friend WithEvents Button1Hour As Infragistics.Win.Misc.UltraButton
    Friend WithEvents Button30Minutes As Infragistics.Win.Misc.UltraButton
    Friend WithEvents Button15Minutes As Infragistics.Win.Misc.UltraButton
    Friend WithEvents UltraDateTimeChannelEnd As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents TableLayoutPanel4 As TableLayoutPanel
    Friend WithEvents LabelGain As Label
    Friend WithEvents tmrAGC As System.Windows.Forms.Timer
    Friend WithEvents TableLayoutPanel5 As TableLayoutPanel
    Friend WithEvents LabelZoneName As Label
    Friend WithEvents LabelSoundcardOutput As Label
    Friend WithEvents LabelCurrentlyScheduled As Label

    ''' <summary>
    ''' NLog returns the logger registered under the name "ZonePlayer", so configuration rules that
    ''' target that name decide where this control's messages go.
    ''' </summary>
    Private ReadOnly _logger As Logger = LogManager.GetLogger("ZonePlayer")

    Private WithEvents _dspPeakLevelMeter As DSP_PeakLevelMeter

    ''' <summary>
    ''' Both events start unsignaled. Each Set releases exactly one waiting thread, and the event
    ''' then resets by itself, so a Set with no waiter wakes only the next WaitOne.
    ''' </summary>
    Private ReadOnly _scheduleWait As New AutoResetEvent(False)
    Private ReadOnly _schedulerSleep As New AutoResetEvent(False)
    Private _scheduleThread As Thread
    Private _quitScheduler As Object = False
    Private _schedulerRunning As Object = False
    ''' <summary>
    ''' VB array bounds are upper indices, so New Integer(1) {} holds two zero-initialized elements,
    ''' at indexes 0 and 1.
    ''' </summary>
    Private ReadOnly _hasMixedOk As Integer() = New Integer(1) {}
    Private _halt As Boolean = False
    Private _playerHwnd As IntPtr
    Private _vstHandle As Integer = 0
    Private _haltTimer As Boolean
    Private _stopForced As Boolean = False
    Private _cachedFilename As String = String.Empty
    ''' <summary>
    ''' 2 - 1 is the upper bound 1, giving two elements, the same length as _hasMixedOk.
    ''' </summary>
    Private ReadOnly _mixPosition As Double() = New Double(2 - 1) {}
    Private _playerHandleIndex As Integer
    ''' <summary>
    ''' Upper bound 2 gives three elements (indexes 0 to 2), one more than _hasMixedOk and
    ''' _mixPosition.
    ''' </summary>
    Private ReadOnly _audioChannelHandle As Integer() = New Integer(2) {}
    Private _outputMixerHandle As Integer
    Private ReadOnly _agcHandles As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)
    Private ReadOnly _currentHandles As List(Of Integer) = New List(Of Integer)
    Private _zoneSettings As PlayerSettings = Nothing
    ''' <summary>
    ''' BASS calls these delegates from native code. Holding them in fields keeps them reachable, so
    ''' the garbage collector cannot reclaim a delegate that is still registered as a sync callback.
    ''' </summary>
    Private _mySyncProc As SYNCPROC
    Private _mySyncProcChannelFree As SYNCPROC
    Private _mySyncProcMix As SYNCPROC
    Private _mySyncProcStall As SYNCPROC
    Private _nextItemCache As MemoryStream = Nothing
    Private _playlist As List(Of WheelSpoke) = New List(Of WheelSpoke)()
    Private _currentPlaylistItem As WheelSpoke
    Private _countItemsRemoved As Integer = 0
    Private _defaultMusicForWheel As Guid = Guid.Empty
    Private _exactHandle As Integer = 0
    Private _exactPlays As List(Of ExactTimedEvent) = New List(Of ExactTimedEvent)
    Private _exactPadding As Double = 0
    Private _exactdBDip As Double = 0
    Private _initialScheduleDelay As Double = 10
    Private _blockedUntil As DateTime
    ''' <summary>
    ''' Upper bound 2 gives three slots, the same length as _audioChannelHandle. Every slot starts
    ''' as Nothing.
    ''' </summary>
    Private ReadOnly _fs As Stream() = New Stream(2) {}

    ''' <summary>
    ''' File-procedure callbacks for BASS user streams are kept in a field for the same reason as
    ''' the SYNCPROC delegates: native code may call them after the registering method returns.
    ''' </summary>
    Private _myStreamCreateUser As BASS_FILEPROCS
    Private _schedulingLock As Boolean = False

    Private _currentWheelId As Guid = Guid.Empty
    Private _currentChannelId As Guid = Guid.Empty
    Private _currentScheduleId As Guid = Guid.Empty
    Private _manuallySelectedChannel As Guid = Guid.Empty
    ''' <summary>
    ''' Assigning Nothing to a DateTime in VB yields DateTime.MinValue, not a null reference.
    ''' </summary>
    Private _manuallySelectedExpiry As DateTime = Nothing
    Private _scheduledTrackId As Guid = Guid.Empty

    Private _scheduleEngine As ScheduleEngine
    Private _scheduleEngineExpire As DateTime

    Private _inStartPlayback As Boolean = False

    Private _defaultSchedulingChannelId As Guid

    Private _threadAbort As Boolean = False

    ''' <summary>
    ''' InitializeComponent must run before the control is shown or used, because it creates the
    ''' child controls that the WithEvents fields refer to.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
End Namespace
