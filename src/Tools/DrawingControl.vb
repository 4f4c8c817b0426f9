' Stops and restarts window painting for a control tree through the Win32 WM_SETREDRAW message.
' Callers pair SuspendDrawing with ResumeDrawing, which repaints the control afterwards.
Namespace Tools
Public Class DrawingControl
    Private Const WM_SETREDRAW As Integer = 11

    <Runtime.InteropServices.DllImport("user32.dll")>
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Boolean, ByVal lParam As Integer) As Integer
    End Function

    Public Shared Sub SuspendDrawing(ByVal parent As Control)
        SendMessage(parent.Handle, WM_SETREDRAW, False, 0)
    End Sub

    Public Shared Sub ResumeDrawing(ByVal parent As Control)
        SendMessage(parent.Handle, WM_SETREDRAW, True, 0)
        ' Needed because invalidations made while redraw was off were not painted.
        parent.Refresh()
    End Sub


End Class
End Namespace
