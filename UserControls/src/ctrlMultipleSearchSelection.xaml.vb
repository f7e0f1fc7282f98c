' Shows multiple-search records from a DataView and lets the user pick one, raising ClickItem with
' that record's Guid. Load picks a flat list (loadAlfabet) or a grouped view (loadAlfabet2) from
' options.ViewMultipleSearch, then shows or hides the edit controls by the user's administrator
' flag and focuses the search box. The search-text and alphabet handlers rebuild the list through
' multiplesearch, combining a Name filter with ExtraFilter, which adds a Hidden clause when Hidden
' is set. ConnectionString should be assigned before Load, because its setter is what passes the
' connection to multiplesearch. The fields dvw and options.ViewMultipleSearch are shared by every
' loading path.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input

Partial Public Class CtrlMultipleSearchSelection
    Inherits UserControl
    Implements Interfaces.ISelection
    ''' <summary>
    ''' Assigned only in setview, and always the Alfabet value.
    ''' </summary>
    Public SelectionView As viewLayout

    ''' <summary>
    ''' Data source for every list and group query, and the receiver of ConnectionString.
    ''' </summary>
    Public multiplesearch As New Crm.ClsMultipleSearch()
    Private _connectionstring As String
    ''' <summary>
    ''' True while Load or the alphabet reset is running.
    ''' </summary>
    Private _IsLoading As Boolean
    ''' <summary>
    ''' The DataView currently bound to the list, replaced on each load or search.
    ''' </summary>
    Private dvw As DataView
    ''' <summary>
    ''' The new instance does not hold the earlier connection string, so ConnectionString has to be
    ''' set again before the next Load.
    ''' </summary>
    Public Sub Unload()
        multiplesearch = New Crm.ClsMultipleSearch
    End Sub
    Public Sub itemMouseOver(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
    End Sub
    ''' <summary>
    ''' Releasing the left button confirms the current selection; OkClick does nothing when no row
    ''' is selected.
    ''' </summary>
    Private Sub LstMultipleSearch_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstMultipleSearch.MouseUp
        If e.ChangedButton = Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub
    Private Sub LstMultipleSearch_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstMultipleSearch.SelectionChanged
    End Sub
    ''' <summary>
    ''' The setter keeps the value and also forwards it to multiplesearch, so assigning it is what
    ''' connects the queries.
    ''' </summary>
    Public Property ConnectionString() As Object Implements Interfaces.ISelection.ConnectionString
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As Object)
            _connectionstring = value
            multiplesearch.ConnectionStringDatabase = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' _IsLoading brackets the whole load, including the group-style choice, the admin check and
    ''' the focus move.
    ''' </summary>
    Public Sub Load() Implements Interfaces.ISelection.Load
        _IsLoading = True
        If options.ViewMultipleSearch = 0 Then
            loadAlfabet()
        Else
            loadAlfabet2()
        End If
        Connection.handlesHp(hpLineLayout)
        ' Non-administrators lose the edit image, the edit footer and the edit menu item.
        If user.Administrator = False Then
            imgEdit.Visibility = Windows.Visibility.Hidden
            GridEditInvisible()
        Else
            imgEdit.Visibility = Windows.Visibility.Visible
        End If
        ' Keeps Tab navigation out of the list so keyboard input stays in the search box.
        LstMultipleSearch.IsTabStop = False
        SetFocusText()
        _IsLoading = False
    End Sub
    Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        Rmatagrid.Visibility = Windows.Visibility.Collapsed
    End Sub
    Public Sub visiblemenus(ByVal vis As Windows.Visibility)
    End Sub
    Public Property UniqueIdentifier As Guid Implements Interfaces.ISelection.UniqueIdentifier


    Private _NoHidden As Boolean
    ''' <summary>
    ''' When True, ExtraFilter adds a clause that excludes hidden rows.
    ''' </summary>
    Public Property Hidden As Boolean Implements Interfaces.ISelection.Hidden
        Get
            Return _NoHidden
        End Get
        Set(ByVal value As Boolean)
            _NoHidden = value
        End Set
    End Property

    Private _ExtraFilter As String = ""
    ''' <summary>
    ''' Example: _ExtraFilter "Type = 2" with Hidden True gives "Type = 2 and Hidden = False". An
    ''' empty _ExtraFilter with Hidden True gives " Hidden = False", with a leading space.
    ''' </summary>
    Public Property ExtraFilter As String Implements Interfaces.ISelection.ExtraFilter
        Get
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
        Set(ByVal value As String)
            _ExtraFilter = value

        End Set
    End Property
    ''' <summary>
    ''' Grouped mode: wraps dvw in its default collection view, groups rows by GroupsGroupName and
    ''' sorts by group name, then by Sequence inside each group.
    ''' </summary>
    Public Function loadAlfabet2()
        options.ViewMultipleSearch = 1
        Connection.handlesHpGroup(hpGroupStyle, 1)
        dvw = multiplesearch.GetListMultipleSearch(ExtraFilter)

        Dim _PolicyView As ICollectionView = CollectionViewSource.GetDefaultView(dvw)
        _PolicyView.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
        _PolicyView.SortDescriptions.Add(New System.ComponentModel.SortDescription("GroupsGroupName", System.ComponentModel.ListSortDirection.Ascending))
        _PolicyView.SortDescriptions.Add(New System.ComponentModel.SortDescription("Sequence", System.ComponentModel.ListSortDirection.Ascending))
        LstMultipleSearch.DataContext = _PolicyView
        setview(viewLayout.Alfabet)

    End Function
    Private _multipesearchid As Guid = New Guid
    ''' <summary>
    ''' Flat mode binds dvw directly. The group toggle is enabled only when GetGroupName returns
    ''' more than one row, since a single group leaves nothing to switch between.
    ''' </summary>
    Public Function loadAlfabet()
        options.ViewMultipleSearch = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)
        blockGuid = Guid.Empty
        dvw = multiplesearch.GetListMultipleSearch(ExtraFilter)

        LstMultipleSearch.DataContext = dvw
        Dim DataView As DataView = multiplesearch.GetGroupName(Hidden)
        If DataView.Count > 1 Then
            hpGroupStyle.IsEnabled = True
        Else
            hpGroupStyle.IsEnabled = False
        End If
        setview(viewLayout.Alfabet)
    End Function
    Public Sub SetVisibility(ByVal VisState As Visibility) Implements Interfaces.ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub
    Public Sub SetFocusText() Implements Interfaces.ISelection.SetFocusText
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub
    Public Event ClickItem(ByVal Guid As Guid) Implements Interfaces.ISelection.ClickItem
    Public Event ClickItemLong(ByVal ID As Guid) Implements Interfaces.ISelection.ClickItemLong
    Public Event ClickEdit() Implements Interfaces.ISelection.ClickEdit
    Public Event ClickClose() Implements Interfaces.ISelection.ClickClose
    Public Event ClickItemUrl(ByVal Url As String) Implements Interfaces.ISelection.ClickItemUrl
    Public Event ClickItemListUrl(ByVal Urls As List(Of String)) Implements Interfaces.ISelection.ClickItemListUrl
 
    ''' <summary>
    ''' True when any row of the list is selected.
    ''' </summary>
    Public Function IsItemSelected() As Boolean Implements Interfaces.ISelection.IsItemSelected
        If LstMultipleSearch.SelectedIndex <> -1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the MultipeSearchID column of the selected DataRowView and turns it into a Guid
    ''' through Crm.ClsGuid.ToGuid. Callers check SelectedIndex before calling.
    ''' </summary>
    Public Function GetMultipeSearchID() As Guid
        If LstMultipleSearch.SelectedIndex <> -1 Then
            Dim drv As DataRowView = DirectCast(LstMultipleSearch.SelectedItem, DataRowView)
            Dim panelid As Guid = New Guid(Crm.ClsGuid.ToGuid(drv("MultipeSearchID")))
            Return panelid
        End If
    End Function
    ''' <summary>
    ''' Stores the selected id, raises ClickItem with it and marks ReturnOk. All three steps are
    ''' skipped when nothing is selected.
    ''' </summary>
    Public Sub OkClick()
        If LstMultipleSearch.SelectedIndex <> -1 Then
            MultipeSearchID = GetMultipeSearchID()
            RaiseEvent ClickItem(MultipeSearchID)
            ReturnOk = True
        End If
    End Sub
    Private _ReturnOk As Boolean
    Public Property ReturnOk() As Boolean Implements Interfaces.ISelection.ReturnOk
        Get
            Return _ReturnOk
        End Get
        Set(ByVal Value As Boolean)
            _ReturnOk = Value
        End Set
    End Property

    Public Property MultipeSearchID() As Guid
        Get
            Return _multipesearchid
        End Get
        Set(ByVal value As Guid)
            _multipesearchid = value
        End Set
    End Property
    ''' <summary>
    ''' Each keystroke rebuilds the list with a contains-match on Name. Single quotes are doubled,
    ''' so O'Neil becomes Name like '%O''Neil%', and ExtraFilter is joined with "and" when it is not
    ''' empty. The view is always switched back to flat mode.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        options.ViewMultipleSearch = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)
        If ExtraFilter <> "" Then
            dvw = multiplesearch.GetListMultipleSearch("Name like '%" & Replace(txt, "'", "''") & "%' and " & ExtraFilter)
        Else
            dvw = multiplesearch.GetListMultipleSearch("Name like '%" & Replace(txt, "'", "''") & "%'")
        End If

        ' Search results are ordered by Name rather than by the query's own order.
        dvw.Sort = "Name"
        LstMultipleSearch.DataContext = dvw
    End Sub
    ''' <summary>
    ''' The alphabet click resets the list to every row allowed by ExtraFilter, sorted by Name, in
    ''' flat mode.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        options.ViewMultipleSearch = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)
        ' ExtraFilter is passed, so both the extra filter and the Hidden clause apply to this
        ' list.
        dvw = multiplesearch.GetListMultipleSearch(ExtraFilter)
        dvw.Sort = "Name"
        LstMultipleSearch.DataContext = dvw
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
    Private Sub CtrlMultipleSearchSelection_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        SetFocusText()
    End Sub
    ''' <summary>
    ''' Enter confirms only when the search has narrowed the list to exactly one row, which is then
    ''' selected and passed to OkClick.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstMultipleSearch.Items.Count = 1 Then
            LstMultipleSearch.SelectedIndex = 0
            OkClick()

        End If
    End Sub

    Private blockGuid As Guid
    Public Sub BlockMouseEnter(ByVal Gd As Guid)

    End Sub
    Public Sub treeitemMouseEnter(ByVal sender As Object, ByVal e As Input.MouseEventArgs)
        Dim TRitem = CType(sender, Controls.TreeViewItem)

        If TRitem IsNot Nothing Then
            If Not TRitem.Tag = Nothing Then

            End If
        End If
    End Sub
    ''' <summary>
    ''' Raises ClickItem directly with the given Guid after storing it in blockGuid; the list
    ''' selection, MultipeSearchID and ReturnOk stay unchanged.
    ''' </summary>
    Public Sub stpClicl(ByVal T As Guid)
        blockGuid = T
        RaiseEvent ClickItem(T)
    End Sub

    ''' <summary>
    ''' Makes the search box and the list visible.
    ''' </summary>
    Public Function setview(ByVal Tp As viewLayout)
        SearchAlfabet.Visibility = Windows.Visibility.Visible
        LstMultipleSearch.Visibility = Windows.Visibility.Visible
        SelectionView = viewLayout.Alfabet
    End Function

    Private Sub Rmatagrid_Click(sender As Object, e As RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub RmHid_Click(sender As Object, e As RoutedEventArgs) Handles RmHid.Click
        setHide()
    End Sub

    ''' <summary>
    ''' Each time the context menu shows or hides, the RmHid check mark is synced with
    ''' options.HidePanels.
    ''' </summary>
    Private Sub cm_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles cm.IsVisibleChanged
        If options.HidePanels = True Then
            RmHid.IsChecked = True
        Else
            RmHid.IsChecked = False
        End If
    End Sub
    ''' <summary>
    ''' Flips the global HidePanels option; RmHid shows the new state the next time the menu's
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
    ''' Clicking the corner image runs the full Load again.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub

    Public Sub Refresh() Implements Interfaces.ISelection.Refresh
    End Sub

    ''' <summary>
    ''' Toggles the one-line layout option, refreshes the button through Connection.handlesHp, then
    ''' reloads the list in whichever view mode is current.
    ''' </summary>
    Private Sub hpLineLayout_Click(sender As Object, e As RoutedEventArgs) Handles hpLineLayout.Click
        If options.OneLineLayout = True Then
            options.OneLineLayout = False
        Else
            options.OneLineLayout = True
        End If
        Connection.handlesHp(hpLineLayout)
        openSelection()
        If options.ViewMultipleSearch = 1 Then
            loadAlfabet2()
        Else
            loadAlfabet()
        End If

    End Sub

    ''' <summary>
    ''' Switches between flat and grouped mode; each load method also stores its own mode, and the
    ''' button is then refreshed with the final mode.
    ''' </summary>
    Private Sub hpGroupStyle_Click(sender As Object, e As RoutedEventArgs) Handles hpGroupStyle.Click
        If options.ViewMultipleSearch = 0 Then
            loadAlfabet2()
            options.ViewMultipleSearch = 1
        Else
            loadAlfabet()
            options.ViewMultipleSearch = 0
        End If
        Connection.handlesHpGroup(hpGroupStyle, options.ViewMultipleSearch)
    End Sub

    ''' <summary>
    ''' Gives the list a minimum height of 200 and a one-unit border.
    ''' </summary>
    Public Function LayoutSelectionScreen()
        LstMultipleSearch.MinHeight = 200
        LstMultipleSearch.BorderThickness = New Thickness(1)
    End Function

    Public Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum




End Class
