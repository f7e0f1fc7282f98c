' A WPF selection control lets the user find and pick one "multiple link" record, either from a
' flat list or from a list grouped by group name. Load and the two load methods fetch rows from
' the ClsMultipleLink instance through ExtraFilter, which can add a clause that excludes hidden
' rows, and bind the resulting view to LstMultipleLink. Typing in SearchAlfabet refetches rows
' filtered by name. A left-click release, or Enter when exactly one row is listed, stores the
' row's ID in MutipleLinkID, raises ClickItem and sets ReturnOk. The shared options object holds
' the current mode and layout flags that these handlers read and toggle.
Imports System.Windows.Controls
Imports Crm.ClsCrmList
Imports System.Windows
Imports System.Windows.Data
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data
Imports Interfaces
Imports Crm.ClsGroups
Imports Crm

Partial Public Class CtrlMultipleLinkSelection
    Implements IDataConnection, ISelection
    Public SelectionView As viewLayout
    ''' <summary>
    ''' Queried by every load and search path, so it must have its connection string before Load
    ''' runs.
    ''' </summary>
    Public multiplelink As ClsMultipleLink = New ClsMultipleLink
    Private _connectionstring As String
    Private _IsLoading As Boolean
    Dim dvw As DataView

    Public Sub Unload()
        ' Discards the previous data object; the ConnectionString setter is the only shown code
        ' that passes a connection string to the replacement.
        multiplelink = New ClsMultipleLink
    End Sub

    Public Sub itemMouseOver(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)

    End Sub

    Private Sub LstMultipleLink_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles LstMultipleLink.MouseUp
        ' Only a left-button release confirms, and OkClick does nothing if no row is selected.
        If e.ChangedButton = Input.MouseButton.Left Then
            Me.OkClick()
        End If
    End Sub

    Private Sub LstMultipleLink_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstMultipleLink.SelectionChanged

    End Sub

    Public Property ConnectionString As Object Implements IDataConnection.ConnectionString
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As Object)
            _connectionstring = CStr(value)
            ' Mirrors the value into the data object so its queries use the same database.
            multiplelink.ConnectionStringDatabase = CStr(value)
        End Set
    End Property
    Public Sub New()

        InitializeComponent()
    End Sub

    Public Sub Load() Implements ISelection.Load
        _IsLoading = True
        ' Mode 0 is the flat list sorted by Sequence, and any other value is the grouped list.
        If options.ViewMultipleLink = 0 Then
            loadAlfabet()
        Else
            loadAlfabet2()
        End If
        Connection.handlesHp(Me.hpLineLayout)


        ' Non-administrators lose the edit image and all the extended edit controls.
        If Not user.Administrator Then
            Me.imgEdit.Visibility = Visibility.Hidden
            Me.GridEditInvisible()
        Else
            Me.imgEdit.Visibility = Visibility.Visible
        End If
        ' Takes the list box itself out of the tab order.
        LstMultipleLink.IsTabStop = False

        SetFocusText()
        ' _IsLoading is true only for the duration of this method.
        _IsLoading = False
    End Sub
    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Visibility.Hidden
        Rmatagrid.Visibility = Visibility.Collapsed
    End Sub
    Public Sub visiblemenus(ByVal vis As Visibility)

    End Sub
    Dim _UniqueIdentifier As Guid
    Public Property UniqueIdentifier As System.Guid Implements IDataConnection.UniqueIdentifier
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As System.Guid)
            _UniqueIdentifier = value
        End Set
    End Property
    Private _NoHidden As Boolean

    Public Property Hidden As Boolean Implements Interfaces.ISelection.Hidden
        Get
            Return _NoHidden
        End Get
        Set(ByVal value As Boolean)
            _NoHidden = value
        End Set
    End Property
    Dim _ExtraFilter As String = ""
    Public Property ExtraFilter As String Implements Interfaces.ISelection.ExtraFilter
        Get
            ' Hidden adds a clause that drops hidden rows, so Hidden True with "Type = 2" gives
            ' "Type = 2 and Hidden = False", and with an empty filter gives " Hidden = False".
            ' When Hidden is False, the stored filter is returned unchanged.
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
    ''' Grouped mode: rows are grouped by GroupsGroupName, and the sort puts groups in name order,
    ''' then rows by Sequence inside each group.
    ''' </summary>
    Public Function loadAlfabet2()
        options.ViewMultipleLink = 1
        Connection.handlesHpGroup(hpGroupStyle, 1)
        dvw = multiplelink.GetListMultipleLink(ExtraFilter)
        Dim view = CollectionViewSource.GetDefaultView(dvw)
        ' The list binds to the collection view rather than to the raw DataView, so these group
        ' and sort descriptions apply to what it shows.
        view.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
        view.SortDescriptions.Add(New SortDescription("GroupsGroupName", ListSortDirection.Ascending))
        view.SortDescriptions.Add(New SortDescription("Sequence", ListSortDirection.Ascending))
        LstMultipleLink.DataContext = view
        setview(viewLayout.Alfabet)
        Return Nothing
    End Function
    Public Function loadAlfabet()
        options.ViewMultipleLink = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)
        ' Clears any block chosen earlier through stpClicl.
        blockGuid = Guid.Empty
        dvw = multiplelink.GetListMultipleLink(ExtraFilter)
        dvw.Sort = "Sequence"

        LstMultipleLink.DataContext = dvw
        ' Grouping is only offered when the data has more than one group name; with zero or one
        ' name, the toggle button is disabled.
        Dim dvGroup As DataView = multiplelink.GetGroupName(Hidden)
        If dvGroup.Count > 1 Then
            hpGroupStyle.IsEnabled = True
        Else
            hpGroupStyle.IsEnabled = False
        End If
        setview(viewLayout.Alfabet)
        Return Nothing
    End Function

    Public Sub SetVisibility(ByVal VisState As System.Windows.Visibility) Implements ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub

    Public Sub SetFocusText() Implements ISelection.SetFocusText
        Me.SearchAlfabet.Focus()
        Me.SearchAlfabet.setFocusText()
    End Sub

    Public Event ClickItem(ByVal Gd As System.Guid) Implements ISelection.ClickItem
    Public Event ClickItemLong(ByVal ID As Guid) Implements ISelection.ClickItemLong
    Public Event ClickEdit() Implements ISelection.ClickEdit
    Public Event ClickClose() Implements ISelection.ClickClose
    Public Event ClickItemUrl(ByVal Url As String) Implements ISelection.ClickItemUrl
    Public Event ClickItemListUrl(ByVal Urls As List(Of String)) Implements ISelection.ClickItemListUrl


    Public Function IsItemSelected() As Boolean Implements ISelection.IsItemSelected
        If LstMultipleLink.SelectedIndex = -1 Then
            Return False
        Else
            Return True
        End If

    End Function


    Public Function GetMutipleLinkID() As System.Guid
        ' With no selection, Nothing converts to Guid.Empty.
        If LstMultipleLink.SelectedIndex = -1 Then Return Nothing
        Dim drv As DataRowView = CType(LstMultipleLink.SelectedItem, DataRowView)
        Return New Guid(ClsGuid.ToGuid(CType(drv.Item("MutipleLinkID"), Guid)))
    End Function
    Public Sub OkClick()
        If LstMultipleLink.SelectedIndex <> -1 Then
            ' The ID is stored before the event is raised, so ClickItem handlers can already read
            ' MutipleLinkID, while ReturnOk only becomes True after they return.
            MutipleLinkID = GetMutipleLinkID()
            RaiseEvent ClickItem(MutipleLinkID)
            ReturnOk = True
        End If
    End Sub

    Dim _ReturnOk As Boolean
    Public Property ReturnOk As Boolean Implements Interfaces.ISelection.ReturnOk
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property

    Dim _mutiplelinkid As New Guid
    Public Property MutipleLinkID As Guid
        Get
            Return _mutiplelinkid
        End Get
        Set(ByVal value As Guid)
            _mutiplelinkid = value
        End Set
    End Property


    ''' <summary>
    ''' Each keystroke in the search box switches back to flat mode and sorts by Name instead of
    ''' Sequence.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        options.ViewMultipleLink = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)

        ' Doubling single quotes keeps the text inside the quoted LIKE literal; typing it's gives
        ' the filter "Name like '%it''s%'".
        Dim safeTxt As String = Replace(txt, "'", "''")
        ' The name clause is put before the extra filter and joined with "and", so both must hold.
        If ExtraFilter <> "" Then
            dvw = multiplelink.GetListMultipleLink("Name like '%" & safeTxt & "%' and " & ExtraFilter)
        Else
            dvw = multiplelink.GetListMultipleLink("Name like '%" & safeTxt & "%'")
        End If

        dvw.Sort = "Name"
        LstMultipleLink.DataContext = dvw

    End Sub

    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        options.ViewMultipleLink = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)
        ' ExtraFilter is passed here, so it and the Hidden clause still narrow this list.
        dvw = multiplelink.GetListMultipleLink(ExtraFilter)
        ' Unlike loadAlfabet, which sorts by Sequence, the alphabetic button orders rows by Name.
        dvw.Sort = "Name"
        LstMultipleLink.DataContext = dvw
        _IsLoading = False
    End Sub


    Private Sub hpEditForm_Close(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub

    Private Sub SptExtendedEdit1_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    Public Sub openSelection()
    End Sub

    Private Sub CtrlMultipleLinkSelection_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        SetFocusText()
    End Sub

    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        ' Enter confirms only when the list has been narrowed to exactly one row; with zero or
        ' several rows it does nothing.
        If LstMultipleLink.Items.Count = 1 Then
            LstMultipleLink.SelectedIndex = 0
            OkClick()
        End If
    End Sub

    Public Sub BlockMouseEnter(ByVal Gd As System.Guid)


    End Sub

    Public Sub treeitemMouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim item As TreeViewItem = CType(sender, TreeViewItem)
        If item IsNot Nothing Then
            If Not item.Tag = Nothing Then
            End If
        End If
    End Sub

    Dim blockGuid As Guid
    ''' <summary>
    ''' Raises ClickItem with the given Guid directly, without touching the list selection,
    ''' MutipleLinkID or ReturnOk.
    ''' </summary>
    Public Sub stpClicl(ByVal T As System.Guid)
        blockGuid = T
        RaiseEvent ClickItem(T)
    End Sub

    Public Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum


    ''' <summary>
    ''' Whatever Tp is passed, the search box and list are shown and SelectionView is set to
    ''' Alfabet.
    ''' </summary>
    Public Function setview(ByVal Tp As viewLayout)

        SearchAlfabet.Visibility = Visibility.Visible
        LstMultipleLink.Visibility = Visibility.Visible
        SelectionView = viewLayout.Alfabet
        Return Nothing
    End Function

    Private Sub Rmatagrid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub RmHid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmHid.Click
        Me.setHide()
    End Sub

    Private Sub cm_IsVisibleChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cm.IsVisibleChanged
        ' Keeps the checkable menu item in step with the shared HidePanels flag each time the
        ' menu's visibility changes.
        If options.HidePanels Then
            Me.RmHid.IsChecked = True
        Else
            Me.RmHid.IsChecked = False
        End If
    End Sub
    ''' <summary>
    ''' Flips the shared flag; cm_IsVisibleChanged reflects the new state the next time the menu's
    ''' visibility changes.
    ''' </summary>
    Public Sub setHide()
        If options.HidePanels Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If
    End Sub


    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        ' Reruns the full Load, which refetches rows in the current mode and reapplies the
        ' administrator checks and focus.
        Me.Load()
    End Sub

    Public Sub Refresh() Implements Interfaces.ISelection.Refresh

    End Sub


    Private Sub hpLineLayout_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpLineLayout.Click
        ' Toggles the shared one-line flag and updates the button, then rebuilds the list in
        ' whichever mode is current.
        If options.OneLineLayout = True Then
            options.OneLineLayout = False
        Else
            options.OneLineLayout = True
        End If
        Connection.handlesHp(Me.hpLineLayout)
        Me.openSelection()
        If options.ViewMultipleLink = 1 Then
            loadAlfabet2()
        Else
            loadAlfabet()
        End If
    End Sub
    Private Sub hpGroupStyle_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpGroupStyle.Click
        If options.ViewMultipleLink = 0 Then
            Me.loadAlfabet2()
            options.ViewMultipleLink = 1
        Else
            Me.loadAlfabet()
            options.ViewMultipleLink = 0
        End If
        Connection.handlesHpGroup(hpGroupStyle, CInt(options.ViewMultipleLink))
    End Sub


    Public Function LayoutSelectionScreen()
        ' Gives the list a fixed minimum height of 200 and a one-unit border.
        LstMultipleLink.MinHeight = 200
        LstMultipleLink.BorderThickness = New System.Windows.Thickness(1)
        Return Nothing
    End Function
End Class
