Imports NLog
Module DefaultUsers

    Sub SetupDefaultUsers()

        Dim user As New Security.User With {.Id = 0, .Name = "Admin"}
        user.SetPassword(String.Empty)
        user.SetPermission(1, True)
        user.SetPermission(2, True)
        user.SetPermission(4, True)
        user.SetPermission(8, True)
        user.SetPermission(16, True)
        user.SetPermission(32, True)
        user.SetPermission(64, True)
        user.SetPermission(128, True)
        user.SetPermission(256, True)
        user.SetPermission(512, True)
        user.SetPermission(1024, True)
        user.SetPermission(2048, True)
        user.SetPermission(4096, True)
        user.SetPermission(8192, True)
        Security.SaveUser.Save(user)

        user.Id = 0
        user.Name = "Default"
        user.Rights = 0
        user.SetPassword(String.Empty)
        Security.SaveUser.Save(user)
    End Sub
End Module
