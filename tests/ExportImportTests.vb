Imports System.IO
Imports System.Reflection
Imports Crm

' Export to an XML file and Import back, DeleteFullGroup, the copy into a second database, and the
' web-cloud document read into a contact.
Public Class ExportImportTests
    ' What an ExportBuisiness collected, written as Export.writeToFile writes it once the save dialog named a file.
    Private Function Written(ByVal business As ExportBuisiness) As String
        Dim collected As Export = GetType(ExportBuisiness).GetField("export", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(business)
        Dim file As String = Path.GetTempFileName()
        collected.DatasetExport.WriteXml(file)
        Return file
    End Function

    Private Function Item(ByVal kind As String) As Object
        Return Activator.CreateInstance(GetType(Export).Assembly.GetType("Crm.Cls" & kind, True, True))
    End Function

    Private Function IdName(ByVal kind As String) As String
        Select Case kind
            Case "Clouds" : Return "CloudID"
            Case "Favorites" : Return "FavoriteID"
            Case "MultipleLink" : Return "MutipleLinkID"
            Case "MultipleSearch" : Return "MultipeSearchID"
            Case "WindowsProgram" : Return "WindowProgramID"
            Case Else : Return kind & "ID"
        End Select
    End Function

    Private Function HasPassword(ByVal kind As String) As Boolean
        Return kind = "Clouds" OrElse kind = "Favorites" OrElse kind = "Search"
    End Function

    ' A record of the kind, in the group, added through its class; its password is its name.
    Private Function Make(ByVal kind As String, ByVal name As String, ByVal group As Guid) As Guid
        Dim o As Object = Item(kind)
        o.Name = name
        If HasPassword(kind) Then o.PassWord = name
        If kind <> "Search" Then o.GroupID = group
        Assert.True(o.AddNew())
        Return CallByName(o, IdName(kind), CallType.Get)
    End Function

    Private Sub Found(ByVal kind As String, ByVal id As Guid, ByVal name As String)
        Dim o As Object = Item(kind)
        Assert.True(o.Fetch(id), kind & " " & name)
        Assert.Equal(name, o.Name)
        If HasPassword(kind) Then Assert.Equal(name, o.PassWord)
    End Sub

    ' Two records of a kind exported through one ExportBuisiness, a fresh database, Import: the
    ' records come back with their groups (Groups: a group's items; a bundle: its link rows and the
    ' favourites they point at; a link row exported alone: that row).
    <Theory>
    <InlineData("Clouds")> <InlineData("Favorites")> <InlineData("Map")> <InlineData("RssFeed")>
    <InlineData("Search")> <InlineData("SearchRobots")> <InlineData("WindowsProgram")> <InlineData("Groups")>
    <InlineData("MultipleLink")> <InlineData("MultipleSearch")> <InlineData("MultipleLink_To_Link")> <InlineData("MultipleSearch_To_Search")>
    Public Sub ExportedRecordsComeBackThroughImport(ByVal kind As String)
        TestDatabase.Create()
        Dim business As New ExportBuisiness
        Dim records As String = If(kind = "Groups", "Favorites", kind.Split("_"c)(0))
        Dim rowsAlone As Boolean = kind.Contains("_")
        Dim ids As New List(Of Guid), groups As New List(Of Guid), links As New List(Of Guid), favorites As New List(Of Guid)
        For i As Integer = 0 To 1
            Dim g As New ClsGroups : g.GroupName = "Group" & i : Assert.True(g.AddNew())
            groups.Add(g.GroupID)
            ids.Add(Make(records, kind & i, g.GroupID))
            If records.StartsWith("Multiple") Then favorites.Add(Make("Favorites", "Linked" & i, g.GroupID))
            If records = "MultipleLink" Then
                Dim l As New ClsMultipleLink_To_Link : l.MultipleLinkID = ids(i) : l.ReferenceID = favorites(i) : l.TypeLinkId = 1 : Assert.True(l.AddNew())
                links.Add(l.MultipleToLinkID)
            ElseIf records = "MultipleSearch" Then
                Dim l As New ClsMultipleSearch_To_Search : l.MultipeSearchID = ids(i) : l.FavoriteID = favorites(i) : Assert.True(l.AddNew())
                links.Add(l.MultipleSearch_To_SearchID)
            End If
            Assert.True(CallByName(business, "Export" & kind, CallType.Method, If(kind = "Groups", g.GroupID, If(rowsAlone, links.Last, ids(i))), False))
        Next
        Dim file As String = Written(business)
        TestDatabase.Create()
        Assert.True(New Import().Import(file))
        For i As Integer = 0 To 1
            If records = "MultipleLink" Then Assert.True(New ClsMultipleLink_To_Link().Fetch(links(i)))
            If records = "MultipleSearch" Then Assert.True(New ClsMultipleSearch_To_Search().Fetch(links(i)))
            If rowsAlone Then Continue For
            Found(records, ids(i), kind & i)
            If kind <> "Search" Then Assert.True(New ClsGroups().Fetch(groups(i)))
            If favorites.Count > 0 Then Found("Favorites", favorites(i), "Linked" & i)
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
        Call New ExportBuisiness().DeleteFullGroup(g.GroupID)
        For i As Integer = 0 To kinds.Length - 1
            Assert.False(Item(kinds(i)).Fetch(ids(i)), kinds(i))
        Next
        Found("Favorites", kept, "Kept")
        Assert.True(New ClsGroups().Fetch(g.GroupID))
    End Sub
End Class
