''' <summary>
''' The audit trail: what operators and players did, written to the program's log through the
''' "Audit" logger.
''' </summary>
Module Logging

    Private ReadOnly AuditLogger As NLog.Logger = NLog.LogManager.GetLogger("Audit")

    Public Sub WriteAudit(text As String)
        AuditLogger.Info(text)
    End Sub

End Module
