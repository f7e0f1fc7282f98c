' Lists Windows program records in a WPF control and lets the user pick one, raising ClickItem
' with the chosen ID. Load picks a flat list ordered by Sequence or a list grouped by group name,
' based on options.ViewWindowsProgram, and then shows or hides the edit controls according to the
' user's rights. The shared windowsprogram object supplies every list query and also acts as the
' record that is fetched for rights checks and passed to the detail dialog. After a dialog closes
' with Tag "OK", the list is rebuilt through Load. The ConnectionString setter forwards its value
' to windowsprogram, so queries run against that database.
Imports Interfaces
Imports APControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Data
Partial Public Class CtrlWindowsProgramSelection

    Implements ISelection

    ''' <summary>
    ''' Shared record and list source: list loads, rights checks, deletes and the detail dialog all
    ''' work on this one instance.
    ''' </summary>
    Public windowsprogram As New Crm.ClsWindowsProgram
    Dim _connectionstring As String
    Dim _IsLoading As Boolean
    ''' <summary>
    ''' Set by setview; the list views in this control always record Alfabet here.
    ''' </summary>
    Public SelectionView As viewLayout

    ''' <summary>
    ''' The DataView currently bound to the list; each load, search or view switch replaces it.
    ''' </summary>
    Dim dvw As DataView
    Dim _UniqueIdentifier As Guid
    ''' <summary>
    ''' Backs the Hidden property; when True, ExtraFilter adds "Hidden = False" to every list query.
    ''' </summary>
    Dim _NoHidden As Boolean
    ''' <summary>
    ''' Caller-supplied row filter in DataView filter syntax, combined with the Hidden rule by the
    ''' ExtraFilter getter.
    ''' </summary>
    Dim _ExtraFilter As String = ""
    Public Event ClickItem(ByVal Guid As System.Guid) Implements Interfaces.ISelection.ClickItem
    Public Event ClickItemLong(ByVal Guid As Guid) Implements ISelection.ClickItemLong
    Public Event ClickEdit() Implements Interfaces.ISelection.ClickEdit
    Public Event ClickClose() Implements Interfaces.ISelection.ClickClose
    Public Event ClickItemUrl(ByVal Url As String) Implements Interfaces.ISelection.ClickItemUrl
    Public Event ClickItemListUrl As Interfaces.ISelection.ClickItemListUrlEventHandler Implements ISelection.ClickItemListUrl
    ''' <summary>
    ''' Set to True only by OkClick, after a row has been confirmed.
    ''' </summary>
    Dim _ReturnOk As Boolean
    Dim _windowprogramid As New Guid


    Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum

    ''' <summary>
    ''' Replaces the shared record with a fresh instance, so any fetched record state is dropped.
    ''' </summary>
    Public Sub Unload()
        windowsprogram = New Crm.ClsWindowsProgram
    End Sub
    Public Sub itemMouseOver(sender As Object, e As MouseEventArgs)

    End Sub

    ''' <summary>
    ''' A single left-button release on the list confirms the current selection, with no double
    ''' click needed.
    ''' </summary>
    Private Sub LstWindowsProgram_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles LstWindowsProgram.MouseUp
        If e.ChangedButton = MouseButton.Left Then
            OkClick()
        End If
    End Sub

    Private Sub LstWindowsProgram_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstWindowsProgram.SelectionChanged

    End Sub

    ''' <summary>
    ''' The setter also pushes the value into windowsprogram, because that object runs the list
    ''' queries.
    ''' </summary>
    Public Property ConnectionString() Implements ISelection.connectionstring
        Get
            Return _connectionstring
        End Get
        Set(value)
            _connectionstring = value
            windowsprogram.ConnectionStringDatabase = value
        End Set
    End Property
    Public Sub New()

        ' Dit aanroepen is vereist voor de ontwerpfunctie.
        InitializeComponent()
        ' Voeg eventuele initialisaties toe na de InitializeComponent() aanroep.
    End Sub
    ''' <summary>
    ''' Value 0 means the flat list; any other value means the grouped list. Both loaders use
    ''' ExtraFilter, so the Hidden rule applies either way.
    ''' </summary>
    Public Sub Load() Implements Interfaces.ISelection.Load
        _IsLoading = True
        If options.ViewWindowsProgram = 0 Then
            loadAlfabet()
        Else
            loadAlfabet2()


        End If

        Connection.handlesHp(hpLineLayout)
        ' Non-administrators lose the edit image and the extended footer. Whether they keep add,
        ' update and delete depends on CanAddFavorites (see GridEditInvisible).
        If Not user.Administrator Then
            imgEdit.Visibility = Windows.Visibility.Hidden
            GridEditInvisible()
        Else
            imgEdit.Visibility = Windows.Visibility.Visible
        End If

        If Not user.Administrator Then
            GridEditInvisible()
        Else
            ' A Visibility value of 0 is Visible; GridEditInvisible uses 1 (Hidden) and 2
            ' (Collapsed) to hide the same footer.
            SptExtendedEditFooter.Visibility = 0
            BrdExtendedEditFooter.Visibility = 0
            visiblemenus(Visibility.Visible)
        End If

        LstWindowsProgram.IsTabStop = False

        SetFocusText()
        _IsLoading = False
    End Sub
    ''' <summary>
    ''' The footer stays in the layout but is hidden, while the data-grid menu item is collapsed.
    ''' Users allowed to add favorites still get the add, update and delete images and menu items.
    ''' </summary>
    Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = 1
        BrdExtendedEditFooter.Visibility = 1
        Rmatagrid.Visibility = 2
        If Not user.CanAddFavorites Then
            visiblemenus(Visibility.Collapsed)
        Else
            visiblemenus(Visibility.Visible)
        End If

    End Sub
    Sub visiblemenus(ByVal vis As Visibility)
        imgAddNew.Visibility = vis
        imgDelete.Visibility = vis
        imgUpdate.Visibility = vis
        RmAddNew.Visibility = vis
        RmUpdate.Visibility = vis
        RmDelete.Visibility = vis

    End Sub


    Public Property UniqueIdentifier() As System.Guid Implements Interfaces.ISelection.UniqueIdentifier
        Get
            Return _UniqueIdentifier
        End Get
        Set(value As System.Guid)
            _UniqueIdentifier = value
        End Set
    End Property

    ''' <summary>
    ''' Returns and stores _NoHidden, so setting Hidden to True filters hidden rows out of every
    ''' list.
    ''' </summary>
    Public Property Hidden() As Boolean Implements Interfaces.ISelection.Hidden
        Get
            Return _NoHidden
        End Get
        Set(value As Boolean)
            _NoHidden = value
        End Set
    End Property

    Public Property ExtraFilter() As String Implements Interfaces.ISelection.ExtraFilter
        Get
            ' Example: with Hidden True and _ExtraFilter "", the result is " Hidden = False". With
            ' _ExtraFilter "GroupID = 'x'", it becomes "GroupID = 'x' and Hidden = False".
            If Hidden Then
                If _ExtraFilter = "" Then
                    Return " Hidden = False"
                Else
                    Return _ExtraFilter + " and Hidden = False"
                End If
            Else
                Return _ExtraFilter
            End If
        End Get
        Set(value As String)
            _ExtraFilter = value
        End Set
    End Property

#Region "view selection"
    ''' <summary>
    ''' Grouped view: the default collection view of the new DataView is grouped by GroupsGroupName
    ''' and sorted by group name, then by Sequence within each group.
    ''' </summary>
    Public Function loadAlfabet2()
        options.ViewWindowsProgram = 1
        Connection.handlesHpGroup(hpGroupStyle, 1)
        dvw = windowsprogram.GetListWindowsProgram(ExtraFilter)
        Dim CollectionView As System.ComponentModel.ICollectionView
        CollectionView = CollectionViewSource.GetDefaultView(dvw)
        CollectionView.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
        CollectionView.SortDescriptions.Add(New System.ComponentModel.SortDescription("GroupsGroupName", System.ComponentModel.ListSortDirection.Ascending))
        CollectionView.SortDescriptions.Add(New System.ComponentModel.SortDescription("Sequence", System.ComponentModel.ListSortDirection.Ascending))
        LstWindowsProgram.DataContext = CollectionView
        setview(viewLayout.Alfabet)

    End Function

    ''' <summary>
    ''' Flat view sorted by Sequence. It also clears blockGuid, which stpClicl sets.
    ''' </summary>
    Public Function loadAlfabet()
        options.ViewWindowsProgram = 0

        Connection.handlesHpGroup(hpGroupStyle, 0)
        blockGuid = Guid.Empty
        dvw = windowsprogram.GetListWindowsProgram(ExtraFilter)
        dvw.Sort = "Sequence"
        LstWindowsProgram.DataContext = dvw
        Dim dv As DataView = windowsprogram.GetGroupName(Hidden)
        ' The grouping toggle is enabled only when there are at least two group names. With one
        ' group, grouping would show a single heading.
        If dv.Count > 1 Then
            hpGroupStyle.IsEnabled = True
        Else
            hpGroupStyle.IsEnabled = False
        End If
        setview(viewLayout.Alfabet)
    End Function
