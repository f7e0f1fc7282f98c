' A selection panel that lists map records from `Crm.ClsMap` and reports the chosen record's GUID
' to its host through the `ISelection` events. `Load` fills `LstMap` either as a flat list ordered
' by Sequence or as a view grouped by group name, based on `options.ViewMap`, and shows edit
' controls according to the user's rights. Add, update and delete open a modal `ScrMapDetail` that
' shares this control's `map` instance, then reload the list. Typing in the search box replaces
' the list with a Name filter joined to `ExtraFilter`. `PossibleToDo` and `deleteItem` load the
' selected record into that same shared `map` before acting.
Imports Interfaces
Imports APControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input

Partial Public Class CtrlMapSelection
    Implements ISelection

    Public SelectionView As viewLayout
    Public map As New Crm.ClsMap

    Public Enum viewLayout
        Alfabet = 0
        Tree = 1
        Block = 2
    End Enum
    ''' <summary>
    ''' Replaces the map with a new instance, dropping any fetched record; the connection string is
    ''' passed to the new one.
    ''' </summary>
    Public Sub Unload()
        map = New Crm.ClsMap()
        map.ConnectionStringDatabase = _connectionstring
    End Sub

    Public Sub itemMouseOver(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

    End Sub

    ''' <summary>
    ''' Releasing the left button over the list counts as choosing the selected row, so a single
    ''' click raises `ClickItem` with no separate OK step.
    ''' </summary>
    Private Sub LstMap_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstMap.MouseUp
        If e.ChangedButton = System.Windows.Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub
    Private Sub LstMap_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstMap.SelectionChanged


    End Sub

    Private _connectionstring As String
    ''' <summary>
    ''' The value is kept for `Unload`, which builds a fresh map, and is also pushed straight into
    ''' the current map so its next query uses it.
    ''' </summary>
    Public Property ConnectionString() As Object Implements ISelection.ConnectionString
        Get
            Return _connectionstring
        End Get
        Set(value As Object)
            _connectionstring = value
            map.ConnectionStringDatabase = value


        End Set
    End Property


    Public Sub New()

        InitializeComponent()
    End Sub
    Private _IsLoading As Boolean
    Private dvw As DataView
    ''' <summary>
    ''' The loader is chosen from the stored `options.ViewMap`: 0 gives the flat list and any other
    ''' value gives the grouped view. Administrators get the edit image, the extended footer and all
    ''' record menus. Other users go through `GridEditInvisible`, where the menus depend on
    ''' `CanAddFavorites`. `_IsLoading` is True only while this runs.
    ''' </summary>
    Public Sub Load() Implements Interfaces.ISelection.Load
        _IsLoading = True
        If options.ViewMap = 0 Then
            loadAlfabet()
        Else
            loadAlfabet2()
        End If

        Connection.handlesHp(hpLineLayout)
        If Not user.Administrator Then
            imgEdit.Visibility = Windows.Visibility.Hidden
            GridEditInvisible()
        Else
            imgEdit.Visibility = Windows.Visibility.Visible
        End If
        If Not user.Administrator Then
            GridEditInvisible()
        Else
            SptExtendedEditFooter.Visibility = Windows.Visibility.Visible
            BrdExtendedEditFooter.Visibility = Windows.Visibility.Visible
            visiblemenus(Windows.Visibility.Visible)
        End If
        LstMap.IsTabStop = False
        SetFocusText()
        _IsLoading = False
    End Sub
    ''' <summary>
    ''' Hides the footer and collapses the data-grid menu item. Add, update and delete stay visible
    ''' only for users who may add favorites.
    ''' </summary>
    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        Rmatagrid.Visibility = Windows.Visibility.Collapsed
        If Not user.CanAddFavorites Then
            visiblemenus(Windows.Visibility.Collapsed)
        Else
            visiblemenus(Windows.Visibility.Visible)
        End If
    End Sub
    Public Sub visiblemenus(ByVal vis As Visibility)
        imgAddNew.Visibility = vis
        imgDelete.Visibility = vis
        imgUpdate.Visibility = vis
        RmAddNew.Visibility = vis
        RmUpdate.Visibility = vis
        RmDelete.Visibility = vis
    End Sub
    Public Property UniqueIdentifier As System.Guid Implements Interfaces.ISelection.UniqueIdentifier


    Dim _NoHidden As Boolean
    ''' <summary>
    ''' When True, `ExtraFilter` gains a `Hidden = False` clause, so rows marked hidden are left out
    ''' of every list query.
    ''' </summary>
    Public Property Hidden As Boolean Implements ISelection.Hidden
        Get
            Return _NoHidden
        End Get
        Set(value As Boolean)
            _NoHidden = value
        End Set
    End Property
    Dim _ExtraFilter As String = ""
    ''' <summary>
    ''' Example: with Hidden True, an empty filter yields " Hidden = False", and "X = 1" yields "X =
    ''' 1 and Hidden = False". With Hidden False, the stored text is returned unchanged.
    ''' </summary>
    Public Property ExtraFilter As String Implements ISelection.ExtraFilter

        Get
            If Hidden Then
                If _ExtraFilter = "" Then
                    Return " Hidden = False"
                Else
                    Return _ExtraFilter & " and Hidden = False"
                End If
            End If
            Return _ExtraFilter
        End Get
        Set(value As String)
            _ExtraFilter = value
        End Set
    End Property
    ''' <summary>
    ''' Builds the grouped view. Rows are grouped by `GroupsGroupName`, with groups in ascending
    ''' name order and rows inside each group ordered by Sequence. The sort and group descriptions
    ''' are added to the default collection view of the fetched DataView, and that view, not the raw
    ''' DataView, is bound to the list.
    ''' </summary>
    Public Function loadAlfabet2()
        options.ViewMap = 1
        Connection.handlesHpGroup(hpGroupStyle, 1)

        dvw = map.GetListMap(ExtraFilter)

        Dim vw As System.ComponentModel.ICollectionView = _
       CollectionViewSource.GetDefaultView(dvw)

        vw.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
        vw.SortDescriptions.Add(New System.ComponentModel.SortDescription("GroupsGroupName", System.ComponentModel.ListSortDirection.Ascending))
        vw.SortDescriptions.Add(New System.ComponentModel.SortDescription("Sequence", System.ComponentModel.ListSortDirection.Ascending))

        LstMap.DataContext = vw
        setview(viewLayout.Alfabet)

    End Function
    ''' <summary>
    ''' Builds the flat view ordered by Sequence and clears `blockGuid`.
    ''' </summary>
    Public Function loadAlfabet()
        options.ViewMap = 0

        Connection.handlesHpGroup(hpGroupStyle, 0)
        blockGuid = Guid.Empty

        dvw = map.GetListMap(ExtraFilter)
        dvw.Sort = "Sequence"
        LstMap.DataContext = dvw
        Dim dvwGroup As DataView = map.GetGroupName(Hidden)

        ' The group-style toggle is enabled only when the group query returns at least two rows,
        ' because grouping a single group would change nothing.
        If dvwGroup.Count > 1 Then
            hpGroupStyle.IsEnabled = True
        Else
            hpGroupStyle.IsEnabled = False
        End If

        setview(viewLayout.Alfabet)
    End Function

    ''' <summary>
    ''' Administrators may always proceed. Other users may proceed only on a record they own that is
    ''' also marked private. This check loads the selected record into the shared `map`, which
    ''' `deleteItem` and `UptdateItem` then rely on.
    ''' </summary>
    Public Function PossibleToDo() As Boolean
        If user.Administrator = True Then Return True
        map.Fetch(GetMapID)
        If map.UserID = user.UserID And map.PrivateItem = True Then Return True
        clsMessageBox.MessageBoxOK("You don't have the user rights to edit or delete this record", "Albatross Rss", Window.GetWindow(Me))
        Return False
    End Function

    Public Sub SetVisibility(VisState As System.Windows.Visibility) Implements Interfaces.ISelection.SetVisibility
        Visibility = VisState
    End Sub
    Public Sub SetFocusText() Implements Interfaces.ISelection.SetFocusText

        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub
    Public Event ClickItem(ByVal value As Guid) Implements Interfaces.ISelection.ClickItem
    Public Event ClickItemLong(ByVal value As Guid) Implements Interfaces.ISelection.ClickItemLong
    Public Event ClickEdit() Implements Interfaces.ISelection.ClickEdit
    Public Event ClickClose() Implements Interfaces.ISelection.ClickClose


    Public Event ClickItemUrl(ByVal value As String) Implements Interfaces.ISelection.ClickItemUrl
    Public Event ClickItemListUrl(ByVal value As List(Of String)) Implements Interfaces.ISelection.ClickItemListUrl


    Public Function IsItemSelected() As Boolean Implements Interfaces.ISelection.IsItemSelected
        If LstMap.SelectedIndex <> -1 Then Return True
        Return False

    End Function
    ''' <summary>
    ''' The MapID column is converted by `ClsGuid.ToGuid` and wrapped in a new Guid. With no
    ''' selection, returning Nothing from a Guid function yields `Guid.Empty`.
    ''' </summary>
    Public Function GetMapID() As Guid
        If LstMap.SelectedIndex <> -1 Then
            Dim drw As DataRowView = LstMap.SelectedItem
            Return New Guid(crm.ClsGuid.ToGuid(drw("MapID")))
        Else
            Return Nothing

        End If
    End Function

    ''' <summary>
    ''' Does nothing when no row is selected. Otherwise it stores the id in `MapID`, raises
    ''' `ClickItem` with it, and sets `ReturnOk` so the host can tell a choice was made.
    ''' </summary>
    Public Sub OkClick()
        If Not LstMap.SelectedIndex = -1 Then
            MapID = GetMapID()
            RaiseEvent ClickItem(MapID)
            ReturnOk = True
        End If
    End Sub
    Dim _ReturnOk As Boolean
    Public Property ReturnOk As Boolean Implements ISelection.ReturnOk
        Get
            Return _ReturnOk
        End Get
        Set(value As Boolean)
            _ReturnOk = value
        End Set
    End Property

    Dim _mapid As Guid = Nothing
    Property MapID As Guid
        Get
            Return _mapid
        End Get
        Set(value As Guid)
            _mapid = value
        End Set
    End Property

    ''' <summary>
    ''' Runs on each search-text change and always switches to the flat view. Single quotes are
    ''' doubled so the text stays inside the LIKE literal: typing it's gives "Name like '%it''s%'".
    ''' When `ExtraFilter` is non-empty, including the case where only the Hidden rule applies, it
    ''' is joined with "and". Results are sorted by Name rather than Sequence.
    ''' </summary>
    Private Sub Alfabetsearch(txt As String) Handles SearchAlfabet.searchChanged
        options.ViewMap = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)

        If Not ExtraFilter = "" Then
            dvw = map.GetListMap("Name like '%" & Replace(txt, "'", "''") & "%' and " & ExtraFilter)
        Else
            dvw = map.GetListMap("Name like '%" & Replace(txt, "'", "''") & "%'")
        End If
        dvw.Sort = "Name"

        LstMap.DataContext = dvw
    End Sub
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        ' Reloads the flat list without any name filter, ordered by Name.
        _IsLoading = True
        options.ViewMap = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)

        ' ExtraFilter, including the Hidden rule, is applied
        ' here.
        dvw = map.GetListMap(ExtraFilter)
        dvw.Sort = "Name"
        LstMap.DataContext = dvw
        _IsLoading = False
    End Sub
    Private Sub hpEditForm_Close(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown

        RaiseEvent ClickClose()
    End Sub


    ''' <summary>
    ''' Uses the Preview event, so a left press anywhere on the footer raises `ClickEdit` before any
    ''' child element handles the press.
    ''' </summary>
    Private Sub SptExtendedEdit1_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    Public Sub openSelection()
    End Sub


    Private Sub CtrlMapSelection_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetFocusText()
    End Sub
    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub

    ''' <summary>
    ''' The new record starts in the default group from `ClsGroups`. The dialog edits the same `map`
    ''' object this control holds, with its connection string refreshed first. A Tag of "OK" means
    ''' the dialog saved, so the list is reloaded and its last row selected.
    ''' </summary>
    Public Sub AddNewITem()
        Dim scr As New ScrMapDetail
        Dim ClsG As New Crm.ClsGroups
        scr.DefaulValues.Add("GroupID", ClsG.GetDefaultID)
        map.ConnectionStringDatabase = Me.ConnectionString
        scr.Map = map
        scr.Owner = System.Windows.Window.GetWindow(Me)

        scr.StatusAddNew()
        scr.ShowDialog()

        If scr.Tag = "OK" Then
            Load()
            LstMap.SelectedIndex = LstMap.Items.Count - 1
        End If
    End Sub
    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub
    ''' <summary>
    ''' Checks run in order: a row must be selected, then the user's rights are checked, then the
    ''' record is fetched so its Name can appear in the confirmation. A failed delete shows
    ''' `map.ErrorMessage` and leaves the list as it was. A successful delete reloads the list.
    ''' </summary>
    Public Sub deleteItem()

        If Not IsItemSelected() Then Exit Sub

        If Not PossibleToDo() Then Exit Sub
        map.Fetch(GetMapID)


        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & map.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then
            If Not map.Delete() Then
                MsgBox(map.ErrorMessage)
            Else
                Load()
            End If
        End If

    End Sub
    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub
    ''' <summary>
    ''' The selected index is saved before the dialog opens, because `Load` rebinds the list and
    ''' would otherwise lose the selection. After a saved edit, the same index is selected again.
    ''' </summary>
    Public Sub UptdateItem()
        If Not IsItemSelected() Then Exit Sub
        If Not PossibleToDo() Then Exit Sub
        Dim sel As Integer = LstMap.SelectedIndex

        Dim scr As New ScrMapDetail
        scr.Map = map
        scr.StatusUpdate(GetMapID)
        scr.Owner = System.Windows.Window.GetWindow(Me)

        scr.ShowDialog()

        If scr.Tag = "OK" Then
            Load()
            LstMap.SelectedIndex = sel
        End If


    End Sub
    ''' <summary>
    ''' The modifier test is an exact match, so Ctrl+Shift+U and similar combinations do nothing
    ''' here. Only Ctrl+A is gated by rights at this point. Update and delete apply their own check
    ''' through `PossibleToDo`.
    ''' </summary>
    Private Sub CtrlMapSelection_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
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
    ''' <summary>
    ''' Enter in the search box chooses a row only when the filter has narrowed the list to exactly
    ''' one row. With zero rows or several rows, nothing happens.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick

        If LstMap.Items.Count = 1 Then

            LstMap.SelectedIndex = 0
            OkClick()

        End If

    End Sub
    Public Sub BlockMouseEnter(ByVal Gd As Guid)
    End Sub
    Sub treeitemMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim lstviewitem As TreeViewItem = CType(sender, TreeViewItem)
        If Not lstviewitem Is Nothing Then
            If Not lstviewitem.Tag = Nothing Then
            End If
        End If

    End Sub
    Dim blockGuid As Guid
    ''' <summary>
    ''' Records the GUID and raises `ClickItem` directly, without using the list selection, `MapID`
    ''' or `ReturnOk`.
    ''' </summary>
    Public Sub stpClicl(ByVal T As Guid)

        blockGuid = T
        RaiseEvent ClickItem(T)
    End Sub


    ''' <summary>
    ''' Makes both the search box and the list visible and records Alfabet as the current layout.
    ''' </summary>
    Public Function setview(ByVal Tp As viewLayout)
        SearchAlfabet.Visibility = Windows.Visibility.Visible

        LstMap.Visibility = Windows.Visibility.Visible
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
    ''' Whenever the context menu's visibility changes, the hide-panels check mark is
    ''' re-synchronized from `options.HidePanels`, so it reflects changes made elsewhere.
    ''' </summary>
    Private Sub cm_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cm.IsVisibleChanged
        If options.HidePanels Then
            RmHid.IsChecked = True
        Else
            RmHid.IsChecked = False
        End If

    End Sub
    Public Sub setHide()
        ' Flips the shared `HidePanels` option.
        If options.HidePanels Then options.HidePanels = False Else options.HidePanels = True
    End Sub

    ''' <summary>
    ''' Clicking the corner image runs a full `Load`, which refetches the list and reapplies the
    ''' rights-based visibility.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub
    Public Sub Refresh() Implements Interfaces.ISelection.Refresh

    End Sub

    ''' <summary>
    ''' Flips the one-line layout option, refreshes the button's appearance, and rebuilds whichever
    ''' view `ViewMap` currently names.
    ''' </summary>
    Private Sub hpLineLayout_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpLineLayout.Click
        If options.OneLineLayout Then
            options.OneLineLayout = False
        Else
            options.OneLineLayout = True
        End If
        Connection.handlesHp(hpLineLayout)
        openSelection()
        If options.ViewMap = 1 Then
            loadAlfabet2()
        Else
            loadAlfabet()
        End If
    End Sub

    ''' <summary>
    ''' Switches to the other view. Each loader already writes `options.ViewMap`, and the assignment
    ''' after it sets the same value before the button style is refreshed.
    ''' </summary>
    Private Sub hpGroupStyle_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpGroupStyle.Click
        If options.ViewMap = 0 Then
            loadAlfabet2()
            options.ViewMap = 1
        Else
            loadAlfabet()
            options.ViewMap = 0
        End If
        Connection.handlesHpGroup(hpGroupStyle, options.ViewMap)
    End Sub

    ''' <summary>
    ''' Gives the list a minimum height of 200 and a one-unit border.
    ''' </summary>
    Public Function LayoutSelectionScreen()

        LstMap.MinHeight = 200
        LstMap.BorderThickness = New Thickness(1)

    End Function

End Class
