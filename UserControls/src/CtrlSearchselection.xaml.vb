' Shows a filterable list of search records from a Crm.ClsSearch and reports the user's pick
' through the ISelection events. Load and the search box's text changes fetch a DataView from
' search.GetListSearch with a filter string and bind it to LstSearch through DataContext. A left
' mouse-up or a single Enter match runs OkClick, which stores SearchID, raises ClickItem and sets
' ReturnOk. Add, update and delete open ScrSearchDetail dialogs or a confirm box on the shared
' search object and then reload the list. Set ConnectionString before Load so that search can
' reach the database.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Input
Imports Interfaces
Imports System.Data.SqlClient
Imports System.ComponentModel



Partial Public Class CtrlSearchSelection
    Inherits System.Windows.Controls.UserControl
    Implements Interfaces.ISelection

#Region "Properties"

    ''' <summary>
    ''' Shared by listing, fetching, deleting and the detail dialogs, so a Fetch in deleteItem
    ''' changes the state those dialogs see.
    ''' </summary>
    Public search As New Crm.ClsSearch
    Public SelectionView As viewLayout
    Private _connectionstring As String
    Private _IsLoading As Boolean
    ''' <summary>
    ''' The DataView currently bound to LstSearch, replaced on each reload or text search.
    ''' </summary>
    Private dvw As DataView
    Private _UniqueIdentifier As Guid
    Private _NoHidden As Boolean
    ''' <summary>
    ''' Raw filter text, without the Hidden clause that the ExtraFilter getter can append.
    ''' </summary>
    Private _ExtraFilter As String = ""
    'Events

    Public Event ClickItem(ByVal obj As Guid) Implements Interfaces.ISelection.ClickItem
    Public Event ClickItemLong(ByVal ID As Guid) Implements Interfaces.ISelection.ClickItemLong
    Public Event ClickEdit() Implements Interfaces.ISelection.ClickEdit
    Public Event ClickClose() Implements Interfaces.ISelection.ClickClose
    Public Event ClickItemUrl(ByVal Url As String) Implements Interfaces.ISelection.ClickItemUrl
    Public Event ClickItemListUrl(ByVal Urls As List(Of String)) Implements Interfaces.ISelection.ClickItemListUrl
    Private _ReturnOk As Boolean
    ''' <summary>
    ''' Set only by OkClick, and holds the last confirmed pick.
    ''' </summary>
    Private _searchid As Guid = Nothing

#End Region

    Public Enum viewLayout As Integer
        Alfabet = 0
        Tree = 1
        Block = 2
    End Enum

    Public Sub Unload()
        ' Swaps in a fresh instance, which drops any record fetched earlier along with the
        ' connection string given to the old one.
        search = New Crm.ClsSearch

    End Sub
    Public Sub itemMouseOver(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)

    End Sub

    Private Sub LstSearch_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstSearch.MouseUp

        'If no OK button is available we need this!
        If e.ChangedButton = MouseButton.Left Then
            ' A left mouse-up confirms right away, so a plain click acts as OK.
            OkClick()
        End If
    End Sub
    Private Sub LstSearch_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstSearch.SelectionChanged

    End Sub
    Public Property ConnectionString() Implements Interfaces.ISelection.ConnectionString
        Get
            Return _connectionstring
        End Get
        Set(ByVal value)
            _connectionstring = value
            ' Forwarded at once so later GetListSearch, Fetch and Delete calls on search use the
            ' same database.
            search.ConnectionStringDatabase = value
        End Set
    End Property
    Public Sub New()

        ' Deze aanroep is vereist door het Windows Form Designer.
        InitializeComponent()

        ' Voeg alle initialiserende code toe na de aanroep van InitializeComponent().

    End Sub


    Public Sub Load() Implements Interfaces.ISelection.Load
        ' The flag is held true only while the list is rebound and the search text focused.
        _IsLoading = True
        loadAlfabet()
        ' Keeps Tab on the search box instead of moving into the list.
        LstSearch.IsTabStop = False

        SetFocusText()
        _IsLoading = False

    End Sub

    Public Sub GridEditInvisible()

        SptExtendedEditFooter.Visibility = Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Visibility.Hidden
        Rmatagrid.Visibility = Visibility.Collapsed
    End Sub
    Public Sub visiblemenus(ByVal vis As Visibility)
    End Sub
    Public Property UniqueIdentifier() As System.Guid Implements Interfaces.ISelection.UniqueIdentifier
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As System.Guid)
            _UniqueIdentifier = value
        End Set
    End Property
    Public Property Hidden() As Boolean Implements Interfaces.ISelection.Hidden
        Get
            ' Backed by _NoHidden, and when true the ExtraFilter getter adds a Hidden = False
            ' clause.
            Return _NoHidden
        End Get
        Set(ByVal value As Boolean)
            _NoHidden = value
        End Set
    End Property
    Public Property ExtraFilter() As String Implements Interfaces.ISelection.ExtraFilter
        Get
            ' Example: with Hidden true and _ExtraFilter "A = 1" the result is "A = 1 and Hidden =
            ' False", and with an empty _ExtraFilter it is " Hidden = False".
            If Me.Hidden Then
                If _ExtraFilter = "" Then
                    Return " Hidden = False"
                Else
                    Return _ExtraFilter & " and Hidden = False"
                End If
            End If
            Return _ExtraFilter
        End Get
        Set(ByVal value As String)
            _ExtraFilter = value
        End Set
    End Property
    Public Function loadAlfabet2()
        ' Groups the rows by GroupsGroupName and sorts first by group name, then by Sequence
        ' within each group, binding the view rather than the raw DataView.
        dvw = search.GetListSearch(ExtraFilter)
        Dim view As ICollectionView = CollectionViewSource.GetDefaultView(dvw)
        view.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
        view.SortDescriptions.Add(New SortDescription("GroupsGroupName", ListSortDirection.Ascending))
        view.SortDescriptions.Add(New SortDescription("Sequence", ListSortDirection.Ascending))

        LstSearch.DataContext = view

    End Function

    Public Function loadAlfabet()
        ' The plain load binds the filtered rows in the order GetListSearch returns them, with no
        ' grouping or sort.
        dvw = search.GetListSearch(ExtraFilter)
        LstSearch.DataContext = dvw

    End Function
    Public Sub SetVisibility(ByVal VisState As Visibility) Implements Interfaces.ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub
    Public Sub SetFocusText() Implements Interfaces.ISelection.SetFocusText
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub

    Public Function IsItemSelected() As Boolean Implements Interfaces.ISelection.IsItemSelected

        ' SelectedIndex is -1 when nothing is selected.
        If LstSearch.SelectedIndex <> -1 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Reads the SearchID column of the selected DataRowView, so callers check IsItemSelected first
    ''' because no value is set otherwise.
    ''' </summary>
    Public Function GetSearchID() As Guid
        If LstSearch.SelectedIndex <> -1 Then
            Dim row As DataRowView = DirectCast(LstSearch.SelectedItem, DataRowView)
            Dim id As New Guid(Crm.ClsGuid.ToGuid(row.Item("SearchID")))

            Return id

        End If
    End Function
    Public Sub OkClick()
        If LstSearch.SelectedIndex <> -1 Then
            ' Stored before the event is raised, so handlers of ClickItem can already read
            ' SearchID.
            SearchID = GetSearchID()
            RaiseEvent ClickItem(SearchID)
            ReturnOk = True
        End If

    End Sub
    Public Property ReturnOk() As Boolean Implements Interfaces.ISelection.ReturnOk
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Public Property SearchID() As System.Guid
        Get
            Return _searchid
        End Get
        Set(ByVal value As System.Guid)
            _searchid = value
        End Set
    End Property
    ''' <summary>
    ''' Runs on each change in the search box, matching Name anywhere in the text and combining the
    ''' result with ExtraFilter.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        ' Doubles single quotes so the text stays inside the filter's string literal; for example
        ' O'Brien gives the filter Name like '%O''Brien%'.
        Dim safeTxt As String = Replace(txt, "'", "''")
        If ExtraFilter <> "" Then
            dvw = search.GetListSearch("Name like '%" & safeTxt & "%' and " & ExtraFilter)
        Else
            dvw = search.GetListSearch("Name like '%" & safeTxt & "%'")
        End If

        ' Text results are always sorted by Name, unlike Load.
        dvw.Sort = "Name"
        LstSearch.DataContext = dvw
    End Sub
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        ' An empty filter lists the rows without ExtraFilter, sorted by Name.
        dvw = search.GetListSearch("")
        dvw.Sort = "Name"
        LstSearch.DataContext = dvw
        _IsLoading = False
    End Sub
    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub
    Private Sub SptExtendedEdit1_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()

    End Sub

    Private Sub CtrlSearchSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        SetFocusText()
    End Sub
    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub
    Public Sub AddNewITem()
        Dim scrSearch As New ScrSearchDetail
        Dim Groups As New Crm.ClsGroups
        ' The new record starts in the default group returned by ClsGroups.
        scrSearch.DefaulValues.Add("GroupID", Groups.GetDefaultID)
        ' Reapplies the connection string in case search was replaced, for example by Unload.
        search.ConnectionStringDatabase = ConnectionString
        scrSearch.Search = search
        scrSearch.Owner = Window.GetWindow(Me)
        scrSearch.StatusAddNew()
        scrSearch.ShowDialog()
        ' The dialog reports success through its Tag. Only then is the list reloaded, and the last
        ' row is selected.
        If scrSearch.Tag = "OK" Then
            Load()
            LstSearch.SelectedIndex = LstSearch.Items.Count - 1
        End If
    End Sub
    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub
    Public Sub deleteItem()

        If IsItemSelected() Then
            ' Fetches the selected record so the prompt can show its Name and so Delete acts on
            ' that record.
            search.Fetch(GetSearchID())
            If APControls.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & search.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then

                ' On failure the list is left as it was and search.ErrorMessage is shown.
                If search.Delete() = False Then
                    MsgBox(search.ErrorMessage)
                Else
                    Load()
                End If
            End If
        End If
    End Sub
    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub
    Public Sub UptdateItem()
        If IsItemSelected() Then
            ' Keeps the position so the same index can be selected again after the reload.
            Dim no As Integer = LstSearch.SelectedIndex
            Dim scrSearch = New ScrSearchDetail
            scrSearch.Search = search
            scrSearch.StatusUpdate(GetSearchID())

            scrSearch.Owner = Window.GetWindow(Me)
            scrSearch.ShowDialog()
            If scrSearch.Tag = "OK" Then
                Load()
                LstSearch.SelectedIndex = no
            End If

        End If
    End Sub
    Private Sub CtrlSearchSelection_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown

        ' Modifiers is compared for equality, so only Ctrl on its own fires the shortcuts;
        ' Ctrl+Shift+U does nothing here.
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.U Then
            UptdateItem()
        End If
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.A Then
            AddNewITem()
        End If
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.D Then
            deleteItem()
        End If
        ' Ctrl+L raises ClickEdit, the same event as the footer and the Rmatagrid menu item.
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.L Then
            RaiseEvent ClickEdit()
        End If
    End Sub
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        ' Enter in the search box confirms only when exactly one row matches; otherwise it is
        ' ignored.
        If LstSearch.Items.Count = 1 Then
            LstSearch.SelectedIndex = 0
            OkClick()
        End If
    End Sub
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
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        ' Clicking the corner image reloads the list with the current ExtraFilter.
        Load()
    End Sub
    Public Sub Refresh() Implements Interfaces.ISelection.Refresh

    End Sub

    Public Function LayoutSelectionScreen()
        ' Sets a minimum height and a one-pixel border on the list.
        LstSearch.MinHeight = 200
        LstSearch.BorderThickness = New Thickness(1)
    End Function
End Class
