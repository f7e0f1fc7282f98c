Imports Crm

' The second half of Crm's data jobs, one test per job, through the classes as the screens call them.
Public Class DataJobs2Tests
    <Fact>
    Public Sub Groups()
        ' Groups starts empty in the database made here, so the two adds below give a count of
        ' exactly 2.
        TestDatabase.Create()
        ' AddNew returns True when the row is written and leaves the new row's GroupID on the
        ' object, which later asserts compare against.
        Dim a As New ClsGroups : a.GroupName = "Work" : a.DefaultValue = True : Assert.True(a.AddNew())
        Dim b As New ClsGroups : b.GroupName = "Home" : b.DefaultValue = True : Assert.True(b.AddNew())
        Dim c As New ClsGroups
        Assert.Equal(2, c.GetListGroups().Count)
        ' The name check ignores case: "WORK" finds the group saved as "Work".
        Assert.True(c.ExistsGroupName("WORK"))
        ' A new default takes the flag from the old one.
        Assert.Equal(b.GroupID, c.GetDefaultID())
        ' One row left with the flag shows that adding b as default cleared a's flag instead of
        ' leaving two defaults.
        Assert.Equal(1, c.GetListGroups("DefaultValue = true").Count)
        Assert.True(c.PutDefaultOff())
        ' With no row flagged, GetDefaultID gives Guid.Empty rather than failing.
        Assert.Equal(Guid.Empty, c.GetDefaultID())
        ' Fetch loads the row into this object's properties, and Update then writes those
        ' properties back to the same row.
        Assert.True(c.Fetch(a.GroupID))
        c.Description = "office" : Assert.True(c.Update())
        ' The filter 'work' still finds "Work", so the list filter ignores case, and the
        ' Description written by Update is read back from it.
        Assert.Equal("office", c.GetListGroups("GroupName = 'work'")(0)("Description"))
        ' An export read back from XML: text columns; a known group is skipped, a new one added.
        Dim xml As New DataTable("Groups")
        ' Columns added without a type hold strings, as a DataTable read from XML does, so GroupID
        ' and Fixed reach the import as text.
        xml.Columns.Add("GroupID") : xml.Columns.Add("GroupName") : xml.Columns.Add("Fixed")
        xml.Rows.Add(a.GroupID.ToString(), "Changed", "false")
        Dim imported As Guid = Guid.NewGuid()
        xml.Rows.Add(imported.ToString(), "Imported", "true")
        ' The row whose GroupID already exists is skipped, so a keeps "Work". The new id is added,
        ' and its text "true" becomes a True Fixed flag.
        c.ImportDataView(xml.DefaultView)
        Assert.True(c.Fetch(imported))
        Assert.True(c.Fixed)
        Assert.True(c.Fetch(a.GroupID))
        Assert.Equal("Work", c.GroupName)
        ' Delete removes the row last fetched, which is a.
        Assert.True(c.Delete())
        ' ResetList reloads the list and FetchFirst loads its first row. Only b is left.
        c.ResetList() : c.FetchFirst()
        Assert.Equal(b.GroupID, c.GroupID)
        Assert.True(c.DeleteAll())
        ' After DeleteAll the table is empty, so HasItems is False.
        Assert.False(c.HasItems())
    End Sub

    ' The ten GroupTo... tables that give a user group its items, and GroupToProgram: each link added,
    ' found by the pair of ids as Ctrl_GroupsSecurity finds it, fetched, changed and deleted.
    <Theory>
    <InlineData("Clouds", "CloudToGroupID", "UserGroupID", "CloudID")>
    <InlineData("Favorites", "FavoriteToGroupID", "UserGroupID", "FavoriteID")>
    <InlineData("Forbidden", "ForbiddenToGroupID", "UserGroupID", "ForbiddenID")>
    <InlineData("ForBiddenWords", "GroupToForBiddenWordsID", "UserGroupID", "ForbiddenWordID")>
    <InlineData("Map", "MapToGroupID", "UserGroupID", "MapID")>
    <InlineData("MultipleLink", "MultipleLinkToGroupID", "UserGroupID", "MutipleLinkID")>
    <InlineData("MultipleSearch", "MultipleSearchToGroupID", "UserGroupID", "MultipeSearchID")>
    <InlineData("RssFeed", "RssFeedToGroupID", "UserGroupID", "RssFeedID")>
    <InlineData("SearchRobots", "SearchRobotToGroupID", "UserGroupID", "SearchRobotsID")>
    <InlineData("WindowsProgram", "WindowsProgramToGroupID", "UserGroupID", "WindowProgramID")>
    <InlineData("Program", "FavoriteToGroupID", "GroupID", "FavoriteID")>
    Public Sub GroupLinks(ByVal table As String, ByVal key As String, ByVal group As String, ByVal item As String)
        TestDatabase.Create()
        ' Both links below use g1, so only the item id tells them apart. g2 is used only to move a
        ' link to another group.
        Dim g1 As Guid = Guid.NewGuid(), g2 As Guid = Guid.NewGuid(), i1 As Guid = Guid.NewGuid(), i2 As Guid = Guid.NewGuid()
        ' The filter is written with uneven spacing and the {guid {...}} form, as the security
        ' screen writes it. For Clouds it reads CloudID = {guid {i2}} And UserGroupID = {guid
        ' {g1}} and must match only b's link.
        Dim pair As String = item & "  =   {guid {" & i2.ToString() & "}} And  " & group & "  = {guid {" & g1.ToString() & "}}"
        Dim found As DataView
        ' Each branch runs the same steps on its own class. It adds two links, finds the i2 link
        ' by the pair filter, fetches it by its key, moves it to g2 and updates it. It then
        ' re-fetches b's row by b's own id to see the move, deletes it, checks that FetchFirst
        ' lands on the i1 link, and empties the table.
        Select Case table
            Case "Clouds"
                Dim a As New ClsGroupToClouds : a.UserGroupID = g1 : a.CloudID = i1 : Assert.True(a.AddNew())
                Dim b As New ClsGroupToClouds : b.UserGroupID = g1 : b.CloudID = i2 : Assert.True(b.AddNew())
                Dim c As New ClsGroupToClouds : found = c.GetListGroupToClouds(pair) : Assert.Equal(1, found.Count)
                ' The key column of the filtered row holds the link's Guid, which Fetch takes. The
                ' row found must carry i2, the item named in the filter.
                Assert.True(c.Fetch(CType(found(0)(key), Guid))) : Assert.Equal(i2, c.CloudID) : c.UserGroupID = g2 : Assert.True(c.Update())
                ' b's id, filled in by AddNew, names the same row the filter found, so reading g2
                ' here shows that Update reached the database.
                Assert.True(c.Fetch(b.CloudToGroupID)) : Assert.Equal(g2, c.UserGroupID) : Assert.True(c.Delete())
                ' Once b's link is deleted only a's remains, so FetchFirst gives i1. The
                ' unfiltered list then confirms that DeleteAll left nothing.
                c.ResetList() : c.FetchFirst() : Assert.Equal(i1, c.CloudID) : Assert.True(c.DeleteAll()) : Assert.Equal(0, c.GetListGroupToClouds().Count)
            Case "Favorites"
                Dim a As New ClsGroupToFavorites : a.UserGroupID = g1 : a.FavoriteID = i1 : Assert.True(a.AddNew())
                Dim b As New ClsGroupToFavorites : b.UserGroupID = g1 : b.FavoriteID = i2 : Assert.True(b.AddNew())
                Dim c As New ClsGroupToFavorites : found = c.GetListGroupToFavorites(pair) : Assert.Equal(1, found.Count)
                Assert.True(c.Fetch(CType(found(0)(key), Guid))) : Assert.Equal(i2, c.FavoriteID) : c.UserGroupID = g2 : Assert.True(c.Update())
                Assert.True(c.Fetch(b.FavoriteToGroupID)) : Assert.Equal(g2, c.UserGroupID) : Assert.True(c.Delete())
                c.ResetList() : c.FetchFirst() : Assert.Equal(i1, c.FavoriteID) : Assert.True(c.DeleteAll()) : Assert.Equal(0, c.GetListGroupToFavorites().Count)
            Case "Forbidden"
                Dim a As New ClsGroupToForbidden : a.UserGroupID = g1 : a.ForbiddenID = i1 : Assert.True(a.AddNew())
                Dim b As New ClsGroupToForbidden : b.UserGroupID = g1 : b.ForbiddenID = i2 : Assert.True(b.AddNew())
                Dim c As New ClsGroupToForbidden : found = c.GetListGroupToForbidden(pair) : Assert.Equal(1, found.Count)
                Assert.True(c.Fetch(CType(found(0)(key), Guid))) : Assert.Equal(i2, c.ForbiddenID) : c.UserGroupID = g2 : Assert.True(c.Update())
                Assert.True(c.Fetch(b.ForbiddenToGroupID)) : Assert.Equal(g2, c.UserGroupID) : Assert.True(c.Delete())
                c.ResetList() : c.FetchFirst() : Assert.Equal(i1, c.ForbiddenID) : Assert.True(c.DeleteAll()) : Assert.Equal(0, c.GetListGroupToForbidden().Count)
            Case "ForBiddenWords"
                Dim a As New ClsGroupToForBiddenWords : a.UserGroupID = g1 : a.ForbiddenWordID = i1 : Assert.True(a.AddNew())
                Dim b As New ClsGroupToForBiddenWords : b.UserGroupID = g1 : b.ForbiddenWordID = i2 : Assert.True(b.AddNew())
                Dim c As New ClsGroupToForBiddenWords : found = c.GetListGroupToForBiddenWords(pair) : Assert.Equal(1, found.Count)
                Assert.True(c.Fetch(CType(found(0)(key), Guid))) : Assert.Equal(i2, c.ForbiddenWordID) : c.UserGroupID = g2 : Assert.True(c.Update())
                Assert.True(c.Fetch(b.GroupToForBiddenWordsID)) : Assert.Equal(g2, c.UserGroupID) : Assert.True(c.Delete())
                c.ResetList() : c.FetchFirst() : Assert.Equal(i1, c.ForbiddenWordID) : Assert.True(c.DeleteAll()) : Assert.Equal(0, c.GetListGroupToForBiddenWords().Count)
            Case "Map"
                Dim a As New ClsGroupToMap : a.UserGroupID = g1 : a.MapID = i1 : Assert.True(a.AddNew())
                Dim b As New ClsGroupToMap : b.UserGroupID = g1 : b.MapID = i2 : Assert.True(b.AddNew())
                Dim c As New ClsGroupToMap : found = c.GetListGroupToMap(pair) : Assert.Equal(1, found.Count)
                Assert.True(c.Fetch(CType(found(0)(key), Guid))) : Assert.Equal(i2, c.MapID) : c.UserGroupID = g2 : Assert.True(c.Update())
                Assert.True(c.Fetch(b.MapToGroupID)) : Assert.Equal(g2, c.UserGroupID) : Assert.True(c.Delete())
                c.ResetList() : c.FetchFirst() : Assert.Equal(i1, c.MapID) : Assert.True(c.DeleteAll()) : Assert.Equal(0, c.GetListGroupToMap().Count)
            Case "MultipleLink"
                Dim a As New ClsGroupToMultipleLink : a.UserGroupID = g1 : a.MutipleLinkID = i1 : Assert.True(a.AddNew())
                Dim b As New ClsGroupToMultipleLink : b.UserGroupID = g1 : b.MutipleLinkID = i2 : Assert.True(b.AddNew())
                Dim c As New ClsGroupToMultipleLink : found = c.GetListGroupToMultipleLink(pair) : Assert.Equal(1, found.Count)
                Assert.True(c.Fetch(CType(found(0)(key), Guid))) : Assert.Equal(i2, c.MutipleLinkID) : c.UserGroupID = g2 : Assert.True(c.Update())
                Assert.True(c.Fetch(b.MultipleLinkToGroupID)) : Assert.Equal(g2, c.UserGroupID) : Assert.True(c.Delete())
                c.ResetList() : c.FetchFirst() : Assert.Equal(i1, c.MutipleLinkID) : Assert.True(c.DeleteAll()) : Assert.Equal(0, c.GetListGroupToMultipleLink().Count)
            Case "MultipleSearch"
                Dim a As New ClsGroupToMultipleSearch : a.UserGroupID = g1 : a.MultipeSearchID = i1 : Assert.True(a.AddNew())
                Dim b As New ClsGroupToMultipleSearch : b.UserGroupID = g1 : b.MultipeSearchID = i2 : Assert.True(b.AddNew())
                Dim c As New ClsGroupToMultipleSearch : found = c.GetListGroupToMultipleSearch(pair) : Assert.Equal(1, found.Count)
                Assert.True(c.Fetch(CType(found(0)(key), Guid))) : Assert.Equal(i2, c.MultipeSearchID) : c.UserGroupID = g2 : Assert.True(c.Update())
                Assert.True(c.Fetch(b.MultipleSearchToGroupID)) : Assert.Equal(g2, c.UserGroupID) : Assert.True(c.Delete())
                c.ResetList() : c.FetchFirst() : Assert.Equal(i1, c.MultipeSearchID) : Assert.True(c.DeleteAll()) : Assert.Equal(0, c.GetListGroupToMultipleSearch().Count)
            Case "RssFeed"
                Dim a As New ClsGroupToRssFeed : a.UserGroupID = g1 : a.RssFeedID = i1 : Assert.True(a.AddNew())
                Dim b As New ClsGroupToRssFeed : b.UserGroupID = g1 : b.RssFeedID = i2 : Assert.True(b.AddNew())
                Dim c As New ClsGroupToRssFeed : found = c.GetListGroupToRssFeed(pair) : Assert.Equal(1, found.Count)
                Assert.True(c.Fetch(CType(found(0)(key), Guid))) : Assert.Equal(i2, c.RssFeedID) : c.UserGroupID = g2 : Assert.True(c.Update())
                Assert.True(c.Fetch(b.RssFeedToGroupID)) : Assert.Equal(g2, c.UserGroupID) : Assert.True(c.Delete())
                c.ResetList() : c.FetchFirst() : Assert.Equal(i1, c.RssFeedID) : Assert.True(c.DeleteAll()) : Assert.Equal(0, c.GetListGroupToRssFeed().Count)
            Case "SearchRobots"
                Dim a As New ClsGroupToSearchRobots : a.UserGroupID = g1 : a.SearchRobotsID = i1 : Assert.True(a.AddNew())
                Dim b As New ClsGroupToSearchRobots : b.UserGroupID = g1 : b.SearchRobotsID = i2 : Assert.True(b.AddNew())
                Dim c As New ClsGroupToSearchRobots : found = c.GetListGroupToSearchRobots(pair) : Assert.Equal(1, found.Count)
                Assert.True(c.Fetch(CType(found(0)(key), Guid))) : Assert.Equal(i2, c.SearchRobotsID) : c.UserGroupID = g2 : Assert.True(c.Update())
                Assert.True(c.Fetch(b.SearchRobotToGroupID)) : Assert.Equal(g2, c.UserGroupID) : Assert.True(c.Delete())
                c.ResetList() : c.FetchFirst() : Assert.Equal(i1, c.SearchRobotsID) : Assert.True(c.DeleteAll()) : Assert.Equal(0, c.GetListGroupToSearchRobots().Count)
            Case "WindowsProgram"
                Dim a As New ClsGroupToWindowsProgram : a.UserGroupID = g1 : a.WindowProgramID = i1 : Assert.True(a.AddNew())
                Dim b As New ClsGroupToWindowsProgram : b.UserGroupID = g1 : b.WindowProgramID = i2 : Assert.True(b.AddNew())
                Dim c As New ClsGroupToWindowsProgram : found = c.GetListGroupToWindowsProgram(pair) : Assert.Equal(1, found.Count)
                Assert.True(c.Fetch(CType(found(0)(key), Guid))) : Assert.Equal(i2, c.WindowProgramID) : c.UserGroupID = g2 : Assert.True(c.Update())
                Assert.True(c.Fetch(b.WindowsProgramToGroupID)) : Assert.Equal(g2, c.UserGroupID) : Assert.True(c.Delete())
                c.ResetList() : c.FetchFirst() : Assert.Equal(i1, c.WindowProgramID) : Assert.True(c.DeleteAll()) : Assert.Equal(0, c.GetListGroupToWindowsProgram().Count)
            ' ClsGroupToProgram names its group column GroupID and its own id FavoriteToGroupID,
            ' so the Program data row passes those, and the pair filter tests GroupID.
            Case "Program"
                Dim a As New ClsGroupToProgram : a.GroupID = g1 : a.FavoriteID = i1 : Assert.True(a.AddNew())
                Dim b As New ClsGroupToProgram : b.GroupID = g1 : b.FavoriteID = i2 : Assert.True(b.AddNew())
                Dim c As New ClsGroupToProgram : found = c.GetListGroupToProgram(pair) : Assert.Equal(1, found.Count)
                Assert.True(c.Fetch(CType(found(0)(key), Guid))) : Assert.Equal(i2, c.FavoriteID) : c.GroupID = g2 : Assert.True(c.Update())
                Assert.True(c.Fetch(b.FavoriteToGroupID)) : Assert.Equal(g2, c.GroupID) : Assert.True(c.Delete())
                c.ResetList() : c.FetchFirst() : Assert.Equal(i1, c.FavoriteID) : Assert.True(c.DeleteAll()) : Assert.Equal(0, c.GetListGroupToProgram().Count)
        End Select
    End Sub

    <Fact>
    Public Sub GroupSecurityListsTheItemsOfTheChosenGroup()
        TestDatabase.Create()
        ' Each group is linked to one item, so a filter on g2 must return b's item alone.
        Dim g1 As Guid = Guid.NewGuid(), g2 As Guid = Guid.NewGuid()
        Dim a As New ClsForbidden : a.Name = "a" : Assert.True(a.AddNew())
        Dim b As New ClsForbidden : b.Name = "b" : Assert.True(b.AddNew())
        ' The link takes the item's id that AddNew filled in on a.
        Dim la As New ClsGroupToForbidden : la.UserGroupID = g1 : la.ForbiddenID = a.ForBiddenID : Assert.True(la.AddNew())
        Dim lb As New ClsGroupToForbidden : lb.UserGroupID = g2 : lb.ForbiddenID = b.ForBiddenID : Assert.True(lb.AddNew())
        ' As Ctrl_GroupsSecurity lists them: items joined to their links, filtered on the group's id as text.
        Dim f As New ClsForbidden
        ' SqlSpecial replaces the query behind DvwForbidden with a join of items to their links.
        ' The aliases give one column each named UserGroupID and ForbiddenID for the filter and
        ' the read below, since both joined tables have a ForbiddenID column.
        f.SqlSpecial = "SELECT GroupToForbidden.UserGroupID  As UserGroupID, Forbidden.ForbiddenID as  ForbiddenID , * FROM Forbidden INNER JOIN GroupToForbidden ON Forbidden.ForbiddenID = GroupToForbidden.ForbiddenID"
        ' The group's id goes into the filter as quoted text, as the screen builds it.
        f.DvwForbidden.RowFilter = " UserGroupID =  '" & g2.ToString() & "'"
        Assert.Equal(1, f.DvwForbidden.Count)
        ' The one row left is b's item, because a's item is linked only to g1.
        Assert.Equal(b.ForBiddenID, f.DvwForbidden(0)("ForBiddenID"))
    End Sub

    ' Any database file other than *.Alb takes the "?" form of each statement.
    <Fact>
    Public Sub FavoriteIsSavedInTheOtherDialect()
        ' Passing ".db" makes a database whose file is not an .Alb.
        TestDatabase.Create(".db")
        Dim f As New ClsFavorites : f.Name = "News" : Assert.True(f.AddNew())
        ' A new ClsFavorites fetching by the id that AddNew filled shows that the row written in
        ' that form can be read back.
        Assert.True(New ClsFavorites().Fetch(f.FavoriteID))
    End Sub

    <Fact>
    Public Sub Contacts()
        TestDatabase.Create()
        ' Ann gets this group, so her list row can show a group name. Bob is given none.
        Dim g As New ClsGroups : g.GroupName = "Friends" : Assert.True(g.AddNew())
        ' ViewWebCloud 1 is looked up as a contact view's number. In the database made here that
        ' view's TitleView reads "Tree".
        Dim a As New ClsContacts : a.Name = "Ann" : a.GroupId = g.GroupID : a.ViewWebCloud = 1 : Assert.True(a.AddNew())
        Dim b As New ClsContacts : b.Name = "Bob" : Assert.True(b.AddNew())
        Dim c As New ClsContacts
        ' The list joins Groups and ContactView and names their columns table plus column, as
        ' ContactViewTitleView and GroupsGroupName. The filter 'ANN' finds Ann regardless of case.
        Dim ann As DataView = c.GetListContacts("Contacts.Name = 'ANN'")
        Assert.Equal("Tree", ann(0)("ContactViewTitleView"))
        Assert.Equal("Friends", ann(0)("GroupsGroupName"))
        ' Friends is the only group saved, so it is the first name given back.
        Assert.Equal("Friends", c.GetGroupName(True)(0)("GroupName"))
        Assert.True(c.Fetch(b.ContactID))
        c.Startpage = "http://bob.example" : Assert.True(c.Update())
        Dim d1 As New ClsContactDetail : d1.ContactID = b.ContactID : d1.Name = "site" : d1.DetailType = 1 : d1.DetailUrl = "http://bob.example" : Assert.True(d1.AddNew())
        ' DetailType is looked up as a ContactLinkType id, so type 2 reads back below as "Email".
        Dim d2 As New ClsContactDetail : d2.ContactID = b.ContactID : d2.Name = "mail" : d2.DetailType = 2 : Assert.True(d2.AddNew())
        Dim d As New ClsContactDetail
        Assert.Equal("Email", d.GetListContactDetail("ContactDetail.Name = 'MAIL'")(0)("ContactLinkTypeLinkType"))
        Assert.True(d.Fetch(d2.ContactDetailID))
        d.DetailUrl = "bob@example.org" : Assert.True(d.Update())
        ' d holds d2 from the Fetch above, so Delete removes the mail detail and FetchFirst then
        ' gives "site".
        Assert.True(d.Delete())
        d.ResetList() : d.FetchFirst()
        Assert.Equal("site", d.Name)
        Assert.True(d.DeleteAll())
        Assert.False(d.HasItems())
        ' c still holds Bob from the earlier Fetch, so Bob is deleted and Ann is what FetchFirst
        ' finds.
        Assert.True(c.Delete())
        c.ResetList() : c.FetchFirst()
        Assert.Equal("Ann", c.Name)
        Assert.True(c.DeleteAll())
        Assert.False(c.HasItems())
    End Sub

    <Fact>
    Public Sub ContactLinkTypesAndViews()
        TestDatabase.Create()
        Dim t As New ClsContactLinkType
        ' Link types use Integer ids, and the database made here already holds link types with id
        ' 1 as the default before any add.
        Assert.Equal(1, t.GetDefaultID())
        Dim a As New ClsContactLinkType : a.LinkType = "Fax" : Assert.True(a.AddNew())
        Dim b As New ClsContactLinkType : b.LinkType = "Chat" : b.DefaultValue = True : Assert.True(b.AddNew())
        ' 5 = the 3 rows present from the start + the 2 added here.
        Assert.Equal(5, t.GetListContactLinkType().Count)
        ' Adding b as default takes the flag from the first default, the same rule as for groups.
        Assert.Equal(b.ContactLinkTypeID, t.GetDefaultID())
        Assert.True(t.Fetch(a.ContactLinkTypeID))
        Assert.Equal("Fax", t.LinkType)
        t.LinkType = "Telefax" : Assert.True(t.Update())
        Assert.True(t.PutDefaultOff())
        ' With no default left, the Integer form of GetDefaultID gives 0.
        Assert.Equal(0, t.GetDefaultID())
        ' t holds a ("Telefax") from its Fetch, so it is a that is deleted. The first remaining
        ' row is one of the starting rows, "Website".
        Assert.True(t.Delete())
        t.ResetList() : t.FetchFirst()
        Assert.Equal("Website", t.LinkType)
        Assert.True(t.DeleteAll())
        Assert.False(t.HasItems())
        Dim v As New ClsContactView
        ' None of the contact views present at the start is flagged as default.
        Assert.Equal(0, v.GetDefaultID())
        ' A view's Number is its id: Fetch(3) loads v1, and GetDefaultID returns 4, v2's Number.
        Dim v1 As New ClsContactView : v1.Number = 3 : v1.TitleView = "List" : Assert.True(v1.AddNew())
        Dim v2 As New ClsContactView : v2.Number = 4 : v2.TitleView = "Cards" : v2.DefaultValue = True : Assert.True(v2.AddNew())
        Assert.Equal(5, v.GetListContactView().Count)
        Assert.Equal(4, v.GetDefaultID())
        Assert.True(v.Fetch(3))
        v.TitleView = "Lines" : Assert.True(v.Update())
        Assert.True(v.PutDefaultOff())
        Assert.Equal(0, v.GetDefaultID())
        ' v holds view 3, so it is deleted, and FetchFirst then gives a starting view, "Alfabet".
        Assert.True(v.Delete())
        v.ResetList() : v.FetchFirst()
        Assert.Equal("Alfabet", v.TitleView)
        Assert.True(v.DeleteAll())
        Assert.False(v.HasItems())
    End Sub

    <Fact>
    Public Sub UsersAndUserGroups()
        TestDatabase.Create()
        ' The group flags are saved with the row. Guest is read back below after Fetch.
        Dim ga As New ClsUserGroups : ga.GroupName = "Admins" : ga.Administrator = True : Assert.True(ga.AddNew())
        Dim gb As New ClsUserGroups : gb.GroupName = "Guests" : gb.Guest = True : Assert.True(gb.AddNew())
        Dim ug As New ClsUserGroups
        Assert.Equal(2, ug.GetListUserGroups().Count)
        Assert.True(ug.Fetch(gb.UserGroupID))
        Assert.True(ug.Guest)
        ug.ForbiddenIsAllowed = True : Assert.True(ug.Update())
        ' AddNew followed at once by Update writes ann's row twice. The Fetch below still decrypts
        ' "s3cret", so the second write does not encrypt the password again.
        Dim a As New ClsUsers : a.Logon = "ann" : a.PassWord = "s3cret" : a.UserGroupID = ga.UserGroupID : Assert.True(a.AddNew()) : Assert.True(a.Update())
        Dim b As New ClsUsers : b.Logon = "bob" : b.PassWord = "pw" : b.UserGroupID = gb.UserGroupID : b.DefaultValue = True : Assert.True(b.AddNew())
        Dim u As New ClsUsers
        ' The logon screen finds the user by the logon as typed, and compares the password decrypted.
        Assert.Equal("Admins", u.GetListUsers("Logon = 'Ann'")(0)("UserGroupsGroupName"))
        ' The logon check ignores case but needs the whole logon: "ANN" matches and "anna" does
        ' not.
        Assert.True(u.ExistsLogon("ANN"))
        Assert.False(u.ExistsLogon("anna"))
        ' The column holds something other than the typed password, so it is stored encrypted,
        ' while Fetch below gives the plain text.
        Assert.NotEqual("s3cret", ClsGlobal.Query("Select PassWord From Users Where Logon = 'ann'")(0)(0))
        Assert.Equal(b.UserID, u.GetDefaultID())
        Assert.True(u.Fetch(a.UserID))
        Assert.Equal("s3cret", u.PassWord)
        ' A new password set before Update is saved in the same encrypted form and decrypts back
        ' to "n3w".
        u.City = "Rome" : u.PassWord = "n3w" : Assert.True(u.Update())
        Assert.True(u.Fetch(a.UserID))
        Assert.Equal("n3w", u.PassWord)
        Assert.Equal("Rome", u.City)
        Assert.True(u.PutDefaultOff())
        Assert.Equal(Guid.Empty, u.GetDefaultID())
        ' u holds ann, so ann is deleted and bob remains first.
        Assert.True(u.Delete())
        u.ResetList() : u.FetchFirst()
        Assert.Equal("bob", u.Logon)
        Assert.True(u.DeleteAll())
        Assert.False(u.HasItems())
        ' ug holds Guests from its Fetch, so Guests is deleted and Admins remains.
        Assert.True(ug.Delete())
        ug.ResetList() : ug.FetchFirst()
        Assert.Equal("Admins", ug.GroupName)
        Assert.True(ug.DeleteAll())
        Assert.False(ug.HasItems())
    End Sub

    <Fact>
    Public Sub ForbiddenSitesAndWords()
        TestDatabase.Create()
        Dim a As New ClsForbidden : a.Name = "Casino" : a.Url = "http://casino.example" : Assert.True(a.AddNew())
        Dim b As New ClsForbidden : b.Name = "Games" : b.Url = "http://games.example" : Assert.True(b.AddNew())
        Dim f As New ClsForbidden
        Assert.Equal(2, f.GetListForbidden().Count)
        Assert.True(f.Fetch(b.ForBiddenID))
        f.Url = "http://play.example" : Assert.True(f.Update())
        ' The filter on the new Url finds b's row, so Update changed the Url in place instead of
        ' adding a row.
        Assert.Equal(b.ForBiddenID, f.GetListForbidden("Url = 'http://play.example'")(0)("ForBiddenID"))
        Assert.True(f.Delete())
        f.ResetList() : f.FetchFirst()
        Assert.Equal("Casino", f.Name)
        Assert.True(f.DeleteAll())
        Assert.False(f.HasItems())
        Dim w1 As New ClsForbiddenWords : w1.Word = "poker" : Assert.True(w1.AddNew())
        Dim w2 As New ClsForbiddenWords : w2.Word = "dice" : Assert.True(w2.AddNew())
        Dim w As New ClsForbiddenWords
        Assert.Equal(2, w.GetListForbiddenWords().Count)
        ' The word check ignores case, like the group and logon checks.
        Assert.True(w.ExistsWord("POKER"))
        Assert.True(w.Fetch(w2.ForbiddenWordID))
        w.Word = "dices" : Assert.True(w.Update())
        ' After the rename the word is "dices", yet "dice" is no longer found, so ExistsWord needs
        ' the whole word and not a part of it.
        Assert.False(w.ExistsWord("dice"))
        ' w holds the renamed word, so poker is left.
        Assert.True(w.Delete())
        w.ResetList() : w.FetchFirst()
        Assert.Equal("poker", w.Word)
        Assert.True(w.DeleteAll())
        Assert.False(w.HasItems())
    End Sub

    <Fact>
    Public Sub PasswordVaultAndAccounts()
        TestDatabase.Create()
        Dim owner As Guid = Guid.NewGuid()
        ' Only a is given the owner's UserID, so the filter below counts 1. As with users, the
        ' Update after AddNew must not encrypt the password twice.
        Dim a As New ClsPsWds : a.PassWordName = "Bank" : a.LogonID = "me" : a.Pswd = "1234" : a.UserID = owner : Assert.True(a.AddNew()) : Assert.True(a.Update())
        Dim b As New ClsPsWds : b.PassWordName = "Mail" : b.Pswd = "abcd" : Assert.True(b.AddNew())
        Dim p As New ClsPsWds
        ' The owner's Guid goes into the filter as quoted text.
        Assert.Equal(1, p.GetListPsWds("UserID = '" & owner.ToString() & "'").Count)
        ' Pswd is not stored as typed, though Fetch gives "1234" back.
        Assert.NotEqual("1234", ClsGlobal.Query("Select Pswd From PsWds Where PassWordName = 'Bank'")(0)(0))
        Assert.True(p.Fetch(a.PsWdID))
        Assert.Equal("1234", p.Pswd)
        ' An Update that changes only Hint writes Pswd back too, and the next Fetch still gives
        ' "1234", so the value is not encrypted twice.
        p.Hint = "pin" : Assert.True(p.Update())
        Assert.True(p.Fetch(a.PsWdID))
        Assert.Equal("1234", p.Pswd)
        ' p holds Bank, so Mail is what remains.
        Assert.True(p.Delete())
        p.ResetList() : p.FetchFirst()
        Assert.Equal("abcd", p.Pswd)
        Assert.True(p.DeleteAll())
        Assert.False(p.HasItems())
        Dim x As New ClsAccount : x.AccountName = "Shop" : x.PassWord = "pw" : Assert.True(x.AddNew())
        Dim y As New ClsAccount : y.AccountName = "Forum" : y.Url = "http://forum.example" : Assert.True(y.AddNew())
        Dim ac As New ClsAccount
        Assert.Equal(2, ac.GetListAccount().Count)
        Assert.True(ac.Fetch(x.AccountId))
        ' The account password reads back as it was set. The test does not look at how it is
        ' stored.
        Assert.Equal("pw", ac.PassWord)
        ac.Logon = "buyer" : Assert.True(ac.Update())
        ' The filter 'shop' finds "Shop" and shows the Logon set by Update.
        Assert.Equal("buyer", ac.GetListAccount("AccountName = 'shop'")(0)("Logon"))
        Assert.True(ac.Delete())
        ac.ResetList() : ac.FetchFirst()
        Assert.Equal("Forum", ac.AccountName)
        Assert.True(ac.DeleteAll())
        ' Emptiness is checked here by counting the list.
        Assert.Equal(0, ac.GetListAccount().Count)
    End Sub

    <Fact>
    Public Sub History()
        TestDatabase.Create()
        ' The user is saved first so that a's UserID can be joined to Users and read as
        ' UsersLogon. b has no user.
        Dim u As New ClsUsers : u.Logon = "ann" : Assert.True(u.AddNew())
        Dim a As New ClsHistory : a.Name = "Start" : a.Url = "http://start.example" : a.NavigateDate = #1/2/2020 10:00:00 AM# : a.UserID = u.UserID : Assert.True(a.AddNew())
        Dim b As New ClsHistory : b.Name = "News" : b.Url = "http://news.example" : b.NavigateDate = #1/3/2020# : Assert.True(b.AddNew())
        Dim h As New ClsHistory
        Assert.Equal("ann", h.GetListHistory("History.Name = 'start'")(0)("UsersLogon"))
        Assert.True(h.Fetch(a.HistoryID))
        ' The time of day is kept along with the date when saved and fetched.
        Assert.Equal(#1/2/2020 10:00:00 AM#, h.NavigateDate)
        h.NavigateDateBack = #1/2/2020 11:00:00 AM# : Assert.True(h.Update())
        ' h holds Start, so News is left.
        Assert.True(h.Delete())
        h.ResetList() : h.FetchFirst()
        Assert.Equal("News", h.Name)
        Assert.True(h.DeleteAll())
        Assert.False(h.HasItems())
    End Sub

    <Fact>
    Public Sub SpecialPages()
        TestDatabase.Create()
        Dim a As New ClsPageSpecial : a.Name = "Home" : a.Code = "HOME" : Assert.True(a.AddNew())
        Dim b As New ClsPageSpecial : b.Name = "Help" : b.Code = "HELP" : Assert.True(b.AddNew())
        Dim p As New ClsPageSpecial
        Assert.Equal(2, p.GetListPageSpecial().Count)
        Assert.True(p.Fetch(b.PageSpecialID))
        ' Sequence is never set, yet the second page added reads 2, so AddNew numbers the pages in
        ' the order they are added.
        Assert.Equal(2, p.Sequence)
        p.Rights = "all" : Assert.True(p.Update())
        ' p holds Help, so Home is left.
        Assert.True(p.Delete())
        p.ResetList() : p.FetchFirst()
        Assert.Equal("Home", p.Name)
        Assert.True(p.DeleteAll())
        Assert.False(p.HasItems())
    End Sub

    <Fact>
    Public Sub SavedQueries()
        TestDatabase.Create()
        Dim a As New ClsQuery : a.QueryName = "Mine" : a.RelatedScreen = "Favorites" : Assert.True(a.AddNew())
        Dim b As New ClsQuery : b.QueryName = "Old" : b.RelatedScreen = "Clouds" : Assert.True(b.AddNew())
        Dim q As New ClsQuery
        Assert.Equal(2, q.GetListQuery().Count)
        Assert.True(q.Fetch(b.QueryID))
        q.QueryName = "Older" : Assert.True(q.Update())
        ' Both fields belong to query b through its QueryID.
        Dim f1 As New ClsQueryField : f1.QueryID = b.QueryID : f1.Field = "Name" : f1.Condition = "=" : f1.Value = "x" : Assert.True(f1.AddNew())
        Dim f2 As New ClsQueryField : f2.QueryID = b.QueryID : f2.Field = "Url" : f2.ConditionAfter = "And" : Assert.True(f2.AddNew())
        Dim f As New ClsQueryField
        ' QueryID goes into the filter unquoted, as a number, unlike the Guid filters above.
        Assert.Equal(2, f.GetListQueryField("QueryID = " & b.QueryID).Count)
        Assert.True(f.Fetch(f2.QeryFieldID))
        f.Value = "y" : Assert.True(f.Update())
        ' f holds the Url field, so the Name field is left.
        Assert.True(f.Delete())
        f.ResetList() : f.FetchFirst()
        Assert.Equal("Name", f.Field)
        Assert.True(f.DeleteAll())
        Assert.False(f.HasItems())
        ' q holds b, renamed "Older", so "Mine" is left.
        Assert.True(q.Delete())
        q.ResetList() : q.FetchFirst()
        Assert.Equal("Mine", q.QueryName)
        Assert.True(q.DeleteAll())
        Assert.False(q.HasItems())
    End Sub

    ' The saved connections live in their own database, the one options.ConnectionDatabase names, as
    ' Connection.SelectConnection opens it.
    <Fact>
    Public Sub SavedConnections()
        ' options.ConnectionDatabase is shared by all code. The Finally puts the old value back
        ' even if an assert fails.
        Dim before As String = options.ConnectionDatabase
        Try
            ' Create returns the path of the database it made. This one holds the saved
            ' connections, and the next one serves as the main database.
            options.ConnectionDatabase = TestDatabase.Create()
            Dim main As String = TestDatabase.Create()
            ' Each ClsConnections below is given this connection string before any call, and uses
            ' it in place of the main database.
            Dim db As String = ClsGlobal.buidconnectionStringAccess(options.ConnectionDatabase)
            Dim a As New ClsConnections : a.ConnectionStringDatabase = db : a.Name = "Local" : a.AccesDatabase = main : Assert.True(a.AddNew())
            ' Local points at a database file and Server at a connection string. b is added as
            ' default.
            Dim b As New ClsConnections : b.ConnectionStringDatabase = db : b.Name = "Server" : b.ConnectionString = "Data Source=/tmp/b.db" : b.DefaultValue = True : Assert.True(b.AddNew())
            Dim c As New ClsConnections : c.ConnectionStringDatabase = db
            ' like '%serv%' finds "Server" though the letters differ in case.
            Assert.Equal(b.ConnectionID, c.GetListConnections("Name like '%serv%'")(0)("ConnectionID"))
            ' The main database has no Connections rows, so both adds went only to the connections
            ' database.
            Assert.Equal(0, ClsGlobal.Query("Select * From Connections").Count)
            Assert.Equal(b.ConnectionID, c.GetDefaultID())
            Assert.True(c.Fetch(a.ConnectionID))
            Assert.Equal(main, c.AccesDatabase)
            ' Setting DefaultValue in Update moves the default to a, as AddNew does.
            c.Encryption = "x" : c.DefaultValue = True : Assert.True(c.Update())
            Assert.Equal(a.ConnectionID, c.GetDefaultID())
            Assert.True(c.PutDefaultOff())
            Assert.Equal(Guid.Empty, c.GetDefaultID())
            ' c holds Local, so Server is left.
            Assert.True(c.Delete())
            c.ResetList() : c.FetchFirst()
            Assert.Equal("Server", c.Name)
            Assert.True(c.DeleteAll())
            Assert.False(c.HasItems())
        Finally
            options.ConnectionDatabase = before
        End Try
    End Sub
End Class
