' Declares the notifications the engine raises for scheduled songs, errors, progress messages, and
' the start and end of a run.
Namespace Scheduler
Partial Public Class ScheduleEngine

    Public Event SongScheduled(iSongID As Guid)
    Public Event SchedulingError(ErrorNumber As Integer, ErrorDescription As String)
    Public Event SchedulingMessage(MessageString As String)
    Public Event SchedulingStarted()
    Public Event SchedulingFinished()

End Class
End Namespace
