' Serialisable pair of window size and position for one form.
Namespace Tools.FormMetrics
Public Class ScreenMetric
    Public Property FormSize As Size
    Public Property FormLocation As Point
End Class
End Namespace
