' Shows a list of RSS feeds that the user can pick from, and implements ISelection so a host can
' load it, read the chosen ID and react to its events. Load lists the feeds either flat (sorted by
' Sequence) or grouped (by GroupsGroupName, then Sequence), according to options.ViewRssFeed. It
' then shows or hides the edit controls according to the user's rights. Search, the alphabetic
' button and the layout toggles each fetch a new DataView through the shared rssfeed object and
' rebind LstRssFeed.DataContext. A left-click, or Enter when only one match remains, raises
' ClickItem. Add, update and delete go through ScrRssFeedDetail or rssfeed.Delete, then call Load
' again to refresh the list.
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports Crm
Imports Interfaces
Imports APControls


Partial Public Class CtrlRssFeedSelection
    Implements ISelection
    Public SelectionView As viewLayout
    ''' <summary>
    ''' The listing, the rights check, deleteItem and the detail dialog all use this one ClsRssFeed
    ''' instance, so a Fetch made by one of them changes what the others see.
    ''' </summary>
    Public rssfeed As New ClsRssFeed

    Dim _connectionstring As String
    Dim _IsLoading As Boolean
    Dim dvw As DataView
    Dim _UniqueIdentifier As Guid
    ''' <summary>
    ''' Backs Hidden. When it is True, ExtraFilter adds a Hidden = False condition, and loadAlfabet
    ''' passes the same flag to GetGroupName.
    ''' </summary>
    Dim _NoHidden As Boolean
    Dim _ExtraFilter As String = ""

    Event ClickItem(ByVal _RssFeedID As System.Guid) Implements Interfaces.ISelection.ClickItem
    Event ClickItemLong(ByVal ID As Guid) Implements Interfaces.ISelection.ClickItemLong
    Event ClickEdit() Implements Interfaces.ISelection.ClickEdit
    Event ClickClose() Implements Interfaces.ISelection.ClickClose
    Event ClickItemUrl(ByVal TagName As String) Implements Interfaces.ISelection.ClickItemUrl
    Event ClickItemListUrl(ByVal TagName As List(Of String)) Implements Interfaces.ISelection.ClickItemListUrl

    Dim _ReturnOk As Boolean
    ''' <summary>
    ''' Holds the ID that OkClick last confirmed. It stays Guid.Empty until a selection is made.
    ''' </summary>
    Dim _rssfeedid As Guid = Nothing
    ''' <summary>
    ''' Cleared by loadAlfabet and set by stpClicl.
    ''' </summary>
    Dim blockGuid As Guid

    Public Sub Unload()
        rssfeed = New ClsRssFeed
    End Sub
    Public Sub itemMouseOver(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)


    End Sub
    ''' <summary>
    ''' Only a left-button release confirms the selection. Other buttons never reach OkClick.
    ''' </summary>
    Private Sub LstRssFeed_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstRssFeed.MouseUp
        If e.ChangedButton = Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub
    Private Sub LstRssFeed_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstRssFeed.SelectionChanged


    End Sub
    Public Property ConnectionString() As Object Implements ISelection.ConnectionString
        Get
            Return _connectionstring
        End Get

        Set(ByVal value As Object)
            _connectionstring = value
            rssfeed.ConnectionStringDatabase = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub Load() Implements Interfaces.ISelection.Load
        _IsLoading = True

        ' A value of 0 means the flat list and any other value means the grouped list. Each loader
        ' also writes its own value back to options.ViewRssFeed.
        If options.ViewRssFeed = 0 Then
            loadAlfabet()

        Else
            loadAlfabet2()
        End If
        Connection.handlesHp(hpLineLayout)
        ' Non-administrators go through GridEditInvisible in both checks below. Administrators get
        ' the footer and all add, update and delete menus, whatever CanAddFavorites says.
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
        ' Taking the list out of the tab order and then focusing the search box leaves keyboard
        ' input on the search field after every load.
        LstRssFeed.IsTabStop = False
        SetFocusText()
        _IsLoading = False
    End Sub
    ''' <summary>
    ''' Rmatagrid is Hidden rather than Collapsed, so it keeps its layout space. Add, update and
    ''' delete stay visible only for users who may add favorites.
    ''' </summary>
    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        Rmatagrid.Visibility = Windows.Visibility.Hidden
        If user.CanAddFavorites = False Then
            visiblemenus(Windows.Visibility.Collapsed)

        Else
            visiblemenus(Windows.Visibility.Visible)
        End If
    End Sub
    
    Public Sub visiblemenus(ByVal vis As Windows.Visibility)
        imgAddNew.Visibility = vis
        imgDelete.Visibility = vis
        imgUpdate.Visibility = vis
        RmAddNew.Visibility = vis
        RmUpdate.Visibility = vis
        RmDelete.Visibility = vis
    End Sub
#Region "ISelection"
    Public Property UniqueIdentifier As System.Guid Implements Interfaces.ISelection.UniqueIdentifier
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As System.Guid)
            _UniqueIdentifier = value
        End Set
    End Property
    Public Property Hidden() As Boolean Implements Interfaces.ISelection.Hidden
        Get
            Return _NoHidden
        End Get
        Set(ByVal value As Boolean)
            _NoHidden = value
        End Set
    End Property


    ''' <summary>
    ''' Example: with Hidden True and a stored filter "Private = True", this returns "Private = True
    ''' and Hidden = False". With an empty stored filter it returns " Hidden = False". With Hidden
    ''' False it returns the stored text unchanged.
    ''' </summary>
    Public Property ExtraFilter() As String Implements Interfaces.ISelection.ExtraFilter
        Get
            If Hidden = True Then
                If _ExtraFilter = "" Then

                    Return " Hidden = False"
                End If
                Return _ExtraFilter + " and Hidden = False"
            Else
                Return _ExtraFilter

            End If
        End Get
        Set(ByVal value As String)
            _ExtraFilter = value
        End Set
    End Property

    Public Enum viewLayout
        Alfabet
        Tree
        Block

    End Enum
    ''' <summary>
    ''' Binds the default collection view instead of the raw DataView, so the list can show groups.
    ''' Sorting on GroupsGroupName first keeps each group together, and Sequence orders the rows
    ''' inside each group.
    ''' </summary>
    Public Function loadAlfabet2()

        options.ViewRssFeed = 1
        Connection.handlesHpGroup(hpGroupStyle, 1)

        dvw = rssfeed.GetListRssFeed(ExtraFilter)
        Dim view As System.ComponentModel.ICollectionView = CollectionViewSource.GetDefaultView(dvw)
        view.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
        view.SortDescriptions.Add(New System.ComponentModel.SortDescription("GroupsGroupName", System.ComponentModel.ListSortDirection.Ascending))
        view.SortDescriptions.Add(New System.ComponentModel.SortDescription("Sequence", System.ComponentModel.ListSortDirection.Ascending))
        LstRssFeed.DataContext = view
        ' Both loaders pass Alfabet; the grouping comes only from the bound view.
        Me.setview(viewLayout.Alfabet)
    End Function
    ''' <summary>
    ''' Flat layout: the list is sorted by Sequence. The group toggle is enabled only when
    ''' GetGroupName returns more than one row. For example, a count of 1 disables it, because
    ''' grouping a single group would change nothing.
    ''' </summary>
    Public Function loadAlfabet()
        options.ViewRssFeed = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)
        blockGuid = Guid.Empty
        dvw = rssfeed.GetListRssFeed(ExtraFilter)
        dvw.Sort = "Sequence"
        LstRssFeed.DataContext = dvw

        Dim dvwgroup As DataView = rssfeed.GetGroupName(Hidden)

        If dvwgroup.Count > 1 Then
            hpGroupStyle.IsEnabled = True

        Else
            hpGroupStyle.IsEnabled = False

        End If
        Me.setview(CtrlRssFeedSelection.viewLayout.Alfabet)

    End Function

    ''' <summary>
    ''' Administrators pass without any fetch. Other users pass only when the selected record,
    ''' fetched into rssfeed, has their UserID and PrivateItem True. Otherwise a message is shown
    ''' and False is returned.
    ''' </summary>
    Public Function PossibleToDo() As Boolean
        If user.Administrator = True Then Return True
        rssfeed.Fetch(GetRssFeedID)
        If rssfeed.UserID = user.UserID And rssfeed.PrivateItem = True Then
            Return True
        End If
        clsMessageBox.MessageBoxOK("You don't have the user rights to edit or delete this record", "Albatross Rss", Window.GetWindow(Me))
        Return False

    End Function
    Public Sub SetVisibility(ByVal VisState As System.Windows.Visibility) Implements Interfaces.ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub
    Public Sub SetFocusText() Implements ISelection.SetFocusText
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub
    Public Function IsItemSelected() As Boolean Implements ISelection.IsItemSelected
        If LstRssFeed.SelectedIndex <> -1 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function GetRssFeedID() As Guid
        ' The RssFeedID column of the selected DataRowView goes through ClsGuid.ToGuid and is
        ' wrapped in a new Guid. With no selection, Nothing gives Guid.Empty.
        If LstRssFeed.SelectedIndex <> -1 Then
            Dim row As DataRowView = CType(LstRssFeed.SelectedItem, DataRowView)
            Dim temp As Guid = CType(row("RssFeedID"), Guid)
            Return New Guid(ClsGuid.ToGuid(temp))
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' With no selection nothing happens, and ReturnOk keeps its previous value.
    ''' </summary>
    Public Sub OkClick()
        If LstRssFeed.SelectedIndex <> -1 Then
            RssFeedID = GetRssFeedID()
            RaiseEvent ClickItem(RssFeedID)
            ReturnOk = True
        End If
    End Sub
    Public Property ReturnOk() As Boolean Implements ISelection.ReturnOk
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Public Property RssFeedID() As Guid
        Get
            Return _rssfeedid
        End Get
        Set(ByVal value As Guid)
            _rssfeedid = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Doubling single quotes keeps the search text inside the quoted literal. For example, O'Neil
    ''' becomes Name like '%O''Neil%'. The search always switches to the flat mode, joins
    ''' ExtraFilter with "and", and sorts by Name.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        options.ViewRssFeed = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)
        txt = Replace(txt, "'", "''")
        If ExtraFilter <> "" Then
            dvw = rssfeed.GetListRssFeed("Name like '%" + txt + "%' and " + ExtraFilter)
        Else
            dvw = rssfeed.GetListRssFeed("Name like '%" + txt + "%'")
        End If
        dvw.Sort = "Name"
        LstRssFeed.DataContext = dvw
    End Sub
    ''' <summary>
    ''' Reloads the full flat list, sorted by Name instead of Sequence.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        options.ViewRssFeed = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)
        ' ExtraFilter is passed here, so the caller's filter and the Hidden rule still limit this
        ' list.
        dvw = rssfeed.GetListRssFeed(ExtraFilter)
        dvw.Sort = "Name"
        LstRssFeed.DataContext = dvw
        _IsLoading = False

    End Sub
    Private Sub hpEditForm_Close(sender As Object, e As RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()

    End Sub

   

    ''' <summary>
    ''' The preview event raises ClickEdit before any child element of the footer handles the click.
    ''' </summary>
    Private Sub SptExtendedEdit1_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub
    Public Sub openSelection()


    End Sub
    Private Sub CtrlRssFeedSelection_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetFocusText()
    End Sub
    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()

    End Sub
    ''' <summary>
    ''' The dialog gets a default GroupID from ClsGroups and the shared rssfeed, with the connection
    ''' string copied onto it first. A Tag of "OK" marks a saved record. After Load, the last row of
    ''' the list is selected.
    ''' </summary>
    Public Sub AddNewITem()
        Dim ScreenInfo As New ScrRssFeedDetail
        Dim ClsGroup As New ClsGroups
        ScreenInfo.DefaulValues.Add("GroupID", ClsGroup.GetDefaultID)

        rssfeed.ConnectionStringDatabase = Me.ConnectionString
        ScreenInfo.RssFeed = rssfeed

        ScreenInfo.Owner = Window.GetWindow(Me)
        ScreenInfo.StatusAddNew()
        ScreenInfo.ShowDialog()
        If ScreenInfo.Tag = "OK" Then
            Me.Load()
            LstRssFeed.SelectedIndex = LstRssFeed.Items.Count - 1

        End If


    End Sub

    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub
    ''' <summary>
    ''' The selection check comes first because PossibleToDo fetches by GetRssFeedID. The second
    ''' Fetch is what supplies the name for administrators, who skip the fetch inside PossibleToDo.
    ''' A failed delete shows rssfeed.ErrorMessage and keeps the list as it is; a successful one
    ''' reloads it.
    ''' </summary>
    Public Sub deleteItem()
        If Me.IsItemSelected = False Then Exit Sub
        If Me.PossibleToDo = False Then Exit Sub

        rssfeed.Fetch(GetRssFeedID)

        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " + rssfeed.Name + "?", "Albatross Rss", Window.GetWindow(Me)) Then
            If rssfeed.Delete = False Then
                MsgBox(rssfeed.ErrorMessage)
            Else
                Me.Load()

            End If
        End If
    End Sub
    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()


    End Sub
    ''' <summary>
    ''' The index is saved before the dialog and restored after Load. For example, if row 3 was
    ''' edited, row 3 is selected again.
    ''' </summary>
    Public Sub UptdateItem()
        If Me.IsItemSelected = False Then Exit Sub
        If Me.PossibleToDo = False Then Exit Sub

        Dim NewI As Integer
        Dim ScreenInfo As ScrRssFeedDetail
        NewI = LstRssFeed.SelectedIndex
        ScreenInfo = New ScrRssFeedDetail
        ScreenInfo.RssFeed = rssfeed
        ScreenInfo.StatusUpdate(GetRssFeedID)

        ScreenInfo.Owner = Window.GetWindow(Me)
        ScreenInfo.ShowDialog()
        If ScreenInfo.Tag = "OK" Then
            Me.Load()
            LstRssFeed.SelectedIndex = NewI
        End If
    End Sub

    
    ''' <summary>
    ''' Modifiers must equal Control exactly, so Ctrl+Shift+U does not match. Ctrl+A adds only for
    ''' administrators or users who can add favorites. Update and delete do their own selection and
    ''' rights checks.
    ''' </summary>
    Private Sub CtrlRssFeedSelection_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        If e.KeyboardDevice.Modifiers = Windows.Input.ModifierKeys.Control And e.Key = Windows.Input.Key.U Then
            UptdateItem()
        End If
        If e.KeyboardDevice.Modifiers = Windows.Input.ModifierKeys.Control And e.Key = Windows.Input.Key.A And (user.Administrator Or user.CanAddFavorites) Then
            AddNewITem()
        End If
        If e.KeyboardDevice.Modifiers = Windows.Input.ModifierKeys.Control And e.Key = Windows.Input.Key.D Then
            deleteItem()
        End If
        If e.KeyboardDevice.Modifiers = Windows.Input.ModifierKeys.Control And e.Key = Windows.Input.Key.L Then
            RaiseEvent ClickEdit()
        End If
    End Sub

    ''' <summary>
    ''' Enter confirms only when the search has narrowed the list to exactly one item. With zero or
    ''' several items, it does nothing.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstRssFeed.Items.Count = 1 Then
            LstRssFeed.SelectedIndex = 0
            OkClick()

        End If
       
    End Sub
    Public Sub BlockMouseEnter(ByVal Gd As Guid)
    End Sub
    Public Sub treeitemMouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim tvi As TreeViewItem
        tvi = sender
        If tvi Is Nothing = False Then
            If Not tvi.Tag = Nothing Then

            End If
        End If
    End Sub

    ''' <summary>
    ''' Raises ClickItem directly, without setting RssFeedID or ReturnOk.
    ''' </summary>
    Public Sub stpClicl(ByVal T As System.Guid)

        blockGuid = T
        RaiseEvent ClickItem(T)
    End Sub

    ''' <summary>
    ''' Tp is ignored: the search box and the list are always shown, and SelectionView is always set
    ''' to Alfabet.
    ''' </summary>
    Public Function setview(ByVal Tp As viewLayout) As Object
        SearchAlfabet.Visibility = Windows.Visibility.Visible
        LstRssFeed.Visibility = Windows.Visibility.Visible
        

        SelectionView = viewLayout.Alfabet


    End Function

   

    Private Sub RmAddNew_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmAddNew.Click
        AddNewITem()

    End Sub

    Private Sub RmUpdate_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmUpdate.Click
        UptdateItem()
    End Sub

    Private Sub RmDelete_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmDelete.Click
        deleteItem()

    End Sub

    Private Sub Rmatagrid_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub RmHid_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmHid.Click
        setHide()
    End Sub
    ''' <summary>
    ''' Syncs the check mark with options.HidePanels each time the context menu's visibility
    ''' changes, so a toggle made by setHide shows the next time the menu opens.
    ''' </summary>
    Private Sub cm_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles cm.IsVisibleChanged
        If options.HidePanels = True Then
            RmHid.IsChecked = True
        Else
            RmHid.IsChecked = False
        End If
    End Sub
    ''' <summary>
    ''' Flips options.HidePanels between True and False.
    ''' </summary>
    Public Sub setHide()
        If options.HidePanels = True Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If
    End Sub
   
    Private Sub IMGCorner_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Me.Load()
    End Sub

    Public Sub Refresh() Implements ISelection.Refresh


    End Sub

   
    ''' <summary>
    ''' Flips OneLineLayout, refreshes the button through handlesHp, then rebuilds the list in the
    ''' current mode.
    ''' </summary>
    Private Sub hpLineLayout_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles hpLineLayout.Click

        If options.OneLineLayout = True Then
            options.OneLineLayout = False
        Else
            options.OneLineLayout = True

        End If
        Connection.handlesHp(hpLineLayout)
        openSelection()
        If options.ViewRssFeed = 1 Then
            loadAlfabet2()
        Else
            loadAlfabet()
        End If

    End Sub

    ''' <summary>
    ''' The loaders already write options.ViewRssFeed, so each assignment below repeats that value.
    ''' handlesHpGroup then updates the toggle for the new mode.
    ''' </summary>
    Private Sub hpGroupStyle_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles hpGroupStyle.Click

        If options.ViewRssFeed = 0 Then
            loadAlfabet2()
            options.ViewRssFeed = 1
        Else
            loadAlfabet()
            options.ViewRssFeed = 0
        End If

        Connection.handlesHpGroup(hpGroupStyle, options.ViewRssFeed)


    End Sub
    ''' <summary>
    ''' Gives the list a minimum height of 200 and a border of 1 unit on every side.
    ''' </summary>
    Public Function LayoutSelectionScreen()
        LstRssFeed.MinHeight = 200
        LstRssFeed.BorderThickness = New Thickness(1)


    End Function
End Class
