Imports Crm

' The program's start before its window (Start/StartUp/StartUp.vb): settings, database, the session of the user who logged on.
Public Class StartTests

    <Fact>
    Public Sub SettingsComeFromTheSettingsDatabaseAndTheMainDatabaseFromTheSettings()
        options.init()
        ' Two separate files: ConnectionDatabase is the settings database, and Database is the
        ' main one the settings point to.
        options.ConnectionDatabase = TestDatabase.Create()
        options.Database = TestDatabase.Create()
        options.setCon(ClsGlobal.ConnectionDatabase())
        options.init()
        ' ClsGlobal is pointed elsewhere and setCon is cleared, so the assertions can only pass if
        ' Settings itself reconnects from the settings.
        ClsGlobal.MSAccesFile = "elsewhere.Alb"
        options.setCon("")

        Start.StartUp.Settings()
        Assert.Equal(options.Database, ClsGlobal.MSAccesFile)
        Assert.NotEqual(options.ConnectionDatabase, ClsGlobal.MSAccesFile)
    End Sub

    <Fact>
    Public Sub SessionTakesTheRightsOfTheUsersGroup()
        options.init()
        ' Create makes this fresh file current in ClsGlobal, so the groups and users below are
        ' saved into it.
        TestDatabase.Create()
        ' Admins has only Administrator set; the assertions show this flag alone grants neither
        ' favorites nor private items.
        Dim admins As New ClsUserGroups : admins.GroupName = "Admins" : admins.Administrator = True : Assert.True(admins.AddNew())
        ' UserCanAddPrivateLinks is expected to give the session both CanAddFavorites and
        ' PrivateItem.
        Dim editors As New ClsUserGroups : editors.GroupName = "Editors" : editors.UserCanAddPrivateLinks = True : editors.EveryThingExceptThis = True : Assert.True(editors.AddNew())
        Dim ann As New ClsUsers : ann.Logon = "ann" : ann.UserGroupID = admins.UserGroupID : Assert.True(ann.AddNew())
        Dim bob As New ClsUsers : bob.Logon = "bob" : bob.UserGroupID = editors.UserGroupID : Assert.True(bob.AddNew())
        Dim eve As New ClsUsers : eve.Logon = "eve" : Assert.True(eve.AddNew())

        Try
            ' Session returns True for a known user, copies the group's rights into the Shared
            ' user and records the user as LastUser.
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
            ' An unknown id returns False and leaves the previous session in place.
            Assert.False(Start.StartUp.Session(Guid.NewGuid()))
            Assert.Equal(eve.UserID, user.UserID)
        Finally
            ' user is Shared, so its flags are set back for the tests that follow.
            user.Administrator = True : user.EveryThingExceptThis = False
        End Try
    End Sub
End Class

