Imports Crm

' The program's start before its window (Start/StartUp.vb): settings, database, the session of the user who logged on.
Public Class StartTests

    <Fact>
    Public Sub SettingsComeFromTheSettingsDatabaseAndTheMainDatabaseFromTheSettings()
        options.init()
        options.ConnectionDatabase = TestDatabase.Create()
        options.Database = TestDatabase.Create()
        options.setCon(ClsGlobal.ConnectionDatabase())
        options.init()
        options.WelcomeMessage = "welcome"
        ClsGlobal.MSAccesFile = "elsewhere.Alb"
        options.setCon("")

        Start.StartUp.Settings()
        Assert.Equal("welcome", options.WelcomeMessage)
        Assert.Equal(options.Database, ClsGlobal.MSAccesFile)
        Assert.NotEqual(options.ConnectionDatabase, ClsGlobal.MSAccesFile)
    End Sub

    <Fact>
    Public Sub SessionTakesTheRightsOfTheUsersGroup()
        options.init()
        TestDatabase.Create()
        Dim admins As New ClsUserGroups : admins.GroupName = "Admins" : admins.Administrator = True : Assert.True(admins.AddNew())
        Dim editors As New ClsUserGroups : editors.GroupName = "Editors" : editors.UserCanAddPrivateLinks = True : editors.EveryThingExceptThis = True : Assert.True(editors.AddNew())
        Dim ann As New ClsUsers : ann.Logon = "ann" : ann.UserGroupID = admins.UserGroupID : Assert.True(ann.AddNew())
        Dim bob As New ClsUsers : bob.Logon = "bob" : bob.UserGroupID = editors.UserGroupID : Assert.True(bob.AddNew())
        Dim eve As New ClsUsers : eve.Logon = "eve" : Assert.True(eve.AddNew())

        Try
            Assert.True(Start.StartUp.Session(ann.UserID))
            Assert.Equal(ann.UserID.ToString, options.LastUser)
            Assert.Equal(admins.UserGroupID, user.UserGroupID)
            Assert.True(user.Administrator)
            Assert.False(user.PrivateItem)
            Assert.False(user.CanAddFavorites)

            Assert.True(Start.StartUp.Session(bob.UserID))
            Assert.Equal(bob.UserID, user.UserID)
            Assert.False(user.Administrator)
            Assert.True(user.CanAddFavorites)
            Assert.True(user.PrivateItem)
            Assert.True(user.EveryThingExceptThis)

            ' A user of no group logs on without rights; an unknown user gets no session.
            Assert.True(Start.StartUp.Session(eve.UserID))
            Assert.False(user.Administrator Or user.CanAddFavorites Or user.EveryThingExceptThis)
            Assert.False(Start.StartUp.Session(Guid.NewGuid()))
            Assert.Equal(eve.UserID, user.UserID)
        Finally
            user.Administrator = True : user.EveryThingExceptThis = False
        End Try
    End Sub
End Class
