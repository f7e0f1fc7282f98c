Imports System.IO
Imports Crm

' Export to an XML file and Import back, DeleteFullGroup, the copy into a second database, and the
' web-cloud document read into a contact.
Public Class ExportImportTests
    ' A record of the kind, in the group, added through its class; its password is its name.
    Private Function Make(ByVal kind As String, ByVal name As String, ByVal group As Guid) As Guid
        Select Case kind
            Case "Clouds"
                Dim o As New ClsClouds : o.Name = name : o.PassWord = name : o.GroupID = group : Assert.True(o.AddNew()) : Return o.CloudID
            Case "Favorites"
                Dim o As New ClsFavorites : o.Name = name : o.PassWord = name : o.GroupID = group : Assert.True(o.AddNew()) : Return o.FavoriteID
            Case "Search"
                Dim o As New ClsSearch : o.Name = name : o.PassWord = name : Assert.True(o.AddNew()) : Return o.SearchID
            Case "Map"
                Dim o As New ClsMap : o.Name = name : o.GroupID = group : Assert.True(o.AddNew()) : Return o.MapID
            Case "RssFeed"
                Dim o As New ClsRssFeed : o.Name = name : o.GroupID = group : Assert.True(o.AddNew()) : Return o.RssFeedID
            Case "SearchRobots"
                Dim o As New ClsSearchRobots : o.Name = name : o.GroupID = group : Assert.True(o.AddNew()) : Return o.SearchRobotsID
            Case "WindowsProgram"
                Dim o As New ClsWindowsProgram : o.Name = name : o.GroupID = group : Assert.True(o.AddNew()) : Return o.WindowProgramID
            Case "MultipleLink"
                Dim o As New ClsMultipleLink : o.Name = name : o.GroupID = group : Assert.True(o.AddNew()) : Return o.MutipleLinkID
            Case "MultipleSearch"
                Dim o As New ClsMultipleSearch : o.Name = name : o.GroupID = group : Assert.True(o.AddNew()) : Return o.MultipeSearchID
        End Select
    End Function

    ' The record's name, and its password where the kind has one, as its class fetches them; Nothing
    ' when the class finds no record.
    Private Function Fetched(ByVal kind As String, ByVal id As Guid) As String()
        Select Case kind
            Case "Clouds"
                Dim o As New ClsClouds : If o.Fetch(id) Then Return {o.Name, o.PassWord}
            Case "Favorites"
                Dim o As New ClsFavorites : If o.Fetch(id) Then Return {o.Name, o.PassWord}
            Case "Search"
                Dim o As New ClsSearch : If o.Fetch(id) Then Return {o.Name, o.PassWord}
            Case "Map"
                Dim o As New ClsMap : If o.Fetch(id) Then Return {o.Name}
            Case "RssFeed"
                Dim o As New ClsRssFeed : If o.Fetch(id) Then Return {o.Name}
            Case "SearchRobots"
                Dim o As New ClsSearchRobots : If o.Fetch(id) Then Return {o.Name}
            Case "WindowsProgram"
                Dim o As New ClsWindowsProgram : If o.Fetch(id) Then Return {o.Name}
            Case "MultipleLink"
                Dim o As New ClsMultipleLink : If o.Fetch(id) Then Return {o.Name}
            Case "MultipleSearch"
                Dim o As New ClsMultipleSearch : If o.Fetch(id) Then Return {o.Name}
        End Select
        Return Nothing
    End Function

    Private Sub Found(ByVal kind As String, ByVal id As Guid, ByVal name As String)
        Dim values() As String = Fetched(kind, id)
        Assert.True(values IsNot Nothing, kind & " " & name)
        For Each value As String In values
            Assert.Equal(name, value)
        Next
    End Sub

    ' The export of one record of the kind, as the kind's screen asks ExportBuisiness for it.
    Private Function ExportOne(ByVal business As ExportBuisiness, ByVal kind As String, ByVal id As Guid, ByVal write As Boolean) As Boolean
        Select Case kind
            Case "Clouds" : Return business.ExportClouds(id, write)
            Case "Favorites" : Return business.ExportFavorites(id, write)
            Case "Map" : Return business.ExportMap(id, write)
            Case "RssFeed" : Return business.ExportRssFeed(id, write)
            Case "Search" : Return business.ExportSearch(id, write)
            Case "SearchRobots" : Return business.ExportSearchRobots(id, write)
            Case "WindowsProgram" : Return business.ExportWindowsProgram(id, write)
            Case "Groups" : Return business.ExportGroups(id, write)
            Case "MultipleLink" : Return business.ExportMultipleLink(id, write)
            Case "MultipleSearch" : Return business.ExportMultipleSearch(id, write)
            Case "MultipleLink_To_Link" : Return business.ExportMultipleLink_To_Link(id, write)
            Case "MultipleSearch_To_Search" : Return business.ExportMultipleSearch_To_Search(id, write)
        End Select
    End Function

    ' Two records of a kind exported through one ExportBuisiness, the second export writing the file
    ' the save dialog is answered with; a fresh database, Import: the records come back with their groups (Groups: a group's favourites and search robots; a bundle: its link rows and the
    ' favourites they point at; a link row exported alone: that row).
    <Theory>
    <InlineData("Clouds")> <InlineData("Favorites")> <InlineData("Map")> <InlineData("RssFeed")>
    <InlineData("Search")> <InlineData("SearchRobots")> <InlineData("WindowsProgram")> <InlineData("Groups")>
    <InlineData("MultipleLink")> <InlineData("MultipleSearch")> <InlineData("MultipleLink_To_Link")> <InlineData("MultipleSearch_To_Search")>
    Public Sub ExportedRecordsComeBackThroughImport(ByVal kind As String)
        TestDatabase.Create()
        Dim business As New ExportBuisiness
        Dim file As String = Path.GetTempFileName()
        CommonLib.Dialog.Answer = file
        Dim records As String = If(kind = "Groups", "Favorites", kind.Split("_"c)(0))
        Dim rowsAlone As Boolean = kind.Contains("_")
        Dim ids As New List(Of Guid), groups As New List(Of Guid), links As New List(Of Guid), favorites As New List(Of Guid), robots As New List(Of Guid)
        For i As Integer = 0 To 1
            Dim g As New ClsGroups : g.GroupName = "Group" & i : Assert.True(g.AddNew())
            groups.Add(g.GroupID)
            ids.Add(Make(records, kind & i, g.GroupID))
            If records.StartsWith("Multiple") Then favorites.Add(Make("Favorites", "Linked" & i, g.GroupID))
            If kind = "Groups" Then robots.Add(Make("SearchRobots", "Robot" & i, g.GroupID))
            If records = "MultipleLink" Then
                Dim l As New ClsMultipleLink_To_Link : l.MultipleLinkID = ids(i) : l.ReferenceID = favorites(i) : l.TypeLinkId = 1 : Assert.True(l.AddNew())
                links.Add(l.MultipleToLinkID)
            ElseIf records = "MultipleSearch" Then
                Dim l As New ClsMultipleSearch_To_Search : l.MultipeSearchID = ids(i) : l.FavoriteID = favorites(i) : Assert.True(l.AddNew())
                links.Add(l.MultipleSearch_To_SearchID)
            End If
            Assert.True(ExportOne(business, kind, If(kind = "Groups", g.GroupID, If(rowsAlone, links(i), ids(i))), i = 1))
        Next
        TestDatabase.Create()
        Assert.True(New Import().Import(file))
        For i As Integer = 0 To 1
            If records = "MultipleLink" Then Assert.True(New ClsMultipleLink_To_Link().Fetch(links(i)))
            If records = "MultipleSearch" Then Assert.True(New ClsMultipleSearch_To_Search().Fetch(links(i)))
            If rowsAlone Then Continue For
            Found(records, ids(i), kind & i)
            If kind <> "Search" Then Assert.True(New ClsGroups().Fetch(groups(i)))
            If favorites.Count > 0 Then Found("Favorites", favorites(i), "Linked" & i)
            If robots.Count > 0 Then Found("SearchRobots", robots(i), "Robot" & i)
        Next
    End Sub

    ' The items of every kind in the group go; those of another group and the group row (which the
    ' screen deletes next) stay.
    <Fact>
    Public Sub DeleteFullGroupRemovesTheGroupsItems()
        TestDatabase.Create()
        Dim g As New ClsGroups : g.GroupName = "Gone" : Assert.True(g.AddNew())
        Dim other As New ClsGroups : other.GroupName = "Kept" : Assert.True(other.AddNew())
        Dim kinds() As String = {"Clouds", "Favorites", "Map", "RssFeed", "WindowsProgram", "MultipleLink", "MultipleSearch"}
        Dim ids As New List(Of Guid)
        For Each kind As String In kinds
            ids.Add(Make(kind, kind, g.GroupID))
        Next
        Dim kept As Guid = Make("Favorites", "Kept", other.GroupID)
        Assert.True(New ExportBuisiness().DeleteFullGroup(g.GroupID))
        For i As Integer = 0 To kinds.Length - 1
            Assert.True(Fetched(kinds(i), ids(i)) Is Nothing, kinds(i))
        Next
        Found("Favorites", kept, "Kept")
        Assert.True(New ClsGroups().Fetch(g.GroupID))
    End Sub

    ' Records copied by ID into a second database file, groups first: a record the target holds is
    ' updated, the others added; a bundle brings its link rows and what they point at (types 1 to 5).
    <Fact>
    Public Sub ExportToDatabaseCopiesRecordsByID()
        Dim targetFile As String = TestDatabase.Create()
        Dim target As String = ClsGlobal.ToConnectionstring(targetFile)
        Dim source As String = ClsGlobal.ToConnectionstring(TestDatabase.Create())
        Dim g As New ClsGroups : g.GroupName = "Work" : Assert.True(g.AddNew())
        Dim kinds() As String = {"Favorites", "RssFeed", "SearchRobots", "Map", "Clouds", "WindowsProgram", "MultipleSearch", "Search"}
        Dim ids As New List(Of Guid)
        For Each kind As String In kinds
            ids.Add(Make(kind, kind, g.GroupID))
        Next
        Dim bundle As Guid = Make("MultipleLink", "Bundle", g.GroupID)
        Dim links As New List(Of Guid)
        For i As Integer = 0 To 4
            Dim l As New ClsMultipleLink_To_Link : l.MultipleLinkID = bundle : l.ReferenceID = ids(i) : l.TypeLinkId = i + 1 : Assert.True(l.AddNew())
            links.Add(l.MultipleToLinkID)
        Next
        Dim t As New ClsMultipleSearch_To_Search : t.MultipeSearchID = ids(6) : t.FavoriteID = ids(0) : Assert.True(t.AddNew())
        Dim old As New ClsFavorites : old.ConnectionStringDatabase = target : old.NoNewGuid = True : old.FavoriteID = ids(0) : old.Name = "Old" : Assert.True(old.AddNew())

        Dim copy As New ExportBuisinessDataBase
        copy.ExportMultipleLink(copy.Liston(bundle), source, target)
        copy.ExportWindowsProgram(copy.Liston(ids(5)), source, target)
        copy.ExportMultipleSearch(copy.Liston(ids(6)), source, target)
        copy.ExportMultipleSearch_To_Search(copy.Liston(t.MultipleSearch_To_SearchID), source, target)
        copy.ExportSearch(copy.Liston(ids(7)), source, target)
        ClsGlobal.MSAccesFile = targetFile
        For i As Integer = 0 To kinds.Length - 1
            Found(kinds(i), ids(i), kinds(i))
        Next
        Found("MultipleLink", bundle, "Bundle")
        For Each id As Guid In links
            Assert.True(New ClsMultipleLink_To_Link().Fetch(id))
        Next
        Assert.True(New ClsMultipleSearch_To_Search().Fetch(t.MultipleSearch_To_SearchID))
        Assert.True(New ClsGroups().Fetch(g.GroupID))
        Assert.Equal(1, New ClsFavorites().GetListFavorites().Count)
    End Sub

    ' Import adds only what the database lacks (a record it holds keeps its values), and refuses a
    ' file with a DTD.
    <Fact>
    Public Sub ImportAddsOnlyWhatIsMissing()
        TestDatabase.Create()
        Dim file As String = Path.GetTempFileName()
        CommonLib.Dialog.Answer = file
        Dim id As Guid = Make("Favorites", "Before", Guid.Empty)
        Assert.True(New ExportBuisiness().ExportFavorites(id, True))
        Dim f As New ClsFavorites : Assert.True(f.Fetch(id)) : f.Name = "After" : f.PassWord = "After" : Assert.True(f.Update())
        Assert.True(New Import().Import(file))
        Found("Favorites", id, "After")
        Assert.Equal(1, f.GetListFavorites().Count)
        System.IO.File.WriteAllText(file, "<!DOCTYPE NewDataSet []><NewDataSet/>")
        Assert.False(New Import().Import(file))
    End Sub

    ' A web-cloud field as the document carries it: each character as four hex digits of its code
    ' plus the code of the key's character at the same place.
    Private Function Coded(ByVal word As String, ByVal key As String) As String
        Dim text As New System.Text.StringBuilder
        For i As Integer = 0 To word.Length - 1
            text.Append((AscW(word(i)) + AscW(key(i Mod key.Length))).ToString("X4"))
        Next
        Return text.ToString
    End Function

    ' The fields after the password are decoded with WbGuid as key, those before it are not;
    ' AddToContacts saves the contact before it asks whether to import the details too (a question
    ' that ends the call here, where there is no display).
    <Fact>
    Public Sub WebCloudDocumentBecomesAContact()
        TestDatabase.Create()
        Dim key As String = Guid.NewGuid().ToString()
        Dim xml As String = "<WebClouds><Title>Team</Title><WbGuid>" & key & "</WbGuid><Password>" & Coded("pw", key) & "</Password>" &
            "<DescriptionRoot>" & Coded("Our links", key) & "</DescriptionRoot><StartPage>" & Coded("http://start.example", key) & "</StartPage><View>Tree</View>" &
            "<WebCloud><Name>" & Coded("Home", key) & "</Name><Url>" & Coded("http://home.example", key) & "</Url><GroupName>" & Coded("Web", key) & "</GroupName></WebCloud>" &
            "<WebCloud><Name>" & Coded("Mail", key) & "</Name><Url>" & Coded("mailto:team@home.example", key) & "</Url><GroupName>" & Coded("WEB", key) & "</GroupName></WebCloud></WebClouds>"
        Dim cloud As New ClsWebCloud(xml, SourceXML.XMLString)
        Assert.False(cloud.HasError, cloud.ErrorMessage)
        Assert.Equal("pw", cloud.Password)
        Assert.Equal("http://start.example", cloud.StartPage)
        Assert.Equal(New String() {"WEB"}, cloud.lstGroups.ToArray())
        Assert.True(cloud.Fetch(cloud.GetListWebCloud("Name = 'Mail'")(0)("WebcloudID")))
        Assert.Equal("mailto:team@home.example", cloud.Url)
        Try
            cloud.AddToContacts()
        Catch
        End Try
        Dim contact As New ClsContacts
        Assert.True(contact.Fetch(contact.GetListContacts("Name = 'Team'")(0)("ContactID")))
        Assert.Equal("Our links", contact.Description)
        Assert.Equal("http://start.example", contact.Startpage)
        Assert.Equal(1, contact.ViewWebCloud)
    End Sub
End Class
