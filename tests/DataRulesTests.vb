Imports Crm

' The rules the data jobs rest on: the privacy filter for users who are not administrators, the
' default flags, and the Jet forms the stand-in translates, as the classes send them.
Public Class DataRulesTests
    Private Function Favorite(ByVal name As String, ByVal owner As Guid, ByVal isPrivate As Boolean, ByVal group As Guid) As Guid
        Dim f As New ClsFavorites : f.Name = name : f.UserID = owner : f.PrivateItem = isPrivate : f.GroupID = group
        Assert.True(f.AddNew())
        Return f.FavoriteID
    End Function

    <Fact>
    Public Sub NonAdministratorSeesOwnItemsAndThoseOfHisGroup()
        TestDatabase.Create()
        Dim me1 As Guid = Guid.NewGuid(), other As Guid = Guid.NewGuid(), userGroup As Guid = Guid.NewGuid()
        Dim g As New ClsGroups : g.GroupName = "All" : Assert.True(g.AddNew())
        Favorite("Own", me1, True, g.GroupID)
        Dim shared1 As Guid = Favorite("Shared", other, False, g.GroupID)
        Favorite("Private", other, True, g.GroupID)
        Favorite("Public", other, False, g.GroupID)
        Dim link As New ClsGroupToFavorites : link.UserGroupID = userGroup : link.FavoriteID = shared1 : Assert.True(link.AddNew())
        Try
            user.Administrator = False : user.UserID = me1 : user.UserGroupID = userGroup
            Dim f As New ClsFavorites
            Dim names As DataView = f.GetListFavorites("Url Is Null Order By Name")
            Assert.Equal(New Object() {"Own", "Shared"}, New Object() {names(0)("Name"), names(1)("Name")})
            ' A quoted word "order" before the real Order By is not taken for it.
            names = f.GetListFavorites("Url Is Null And Name <> 'In order' Order By Name")
            Assert.Equal(2, names.Count)
            Assert.Equal(2, New ClsMix().GetListMix().Count)
            ' Everything except what the group names, and except others' private items.
            user.EveryThingExceptThis = True
            names = f.GetListFavorites()
            names.Sort = "Name"
            Assert.Equal(New Object() {"Own", "Public"}, New Object() {names(0)("Name"), names(1)("Name")})
        Finally
            user.Administrator = True : user.EveryThingExceptThis = False
        End Try
    End Sub

    <Fact>
    Public Sub DefaultFlagIsFoundAndPutOff()
        For Each extension As String In New String() {".Alb", ".db"}
            TestDatabase.Create(extension)
            Dim a As New ClsSearchRobots : a.Name = "a" : Assert.True(a.AddNew())
            Dim b As New ClsSearchRobots : b.Name = "b" : b.DefaultValue = True : Assert.True(b.AddNew())
            Assert.Equal(b.SearchRobotsID, a.GetDefaultID())
            Assert.True(a.PutDefaultOff())
            Assert.Equal(Guid.Empty, a.GetDefaultID())
            Dim m As New ClsMultipleLink : m.Name = "m" : m.DefaultValue = True : Assert.True(m.AddNew())
            Assert.Equal(m.MutipleLinkID, m.GetDefaultID())
            Assert.True(m.PutDefaultOff())
            Assert.Equal(Guid.Empty, m.GetDefaultID())
        Next
    End Sub
End Class
