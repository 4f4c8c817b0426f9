<Collection("Database")>
Public Class DatabaseTests

    Public Sub New(fixture As DatabaseFixture)
    End Sub

    <Fact>
    Public Sub CanConnectOpensThePrimaryAndRefusesAMissingStandby()
        Assert.True(Database.CheckConnection.CanConnect())
        ' No standby server is configured, so checking it gives False.
        Assert.True(String.IsNullOrEmpty(Global.BackgroundMusicSystem.My.MySettings.Default.Standby_Connection_String))
        Assert.False(Database.CheckConnection.CanConnect(True))
    End Sub

End Class
