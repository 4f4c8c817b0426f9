Imports BackgroundMusicSystem.Security

Public Class SecurityTests

    <Fact>
    Public Sub UserValidatesWithTheRightPasswordOnly()
        Dim operatorUser As New User With {.Name = "Operator"}
        operatorUser.SetPassword("night shift")

        Assert.False(operatorUser.ValidateUser("day shift"))
        Assert.False(operatorUser.IsValidated)
        Assert.True(operatorUser.ValidateUser("night shift"))
        Assert.True(operatorUser.IsValidated)

        ' The built-in accounts start with an empty password.
        Dim defaultUser As New User With {.Name = "Default"}
        defaultUser.SetPassword(String.Empty)
        Assert.True(defaultUser.ValidateUser(String.Empty))
        Assert.False(defaultUser.ValidateUser("night shift"))
    End Sub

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
