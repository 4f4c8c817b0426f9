' Logs in the account named Default, creating the default users if it is missing; if the retry
' also finds nothing, CurrentUser is left as it was.
Namespace Security
Module LoginDefault
    Public Sub LoginDefaultUser()
        Dim user As User = GetUser("Default")
        If user IsNot Nothing Then
            CurrentUser = user
        Else
            Call SetupDefaultUsers()
            user = GetUser("Default")
            If user IsNot Nothing Then
                CurrentUser = user
            End If
        End If
    End Sub
End Module
End Namespace
