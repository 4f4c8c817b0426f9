' Shared holder for the logged-in user, Nothing until a login sets it.
Namespace Security
Module Current
    Public CurrentUser As User = Nothing
End Module
End Namespace
