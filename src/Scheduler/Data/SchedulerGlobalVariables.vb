' Exposes one song list that is shared by the class rather than held per instance.
Namespace Scheduler.Data
Public Class SchedulerGlobalVariables
    'Future Use : Caching
    Public Shared CachedGenericSongList As List(Of Song)

End Class

End Namespace
