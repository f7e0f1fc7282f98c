' Lets the user pick a favorite from a list built from ClsFavorites and reports the choice to the
' host through the ISelection events. Load picks the flat list (sorted by Sequence) or the grouped
' list (grouped by GroupsGroupName) from options.ViewFavorites, then shows or hides the edit
' footer and menus based on the user's rights. The search box, the layout buttons and the add,
' update and delete commands all rebuild the shared DataView dvw and rebind it to LstFavorites.
' Add and update open ScrFavoritesDetail on the shared favorites object, and delete acts on that
' object directly, and each of them calls Load again after it succeeds.
Imports Crm
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Partial Public Class CtrlFavoritesSelection
    Implements Interfaces.ISelection

    Public Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum
    ''' <summary>
    ''' setview sets this to Alfabet in every case, so it never holds Tree or Block.
    ''' </summary>
    Public SelectionView As viewLayout
    Public favorites As New ClsFavorites
    Private _connectionstring As String
    ''' <summary>
    ''' Set to True only while Load and the alphabetic reload rebind the list.
    ''' </summary>
    Private _IsLoading As Boolean
    ''' <summary>
    ''' Holds the DataView that is bound to LstFavorites right now. Each loader and search replaces
    ''' it.
    ''' </summary>
    Private dvw As DataView
    ''' <summary>
    ''' Swaps in a fresh ClsFavorites and copies over the stored connection string, so any record
    ''' fetched earlier is dropped.
    ''' </summary>
    Public Sub Unload()
        favorites = New ClsFavorites
        favorites.ConnectionStringDatabase = _connectionstring
    End Sub

    Public Sub itemMouseOver(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

    End Sub

    Private Sub LstFavorites_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstFavorites.MouseUp
        ' Only a left-button release opens the selected item. Right-clicks leave the selection as
        ' it is.
        If e.ChangedButton = Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub

    Private Sub LstFavorites_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstFavorites.SelectionChanged

    End Sub
    Public Property ConnectionString() Implements Interfaces.ISelection.ConnectionString

        Get
            Return _connectionstring
        End Get
        Set(ByVal value)
            ' The value is also passed to the current favorites object. A later Unload passes it
            ' to the new instance.
            _connectionstring = value
            favorites.ConnectionStringDatabase = value
        End Set
    End Property
    Public Sub New()
        ' Dit aanroep is vereist door designer.
        InitializeComponent()

        ' Voeg eventuele initialisatie na de InitializeComponent() aanroep toe.

    End Sub
    Public Sub Load() Implements Interfaces.ISelection.Load
        ' The loader is chosen from the stored mode: 0 gives the flat list and any other value
        ' gives the grouped list.
        _IsLoading = True
        If options.ViewFavorites = 0 Then
            loadAlfabet()
        Else
            loadAlfabet2()
        End If
        handlesHp(hpLineLayout)
        ' Non-administrators lose the edit image. GridEditInvisible then decides whether they keep
        ' the add, update and delete menus.
        If user.Administrator = False Then
            imgEdit.Visibility = Windows.Visibility.Collapsed
            GridEditInvisible()
        Else
            imgEdit.Visibility = Windows.Visibility.Visible
        End If

        If user.Administrator = False Then
            GridEditInvisible()
        Else
            SptExtendedEditFooter.Visibility = Windows.Visibility.Visible
            BrdExtendedEditFooter.Visibility = Windows.Visibility.Visible
            visiblemenus(Windows.Visibility.Visible)
        End If
        LstFavorites.IsTabStop = False

        SetFocusText()
        _IsLoading = False
    End Sub
    ''' <summary>
    ''' Hides the extended edit footer and the data-grid menu item. The add, update and delete
    ''' entries stay visible only for users with CanAddFavorites.
    ''' </summary>
    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        Rmatagrid.Visibility = Windows.Visibility.Hidden
        If Not user.CanAddFavorites Then

            visiblemenus(Windows.Visibility.Collapsed)
        Else
            visiblemenus(Windows.Visibility.Visible)

        End If


    End Sub
    Public Sub visiblemenus(ByVal vis As System.Windows.Visibility)
        imgAddNew.Visibility = vis
        imgDelete.Visibility = vis
        imgUpdate.Visibility = vis
        RmAddNew.Visibility = vis
        RmUpdate.Visibility = vis
        RmDelete.Visibility = vis
    End Sub
    Private _UniqueIdentifier As Guid
    Public Property UniqueIdentifier() As Guid Implements Interfaces.ISelection.UniqueIdentifier
        Get
            Return _UniqueIdentifier

        End Get
        Set(ByVal value As Guid)
            _UniqueIdentifier = value


        End Set
    End Property

    Private _NoHidden As Boolean
    Public Property Hidden() As Boolean Implements Interfaces.ISelection.Hidden
        Get
            Return _NoHidden
        End Get
        Set(ByVal value As Boolean)
            _NoHidden = value

        End Set
    End Property
    Private _ExtraFilter As String = ""
    Public Property ExtraFilter() As String Implements Interfaces.ISelection.ExtraFilter
        Get
            ' Hidden adds a clause to the filter. With _ExtraFilter empty it returns " Hidden =
            ' False". With _ExtraFilter "X" it returns "X and Hidden = False". When Hidden is
            ' False the stored text is returned unchanged.
            If Hidden Then
                If _ExtraFilter = "" Then
                    Return " Hidden = False"
                Else
                    Return _ExtraFilter & " and Hidden = False"
                End If
            Else
                Return _ExtraFilter
            End If

        End Get
        Set(ByVal Value As String)
            _ExtraFilter = Value
        End Set
    End Property
    ''' <summary>
    ''' Grouped mode. The default collection view of the DataView groups rows by GroupsGroupName,
    ''' sorts the groups in ascending order, and then sorts by Sequence inside each group.
    ''' </summary>
    Public Function loadAlfabet2()
        options.ViewFavorites = 1
        handlesHpGroup(hpGroupStyle, 1)
        dvw = favorites.GetListFavorites(ExtraFilter)
        Dim view As ComponentModel.ICollectionView = CollectionViewSource.GetDefaultView(dvw)
        view.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
        view.SortDescriptions.Add(New System.ComponentModel.SortDescription("GroupsGroupName", System.ComponentModel.ListSortDirection.Ascending))
        view.SortDescriptions.Add(New System.ComponentModel.SortDescription("Sequence", System.ComponentModel.ListSortDirection.Ascending))
        ' The view, not the raw DataView, is bound, so the grouping and sort descriptions take
        ' effect in the list.
        LstFavorites.DataContext = view
        setview(viewLayout.Alfabet)
    End Function
    ''' <summary>
    ''' Flat mode. Rows are bound directly, sorted by Sequence, and the block selection is cleared.
    ''' </summary>
    Public Function loadAlfabet()


        options.ViewFavorites = 0
        handlesHpGroup(hpGroupStyle, 0)
        blockGuid = Guid.Empty


        dvw = favorites.GetListFavorites(ExtraFilter)

        dvw.Sort = "Sequence"
        LstFavorites.DataContext = dvw
        Dim dv As DataView = favorites.GetGroupName(Hidden)
        ' The group-style toggle is enabled only when GetGroupName returns at least two rows. With
        ' one group, grouping would show a single header, so the toggle is disabled.
        If dv.Count > 1 Then
            hpGroupStyle.IsEnabled = True
        Else
            hpGroupStyle.IsEnabled = False

        End If
        setview(viewLayout.Alfabet)

    End Function
    ''' <summary>
    ''' Administrators may always edit. Anyone else may edit only a private favorite they own. The
    ''' Fetch loads the selected record into the shared favorites object as a side effect.
    ''' </summary>
    Public Function PossibleToDo() As Boolean
        If user.Administrator Then Return True
        favorites.Fetch(GetFavoriteID)
        If favorites.UserID = user.UserID And favorites.PrivateItem Then
            Return True
        End If
        APControls.clsMessageBox.MessageBoxOK("You don't have the user rights to edit or delete this record", "Albatross Rss", Window.GetWindow(Me))
        Return False
    End Function

    Public Sub SetVisibility(ByVal VisState As Windows.Visibility) Implements Interfaces.ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub
    Public Sub SetFocusText() Implements Interfaces.ISelection.SetFocusText
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub
    Public Event ClickItem(ByVal XFavoriteID As Guid) Implements Interfaces.ISelection.ClickItem
    Public Event ClickItemLong(ByVal XFavoriteID As Guid) Implements Interfaces.ISelection.ClickItemLong
    Public Event ClickEdit() Implements Interfaces.ISelection.ClickEdit
    Public Event ClickClose() Implements Interfaces.ISelection.ClickClose
    Public Event ClickItemUrl(ByVal Url As String) Implements Interfaces.ISelection.ClickItemUrl
    Public Event ClickItemListUrl(ByVal Urls As List(Of String)) Implements Interfaces.ISelection.ClickItemListUrl
    Public Function IsItemSelected() As Boolean Implements Interfaces.ISelection.IsItemSelected
        If LstFavorites.SelectedIndex <> -1 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' With nothing selected the function ends without a Return, so it yields Guid.Empty.
    ''' </summary>
    Public Function GetFavoriteID() As System.Guid
        If LstFavorites.SelectedIndex <> -1 Then
            Dim rwv As DataRowView = CType(LstFavorites.SelectedItem, DataRowView)
            ' The FavoriteID column is converted through ClsGuid.ToGuid before the Guid is built,
            ' so the column does not have to hold a Guid already.
            Dim A As New System.Guid(ClsGuid.ToGuid(rwv.Item("FavoriteID")))
            Return A
        End If
    End Function
    Public Sub OkClick()
        ' With no selection nothing is raised and ReturnOk keeps its previous value.
        If LstFavorites.SelectedIndex <> -1 Then
            FavoriteID = GetFavoriteID()
            RaiseEvent ClickItem(FavoriteID)
            ReturnOk = True
        End If

    End Sub
    Public Property ReturnOk() As Boolean Implements Interfaces.ISelection.ReturnOk
        Get
            Return _ReturnOk
        End Get
        Set(ByVal Value As Boolean)
            _ReturnOk = Value
        End Set
    End Property
    Private _ReturnOk As Boolean
    Public Property FavoriteID() As System.Guid
        Get
            Return _favoriteid
        End Get
        Set(ByVal Value As System.Guid)
            _favoriteid = Value
        End Set
    End Property
    Private _favoriteid As System.Guid = Nothing

    ''' <summary>
    ''' Searching always switches to flat mode and sorts by Name instead of Sequence.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged

        options.ViewFavorites = 0
        handlesHpGroup(hpGroupStyle, 0)
        ' Single quotes are doubled so the text stays inside the quoted literal of the row filter.
        ' For example, it's becomes it''s.
        Dim searchText As String = Replace(txt, "'", "''")
        ' The name condition is joined with ExtraFilter by "and", so the hidden rule still applies
        ' while searching.
        If ExtraFilter <> "" Then
            dvw = favorites.GetListFavorites("Name like '%" & searchText & "%' and " & ExtraFilter)
        Else
            dvw = favorites.GetListFavorites("Name like '%" & searchText & "%'")
        End If
        dvw.Sort = "Name"

        LstFavorites.DataContext = dvw
    End Sub
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick

        _IsLoading = True
        options.ViewFavorites = 0
        handlesHpGroup(hpGroupStyle, 0)
        ' This path uses ExtraFilter, so the hidden rule is applied to this list as well.
        dvw = favorites.GetListFavorites(ExtraFilter)
        dvw.Sort = "Name"

        LstFavorites.DataContext = dvw
        _IsLoading = False


    End Sub
    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub

    Private Sub SptExtendedEdit1_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub
    Public Sub openSelection()

    End Sub


    Private Sub CtrlFavoritesSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetFocusText()
    End Sub

    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub
    ''' <summary>
    ''' The dialog works on the shared favorites object, so its connection string is refreshed
    ''' first. A new record starts in the group returned by ClsGroups.GetDefaultID.
    ''' </summary>
    Public Sub AddNewITem()
        Dim frm As New ScrFavoritesDetail
        Dim groups As New ClsGroups
        frm.DefaulValues.Add("GroupID", groups.GetDefaultID())
        favorites.ConnectionStringDatabase = ConnectionString
        frm.Favorites = favorites
        frm.Owner = Window.GetWindow(Me)
        frm.StatusAddNew()
        frm.ShowDialog()
        ' The dialog signals success by setting its Tag to "OK". On success the list is reloaded
        ' and the last row of the new list is selected.
        If frm.Tag = "OK" Then
            Load()
            LstFavorites.SelectedIndex = LstFavorites.Items.Count - 1
        End If
    End Sub
    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub
    Public Sub deleteItem()
        If Not IsItemSelected() Then Exit Sub
        If Not PossibleToDo() Then Exit Sub
        ' The record is fetched here so that its name can appear in the confirmation prompt. On a
        ' failed delete the error is shown and the list is not reloaded.
        favorites.Fetch(GetFavoriteID)
        If APControls.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & favorites.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then
            If Not favorites.Delete Then
                MsgBox(favorites.ErrorMessage, MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            Load()
        End If
    End Sub
    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub
    Public Sub UptdateItem()
        If Not IsItemSelected() Then Exit Sub
        If Not PossibleToDo() Then Exit Sub
        Dim frm As ScrFavoritesDetail
        ' The index is saved before the dialog opens and set again after the reload. The selection
        ' is restored by position, not by ID, so a change in sort order can leave a different row
        ' selected.
        Dim index As Integer = LstFavorites.SelectedIndex
        frm = New ScrFavoritesDetail
        frm.Favorites = favorites
        frm.StatusUpdate(GetFavoriteID)
        frm.Owner = Window.GetWindow(Me)
        frm.ShowDialog()
        If frm.Tag = "OK" Then
            Load()
            LstFavorites.SelectedIndex = index
        End If
    End Sub

    Private Sub CtrlFavoritesSelection_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        ' Each shortcut checks that Modifiers equals Control exactly, so Ctrl+Shift combinations
        ' do not match. Ctrl+A is also limited to administrators or users with CanAddFavorites.
        ' Ctrl+U and Ctrl+D depend on the rights check inside the method they call.
        If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Input.Key.U Then
            UptdateItem()
        End If
        If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Input.Key.A And (user.Administrator Or user.CanAddFavorites) Then
            AddNewITem()
        End If
        If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Input.Key.D Then
            deleteItem()
        End If
        If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Input.Key.L Then
            RaiseEvent ClickEdit()
        End If
    End Sub

    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        ' Enter in the search box opens an item only when the filter leaves exactly one row.
        If LstFavorites.Items.Count = 1 Then
            LstFavorites.SelectedIndex = 0
            OkClick()
        End If
    End Sub
    Public Sub BlockMouseEnter(ByVal Gd As Guid)

    End Sub

    Public Sub treeitemMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim a As TreeViewItem = CType(sender, TreeViewItem)
        If Not a Is Nothing Then
            If Not a.Tag = Nothing Then

            End If

        End If

    End Sub
    ''' <summary>
    ''' Cleared by loadAlfabet and set by stpClicl.
    ''' </summary>
    Dim blockGuid As Guid
    ''' <summary>
    ''' Raises ClickItem with the given Guid directly, without touching the list selection,
    ''' FavoriteID or ReturnOk.
    ''' </summary>
    Public Sub stpClicl(ByVal T As System.Guid)
        blockGuid = T
        RaiseEvent ClickItem(T)
    End Sub
    ''' <summary>
    ''' The Tp argument is ignored. The search box and the list are always shown and the layout is
    ''' always set to Alfabet.
    ''' </summary>
    Public Function setview(ByVal Tp As viewLayout)
        SearchAlfabet.Visibility = Visibility.Visible

        LstFavorites.Visibility = Visibility.Visible
        SelectionView = viewLayout.Alfabet
    End Function

    Private Sub RmAddNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmAddNew.Click
        AddNewITem()
    End Sub
    Private Sub RmUpdate_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmUpdate.Click
        UptdateItem()
    End Sub


    Private Sub RmDelete_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmDelete.Click
        deleteItem()
    End Sub

    Private Sub Rmatagrid_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub


    Private Sub RmHid_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmHid.Click
        setHide()
    End Sub

    ''' <summary>
    ''' Each time the context menu is shown or hidden, the check mark is synced with the stored
    ''' HidePanels option.
    ''' </summary>
    Private Sub cm_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cm.IsVisibleChanged
        If options.HidePanels = True Then
            RmHid.IsChecked = True
        Else
            RmHid.IsChecked = False
        End If
    End Sub
    ''' <summary>
    ''' Flips the stored HidePanels option. The menu check mark picks up the new value the next time
    ''' the menu's visibility changes.
    ''' </summary>
    Public Sub setHide()
        If options.HidePanels = True Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If
    End Sub

    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        ' Clicking the corner image reloads the list in the current mode and reapplies the
        ' rights-based visibility.
        Load()
    End Sub

    Public Sub Refresh() Implements Interfaces.ISelection.Refresh

    End Sub

    Private Sub hpLineLayout_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpLineLayout.Click
        ' Flips the one-line option, updates the button state, and then rebuilds the list in the
        ' current mode so the new layout is applied.
        If options.OneLineLayout = True Then
            options.oneLineLayout = False

        Else
            options.OneLineLayout = True
        End If
        handlesHp(hpLineLayout)
        openSelection()
        If options.ViewFavorites = 1 Then
            loadAlfabet2()

        Else
            loadAlfabet()

        End If
    End Sub

    Private Sub hpGroupStyle_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpGroupStyle.Click
        ' Switches between flat and grouped mode. Each loader already writes its own mode to
        ' options.ViewFavorites, so the assignment after it repeats the same value before the
        ' button state is updated.
        If options.ViewFavorites = 0 Then
            loadAlfabet2()
            options.ViewFavorites = 1
        Else
            loadAlfabet()
            options.ViewFavorites = 0
        End If
        handlesHpGroup(hpGroupStyle, options.ViewFavorites)

    End Sub
    Public Function LayoutSelectionScreen()
        ' Gives the list a minimum height of 200 and a one-unit border when the control is used as
        ' a standalone selection screen.
        LstFavorites.MinHeight = 200
        LstFavorites.BorderThickness = New Thickness(1)
    End Function

End Class
