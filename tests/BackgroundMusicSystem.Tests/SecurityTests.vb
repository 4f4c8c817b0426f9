Public Class SecurityTests

    <Fact>
    Public Sub PermissionBitsReachCheckPermission()
        Dim scheduler As New User With {.Name = "Scheduler"}
        scheduler.SetPermission(User.ePermissionType.CanEditScheduledEvents, True)
        scheduler.SetPermission(User.ePermissionType.CanEditSetLists, True)
        scheduler.SetPermission(User.ePermissionType.CanEditSetLists, False)

        Assert.True(scheduler.CheckPermission(User.ePermissionType.CanEditScheduledEvents))
        Assert.False(scheduler.CheckPermission(User.ePermissionType.CanEditSetLists))
        Assert.False(scheduler.CheckPermission(User.ePermissionType.CanEditUsers))
        Assert.Equal(8, scheduler.Rights)
    End Sub

End Class

<Collection("Database")>
Public Class UserAccountTests

    Public Sub New(fixture As DatabaseFixture)
    End Sub

    ''' <summary>
    ''' The main window's start logs in the Default user, setting up the built-in accounts first
    ''' when there are none; both start with an empty password, Admin holds every right and
    ''' Default none.
    ''' </summary>
    <Fact>
    Public Sub StartLogsInTheDefaultUser()
        Current.CurrentUser = Nothing
        Exec("DELETE FROM UserAccounts WHERE Name IN ('Admin', 'Default')")
        LoginDefault.LoginDefaultUser()

        Assert.Equal("Default", Current.CurrentUser.Name)
        Assert.Equal(0, Current.CurrentUser.Rights)
        Assert.True(Current.CurrentUser.ValidateUser(String.Empty))
        Dim admin As User = LoadUser.GetUser("Admin")
        Assert.True(admin.ValidateUser(String.Empty))
        For Each permission As User.ePermissionType In [Enum].GetValues(GetType(User.ePermissionType))
            Assert.True(admin.CheckPermission(permission))
        Next
    End Sub

    ''' <summary>
    ''' Ticking a permission's check box in Manage Users and saving gives the user that right, and
    ''' only that one.
    ''' </summary>
    <Fact>
    Public Sub ManageUsersCheckBoxReachesCheckPermission()
        Dim editor As New User With {.Id = 0, .Name = "Set List Editor"}
        editor.SetPassword("playlists")
        SaveUser.Save(editor)

        Using frm As New ManageUsers
            frm.Show()
            Dim row = Enumerable.Range(0, frm.UltraGridUsers.Rows.Count).Select(Function(i) frm.UltraGridUsers.Rows(i)).
                First(Function(r) CStr(r.Cells("Name").Value) = "Set List Editor")
            frm.UltraGridUsers.ActiveRow = row
            frm.UltraGridUsers.Selected.Rows.Add(row)
            Assert.False(frm.UltraCheckEditor5.Checked)

            frm.UltraCheckEditor5.Checked = True
            frm.UltraButtonSaveUser.PerformClick()
        End Using

        Dim saved As User = LoadUser.GetUser("Set List Editor")
        Assert.True(saved.CheckPermission(User.ePermissionType.CanEditSetLists))
        Assert.False(saved.CheckPermission(User.ePermissionType.CanEditScheduledEvents))
        Assert.True(saved.ValidateUser("playlists"))
    End Sub

End Class