#End Region
    ''' <summary>
    ''' Administrators may always edit or delete. Other users may only do so when the selected
    ''' record, fetched here into windowsprogram, is private and belongs to them. Otherwise a
    ''' message is shown and False is returned.
    ''' </summary>
    Function PossibleToDo() As Boolean
        If user.Administrator() Then
            Return True
        End If
        windowsprogram.Fetch(GetWindowProgramID)
        If windowsprogram.UserID = user.UserID And windowsprogram.PrivateItem Then
            Return True
        Else
            clsMessageBox.MessageBoxOK("You don't have the user rights to edit or delete this record", "Albatross Rss", Window.GetWindow(Me))
        End If

        Return False
    End Function
    Public Sub SetVisibility(ByVal VisState As System.Windows.Visibility) Implements Interfaces.ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub

    Public Sub SetFocusText() Implements Interfaces.ISelection.SetFocusText
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub


    ''' <summary>
    ''' SelectedIndex is -1 when no row is selected.
    ''' </summary>
    Public Function IsItemSelected() As Boolean Implements ISelection.IsItemSelected
        If LstWindowsProgram.SelectedIndex <> -1 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reads the WindowProgramID column of the selected DataRowView. Callers check for a selection
    ''' first.
    ''' </summary>
    Public Function GetWindowProgramID() As System.Guid

        Dim programID As Guid
        Dim drw As DataRowView
        If LstWindowsProgram.SelectedIndex <> -1 Then
            drw = CType(LstWindowsProgram.SelectedItem, DataRowView)
            programID = New Guid(Crm.ClsGuid.ToGuid(CType(drw("WindowProgramID"), Guid)))
            Return programID
        End If
    End Function
    ''' <summary>
    ''' Stores the ID before raising ClickItem, so handlers can read WindowProgramID. ReturnOk stays
    ''' False when nothing is selected.
    ''' </summary>
    Public Sub OkClick()
        If LstWindowsProgram.SelectedIndex <> -1 Then
            WindowProgramID = GetWindowProgramID()
            RaiseEvent ClickItem(WindowProgramID)
            _ReturnOk = True
        End If
    End Sub
    Public Property ReturnOk() As Boolean Implements ISelection.ReturnOk
        Get
            Return _ReturnOk
        End Get
        Set(value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Public Property WindowProgramID() As Guid
        Get
            Return _windowprogramid
        End Get
        Set(ByVal Value As Guid)
            _windowprogramid = Value
        End Set
    End Property

    ''' <summary>
    ''' Typing in the search box switches to the flat view and filters by a substring match on Name,
    ''' combined with ExtraFilter.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        options.ViewWindowsProgram = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)
        ' Doubling single quotes keeps the text inside the filter literal. For example, O'Neil
        ' becomes "Name like '%O''Neil%'".
        Dim safeTxt As String = Replace(txt, "'", "''")
        If ExtraFilter <> "" Then
            dvw = windowsprogram.GetListWindowsProgram("Name like '%" + safeTxt + "%' and " + ExtraFilter)
        Else
            dvw = windowsprogram.GetListWindowsProgram("Name like '%" + safeTxt + "%'")
        End If

        ' Search results are ordered by Name, not by Sequence as in loadAlfabet.
        dvw.Sort = "Name"
        LstWindowsProgram.DataContext = dvw
    End Sub

    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        options.ViewWindowsProgram = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)
        ' Passes ExtraFilter, so the Hidden rule is applied to this list as well.
        dvw = windowsprogram.GetListWindowsProgram(ExtraFilter)
        dvw.Sort = "Name"
        LstWindowsProgram.DataContext = dvw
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

    Private Sub CtrlWindowsProgramSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetFocusText()
    End Sub

    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub
    ''' <summary>
    ''' Opens the detail dialog in add mode with the default group preset. The connection string is
    ''' applied to windowsprogram again before the dialog receives it.
    ''' </summary>
    Public Sub AddNewITem()
        Dim dgd As New ScrWindowsProgramDetail
        Dim G As New Crm.ClsGroups
        dgd.DefaulValues.Add("GroupID", G.GetDefaultID)
        windowsprogram.ConnectionStringDatabase = ConnectionString
        dgd.WindowsProgram = windowsprogram
        dgd.Owner = Window.GetWindow(Me)
        dgd.StatusAddNew()
        dgd.ShowDialog()
        If dgd.Tag = "OK" Then
            Load()
            ' After the reload, the last row of the list is selected.
            LstWindowsProgram.SelectedIndex = LstWindowsProgram.Items.Count - 1
        End If
    End Sub


    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub

    ''' <summary>
    ''' Order matters: selection check, then rights check (which may already fetch), then a fresh
    ''' fetch so the confirmation can show the record name.
    ''' </summary>
    Public Sub deleteItem()
        If Not IsItemSelected() Then
            Exit Sub
        End If
        If Not PossibleToDo() Then
            Exit Sub
        End If
        windowsprogram.Fetch(GetWindowProgramID())
        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " + windowsprogram.Name + "?", "Albatross Rss", Window.GetWindow(Me)) Then
            ' On failure, the record's ErrorMessage is shown and the list is left as it was; on
            ' success, the list is rebuilt.
            If Not windowsprogram.Delete Then
                MsgBox(windowsprogram.ErrorMessage)
            Else
                Load()
            End If
        End If
    End Sub


    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub
    ''' <summary>
    ''' The selected position is saved before the dialog opens and restored by index after Load. If
    ''' the reload changes the row order, a different row may end up selected.
    ''' </summary>
    Public Sub UptdateItem()
        If Not IsItemSelected() Then
            Exit Sub
        End If
        If Not PossibleToDo() Then
            Exit Sub
        End If

        Dim SlctItem As Integer
        Dim dgd As ScrWindowsProgramDetail
        SlctItem = LstWindowsProgram.SelectedIndex
        dgd = New ScrWindowsProgramDetail
        dgd.WindowsProgram = windowsprogram
        dgd.StatusUpdate(GetWindowProgramID)
        dgd.Owner = Window.GetWindow(Me)
        dgd.ShowDialog()
        If dgd.Tag = "OK" Then
            Load()
            LstWindowsProgram.SelectedIndex = SlctItem
        End If
    End Sub


    ''' <summary>
    ''' Ctrl+U and Ctrl+D are guarded inside UptdateItem and deleteItem. Ctrl+A is checked here
    ''' against administrator or add-favorites rights. Ctrl+L raises ClickEdit just like the footer.
    ''' </summary>
    Private Sub CtrlWindowsProgramSelection_PreviewKeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.U Then
            UptdateItem()
        End If
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.A And (user.Administrator OrElse user.CanAddFavorites) Then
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
    ''' Enter in the search box confirms only when exactly one row matches; with zero or several
    ''' rows it does nothing.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstWindowsProgram.Items.Count = 1 Then
            LstWindowsProgram.SelectedIndex = 0
            OkClick()
        End If

    End Sub


    Public Sub BlockMouseEnter(ByVal Gd As Guid)

    End Sub

    Public Sub treeitemMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim trvs As TreeViewItem = CType(sender, TreeViewItem)
        If Not trvs Is Nothing Then
            If Not trvs.Tag = Nothing Then

            End If
        End If
    End Sub
    Dim blockGuid As Guid
    ''' <summary>
    ''' Remembers the clicked ID in blockGuid and passes it on through ClickItem.
    ''' </summary>
    Public Sub stpClicl(ByVal T As Guid)
        blockGuid = T
        RaiseEvent ClickItem(T)
    End Sub

    ''' <summary>
    ''' Makes the search box and the list visible (Visibility 0) and records Alfabet as the current
    ''' layout.
    ''' </summary>
    Public Function setview(ByVal Tp As viewLayout)
        SearchAlfabet.Visibility = 0
        LstWindowsProgram.Visibility = 0
        SelectionView = viewLayout.Alfabet
    End Function


#Region "contextmenu"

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
    ''' Each time the context menu's visibility changes, the check mark is synced with
    ''' options.HidePanels.
    ''' </summary>
    Private Sub cm_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles cm.IsVisibleChanged


        If options.HidePanels Then
            RmHid.IsChecked = True
        Else
            RmHid.IsChecked = False
        End If

    End Sub
    ''' <summary>
    ''' Flips options.HidePanels; the menu check mark picks up the new value the next time the
    ''' menu's visibility changes.
    ''' </summary>
    Public Sub setHide()
        If options.HidePanels Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Clicking the corner image reloads the whole control, including the visibility of the
    ''' rights-based controls.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub

    Public Sub Refresh() Implements Interfaces.ISelection.Refresh

    End Sub

    ''' <summary>
    ''' Toggles the one-line layout option, refreshes the toggle's look through handlesHp, then
    ''' rebuilds the list in the view mode that is currently active.
    ''' </summary>
    Private Sub hpLineLayout_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles hpLineLayout.Click
        If options.OneLineLayout Then

            options.OneLineLayout = False
        Else

            options.OneLineLayout = True

        End If
        Connection.handlesHp(hpLineLayout)
        openSelection()
        If options.ViewWindowsProgram = 1 Then
            loadAlfabet2()
        Else
            loadAlfabet()

        End If


    End Sub

    ''' <summary>
    ''' Switches between flat (0) and grouped (1). Each loader already stores its own mode and
    ''' updates hpGroupStyle, and both are set again after the load.
    ''' </summary>
    Private Sub hpGroupStyle_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles hpGroupStyle.Click
        If options.ViewWindowsProgram = 0 Then
            loadAlfabet2()
            options.ViewWindowsProgram = 1
        Else
            loadAlfabet()
            options.ViewWindowsProgram = 0
        End If

        Connection.handlesHpGroup(hpGroupStyle, CInt(options.ViewWindowsProgram))

    End Sub

    ''' <summary>
    ''' Gives the list a minimum height of 200 and a one-pixel border.
    ''' </summary>
    Public Function LayoutSelectionScreen() As Object
        LstWindowsProgram.MinHeight = 200
        LstWindowsProgram.BorderThickness = New Thickness(1)

    End Function


End Class
