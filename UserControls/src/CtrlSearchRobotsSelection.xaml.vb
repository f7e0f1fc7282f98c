' Shows search robots from a DataView supplied by ClsSearchRobots, either as a flat list or
' grouped by group name, and lets the user pick one, which raises ClickItem. Users with enough
' rights can add, update or delete robots through the ScrSearchRobotsDetail dialog, after which
' the list is rebuilt. One shared searchrobots instance does the listing, the per-record Fetch for
' rights checks and the editing. ExtraFilter merges the caller's filter with the Hidden clause for
' every query. The ConnectionString setter passes the string to searchrobots, which Load then
' queries.
Imports Crm
Imports APControls
Imports Interfaces
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media.Animation


Partial Public Class CtrlSearchRobotsSelection
    Implements ISelection


    ''' <summary>
    ''' Only setview writes this, and it always stores Alfabet whatever layout it is passed.
    ''' </summary>
    Public SelectionView As viewLayout

    Public Enum viewLayout
        Alfabet = 0
        Tree = 1
        Block = 2
    End Enum

    ''' <summary>
    ''' Used for listing, for Fetch in the rights checks and by the edit dialogs. Unload replaces it
    ''' without reapplying the connection string.
    ''' </summary>
    Public searchrobots As New ClsSearchRobots
    Private _connectionstring As String
    Private _IsLoading As Boolean
    ''' <summary>
    ''' The DataView currently bound as the list's DataContext; each load or search replaces it.
    ''' </summary>
    Private dvw As DataView
    Private _UniqueIdentifier As Guid
    ''' <summary>
    ''' Backs Hidden; when true, ExtraFilter adds a clause that drops rows whose Hidden column is
    ''' True.
    ''' </summary>
    Private _NoHidden As Boolean
    Private _ExtraFilter As String = ""

    Public Sub Unload()
        searchrobots = New ClsSearchRobots
    End Sub

    Public Sub itemMouseOver(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)

    End Sub


    ''' <summary>
    ''' A left-button release on the list confirms the current selection, so one click picks an
    ''' item; OkClick does nothing when no row is selected.
    ''' </summary>
    Private Sub LstSearchRobots_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles LstSearchRobots.MouseUp
        If e.ChangedButton = Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub


    Private Sub LstSearchRobots_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstSearchRobots.SelectionChanged

    End Sub

    Public Property ConnectionString As Object Implements ISelection.ConnectionString
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As Object)
            _connectionstring = value
            searchrobots.ConnectionStringDatabase = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Any view type other than Alfabet, Condensed included, goes to the grouped loader; the rest
    ''' of the method sets the edit controls by the user's rights.
    ''' </summary>
    Public Sub Load() Implements ISelection.Load

        _IsLoading = True
        If options.ViewSearchRobots = EnuViewType.Alfabet Then
            loadAlfabet()
        Else
            loadAlfabet2()
        End If


        handlesHp(hpLineLayout)

        ' Non-admins lose the edit image, and GridEditInvisible decides their menus by
        ' CanAddFavorites; admins get the edit image, the footer and all menus.
        If user.Administrator = False Then
            imgEdit.Visibility = System.Windows.Visibility.Hidden
            GridEditInvisible()
        Else
            imgEdit.Visibility = System.Windows.Visibility.Visible
        End If


        If user.Administrator = False Then
            GridEditInvisible()
        Else
            SptExtendedEditFooter.Visibility = Windows.Visibility.Visible
            BrdExtendedEditFooter.Visibility = Windows.Visibility.Visible
            visiblemenus(Visibility.Visible)
        End If


        ' Keeps Tab from stopping on the list, so keyboard focus stays with the search text that
        ' SetFocusText sets.
        LstSearchRobots.IsTabStop = False
        SetFocusText()
        _IsLoading = False
    End Sub

    ''' <summary>
    ''' Hidden keeps the footer's layout space, while Collapsed removes the grid menu item entirely.
    ''' Users who may add favourites keep the add, update and delete menus; PossibleToDo then limits
    ''' update and delete to their own private records.
    ''' </summary>
    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = System.Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = System.Windows.Visibility.Hidden
        Rmatagrid.Visibility = Windows.Visibility.Collapsed
        If user.CanAddFavorites = False Then
            visiblemenus(Visibility.Collapsed)
        Else
            visiblemenus(Visibility.Visible)
        End If

    End Sub

    ''' <summary>
    ''' Switches the toolbar images and the matching context-menu items together, so both routes to
    ''' add, update and delete share one state.
    ''' </summary>
    Public Sub visiblemenus(ByVal vis As Visibility)
        imgAddNew.Visibility = vis
        imgDelete.Visibility = vis
        imgUpdate.Visibility = vis

        RmAddNew.Visibility = vis
        RmUpdate.Visibility = vis
        RmDelete.Visibility = vis
    End Sub


    Public Property UniqueIdentifier As Guid Implements ISelection.UniqueIdentifier
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As Guid)
            _UniqueIdentifier = value
        End Set
    End Property

    Public Property Hidden As Boolean Implements ISelection.Hidden
        Get
            Return _NoHidden
        End Get
        Set(ByVal value As Boolean)
            _NoHidden = value
        End Set
    End Property

    ''' <summary>
    ''' With Hidden true and _ExtraFilter "GroupID = 3" this returns "GroupID = 3 and Hidden =
    ''' False". With an empty filter it returns " Hidden = False". With Hidden false the stored
    ''' filter comes back unchanged.
    ''' </summary>
    Public Property ExtraFilter As String Implements ISelection.ExtraFilter
        Get


            If Hidden = True Then
                If _ExtraFilter = "" Then
                    Return " Hidden = False"
                Else
                    Return _ExtraFilter & " and Hidden = False"
                End If
            Else
                Return _ExtraFilter
            End If
        End Get

        Set(ByVal value As String)
            _ExtraFilter = value
        End Set
    End Property


    ''' <summary>
    ''' Builds the grouped layout on the default collection view of the DataView: one group per
    ''' GroupsGroupName, with groups ordered by name and rows within each group by Sequence. It
    ''' returns no value, so callers get Nothing.
    ''' </summary>
    Public Function loadAlfabet2()

        options.ViewSearchRobots = EnuViewType.Condensed
        handlesHpGroup(hpGroupStyle, EnuViewType.Condensed)

        dvw = searchrobots.GetListSearchRobots(ExtraFilter)

        Dim view = CollectionViewSource.GetDefaultView(dvw)
        view.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
        view.SortDescriptions.Add(New System.ComponentModel.SortDescription("GroupsGroupName", System.ComponentModel.ListSortDirection.Ascending))
        view.SortDescriptions.Add(New System.ComponentModel.SortDescription("Sequence", System.ComponentModel.ListSortDirection.Ascending))

        LstSearchRobots.DataContext = view


        setview(0)


    End Function

    ''' <summary>
    ''' Builds the flat layout sorted by Sequence and clears blockGuid. The group toggle is enabled
    ''' only when GetGroupName returns more than one row, so with zero or one group it stays
    ''' disabled.
    ''' </summary>
    Public Function loadAlfabet()


        options.ViewSearchRobots = EnuViewType.Alfabet
        handlesHpGroup(hpGroupStyle, EnuViewType.Alfabet)
        blockGuid = Guid.Empty
        dvw = searchrobots.GetListSearchRobots(ExtraFilter)
        dvw.Sort = "Sequence"
        LstSearchRobots.DataContext = dvw

        Dim dvw2 As DataView
        dvw2 = searchrobots.GetGroupName(Hidden)
        If dvw2.Count > 1 Then
            hpGroupStyle.IsEnabled = True
        Else
            hpGroupStyle.IsEnabled = False
        End If

        setview(0)


    End Function


    ''' <summary>
    ''' Admins always pass. Others pass only when the fetched record has their UserID and is
    ''' private; otherwise a message box is shown and False is returned. Fetch leaves the selected
    ''' record loaded in searchrobots.
    ''' </summary>
    Public Function PossibleToDo() As Boolean
        If user.Administrator = True Then
            Return True
        End If
        searchrobots.Fetch(GetSearchRobotsID())
        If searchrobots.UserID = user.UserID And searchrobots.PrivateItem = True Then
            Return True
        End If
        clsMessageBox.MessageBoxOK("You don't have the user rights to edit or delete this record", _
       "Albatross Rss", Window.GetWindow(Me))
        Return False

    End Function

    Public Sub SetVisibility(ByVal VisState As System.Windows.Visibility) Implements ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub

    Public Sub SetFocusText() Implements Interfaces.ISelection.SetFocusText
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub


    Public Event ClickItem(ByVal UniqueId As System.Guid) Implements ISelection.ClickItem
    Public Event ClickItemLong(ByVal ID As Guid) Implements ISelection.ClickItemLong
    Public Event ClickEdit() Implements ISelection.ClickEdit
    Public Event ClickClose() Implements ISelection.ClickClose
    Public Event ClickItemUrl(ByVal Url As String) Implements ISelection.ClickItemUrl
    Public Event ClickItemListUrl(ByVal Urls As List(Of String)) Implements ISelection.ClickItemListUrl

    Public Function IsItemSelected() As Boolean Implements ISelection.IsItemSelected
        If LstSearchRobots.SelectedIndex <> -1 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Reads the SearchRobotsID column of the selected DataRowView. With no selection it returns
    ''' Nothing, which for a Guid is Guid.Empty.
    ''' </summary>
    Public Function GetSearchRobotsID() As System.Guid
        Dim dvw As DataRowView
        If LstSearchRobots.SelectedIndex <> -1 Then
            dvw = LstSearchRobots.SelectedItem
            Return New Guid(ClsGuid.ToGuid(dvw("SearchRobotsID")))
        Else
            Return Nothing
        End If


    End Function

    ''' <summary>
    ''' Stores the id before raising ClickItem, so handlers can read SearchRobotsID. With no
    ''' selection nothing happens and ReturnOk keeps its old value.
    ''' </summary>
    Public Sub OkClick()
        If LstSearchRobots.SelectedIndex <> -1 Then
            SearchRobotsID = GetSearchRobotsID()
            RaiseEvent ClickItem(SearchRobotsID)
            ReturnOk = True
        End If
    End Sub

    Private _ReturnOk As Boolean
    Private _searchrobotsid As System.Guid = Nothing
    Private blockGuid As System.Guid

    Public Property ReturnOk As Boolean Implements ISelection.ReturnOk
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property

    Public Property SearchRobotsID As System.Guid
        Get
            Return _searchrobotsid
        End Get
        Set(ByVal value As System.Guid)
            _searchrobotsid = value
        End Set
    End Property

#Region "control events"

    ''' <summary>
    ''' Runs on each change of the search text and re-queries with a Name pattern joined to
    ''' ExtraFilter, sorted by Name. This always switches to the flat view. Typing ne with Hidden
    ''' true and no caller filter gives "Name like '%ne%' and  Hidden = False".
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        options.ViewSearchRobots = EnuViewType.Alfabet
        handlesHpGroup(hpGroupStyle, EnuViewType.Alfabet)
        ' Doubles each single quote so typed text stays inside the quoted pattern, for example
        ' O'Neil becomes O''Neil.
        Dim safeTxt As String = Replace(txt, "'", "''")
        If ExtraFilter <> "" Then
            dvw = searchrobots.GetListSearchRobots("Name like '%" + safeTxt + "%' and " + ExtraFilter)
        Else
            dvw = searchrobots.GetListSearchRobots("Name like '%" + safeTxt + "%'")
        End If
        dvw.Sort = "Name"
        LstSearchRobots.DataContext = dvw
    End Sub

    ''' <summary>
    ''' Reloads the full filtered list like loadAlfabet but sorts it by Name instead of Sequence.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        options.ViewSearchRobots = EnuViewType.Alfabet
        handlesHpGroup(hpGroupStyle, EnuViewType.Alfabet)
        ' ExtraFilter already includes the Hidden clause, so this view respects both the caller
        ' filter and hidden rows.
        dvw = searchrobots.GetListSearchRobots(ExtraFilter)
        dvw.Sort = "Name"
        LstSearchRobots.DataContext = dvw
        _IsLoading = False
    End Sub

#End Region


    Private Sub hpEditForm_Close(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub

    ''' <summary>
    ''' Uses the preview event, so ClickEdit fires before child elements of the footer handle the
    ''' press.
    ''' </summary>
    Private Sub SptExtendedEdit1_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub


    Public Sub openSelection()

    End Sub
    Private Sub CtrlSearchRobotsSelection_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetFocusText()
    End Sub

    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub
    ''' <summary>
    ''' Opens the detail dialog in add mode with the default GroupID prefilled, sharing the same
    ''' searchrobots instance.
    ''' </summary>
    Public Sub AddNewITem()
        Dim f As New ScrSearchRobotsDetail
        Dim grp As New ClsGroups
        f.DefaulValues.Add("GroupID", grp.GetDefaultID)

        ' Reapplies the connection string, because Unload may have swapped in a new searchrobots
        ' instance since ConnectionString was set.
        searchrobots.ConnectionStringDatabase = ConnectionString
        f.SearchRobots = searchrobots
        f.Owner = Window.GetWindow(Me)
        f.StatusAddNew()
        f.ShowDialog()

        ' The dialog reports a save through Tag "OK"; any other Tag leaves the list untouched.
        ' After reloading, the last row is selected, which is the new record only when the current
        ' sort puts it last.
        If f.Tag = "OK" Then
            Load()
            LstSearchRobots.SelectedIndex = LstSearchRobots.Items.Count - 1
        End If


    End Sub

    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub

    ''' <summary>
    ''' Runs in order: a selection check, a rights check (which fetches), a second fetch for the
    ''' name shown in the confirmation, then Delete. On failure ErrorMessage is shown; on success
    ''' the list is reloaded.
    ''' </summary>
    Public Sub deleteItem()
        If IsItemSelected() = False Then Return

        If PossibleToDo() = False Then Exit Sub

        searchrobots.Fetch(GetSearchRobotsID())

        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " + searchrobots.Name + "?", _
           "Albatross Rss", Window.GetWindow(Me)) Then


            If searchrobots.Delete = False Then
                MsgBox(searchrobots.ErrorMessage)
            Else
                Load()
            End If

        End If

    End Sub

    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub
    ''' <summary>
    ''' Remembers the selected index before the dialog and reselects that same index after
    ''' reloading. If the edit changed the sort position, that index may now hold a different row.
    ''' </summary>
    Public Sub UptdateItem()
        Dim i As Integer
        If IsItemSelected() = False Then Return

        If PossibleToDo() = False Then Exit Sub
        i = LstSearchRobots.SelectedIndex
        Dim f As New ScrSearchRobotsDetail
        f.SearchRobots = searchrobots
        f.StatusUpdate(GetSearchRobotsID)
        f.Owner = Window.GetWindow(Me)
        f.ShowDialog()

        If f.Tag = "OK" Then
            Load()
            LstSearchRobots.SelectedIndex = i
        End If
    End Sub

