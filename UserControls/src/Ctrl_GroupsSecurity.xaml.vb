' Manages which items belong to each user group: a master grid of user groups drives eleven detail
' grids (users, favorites, clouds, map, search robots, multiple links, multiple searches, windows
' programs, RSS feeds, forbidden entries and forbidden words). The constructor gives every grid
' its data object, using a join query for each item type so that every item row is tagged with the
' group it is linked to, and then binds them all. Selecting a group refilters each detail grid to
' the rows whose UserGroupID matches that group. For every item type except users, three handlers
' change the links: an add button that opens a modal selection window, a grid AddNew event and a
' remove button. Each one inserts or deletes a single row in the matching group-link table, then
' resets, refilters and reselects that one grid.
Imports System.Data.SqlClient
Imports System.Windows
Imports Crm
Public Class Ctrl_GroupsSecurity
#Region "Implements ICtrl"
    ''' <summary>
    ''' Backing fields for the two size hints. No other code in this class reads them.
    ''' </summary>
    Private _IdealHeight As Integer
    Private _IdealWidht As Integer
    ''' <summary>
    ''' These are plain get/set wrappers with no validation. A value set here is only stored and is
    ''' never applied to this control's own size.
    ''' </summary>
    Public Property IdealHeight() As Integer
        Get
            Return _IdealHeight
        End Get
        Set(ByVal value As Integer)
            _IdealHeight = value
        End Set
    End Property
    Public Property IdealWidht() As Integer
        Get
            Return _IdealWidht
        End Get
        Set(ByVal value As Integer)
            _IdealWidht = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Gives the user group grid half of the height left after the button row and an 80-unit
    ''' margin. For example, a control height of 600 with a button height of 30 gives (600 - 30 -
    ''' 80) / 2 = 245.
    ''' </summary>
    Private Sub CtrlMM_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        ' A small control makes the result negative; a height of 100 gives -5. WPF rejects a
        ' negative Height with an ArgumentException, and the empty Catch swallows it, so the grid
        ' keeps its previous height.
        Try
            DataGridUserGroups.Height = (Me.Height - btnAddFavorites.Height - 80) / 2
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Gives each grid a fresh data object and binds it. InitializeComponent has to run first
    ''' because it creates the named grids and buttons that every later line touches.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Users and user groups keep their default queries. Every other item type is given a
        ' SqlSpecial join through its group-link table before its grid is assigned.
        Dim Usergroups As New Crm.ClsUserGroups
        DataGridUserGroups.UserGroups = Usergroups
        Dim Users As New Crm.ClsUsers
        DataGridUsers.Users = Users
        Dim Favorites As New Crm.ClsFavorites
        ' The inner join returns one row per link, not one row per favorite. A favorite linked to
        ' two groups comes back twice, each row with its own UserGroupID, and a favorite linked to
        ' no group is left out. The later per-group filter depends on this aliased UserGroupID
        ' column.
        Favorites.SqlSpecial = "SELECT GroupToFavorites.UserGroupID  As UserGroupID, Favorites.FavoriteID as  favoritId , * FROM Favorites INNER JOIN GroupToFavorites ON Favorites.FavoriteId = GroupToFavorites.FavoriteId"
        DataGridFavorites.Favorites = Favorites
        Dim Clouds As New Crm.ClsClouds
        ' Same join shape for clouds. CloudID is aliased explicitly so the column name stays
        ' unambiguous next to the "*" columns from both tables.
        Clouds.SqlSpecial = "SELECT GroupToClouds.UserGroupID  As UserGroupID, Clouds.CloudID as  CloudID , * FROM Clouds INNER JOIN GroupToClouds ON Clouds.CloudID = GroupToClouds.CloudID"
        DataGridClouds.Clouds = Clouds
        Dim Map As New Crm.ClsMap
        Map.SqlSpecial = "SELECT GroupToMap.UserGroupID  As UserGroupID, Map.MapID as  MapID , * FROM Map INNER JOIN GroupToMap ON Map.MapID = GroupToMap.MapID"
        DataGridMap.Map = Map
        Dim SearchRobots As New Crm.ClsSearchRobots
        SearchRobots.SqlSpecial = "SELECT GroupToSearchRobots.UserGroupID  As UserGroupID, SearchRobots.SearchRobotsID as  SearchRobotsID , * FROM SearchRobots INNER JOIN GroupToSearchRobots ON SearchRobots.SearchRobotsID = GroupToSearchRobots.SearchRobotsID"
        DataGridSearchRobots.SearchRobots = SearchRobots
        Dim MultipleLink As New Crm.ClsMultipleLink
        ' MutipleLinkID is spelled this way in both tables, in the alias, in the picker property
        ' and in the remove filter. All of these must keep the same spelling.
        MultipleLink.SqlSpecial = "SELECT GroupToMultipleLink.UserGroupID  As UserGroupID, MultipleLink.MutipleLinkID as  MutipleLinkID , * FROM MultipleLink INNER JOIN GroupToMultipleLink ON MultipleLink.MutipleLinkID = GroupToMultipleLink.MutipleLinkID"
        DataGridMultipleLink.MultipleLink = MultipleLink
        Dim MultipleSearch As New Crm.ClsMultipleSearch
        MultipleSearch.SqlSpecial = "SELECT GroupToMultipleSearch.UserGroupID  As UserGroupID, MultipleSearch.MultipeSearchID as  MultipeSearchID , * FROM MultipleSearch INNER JOIN GroupToMultipleSearch ON MultipleSearch.MultipeSearchID = GroupToMultipleSearch.MultipeSearchID"
        DataGridMultipleSearch.MultipleSearch = MultipleSearch
        Dim WindowsProgram As New Crm.ClsWindowsProgram
        ' The item key here is WindowProgramID, singular, while the table is WindowsProgram. The
        ' add and remove handlers use the same singular name.
        WindowsProgram.SqlSpecial = "SELECT GroupToWindowsProgram.UserGroupID  As UserGroupID, WindowsProgram.WindowProgramID as  WindowProgramID , * FROM WindowsProgram INNER JOIN GroupToWindowsProgram ON WindowsProgram.WindowProgramID = GroupToWindowsProgram.WindowProgramID"
        DataGridWindowsProgram.WindowsProgram = WindowsProgram
        Dim RssFeed As New Crm.ClsRssFeed
        RssFeed.SqlSpecial = "SELECT GroupToRssFeed.UserGroupID  As UserGroupID, RssFeed.RssFeedID as  RssFeedID , * FROM RssFeed INNER JOIN GroupToRssFeed ON RssFeed.RssFeedID = GroupToRssFeed.RssFeedID"
        DataGridRssFeed.RssFeed = RssFeed
        Dim Forbidden As New Crm.ClsForbidden
        Forbidden.SqlSpecial = "SELECT GroupToForbidden.UserGroupID  As UserGroupID, Forbidden.ForbiddenID as  ForbiddenID , * FROM Forbidden INNER JOIN GroupToForbidden ON Forbidden.ForbiddenID = GroupToForbidden.ForbiddenID"
        DataGridForbidden.Forbidden = Forbidden
        Dim ForbiddenWords As New Crm.ClsForbiddenWords
        ' The link table is written GroupToForBiddenWords. SQL Server matches names without regard
        ' to case under the usual collations, and the remove handler uses the same spelling.
        ForbiddenWords.SqlSpecial = "SELECT GroupToForBiddenWords.UserGroupID  As UserGroupID, ForbiddenWords.ForbiddenWordID as  ForbiddenWordID , * FROM ForbiddenWords INNER JOIN GroupToForBiddenWords ON ForbiddenWords.ForbiddenWordID = GroupToForBiddenWords.ForbiddenWordID"
        DataGridForbiddenWords.ForbiddenWords = ForbiddenWords

        ' The group grid is bound and its first row selected before the detail grids. That way a
        ' group is current whenever later code reads DataGridUserGroups.SelectValue.
        DataGridUserGroups.BindData()
        DataGridUserGroups.SelectFirstRow()
        ' The detail grids are bound here through BindData rather than BindDataFilter. The
        ' per-group filter comes from the SelectionChanged handler below.
        DataGridUsers.BindData()
        DataGridFavorites.BindData()
        DataGridClouds.BindData()
        DataGridMap.BindData()
        DataGridSearchRobots.BindData()
        DataGridMultipleLink.BindData()
        DataGridMultipleSearch.BindData()
        DataGridWindowsProgram.BindData()
        DataGridRssFeed.BindData()
        DataGridForbidden.BindData()
        DataGridForbiddenWords.BindData()



    End Sub

    ''' <summary>
    ''' Refilters every detail grid to the newly selected group. The group key comes from
    ''' DataGridUserGroups.SelectValue, not from the event argument, and is turned into text so it
    ''' can be quoted in the filter. A group id g gives the filter " UserGroupID =  'g'". Each grid
    ''' then selects its first row and stores the group id in its DefaulValues under the key shown.
    ''' </summary>
    Private Sub DataGridUserGroups_SelectionChanged(ByVal PersonID As System.Guid) Handles DataGridUserGroups.SelectionChanged
        DataGridUsers.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridUsers.SelectFirstRow()
        ' The users grid is the only one that stores the id under the key UserGroupID. The grids
        ' below each use their own grid name as the key.
        DataGridUsers.DefaulValues.Item("UserGroupID") = Trim(DataGridUserGroups.SelectValue.ToString)
        ' Only the grid is refiltered here; the data object's list is not reset, so each filter
        ' applies to the list the grid already holds.
        DataGridFavorites.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridFavorites.SelectFirstRow()
        DataGridFavorites.DefaulValues.Item("DataGridFavorites") = Trim(DataGridUserGroups.SelectValue.ToString)
        DataGridClouds.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridClouds.SelectFirstRow()
        DataGridClouds.DefaulValues.Item("DataGridClouds") = Trim(DataGridUserGroups.SelectValue.ToString)
        DataGridMap.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridMap.SelectFirstRow()
        DataGridMap.DefaulValues.Item("DataGridMap") = Trim(DataGridUserGroups.SelectValue.ToString)
        DataGridSearchRobots.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridSearchRobots.SelectFirstRow()
        DataGridSearchRobots.DefaulValues.Item("DataGridSearchRobots") = Trim(DataGridUserGroups.SelectValue.ToString)
        DataGridMultipleLink.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridMultipleLink.SelectFirstRow()
        DataGridMultipleLink.DefaulValues.Item("DataGridMultipleLink") = Trim(DataGridUserGroups.SelectValue.ToString)
        DataGridMultipleSearch.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridMultipleSearch.SelectFirstRow()
        DataGridMultipleSearch.DefaulValues.Item("DataGridMultipleSearch") = Trim(DataGridUserGroups.SelectValue.ToString)
        DataGridWindowsProgram.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridWindowsProgram.SelectFirstRow()
        DataGridWindowsProgram.DefaulValues.Item("DataGridWindowsProgram") = Trim(DataGridUserGroups.SelectValue.ToString)
        DataGridRssFeed.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridRssFeed.SelectFirstRow()
        DataGridRssFeed.DefaulValues.Item("DataGridRssFeed") = Trim(DataGridUserGroups.SelectValue.ToString)
        DataGridForbidden.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridForbidden.SelectFirstRow()
        DataGridForbidden.DefaulValues.Item("DataGridForbidden") = Trim(DataGridUserGroups.SelectValue.ToString)
        DataGridForbiddenWords.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridForbiddenWords.SelectFirstRow()
        DataGridForbiddenWords.DefaulValues.Item("DataGridForbiddenWords") = Trim(DataGridUserGroups.SelectValue.ToString)

    End Sub

    ''' <summary>
    ''' Links a favorite to the current group through a modal picker. GridEditInvisible is called on
    ''' the picker's grid before it is shown. The picker is owned by the window that hosts this
    ''' control, so it stays above that window.
    ''' </summary>
    Private Sub BtnAddFavorites_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnAddFavorites.Click
        Dim InsertScr As New ScrFavoritesSelection
        InsertScr.Favorites.GridEditInvisible()
        InsertScr.Owner = Window.GetWindow(Me)
        ' ShowDialog blocks until the picker closes. Nothing is written unless the picker reports
        ' ReturnOk, so cancelling leaves the group unchanged.
        InsertScr.ShowDialog()
        If InsertScr.ReturnOk Then
            ' One link row pairs the picked favorite with the selected group, and AddNew writes
            ' it. Nothing here checks for an existing link first, so picking a favorite that is
            ' already linked creates a second link row, and the join query then shows that
            ' favorite twice.
            Dim FavoritesToFavorites As New ClsGroupToFavorites
            FavoritesToFavorites.FavoriteID = InsertScr.FavoriteID
            FavoritesToFavorites.UserGroupID = DataGridUserGroups.SelectValue
            FavoritesToFavorites.AddNew()
            ' ResetList on the grid's data object runs before BindDataFilter, so the filter is
            ' applied after the reset rather than to the list held before the insert. Every add,
            ' remove and AddNew handler below uses this same reset, refilter, reselect order.
            DataGridFavorites.Favorites.ResetList()
            DataGridFavorites.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridFavorites.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Removes the link between the selected favorite and the selected group. Both keys come from
    ''' the two grids' current selections, and the link table is then searched for rows that match
    ''' both keys.
    ''' </summary>
    Private Sub BtnRemoveFavorites_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnRemoveFavorites.Click
        Dim FavoritesGuid As Guid
        Dim dvFavoritesToFavorites As DataView
        FavoritesGuid = DataGridFavorites.SelectValue
        Dim UserGroupGuid As Guid
        UserGroupGuid = DataGridUserGroups.SelectValue
        Dim TempFavoritesToFavorites As New ClsGroupToFavorites
        ' This lookup writes both keys in the {guid {...}} form, unlike the quoted text the grid
        ' filters use. Because the two conditions are joined with And, only links of this favorite
        ' to this group match, never its links to other groups.
        dvFavoritesToFavorites = TempFavoritesToFavorites.GetListGroupToFavorites("FavoriteID  =   {guid {" & FavoritesGuid.ToString & "}} And  UserGroupID  = {guid {" & UserGroupGuid.ToString & "}}")
        ' With no match the click does nothing. With several matches only the first row is fetched
        ' and deleted. A favorite linked twice to the same group therefore stays visible after one
        ' click and needs a second click.
        If dvFavoritesToFavorites.Count > 0 Then
            ' FavoriteToGroupID is the link row's own key. Fetch loads that row into the object so
            ' that Delete removes exactly that row.
            TempFavoritesToFavorites.Fetch(CType(dvFavoritesToFavorites.Item(0).Item("FavoriteToGroupID"), Guid))
            TempFavoritesToFavorites.Delete()
            DataGridFavorites.Favorites.ResetList()
            DataGridFavorites.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridFavorites.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Runs when the favorites grid raises AddNew with a favorite id. It links that favorite to the
    ''' current group the same way the add button does, but without a picker, then refreshes only
    ''' this grid.
    ''' </summary>
    Private Sub DataGridFavorites_AddNew(ByVal FavoriteID As System.Guid) Handles DataGridFavorites.AddNew
        Dim FavoritesToFavorites As New ClsGroupToFavorites
        FavoritesToFavorites.FavoriteID = FavoriteID
        FavoritesToFavorites.UserGroupID = DataGridUserGroups.SelectValue
        FavoritesToFavorites.AddNew()
        DataGridFavorites.Favorites.ResetList()
        DataGridFavorites.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridFavorites.SelectFirstRow()
    End Sub

    ''' <summary>
    ''' Picker flow for clouds: CloudID comes from the picker, UserGroupID from the group grid, and
    ''' the row is written through ClsGroupToClouds only when ReturnOk is set.
    ''' </summary>
    Private Sub BtnAddClouds_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnAddClouds.Click
        Dim InsertScr As New ScrCloudsSelection
        InsertScr.Clouds.GridEditInvisible()
        InsertScr.Owner = Window.GetWindow(Me)
        InsertScr.ShowDialog()
        If InsertScr.ReturnOk Then
            Dim CloudsToClouds As New ClsGroupToClouds
            CloudsToClouds.CloudID = InsertScr.CloudID
            CloudsToClouds.UserGroupID = DataGridUserGroups.SelectValue
            CloudsToClouds.AddNew()
            DataGridClouds.Clouds.ResetList()
            DataGridClouds.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridClouds.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected cloud's link to the selected group. The lookup matches on both CloudID
    ''' and UserGroupID.
    ''' </summary>
    Private Sub BtnRemoveClouds_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnRemoveClouds.Click
        Dim CloudsGuid As Guid
        CloudsGuid = DataGridClouds.SelectValue
        Dim dvCloudsToClouds As DataView
        Dim UserGroupGuid As Guid
        UserGroupGuid = DataGridUserGroups.SelectValue
        Dim TempCloudsToClouds As New ClsGroupToClouds
        dvCloudsToClouds = TempCloudsToClouds.GetListGroupToClouds("CloudID  =   {guid {" & CloudsGuid.ToString & "}} And  UserGroupID  = {guid {" & UserGroupGuid.ToString & "}}")
        ' Zero matches leave the grid untouched. Otherwise the first hit's CloudToGroupID is
        ' passed to Fetch before Delete.
        If dvCloudsToClouds.Count > 0 Then
            TempCloudsToClouds.Fetch(CType(dvCloudsToClouds.Item(0).Item("CloudToGroupID"), Guid))
            TempCloudsToClouds.Delete()
            DataGridClouds.Clouds.ResetList()
            DataGridClouds.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridClouds.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Links the cloud id carried by the grid's AddNew event to the group that is selected when the
    ''' event fires.
    ''' </summary>
    Private Sub DataGridClouds_AddNew(ByVal CloudID As System.Guid) Handles DataGridClouds.AddNew
        Dim CloudsToClouds As New ClsGroupToClouds
        CloudsToClouds.CloudID = CloudID
        CloudsToClouds.UserGroupID = DataGridUserGroups.SelectValue
        CloudsToClouds.AddNew()
        DataGridClouds.Clouds.ResetList()
        DataGridClouds.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridClouds.SelectFirstRow()
    End Sub

    ''' <summary>
    ''' Map version of the picker flow. The new link carries the picker's MapID and the selected
    ''' UserGroupID.
    ''' </summary>
    Private Sub BtnAddMap_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnAddMap.Click
        Dim InsertScr As New ScrMapSelection
        InsertScr.Map.GridEditInvisible()
        InsertScr.Owner = Window.GetWindow(Me)
        InsertScr.ShowDialog()
        If InsertScr.ReturnOk Then
            Dim MapToMap As New ClsGroupToMap
            MapToMap.MapID = InsertScr.MapID
            MapToMap.UserGroupID = DataGridUserGroups.SelectValue
            MapToMap.AddNew()
            DataGridMap.Map.ResetList()
            DataGridMap.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridMap.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Finds the link by MapID and UserGroupID and deletes only the first hit, located by its
    ''' MapToGroupID key.
    ''' </summary>
    Private Sub BtnRemoveMap_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnRemoveMap.Click
        Dim MapGuid As Guid
        Dim dvMapToMap As DataView
        MapGuid = DataGridMap.SelectValue
        Dim UserGroupGuid As Guid
        UserGroupGuid = DataGridUserGroups.SelectValue
        Dim TempMapToMap As New ClsGroupToMap
        dvMapToMap = TempMapToMap.GetListGroupToMap("MapID  =   {guid {" & MapGuid.ToString & "}} And  UserGroupID  = {guid {" & UserGroupGuid.ToString & "}}")
        If dvMapToMap.Count > 0 Then
            TempMapToMap.Fetch(CType(dvMapToMap.Item(0).Item("MapToGroupID"), Guid))
            TempMapToMap.Delete()
            DataGridMap.Map.ResetList()
            DataGridMap.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridMap.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Map counterpart of the AddNew handler. It reads the group from the group grid at the moment
    ''' the event fires.
    ''' </summary>
    Private Sub DataGridMap_AddNew(ByVal MapID As System.Guid) Handles DataGridMap.AddNew
        Dim MapToMap As New ClsGroupToMap
        MapToMap.MapID = MapID
        MapToMap.UserGroupID = DataGridUserGroups.SelectValue
        MapToMap.AddNew()
        DataGridMap.Map.ResetList()
        DataGridMap.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridMap.SelectFirstRow()
    End Sub

    ''' <summary>
    ''' Search robot version of the picker flow. The id is read from the picker's SearchRobotsID
    ''' property.
    ''' </summary>
    Private Sub BtnAddSearchRobots_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnAddSearchRobots.Click
        Dim InsertScr As New ScrSearchRobotsSelection
        InsertScr.SearchRobots.GridEditInvisible()
        InsertScr.Owner = Window.GetWindow(Me)
        InsertScr.ShowDialog()
        If InsertScr.ReturnOk Then
            Dim SearchRobotsToSearchRobots As New ClsGroupToSearchRobots
            SearchRobotsToSearchRobots.SearchRobotsID = InsertScr.SearchRobotsID
            SearchRobotsToSearchRobots.UserGroupID = DataGridUserGroups.SelectValue
            SearchRobotsToSearchRobots.AddNew()
            DataGridSearchRobots.SearchRobots.ResetList()
            DataGridSearchRobots.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridSearchRobots.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Removes one search-robot link for the selected group, matched on SearchRobotsID and
    ''' UserGroupID.
    ''' </summary>
    Private Sub BtnRemoveSearchRobots_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnRemoveSearchRobots.Click
        Dim SearchRobotsGuid As Guid
        Dim dvSearchRobotsToSearchRobots As DataView
        SearchRobotsGuid = DataGridSearchRobots.SelectValue
        Dim UserGroupGuid As Guid
        UserGroupGuid = DataGridUserGroups.SelectValue
        Dim TempSearchRobotsToSearchRobots As New ClsGroupToSearchRobots
        dvSearchRobotsToSearchRobots = TempSearchRobotsToSearchRobots.GetListGroupToSearchRobots("SearchRobotsID  =   {guid {" & SearchRobotsGuid.ToString & "}} And  UserGroupID  = {guid {" & UserGroupGuid.ToString & "}}")
        If dvSearchRobotsToSearchRobots.Count > 0 Then
            ' The link key column is SearchRobotToGroupID, singular, while the item column is
            ' SearchRobotsID. Both names must match the link table's columns, or the Item lookup
            ' fails at run time.
            TempSearchRobotsToSearchRobots.Fetch(CType(dvSearchRobotsToSearchRobots.Item(0).Item("SearchRobotToGroupID"), Guid))
            TempSearchRobotsToSearchRobots.Delete()
            DataGridSearchRobots.SearchRobots.ResetList()
            DataGridSearchRobots.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridSearchRobots.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Links the search robot id from the grid's AddNew event to the current group, then refreshes
    ''' that grid.
    ''' </summary>
    Private Sub DataGridSearchRobots_AddNew(ByVal SearchRobotsID As System.Guid) Handles DataGridSearchRobots.AddNew
        Dim SearchRobotsToSearchRobots As New ClsGroupToSearchRobots
        SearchRobotsToSearchRobots.SearchRobotsID = SearchRobotsID
        SearchRobotsToSearchRobots.UserGroupID = DataGridUserGroups.SelectValue
        SearchRobotsToSearchRobots.AddNew()
        DataGridSearchRobots.SearchRobots.ResetList()
        DataGridSearchRobots.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridSearchRobots.SelectFirstRow()
    End Sub

    ''' <summary>
    ''' Multiple-link version of the picker flow. The picker property and the link property are both
    ''' named MutipleLinkID.
    ''' </summary>
    Private Sub BtnAddMultipleLink_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnAddMultipleLink.Click
        Dim InsertScr As New ScrMultipleLinkSelection
        InsertScr.MultipleLink.GridEditInvisible()
        InsertScr.Owner = Window.GetWindow(Me)
        InsertScr.ShowDialog()
        If InsertScr.ReturnOk Then
            Dim MultipleLinkToMultipleLink As New ClsGroupToMultipleLink
            MultipleLinkToMultipleLink.MutipleLinkID = InsertScr.MutipleLinkID
            MultipleLinkToMultipleLink.UserGroupID = DataGridUserGroups.SelectValue
            MultipleLinkToMultipleLink.AddNew()
            DataGridMultipleLink.MultipleLink.ResetList()
            DataGridMultipleLink.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridMultipleLink.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Removes one multiple-link link for the selected group. The filter column uses the
    ''' MutipleLinkID spelling from the join query.
    ''' </summary>
    Private Sub BtnRemoveMultipleLink_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnRemoveMultipleLink.Click
        Dim MultipleLinkGuid As Guid
        Dim dvMultipleLinkToMultipleLink As DataView
        MultipleLinkGuid = DataGridMultipleLink.SelectValue
        Dim UserGroupGuid As Guid
        UserGroupGuid = DataGridUserGroups.SelectValue
        Dim TempMultipleLinkToMultipleLink As New ClsGroupToMultipleLink
        dvMultipleLinkToMultipleLink = TempMultipleLinkToMultipleLink.GetListGroupToMultipleLink("MutipleLinkID  =   {guid {" & MultipleLinkGuid.ToString & "}} And  UserGroupID  = {guid {" & UserGroupGuid.ToString & "}}")
        If dvMultipleLinkToMultipleLink.Count > 0 Then
            ' MultipleLinkToGroupID is the link row's key. Only the first matching row is deleted.
            TempMultipleLinkToMultipleLink.Fetch(CType(dvMultipleLinkToMultipleLink.Item(0).Item("MultipleLinkToGroupID"), Guid))
            TempMultipleLinkToMultipleLink.Delete()
            DataGridMultipleLink.MultipleLink.ResetList()
            DataGridMultipleLink.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridMultipleLink.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Links the multiple-link id from the grid's AddNew event to the current group, then refreshes
    ''' that grid.
    ''' </summary>
    Private Sub DataGridMultipleLink_AddNew(ByVal MutipleLinkID As System.Guid) Handles DataGridMultipleLink.AddNew
        Dim MultipleLinkToMultipleLink As New ClsGroupToMultipleLink
        MultipleLinkToMultipleLink.MutipleLinkID = MutipleLinkID
        MultipleLinkToMultipleLink.UserGroupID = DataGridUserGroups.SelectValue
        MultipleLinkToMultipleLink.AddNew()
        DataGridMultipleLink.MultipleLink.ResetList()
        DataGridMultipleLink.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridMultipleLink.SelectFirstRow()
    End Sub

    ''' <summary>
    ''' Multiple-search version of the picker flow. The picker is owned by the hosting window and
    ''' its MultipeSearchID is stored on the link.
    ''' </summary>
    Private Sub BtnAddMultipleSearch_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnAddMultipleSearch.Click
        Dim InsertScr As New ScrMultipleSearchSelection
        InsertScr.Owner = Window.GetWindow(Me)
        InsertScr.ShowDialog()
        If InsertScr.ReturnOk Then
            Dim MultipleSearchToMultipleSearch As New ClsGroupToMultipleSearch
            MultipleSearchToMultipleSearch.MultipeSearchID = InsertScr.MultipeSearchID
            MultipleSearchToMultipleSearch.UserGroupID = DataGridUserGroups.SelectValue
            MultipleSearchToMultipleSearch.AddNew()
            DataGridMultipleSearch.MultipleSearch.ResetList()
            DataGridMultipleSearch.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridMultipleSearch.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Removes one multiple-search link for the selected group. Both the filter column and the link
    ''' property use the MultipeSearchID spelling.
    ''' </summary>
    Private Sub BtnRemoveMultipleSearch_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnRemoveMultipleSearch.Click
        Dim MultipleSearchGuid As Guid
        Dim dvMultipleSearchToMultipleSearch As DataView
        MultipleSearchGuid = DataGridMultipleSearch.SelectValue
        Dim UserGroupGuid As Guid
        UserGroupGuid = DataGridUserGroups.SelectValue
        Dim TempMultipleSearchToMultipleSearch As New ClsGroupToMultipleSearch
        dvMultipleSearchToMultipleSearch = TempMultipleSearchToMultipleSearch.GetListGroupToMultipleSearch("MultipeSearchID  =   {guid {" & MultipleSearchGuid.ToString & "}} And  UserGroupID  = {guid {" & UserGroupGuid.ToString & "}}")
        If dvMultipleSearchToMultipleSearch.Count > 0 Then
            ' MultipleSearchToGroupID is the link row's key. When there is no match, the If skips
            ' the delete and the refresh.
            TempMultipleSearchToMultipleSearch.Fetch(CType(dvMultipleSearchToMultipleSearch.Item(0).Item("MultipleSearchToGroupID"), Guid))
            TempMultipleSearchToMultipleSearch.Delete()
            DataGridMultipleSearch.MultipleSearch.ResetList()
            DataGridMultipleSearch.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridMultipleSearch.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Links the multiple-search id from the grid's AddNew event to the current group, then
    ''' refreshes that grid.
    ''' </summary>
    Private Sub DataGridMultipleSearch_AddNew(ByVal MultipeSearchID As System.Guid) Handles DataGridMultipleSearch.AddNew
        Dim MultipleSearchToMultipleSearch As New ClsGroupToMultipleSearch
        MultipleSearchToMultipleSearch.MultipeSearchID = MultipeSearchID
        MultipleSearchToMultipleSearch.UserGroupID = DataGridUserGroups.SelectValue
        MultipleSearchToMultipleSearch.AddNew()
        DataGridMultipleSearch.MultipleSearch.ResetList()
        DataGridMultipleSearch.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridMultipleSearch.SelectFirstRow()
    End Sub

    ''' <summary>
    ''' Windows program version of the picker flow. The id is carried in WindowProgramID on both the
    ''' picker and the link.
    ''' </summary>
    Private Sub BtnAddWindowsProgram_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnAddWindowsProgram.Click
        Dim InsertScr As New ScrWindowsProgramSelection
        InsertScr.WindowsProgram.GridEditInvisible()
        InsertScr.Owner = Window.GetWindow(Me)
        InsertScr.ShowDialog()
        If InsertScr.ReturnOk Then
            Dim WindowsProgramToWindowsProgram As New ClsGroupToWindowsProgram
            WindowsProgramToWindowsProgram.WindowProgramID = InsertScr.WindowProgramID
            WindowsProgramToWindowsProgram.UserGroupID = DataGridUserGroups.SelectValue
            WindowsProgramToWindowsProgram.AddNew()
            DataGridWindowsProgram.WindowsProgram.ResetList()
            DataGridWindowsProgram.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridWindowsProgram.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Removes one windows-program link for the selected group, matched on WindowProgramID and
    ''' UserGroupID.
    ''' </summary>
    Private Sub BtnRemoveWindowsProgram_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnRemoveWindowsProgram.Click
        Dim WindowsProgramGuid As Guid
        Dim dvWindowsProgramToWindowsProgram As DataView
        WindowsProgramGuid = DataGridWindowsProgram.SelectValue
        Dim UserGroupGuid As Guid
        UserGroupGuid = DataGridUserGroups.SelectValue
        Dim TempWindowsProgramToWindowsProgram As New ClsGroupToWindowsProgram
        dvWindowsProgramToWindowsProgram = TempWindowsProgramToWindowsProgram.GetListGroupToWindowsProgram("WindowProgramID  =   {guid {" & WindowsProgramGuid.ToString & "}} And  UserGroupID  = {guid {" & UserGroupGuid.ToString & "}}")
        If dvWindowsProgramToWindowsProgram.Count > 0 Then
            ' WindowsProgramToGroupID is the link row's key. Only the first matching row is
            ' fetched and deleted.
            TempWindowsProgramToWindowsProgram.Fetch(CType(dvWindowsProgramToWindowsProgram.Item(0).Item("WindowsProgramToGroupID"), Guid))
            TempWindowsProgramToWindowsProgram.Delete()
            DataGridWindowsProgram.WindowsProgram.ResetList()
            DataGridWindowsProgram.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridWindowsProgram.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Links the windows program id from the grid's AddNew event to the current group, then
    ''' refreshes that grid.
    ''' </summary>
    Private Sub DataGridWindowsProgram_AddNew(ByVal WindowProgramID As System.Guid) Handles DataGridWindowsProgram.AddNew
        Dim WindowsProgramToWindowsProgram As New ClsGroupToWindowsProgram
        WindowsProgramToWindowsProgram.WindowProgramID = WindowProgramID
        WindowsProgramToWindowsProgram.UserGroupID = DataGridUserGroups.SelectValue
        WindowsProgramToWindowsProgram.AddNew()
        DataGridWindowsProgram.WindowsProgram.ResetList()
        DataGridWindowsProgram.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridWindowsProgram.SelectFirstRow()
    End Sub

    ''' <summary>
    ''' RSS feed version of the picker flow. The new link carries the picker's RssFeedID and the
    ''' selected UserGroupID.
    ''' </summary>
    Private Sub BtnAddRssFeed_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnAddRssFeed.Click
        Dim InsertScr As New ScrRssFeedSelection
        InsertScr.RssFeed.GridEditInvisible()
        InsertScr.Owner = Window.GetWindow(Me)
        InsertScr.ShowDialog()
        If InsertScr.ReturnOk Then
            Dim RssFeedToRssFeed As New ClsGroupToRssFeed
            RssFeedToRssFeed.RssFeedID = InsertScr.RssFeedID
            RssFeedToRssFeed.UserGroupID = DataGridUserGroups.SelectValue
            RssFeedToRssFeed.AddNew()
            DataGridRssFeed.RssFeed.ResetList()
            DataGridRssFeed.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridRssFeed.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Removes one RSS feed link for the selected group, matched on RssFeedID and UserGroupID.
    ''' </summary>
    Private Sub BtnRemoveRssFeed_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnRemoveRssFeed.Click
        Dim RssFeedGuid As Guid
        Dim dvRssFeedToRssFeed As DataView
        RssFeedGuid = DataGridRssFeed.SelectValue
        Dim UserGroupGuid As Guid
        UserGroupGuid = DataGridUserGroups.SelectValue
        Dim TempRssFeedToRssFeed As New ClsGroupToRssFeed
        dvRssFeedToRssFeed = TempRssFeedToRssFeed.GetListGroupToRssFeed("RssFeedID  =   {guid {" & RssFeedGuid.ToString & "}} And  UserGroupID  = {guid {" & UserGroupGuid.ToString & "}}")
        If dvRssFeedToRssFeed.Count > 0 Then
            ' RssFeedToGroupID is the link row's key. Only the first matching row is deleted.
            TempRssFeedToRssFeed.Fetch(CType(dvRssFeedToRssFeed.Item(0).Item("RssFeedToGroupID"), Guid))
            TempRssFeedToRssFeed.Delete()
            DataGridRssFeed.RssFeed.ResetList()
            DataGridRssFeed.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridRssFeed.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Links the RSS feed id from the grid's AddNew event to the current group, then refreshes that
    ''' grid.
    ''' </summary>
    Private Sub DataGridRssFeed_AddNew(ByVal RssFeedID As System.Guid) Handles DataGridRssFeed.AddNew
        Dim RssFeedToRssFeed As New ClsGroupToRssFeed
        RssFeedToRssFeed.RssFeedID = RssFeedID
        RssFeedToRssFeed.UserGroupID = DataGridUserGroups.SelectValue
        RssFeedToRssFeed.AddNew()
        DataGridRssFeed.RssFeed.ResetList()
        DataGridRssFeed.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridRssFeed.SelectFirstRow()
    End Sub

    ''' <summary>
    ''' Forbidden-entry version of the picker flow, writing the link through ClsGroupToForbidden.
    ''' </summary>
    Private Sub BtnAddForbidden_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnAddForbidden.Click
        Dim InsertScr As New ScrForbiddenSelection
        InsertScr.Forbidden.GridEditInvisible()
        InsertScr.Owner = Window.GetWindow(Me)
        InsertScr.ShowDialog()
        If InsertScr.ReturnOk Then
            Dim ForbiddenToForbidden As New ClsGroupToForbidden
            ' VB ignores case in identifiers, so InsertScr.ForBiddenID is the picker's ForbiddenID
            ' property under a different spelling.
            ForbiddenToForbidden.ForbiddenID = InsertScr.ForBiddenID
            ForbiddenToForbidden.UserGroupID = DataGridUserGroups.SelectValue
            ForbiddenToForbidden.AddNew()
            DataGridForbidden.Forbidden.ResetList()
            DataGridForbidden.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridForbidden.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Removes one forbidden-entry link for the selected group, matched on ForbiddenID and
    ''' UserGroupID.
    ''' </summary>
    Private Sub BtnRemoveForbidden_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnRemoveForbidden.Click
        Dim ForbiddenGuid As Guid
        Dim dvForbiddenToForbidden As DataView
        ForbiddenGuid = DataGridForbidden.SelectValue
        Dim UserGroupGuid As Guid
        UserGroupGuid = DataGridUserGroups.SelectValue
        Dim TempForbiddenToForbidden As New ClsGroupToForbidden
        dvForbiddenToForbidden = TempForbiddenToForbidden.GetListGroupToForbidden("ForbiddenID  =   {guid {" & ForbiddenGuid.ToString & "}} And  UserGroupID  = {guid {" & UserGroupGuid.ToString & "}}")
        If dvForbiddenToForbidden.Count > 0 Then
            ' ForbiddenToGroupID is the link row's key. When there is no match, the click does
            ' nothing.
            TempForbiddenToForbidden.Fetch(CType(dvForbiddenToForbidden.Item(0).Item("ForbiddenToGroupID"), Guid))
            TempForbiddenToForbidden.Delete()
            DataGridForbidden.Forbidden.ResetList()
            DataGridForbidden.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridForbidden.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Links the forbidden-entry id from the grid's AddNew event to the current group, then
    ''' refreshes that grid.
    ''' </summary>
    Private Sub DataGridForbidden_AddNew(ByVal ForbiddenID As System.Guid) Handles DataGridForbidden.AddNew
        Dim ForbiddenToForbidden As New ClsGroupToForbidden
        ForbiddenToForbidden.ForbiddenID = ForbiddenID
        ForbiddenToForbidden.UserGroupID = DataGridUserGroups.SelectValue
        ForbiddenToForbidden.AddNew()
        DataGridForbidden.Forbidden.ResetList()
        DataGridForbidden.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridForbidden.SelectFirstRow()
    End Sub

    ''' <summary>
    ''' Forbidden-word version of the picker flow. The id is read from the picker's ForbiddenWordID.
    ''' </summary>
    Private Sub BtnAddForbiddenWords_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnAddForbiddenWords.Click
        Dim InsertScr As New ScrForbiddenWordsSelection
        InsertScr.ForbiddenWords.GridEditInvisible()
        InsertScr.Owner = Window.GetWindow(Me)
        InsertScr.ShowDialog()
        If InsertScr.ReturnOk Then
            Dim ForbiddenWordsToForbiddenWords As New ClsGroupToForBiddenWords
            ForbiddenWordsToForbiddenWords.ForbiddenWordID = InsertScr.ForbiddenWordID
            ForbiddenWordsToForbiddenWords.UserGroupID = DataGridUserGroups.SelectValue
            ForbiddenWordsToForbiddenWords.AddNew()
            DataGridForbiddenWords.ForbiddenWords.ResetList()
            DataGridForbiddenWords.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridForbiddenWords.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Removes one forbidden-word link for the selected group, matched on ForbiddenWordID and
    ''' UserGroupID.
    ''' </summary>
    Private Sub BtnRemoveForbiddenWords_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnRemoveForbiddenWords.Click
        Dim ForbiddenWordsGuid As Guid
        Dim dvForbiddenWordsToForbiddenWords As DataView
        ForbiddenWordsGuid = DataGridForbiddenWords.SelectValue
        Dim UserGroupGuid As Guid
        UserGroupGuid = DataGridUserGroups.SelectValue
        Dim TempForbiddenWordsToForbiddenWords As New ClsGroupToForBiddenWords
        dvForbiddenWordsToForbiddenWords = TempForbiddenWordsToForbiddenWords.GetListGroupToForBiddenWords("ForbiddenWordID  =   {guid {" & ForbiddenWordsGuid.ToString & "}} And  UserGroupID  = {guid {" & UserGroupGuid.ToString & "}}")
        If dvForbiddenWordsToForbiddenWords.Count > 0 Then
            ' Unlike the other link tables, the key column read here is GroupToForBiddenWordsID
            ' rather than a name ending in ToGroupID. Renaming it in the table would break this
            ' lookup.
            TempForbiddenWordsToForbiddenWords.Fetch(CType(dvForbiddenWordsToForbiddenWords.Item(0).Item("GroupToForBiddenWordsID"), Guid))
            TempForbiddenWordsToForbiddenWords.Delete()
            DataGridForbiddenWords.ForbiddenWords.ResetList()
            DataGridForbiddenWords.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
            DataGridForbiddenWords.SelectFirstRow()
        End If
    End Sub

    ''' <summary>
    ''' Links the forbidden-word id from the grid's AddNew event to the current group, then
    ''' refreshes that grid.
    ''' </summary>
    Private Sub DataGridForbiddenWords_AddNew(ByVal ForbiddenWordID As System.Guid) Handles DataGridForbiddenWords.AddNew
        Dim ForbiddenWordsToForbiddenWords As New ClsGroupToForBiddenWords
        ForbiddenWordsToForbiddenWords.ForbiddenWordID = ForbiddenWordID
        ForbiddenWordsToForbiddenWords.UserGroupID = DataGridUserGroups.SelectValue
        ForbiddenWordsToForbiddenWords.AddNew()
        DataGridForbiddenWords.ForbiddenWords.ResetList()
        DataGridForbiddenWords.BindDataFilter(" UserGroupID = '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridForbiddenWords.SelectFirstRow()
    End Sub

    ''' <summary>
    ''' Has no access modifier, so it is Public and callable from outside this class. It refreshes
    ''' all eleven detail grids for the currently selected group, resetting each data object's list
    ''' before refiltering. Unlike the selection handler, it also resets the users list, and it
    ''' leaves DefaulValues as they are.
    ''' </summary>
    Sub resetView()
        ' The reset, refilter, reselect order matches the single-grid refreshes in the handlers
        ' above. Every filter reads the same SelectValue, so all grids show the same group.
        DataGridUsers.Users.ResetList()
        DataGridUsers.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridUsers.SelectFirstRow()
        DataGridFavorites.Favorites.ResetList()
        DataGridFavorites.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridFavorites.SelectFirstRow()
        DataGridClouds.Clouds.ResetList()
        DataGridClouds.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridClouds.SelectFirstRow()
        DataGridMap.Map.ResetList()
        DataGridMap.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridMap.SelectFirstRow()
        DataGridSearchRobots.SearchRobots.ResetList()
        DataGridSearchRobots.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridSearchRobots.SelectFirstRow()
        DataGridMultipleLink.MultipleLink.ResetList()
        DataGridMultipleLink.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridMultipleLink.SelectFirstRow()
        DataGridMultipleSearch.MultipleSearch.ResetList()
        DataGridMultipleSearch.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridMultipleSearch.SelectFirstRow()
        DataGridWindowsProgram.WindowsProgram.ResetList()
        DataGridWindowsProgram.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridWindowsProgram.SelectFirstRow()
        DataGridRssFeed.RssFeed.ResetList()
        DataGridRssFeed.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridRssFeed.SelectFirstRow()
        DataGridForbidden.Forbidden.ResetList()
        DataGridForbidden.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridForbidden.SelectFirstRow()
        DataGridForbiddenWords.ForbiddenWords.ResetList()
        DataGridForbiddenWords.BindDataFilter(" UserGroupID =  '" & Trim(DataGridUserGroups.SelectValue.ToString) & "'")
        DataGridForbiddenWords.SelectFirstRow()
    End Sub

End Class
