Imports NLog
Module DefaultUsers

    ''' <summary>
    ''' Saves two accounts, Admin with every bit from 1 through 8192 and Default with none, each
    ''' starting with an empty password.
    ''' </summary>
    Sub SetupDefaultUsers()

        Dim user As New Security.User With {.Id = 0, .Name = "Admin"}
        user.SetPassword(String.Empty)
        user.SetPermission(Security.User.ePermissionType.CanEditAudioLibrary, True)
        user.SetPermission(Security.User.ePermissionType.CanEditMessageLibrary, True)
        user.SetPermission(Security.User.ePermissionType.CanManageOverrides, True)
        user.SetPermission(Security.User.ePermissionType.CanEditScheduledEvents, True)
        user.SetPermission(Security.User.ePermissionType.CanEditSetLists, True)
        user.SetPermission(Security.User.ePermissionType.CanEditSettings, True)
        user.SetPermission(Security.User.ePermissionType.CanEditUsers, True)
        user.SetPermission(Security.User.ePermissionType.CanManageLicense, True)
        ' Bits 256 to 8192 have no enum name; with the named bits Admin's Rights ends at 16383,
        ' all fourteen low bits set.
        user.SetPermission(256, True)
        user.SetPermission(512, True)
        user.SetPermission(1024, True)
        user.SetPermission(2048, True)
        user.SetPermission(4096, True)
        user.SetPermission(8192, True)
        Security.SaveUser.Save(user)

        ' The same object is reused, so Rights must be reset to 0 or Default would inherit Admin's
        ' bits; SetPassword then makes a fresh salt and hash.
        user.Id = 0
        user.Name = "Default"
        user.Rights = 0
        user.SetPassword(String.Empty)
        Security.SaveUser.Save(user)
    End Sub
End Module