#Region "Keyboard events"
    ''' <summary>
    ''' Modifiers must equal Control exactly, so Ctrl+Shift+U does not match. Ctrl+A uses the same
    ''' admin-or-CanAddFavorites rule that governs the add menus. Update and delete run their own
    ''' rights checks.
    ''' </summary>
    Private Sub CtrlSearchRobotsSelection_PreviewKeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.U Then
            UptdateItem()
        End If
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.A And (user.Administrator Or user.CanAddFavorites) Then
            AddNewITem()
        End If
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.D Then
            deleteItem()

        End If

        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.L Then
            RaiseEvent ClickEdit()

        End If
    End Sub


#End Region

    ''' <summary>
    ''' Enter in the search box confirms only when exactly one row is listed; with none or several,
    ''' nothing happens.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstSearchRobots.Items.Count = 1 Then
            LstSearchRobots.SelectedIndex = 0
            OkClick()
        End If
    End Sub


    Public Sub BlockMouseEnter(ByVal Gd As Guid)

    End Sub

    Public Sub treeitemMouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim trt As TreeViewItem
        trt = sender
        If trt IsNot Nothing Then
            Dim bls As Boolean = Not trt.Tag = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Records blockGuid and raises ClickItem directly, without setting SearchRobotsID or ReturnOk
    ''' as OkClick does.
    ''' </summary>
    Public Sub stpClicl(ByVal T As Guid)
        blockGuid = T
        RaiseEvent ClickItem(T)

    End Sub


    ''' <summary>
    ''' Only makes the search box and the list visible; Tp is not used.
    ''' </summary>
    Public Function setview(ByVal Tp As viewLayout)
        SearchAlfabet.Visibility = Visibility.Visible
        LstSearchRobots.Visibility = Visibility.Visible
        SelectionView = viewLayout.Alfabet
    End Function

    Private Sub RmAddNew_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RmAddNew.Click
        AddNewITem()
    End Sub

    Private Sub RmUpdate_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RmUpdate.Click
        UptdateItem()
    End Sub

    Private Sub RmDelete_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RmDelete.Click
        deleteItem()
    End Sub

    Private Sub Rmatagrid_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub RmHid_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RmHid.Click
        setHide()
    End Sub


    ''' <summary>
    ''' Syncs the context-menu check mark with options.HidePanels whenever the menu's visibility
    ''' changes.
    ''' </summary>
    Private Sub cm_IsVisibleChanged(sender As System.Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles cm.IsVisibleChanged
        If options.HidePanels = True Then
            RmHid.IsChecked = True
        Else
            RmHid.IsChecked = False
        End If
    End Sub

    ''' <summary>
    ''' Flips options.HidePanels; the check mark picks up the new value the next time the menu's
    ''' visibility changes.
    ''' </summary>
    Public Sub setHide()
        If options.HidePanels = True Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If

    End Sub

    ''' <summary>
    ''' Clicking the corner image reruns Load, rebuilding the list in the stored layout and
    ''' reapplying the rights-based visibility.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub

    Public Sub Refresh() Implements Interfaces.ISelection.Refresh

    End Sub


    ''' <summary>
    ''' Flips OneLineLayout, updates the button, then reloads in the current layout: Condensed goes
    ''' to the grouped loader, anything else to the flat one.
    ''' </summary>
    Private Sub hpLineLayout_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles hpLineLayout.Click
        If options.OneLineLayout = True Then
            options.OneLineLayout = False
        Else
            options.OneLineLayout = True
        End If
        handlesHp(hpLineLayout)
        openSelection()
        If options.ViewSearchRobots = EnuViewType.Condensed Then
            loadAlfabet2()
        Else
            loadAlfabet()
        End If

    End Sub

    ''' <summary>
    ''' Each loader already records its own view type in options; the assignment and handlesHpGroup
    ''' afterwards keep the toggle button in step with that value.
    ''' </summary>
    Private Sub hpGroupStyle_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles hpGroupStyle.Click
        If options.ViewSearchRobots = EnuViewType.Alfabet Then
            loadAlfabet2()
            options.ViewSearchRobots = EnuViewType.Condensed
        Else
            loadAlfabet()
            options.ViewSearchRobots = EnuViewType.Alfabet
        End If
        handlesHpGroup(hpGroupStyle, options.ViewSearchRobots)
    End Sub


    ''' <summary>
    ''' Gives the list a 200-unit minimum height and a one-unit border.
    ''' </summary>
    Public Function LayoutSelectionScreen()
        LstSearchRobots.MinHeight = 200
        LstSearchRobots.BorderThickness = New Thickness(1)
    End Function


End Class
