' Finds the open frmChannels window by its Name, or returns Nothing when it is not open.
Namespace Tools
Module ObjectFinders
    Public Function Get_Player_Form() As frmChannels
        For Each f As Form In My.Application.OpenForms
            If f.Name = "frmChannels" Then
                Return CType(f, frmChannels)
            End If
        Next
        Return Nothing
    End Function

End Module
End Namespace