' What a clicked item opens (Start/StartUp/StartUp.vb), as the main window asks for it, and the history it keeps.
Public Class OpenTests
    <Fact>
    Public Sub LinkGroupOpensItsMembersInTheirOrderEachByItsKind()
        TestDatabase.Create()
        ' Two favorites, a folder, a search holding the shop favorite, and two link groups, inner
        ' and outer.
        Dim news As New ClsFavorites : news.Name = "News" : news.Url = "http://news.example" : Assert.True(news.AddNew())
        Dim shop As New ClsFavorites : shop.Name = "Shop" : shop.Url = "http://shop.example" : Assert.True(shop.AddNew())
        Dim folder As New ClsMap : folder.Name = "Tmp" : folder.Map = "/tmp" : Assert.True(folder.AddNew())
        Dim search As New ClsMultipleSearch : search.Name = "Shops" : Assert.True(search.AddNew())
        Dim inSearch As New ClsMultipleSearch_To_Search : inSearch.MultipeSearchID = search.MultipeSearchID : inSearch.FavoriteID = shop.FavoriteID : Assert.True(inSearch.AddNew())
        Dim inner As New ClsMultipleLink : inner.Name = "Inner" : Assert.True(inner.AddNew())
        Dim outer As New ClsMultipleLink : outer.Name = "Outer" : Assert.True(outer.AddNew())
        ' inner holds only the folder; outer holds news, the search and inner, in that order of
        ' adding.
        AddMember(inner.MutipleLinkID, TypeControl.Map, folder.MapID)
        Dim first As ClsMultipleLink_To_Link = AddMember(outer.MutipleLinkID, TypeControl.WebBrowser, news.FavoriteID)
        AddMember(outer.MutipleLinkID, TypeControl.SearchPlus, search.MultipeSearchID)
        AddMember(outer.MutipleLinkID, TypeControl.Group, inner.MutipleLinkID)
        ' Raising the news member's Sequence to 99 moves it behind the others, so the opening
        ' order follows Sequence rather than the order of adding.
        first.Sequence = 99 : Assert.True(first.Update())

        ' Opening the group flattens it: the search yields its shop favorite and the nested group
        ' its folder, giving three links, each taken by its own kind.
        Dim opened As List(Of Start.Link) = Start.StartUp.Links(TypeControl.Group, outer.MutipleLinkID)
        Assert.Equal(3, opened.Count)
        Assert.Equal("http://shop.example", opened(0).Url)
        Assert.Equal("/tmp", opened(1).Url)
        Assert.Equal("News", opened(2).Name)
        Assert.Equal("http://news.example", opened(2).Url)
    End Sub

    ''' <summary>
    ''' Adds one member of the given kind to a link group, pointing at the record by its id, and
    ''' asserts that the row was saved.
    ''' </summary>
    Private Function AddMember(ByVal group As Guid, ByVal kind As TypeControl, ByVal reference As Guid) As ClsMultipleLink_To_Link
        Dim member As New ClsMultipleLink_To_Link
        member.MultipleLinkID = group : member.TypeLinkId = kind : member.ReferenceID = reference
        Assert.True(member.AddNew())
        Return member
    End Function

    <Fact>
    Public Sub MixItemOpensAsItsKindAndAProgramStartsWithItsArgumentsInItsFolder()
        TestDatabase.Create()
        Dim cloud As New ClsClouds : cloud.Name = "Mail" : cloud.Url = "http://mail.example" : Assert.True(cloud.AddNew())
        Dim editor As New ClsWindowsProgram : editor.Name = "Editor" : editor.FileName = "edit.exe" : editor.Arguments = "/new notes.txt" : editor.StartUpMap = "/home/notes"
        Assert.True(editor.AddNew())

        ' MixKind gives the kind of whatever record has this id: a cloud gives CloudsApp, a
        ' program gives StartUp.WindowsProgram and an unknown id gives 0; that integer then feeds
        ' Links.
        Dim kind As Integer = Start.StartUp.MixKind(cloud.CloudID)
        Assert.Equal(CInt(TypeControl.CloudsApp), kind)
        Assert.Equal("http://mail.example", Start.StartUp.Links(kind, cloud.CloudID)(0).Url)
        Assert.Equal(Start.StartUp.WindowsProgram, Start.StartUp.MixKind(editor.WindowProgramID))
        Assert.Equal(0, Start.StartUp.MixKind(Guid.NewGuid()))

        ' Program builds the start information from the stored record: file, arguments and working
        ' folder.
        Dim program As ProcessStartInfo = Start.StartUp.Program(editor.WindowProgramID)
        Assert.Equal("edit.exe", program.FileName)
        Assert.Equal("/new notes.txt", program.Arguments)
        Assert.Equal("/home/notes", program.WorkingDirectory)
    End Sub

    <Fact>
    Public Sub OpenedAddressIsKeptInTheUsersHistoryOnlyWithHistoryKeep()
        options.init()
        ' The settings database gets its own file, and ClsGlobal is then moved to a second fresh
        ' file, so a history row can only be found if Visited writes to the settings database.
        options.ConnectionDatabase = TestDatabase.Create()
        options.setCon(ClsGlobal.ConnectionDatabase())
        options.init()
        ClsGlobal.MSAccesFile = TestDatabase.Create()
        user.UserID = Guid.NewGuid()

        ' HistoryKeep is on in a fresh database, so this visit is recorded; the next one, made
        ' with it off, is not.
        Start.StartUp.Visited("News", "http://news.example")
        options.HistoryKeep = False
        Start.StartUp.Visited("Wiki", "http://wiki.example")
        options.HistoryKeep = True

        ' The history screen (CtrlHistory2) reads the settings database.
        Dim history As DataView = New ClsHistory(ClsGlobal.ConnectionDatabase()).GetListHistory()
        Assert.Equal(1, history.Count)
        Assert.Equal("News", history(0)("Name"))
        Assert.Equal("http://news.example", history(0)("Url"))
        Assert.Equal(user.UserID, history(0)("UserID"))
        Assert.Equal(Date.Today, CDate(history(0)("NavigateDate")).Date)
    End Sub
End Class
