' Builds XML exports of items together with what they depend on, and deletes a group's contents.
' Every Export function fills the single Export instance held in export: it fetches the record,
' adds its row, most often adds its group's row, and for bundles also adds the link rows and the
' items they reference. ExportGroups reaches a group's items by calling the item functions with
' write set to False. Rows therefore pile up in the one DataSet, and writeToFile runs once at the
' end, only when the outermost caller passed True. Any exception is caught and becomes False, and
' the tables already added stay in place.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient
Imports System.Data
Public Class ExportBuisiness
       ''' <summary>
       ''' One Export per instance: tables from every call on this object gather in the same
       ''' DataSet, so later exports through one ExportBuisiness also carry earlier rows into each
       ''' written file.
       ''' </summary>
       Dim export As New Export

       ''' <summary>
       ''' Adds only the link row of a bundle, without the bundle or the item it points at. Any
       ''' exception returns False.
       ''' </summary>
       Public Function ExportMultipleLink_To_Link(ByVal CloudID As Guid, ByVal write As Boolean)
           Try
               ' The Guid, named CloudID here, is used as the MultipleToLinkID filter value.
               export.ExportMultipleLink_To_Link(CloudID)
               If write Then
                   export.writeToFile()
               End If
               ExportMultipleLink_To_Link = True
           Catch ex As Exception
               ' Nothing is removed on failure, so any row already added stays in the DataSet.
               ExportMultipleLink_To_Link = False
           End Try
       End Function
       Public Function ExportClouds(ByVal CloudID As Guid, ByVal write As Boolean) As Boolean
           Try

               Dim clouds As New ClsClouds
               ' The return of Fetch is not checked; the IDs passed on are whatever the fetched
               ' object holds afterwards.
               clouds.Fetch(CloudID)
               export.ExportClouds(clouds.CloudID)
               ' Adds the owning group's row as a separate table; this happens once per item, so
               ' repeated calls for one group give Groups, Groups1 and so on.
               export.ExportGroups(clouds.GroupID)
               If write Then
                   export.writeToFile()
               End If
               ExportClouds = True
           Catch ex As Exception
               ExportClouds = False
           End Try
       End Function
       Public Function ExportFavorites(ByVal FavoriteID As Guid, ByVal write As Boolean) As Boolean
           Try
               Dim Favorite As New ClsFavorites
               ' As with clouds, the Fetch result is not checked before the favorite and its group
               ' are added.
               Favorite.Fetch(FavoriteID)
               export.ExportFavorites(Favorite.FavoriteID)
               export.ExportGroups(Favorite.GroupID)

               If write Then
                   export.writeToFile()
               End If
               ExportFavorites = True
           Catch ex As Exception
               ExportFavorites = False
           End Try
       End Function
       ''' <summary>
       ''' Adds only the search row of a multi-search, without the multi-search or the favourite it
       ''' points at. Any exception returns False.
       ''' </summary>
       Public Function ExportMultipleSearch_To_Search(ByVal MultipSearchId As Guid, ByVal write As Boolean) As Boolean
           Try
               ' Only a MultipleSearch_To_Search table is added, filtered on
               ' MultipleSearch_To_SearchID.
               export.ExportMultipleSearch_To_Search(MultipSearchId)
               If write Then
                   export.writeToFile()
               End If
               ExportMultipleSearch_To_Search = True
           Catch ex As Exception
               ExportMultipleSearch_To_Search = False
           End Try
       End Function
       Public Function ExportSearch(ByVal SearchID As Guid, ByVal write As Boolean) As Boolean
           Try
               Dim Search As New ClsSearch
               Search.Fetch(SearchID)
               ' Unlike the other item functions, no group row is added for a search.
               export.ExportSearch(Search.SearchID)
               If write Then
                   export.writeToFile()
               End If
               ExportSearch = True
           Catch ex As Exception
               ExportSearch = False
           End Try
       End Function
       ''' <summary>
       ''' Adds no group row directly: it appears once per exported item through the item functions,
       ''' so a group with two favorites and one cloud yields Groups, Groups1 and Groups2, and an
       ''' empty group adds nothing.
       ''' </summary>
       Public Function ExportGroups(ByVal GroupID As Guid, ByVal write As Boolean) As Boolean
           Try

               Dim fav As New ClsFavorites
               Dim dt As DataView
               ' The filter qualifies the column with the Groups table and uses a braced guid
               ' literal, not the quoted form used in Export.
               dt = fav.GetListFavorites("Groups.GroupID = {guid {" & GroupID.ToString & "}}")
               For i As Integer = 0 To dt.Count - 1
                   ' write is False, so nothing is saved per item; the Boolean result is ignored,
                   ' so a failing favorite is skipped and the loop goes on.
                   ExportFavorites(dt.Item(i).Item("FavoriteID"), False)
               Next
               Dim clouds As New ClsClouds
               dt = clouds.GetListClouds("Groups.GroupID = {guid {" & GroupID.ToString & "}}")
               For i As Integer = 0 To dt.Count - 1
                   ExportClouds(dt.Item(i).Item("CloudID"), False)
               Next
               Dim rss As New ClsRssFeed
               dt = rss.GetListRssFeed("Groups.GroupID = {guid {" & GroupID.ToString & "}}")
               For i As Integer = 0 To dt.Count - 1
                   ExportRssFeed(dt.Item(i).Item("RssFeedID"), False)
               Next
               Dim map As New ClsMap
               dt = map.GetListMap("Groups.GroupID = {guid {" & GroupID.ToString & "}}")
               For i As Integer = 0 To dt.Count - 1
                   ExportMap(dt.Item(i).Item("MapID"), False)
               Next
               Dim sr As New ClsSearchRobots
               dt = sr.GetListSearchRobots("Groups.GroupID = {guid {" & GroupID.ToString & "}}")
               For i As Integer = 0 To dt.Count - 1
                   ExportSearchRobots(dt.Item(i).Item("SearchRobotsID"), False)
               Next
               Dim wp As New ClsWindowsProgram
               dt = wp.GetListWindowsProgram("Groups.GroupID = {guid {" & GroupID.ToString & "}}")
               For i As Integer = 0 To dt.Count - 1
                   ExportWindowsProgram(dt.Item(i).Item("WindowProgramID"), False)
               Next

               ' Bundles go through their full functions, so their link rows and referenced items,
               ' each with its own group row, are added as well.
               Dim ml As New ClsMultipleLink
               dt = ml.GetListMultipleLink("Groups.GroupID = {guid {" & GroupID.ToString & "}}")
               For i As Integer = 0 To dt.Count - 1
                   ExportMultipleLink(dt.Item(i).Item("MutipleLinkID"), False)
               Next
               Dim ms As New ClsMultipleSearch
               dt = ms.GetListMultipleSearch("Groups.GroupID = {guid {" & GroupID.ToString & "}}")
               For i As Integer = 0 To dt.Count - 1
                   ExportMultipleSearch(dt.Item(i).Item("MultipeSearchID"), False)
               Next
               ' Saved once, after all eight kinds have been gathered.
               If write Then
                   export.writeToFile()
               End If
               ExportGroups = True
           Catch ex As Exception
               ExportGroups = False
           End Try

       End Function
       ''' <summary>
       ''' Removes the items of each kind that reference the group, but not the group row itself.
       ''' Each delete runs on its own. If one fails, the earlier deletes stay done, the refresh is
       ''' skipped, and False is returned.
       ''' </summary>
       Function DeleteFullGroup(ByVal GroupID As Guid)
           Try
               ' Each statement runs on its own through QueryNoView with an empty second argument,
               ' clearing the single-item tables before the two bundle tables.
               ClsGlobal.QueryNoView("Delete from Favorites where GroupID = {guid {" & GroupID.ToString & "}}", "")
               ClsGlobal.QueryNoView("Delete from Clouds where GroupID = {guid {" & GroupID.ToString & "}}", "")
               ClsGlobal.QueryNoView("Delete from RssFeed where GroupID = {guid {" & GroupID.ToString & "}}", "")
               ClsGlobal.QueryNoView("Delete from Map where GroupID = {guid {" & GroupID.ToString & "}}", "")
               ClsGlobal.QueryNoView("Delete from WindowsProgram where GroupID = {guid {" & GroupID.ToString & "}}", "")
               ClsGlobal.QueryNoView("Delete from MultipleLink where GroupID = {guid {" & GroupID.ToString & "}}", "")
               ClsGlobal.QueryNoView("Delete from MultipleSearch where GroupID = {guid {" & GroupID.ToString & "}}", "")
               Refresh.AllRefresh()
               DeleteFullGroup = True
           Catch ex As Exception
               DeleteFullGroup = False
           End Try
       End Function
       Public Function ExportMap(ByVal MapID As Guid, ByVal write As Boolean) As Boolean
           Try
               Dim map As New ClsMap
               map.Fetch(MapID)
               export.ExportMap(map.MapID)
               export.ExportGroups(map.GroupID)
               If write Then
                   export.writeToFile()
               End If
               ExportMap = True
           Catch ex As Exception
               ExportMap = False
           End Try
       End Function
       ''' <summary>
       ''' Exports a multiple link, its group, every link row pointing at it, and each referenced
       ''' item with that item's group.
       ''' </summary>
       Public Function ExportMultipleLink(ByVal MutipleLinkID As Guid, ByVal write As Boolean) As Boolean
           Try
               Dim ml As New ClsMultipleLink
               ml.Fetch(MutipleLinkID)
               Dim ItemID As Guid
               Dim dt As DataView
               export.ExportMultipleLink(ml.MutipleLinkID)
               export.ExportGroups(ml.GroupID)
               Dim mlItem As New ClsMultipleLink_To_Link
               'Export each link
               dt = mlItem.GetListMultipleLink_To_Link("MultipleLinkID = '" & MutipleLinkID.ToString & "'")
               For i As Integer = 0 To dt.Count - 1
                   Dim id As Guid
                   ' Each cell is turned into text and parsed as a Guid; a value that does not
                   ' parse throws, which ends the whole export with False after the rows already
                   ' added.
                   id = New Guid(Convert.ToString(dt.Item(i).Item("MultipleToLinkID")))
                   export.ExportMultipleLink_To_Link(id)
                   'Lookup for the item
                   ItemID = New Guid(Convert.ToString(dt.Item(i).Item("ReferenceID")))
                   ' TypeLinkID picks the kind of the referenced item: 1 favorite, 2 RSS feed, 3
                   ' search robots, 4 map, 5 cloud; any other value adds only the link row.
                   Select Case CType(dt.Item(i).Item("TypeLinkID"), Integer)
                       Case 1
                           Dim fav As New ClsFavorites
                           ' The item and its group are added only when Fetch returns a true
                           ' value; otherwise only the link row stays for this entry.
                           If fav.Fetch(ItemID) Then
                               export.ExportFavorites(fav.FavoriteID)
                               export.ExportGroups(fav.GroupID)
                           End If
                       Case 2
                           Dim feed As New ClsRssFeed
                           If feed.Fetch(ItemID) Then
                               export.ExportRssFeed(feed.RssFeedID)
                               export.ExportGroups(feed.GroupID)
                           End If
                       Case 3
                           Dim sr As New ClsSearchRobots
                           If sr.Fetch(ItemID) Then
                               export.ExportSearchRobots(sr.SearchRobotsID)
                               export.ExportGroups(sr.GroupID)
                           End If
                       Case 4
                           Dim map As New ClsMap
                           If map.Fetch(ItemID) Then
                               export.ExportMap(map.MapID)
                               export.ExportGroups(map.GroupID)
                           End If
                       Case 5
                           Dim cloud As New ClsClouds
                           If cloud.Fetch(ItemID) Then
                               export.ExportClouds(cloud.CloudID)
                               export.ExportGroups(cloud.GroupID)
                           End If
                   End Select
               Next

               If write Then
                   export.writeToFile()
               End If
               ExportMultipleLink = True
           Catch ex As Exception
               ExportMultipleLink = False
           End Try
       End Function
       ''' <summary>
       ''' Exports a multiple search, its group, each of its search link rows and the favorite each
       ''' of those rows names.
       ''' </summary>
       Public Function ExportMultipleSearch(ByVal MultipeSearchID As Guid, ByVal write As Boolean) As Boolean
           Try
               Dim ml As New ClsMultipleSearch
               ml.Fetch(MultipeSearchID)
               Dim ItemID, SearchID As Guid
               Dim dt As DataView
               export.ExportMultipleSearch(ml.MultipeSearchID)
               export.ExportGroups(ml.GroupID)
               Dim mlItem As New ClsMultipleSearch_To_Search
               'Export each link
               dt = mlItem.GetListMultipleSearch_To_Search("MultipeSearchID = '" & MultipeSearchID.ToString & "'")
               For i As Integer = 0 To dt.Count - 1
                   ' Both IDs come from the same link row: its own key, and the FavoriteID it
                   ' points at, held in SearchID.
                   ItemID = New Guid(Convert.ToString(dt.Item(i).Item("MultipleSearch_To_SearchID")))
                   SearchID = New Guid(Convert.ToString(dt.Item(i).Item("FavoriteID")))
                   export.ExportMultipleSearch_To_Search(ItemID)
                   ' The linked favourites are added without their group rows.
                   export.ExportFavorites(SearchID)
               Next

               ' With write False, as when called from ExportGroups, the rows stay in export for
               ' the caller's single write.
               If write Then
                   export.writeToFile()
               End If
               ExportMultipleSearch = True
           Catch ex As Exception
               ExportMultipleSearch = False
           End Try
       End Function
       Public Function ExportRssFeed(ByVal RssFeedID As Guid, ByVal write As Boolean) As Boolean
           Try
               Dim rss As New ClsRssFeed
               rss.Fetch(RssFeedID)
               export.ExportRssFeed(rss.RssFeedID)
               export.ExportGroups(rss.GroupID)


               If write Then
                   export.writeToFile()
               End If
               ExportRssFeed = True
           Catch ex As Exception
               ExportRssFeed = False
           End Try
       End Function
       Public Function ExportSearchRobots(ByVal SearchRobotsID As Guid, ByVal write As Boolean) As Boolean
           Try
               Dim sr As New ClsSearchRobots
               sr.Fetch(SearchRobotsID)
               export.ExportSearchRobots(sr.SearchRobotsID)
               export.ExportGroups(sr.GroupID)
               If write Then
                   export.writeToFile()
               End If
               ExportSearchRobots = True
           Catch ex As Exception
               ExportSearchRobots = False
           End Try
       End Function
       Public Function ExportWindowsProgram(ByVal WindowProgramID As Guid, ByVal write As Boolean) As Boolean
           Try
               Dim wp As New ClsWindowsProgram
               wp.Fetch(WindowProgramID)
               export.ExportWindowsProgram(wp.WindowProgramID)
               export.ExportGroups(wp.GroupID)
               If write Then
                   export.writeToFile()
               End If
               ExportWindowsProgram = True
           Catch ex As Exception
               ExportWindowsProgram = False
           End Try
       End Function
   End Class
