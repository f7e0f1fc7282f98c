' A WPF selection control that lists groups from a database and lets the user pick one, or add,
' edit or delete groups. The shared groups object, which gets its connection from
' ConnectionString, runs every query; Load and the alphabetic reset bind the full list filtered by
' ExtraFilter, while typing in SearchAlfabet rebinds it to a name search. A left mouse release, or
' Enter when exactly one row is shown, goes through OkClick, which stores GroupID and raises
' ClickItem. Add and update open ScrGroupsDetail as a modal dialog and reload the list only when
' the dialog's Tag is "OK".
Imports System.ComponentModel
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports Crm

Partial Public Class CtrlGroupsSelection
    Inherits System.Windows.Controls.UserControl
    Implements Interfaces.ISelection
    Public SelectionView As viewLayout
    Public Sub Unload()
        ' The new instance gets _connectionstring here, so it keeps querying the same database.
        groups = New ClsGroups
        groups.ConnectionStringDatabase = _connectionstring
    End Sub

    Sub itemMouseOver(ByVal sender As Object, ByVal e As MouseEventArgs)

    End Sub
    Private Sub LstGroups_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles LstGroups.MouseUp


        ' By the time the left button is released, the clicked row is already selected, so OkClick
        ' reports that row; other buttons confirm nothing.
        If e.ChangedButton = MouseButton.Left Then

            OkClick()

        End If
    End Sub
    Public Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum
    Private Sub LstGroups_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles LstGroups.SelectionChanged


    End Sub
    ''' <summary>
    ''' The setter also pushes the value into groups, so set it before Load, or the first query runs
    ''' without this connection.
    ''' </summary>
    Public Property ConnectionString() Implements Interfaces.ISelection.ConnectionString
        Get
            Return _connectionstring
        End Get
        Set(ByVal value)
            _connectionstring = value
            groups.ConnectionStringDatabase = value
        End Set
    End Property
    ''' <summary>
    ''' Shared by list loading, Fetch and Delete, and the detail dialogs, which all act on the same
    ''' instance.
    ''' </summary>
    Public groups As New ClsGroups
    Private _connectionstring As String
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Load rebinds the list to a fresh view filtered only by ExtraFilter, so add, update, delete
    ''' and the corner image all drop any active name search.
    ''' </summary>
    Sub Load() Implements Interfaces.ISelection.Load
        _IsLoading = True
        loadAlfabet()
        LstGroups.IsTabStop = False
        SetFocusText()

        _IsLoading = False
    End Sub

    ''' <summary>
    ''' Hides the edit footer and its splitter and collapses the Rmatagrid menu item, leaving only
    ''' selection.
    ''' </summary>
    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        Rmatagrid.Visibility = Windows.Visibility.Collapsed
    End Sub
    Sub visiblemenus(ByVal vis As Windows.Visibility)

    End Sub

    Public Property UniqueIdentifier() As System.Guid Implements Interfaces.ISelection.UniqueIdentifier
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As System.Guid)
            _UniqueIdentifier = value
        End Set
    End Property
    Private _UniqueIdentifier As Guid
    Private _NoHidden As Boolean
    ''' <summary>
    ''' When true, ExtraFilter adds a clause that leaves out rows whose Hidden column is True.
    ''' </summary>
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
            ' For example, "Active = True" becomes "Active = True and Hidden = False", and an
            ' empty filter becomes " Hidden = False".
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
    ''' Builds a view grouped by GroupsGroupName and sorted by that name, then by Sequence within
    ''' each group.
    ''' </summary>
    Public Function loadAlfabet2()
        dvw = groups.GetListGroups(ExtraFilter)
        Dim cvs As ICollectionView = CollectionViewSource.GetDefaultView(dvw)
        cvs.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
        cvs.SortDescriptions.Add(New SortDescription("GroupsGroupName", ListSortDirection.Ascending))
        cvs.SortDescriptions.Add(New SortDescription("Sequence", ListSortDirection.Ascending))
        LstGroups.DataContext = cvs
    End Function
    ''' <summary>
    ''' The DataView is bound without setting a sort, so rows keep the order GetListGroups returns.
    ''' </summary>
    Public Function loadAlfabet()
        dvw = groups.GetListGroups(ExtraFilter)
        LstGroups.DataContext = dvw
    End Function

    Private _IsLoading As Boolean
    Private dvw As DataView

    Sub SetVisibility(ByVal VisState As Windows.Visibility) Implements Interfaces.ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub
    Sub SetFocusText() Implements Interfaces.ISelection.SetFocusText
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()

    End Sub

    Event ClickItem(ByVal uniqueidentifier As Guid) Implements Interfaces.ISelection.ClickItem
    Event ClickItemLong(ByVal uniqueidentifier As Guid) Implements Interfaces.ISelection.ClickItemLong
    Event ClickEdit() Implements Interfaces.ISelection.ClickEdit
    Event ClickClose() Implements Interfaces.ISelection.ClickClose
    Event ClickItemUrl(ByVal Url As String) Implements Interfaces.ISelection.ClickItemUrl
    Event ClickItemListUrl(ByVal Urls As List(Of String)) Implements Interfaces.ISelection.ClickItemListUrl

    Function IsItemSelected() As Boolean Implements Interfaces.ISelection.IsItemSelected
        If lstgroups.SelectedIndex <> -1 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' With nothing selected the function returns Guid.Empty, the default value, so callers check
    ''' IsItemSelected first.
    ''' </summary>
    Function GetGroupID() As Guid
        If (lstgroups.SelectedIndex <> -1) Then
            ' Items are DataRowViews because the list is bound to a DataView.
            Dim dt As DataRowView = lstgroups.SelectedItem
            Dim str As New Guid(ClsGuid.ToGuid(dt("GroupID")))
            Return str
        End If
    End Function
    Sub OkClick()
        If lstgroups.SelectedIndex <> -1 Then
            ' GroupID is set before the event is raised, so ClickItem handlers can read it from
            ' the control.
            GroupID = GetGroupID()
            RaiseEvent ClickItem(GroupID)
            ReturnOk = True
        End If
    End Sub
    Private _ReturnOk As Boolean
    Public Property ReturnOk() As Boolean Implements Interfaces.ISelection.ReturnOk
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Private _groupid As Guid = Nothing
    Public Property GroupID() As Guid
        Get
            Return _groupid
        End Get
        Set(ByVal value As Guid)
            _groupid = value
        End Set
    End Property

    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        ' Doubling single quotes keeps the text inside the LIKE literal, so "O'Neil" gives
        ' GroupName like '%O''Neil%'.
        Dim safeTxt As String = Replace(txt, "'", "''")
        If ExtraFilter <> "" Then
            ' With ExtraFilter "Active = True" and text "abc", the query filter is "GroupName like
            ' '%abc%' and Active = True".
            dvw = groups.GetListGroups("GroupName like '%" & safeTxt & "%' and " & ExtraFilter)
        Else
            dvw = groups.GetListGroups("GroupName like '%" & safeTxt & "%'")
        End If

        dvw.Sort = "GroupName"
        LstGroups.DataContext = dvw
    End Sub

    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        ' ExtraFilter is passed here, so both it and the Hidden clause apply to this list.
        dvw = groups.GetListGroups(ExtraFilter)
        ' Unlike Load, this path sorts by GroupName.
        dvw.Sort = "GroupName"
        LstGroups.DataContext = dvw

        _IsLoading = False
    End Sub


    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub

    ''' <summary>
    ''' The preview event fires before child elements in the footer can handle the click.
    ''' </summary>
    Private Sub SptExtendedEdit1_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    Private Sub CtrlGroupsSelection_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        SetFocusText()
    End Sub

    Public Sub Addnew() Handles imgAddNew.MouseDown

        AddNewITem()
    End Sub

    Public Sub AddNewITem()
        Dim sc As New UserControls.ScrGroupsDetail
        ' This separate instance only supplies the default ID, leaving groups untouched until the
        ' dialog uses it.
        Dim Groupt As New ClsGroups
        sc.DefaulValues.Add("GroupID", Groupt.GetDefaultID())
        groups.ConnectionStringDatabase = ConnectionString
        sc.Groups = groups
        sc.Owner = Window.GetWindow(Me)
        sc.StatusAddNew()
        sc.ShowDialog()
        ' The dialog signals a saved record by setting its Tag to "OK"; any other value leaves the
        ' list as it was.
        If sc.Tag = "OK" Then
            Load()
            ' Selects whichever row comes last in the reloaded list, which depends on the order
            ' GetListGroups returns.
            LstGroups.SelectedIndex = LstGroups.Items.Count - 1
        End If
    End Sub

    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub

    Sub deleteItem()

        If IsItemSelected() = False Then Exit Sub
        ' Fetching the selected record fills GroupName for the prompt and sets the record that
        ' Delete removes.
        groups.Fetch(GetGroupID)
        If APControls.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & groups.GroupName & "?", "Albatross Rss", Window.GetWindow(Me)) = True Then

            If groups.Delete() = False Then
                ' On failure the list is not reloaded and the error text from groups is shown.
                MsgBox(groups.ErrorMessage)
            Else
                Load()
            End If
        End If
    End Sub

    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub

    Public Sub UptdateItem()

        If IsItemSelected() = False Then Exit Sub
        ' Load rebinds the list, so the index is saved here and restored after a successful save.
        Dim index As Integer = LstGroups.SelectedIndex
        Dim sc As New UserControls.ScrGroupsDetail
        sc.Groups = groups

        sc.StatusUpdate(GetGroupID)
        sc.Owner = Window.GetWindow(Me)
        sc.ShowDialog()

        If sc.Tag = "OK" Then
            Load()
            LstGroups.SelectedIndex = index
        End If

    End Sub

    Private Sub CtrlGroupsSelection_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        ' Modifiers must equal Control exactly, so Ctrl+Shift+U does not match; the preview event
        ' catches keys even when the search box has focus.
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.U Then UptdateItem()
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.A Then AddNewITem()
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.D Then deleteItem()
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.L Then RaiseEvent ClickEdit()
    End Sub

    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        ' Enter confirms only when the search leaves exactly one group, which is selected and
        ' reported.
        If LstGroups.Items.Count = 1 Then
            LstGroups.SelectedIndex = 0
            OkClick()
        End If
    End Sub
    Private Sub RmAddNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmAddNew.Click
        AddNewITem()
    End Sub

    Private Sub RmUpdate_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmUpdate.Click
        UptdateItem()
    End Sub

    Private Sub RmDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmDelete.Click
        deleteItem()
    End Sub

    Private Sub Rmatagrid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        ' Clicking the corner image reloads the list from the database and clears any search
        ' filter.
        Load()
    End Sub

    Public Sub Refresh() Implements Interfaces.ISelection.Refresh

    End Sub
    Public Function LayoutSelectionScreen()
        ' Gives the list a minimum height of 200 and a one-unit border.
        LstGroups.MinHeight = 200
        LstGroups.BorderThickness = New Thickness(1)
    End Function

End Class
