' A WPF control that lists connection records and lets the user pick, add, edit or delete one,
' exposing the ISelection contract so a host can drive it. The host sets ConnectionString, which
' is also pushed into the shared connections object, then calls Load to fetch rows through
' ExtraFilter and bind them as the list's DataContext. Search, the alphabetic button and the
' corner image rebind that same list. Choosing a row stores its ConnectionID and raises ClickItem.
' Add, update and delete go through a detail dialog or a confirm prompt that share the connections
' object, and the list reloads after each succeeds.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.ComponentModel
Imports APControls
Imports Interfaces

Partial Public Class CtrlConnectionsSelection
    Inherits UserControl
    Implements ISelection
    Public Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum
    Public SelectionView As viewLayout
    ''' <summary>
    ''' Shared by list queries, the detail dialogs and delete; Unload swaps in a fresh instance, so
    ''' ConnectionString must be assigned again to push a database string into the new one.
    ''' </summary>
    Public connections As New Crm.ClsConnections
    Private _connectionstring As String
    Private _IsLoading As Boolean
    Private dvw As DataView


    Public Sub Unload()
        connections = New Crm.ClsConnections
    End Sub

    Public Sub itemMouseOver(sender As Object, e As Input.MouseEventArgs)

    End Sub

    ''' <summary>
    ''' A left-button release on the list commits the selection; okClick does nothing when no row is
    ''' selected.
    ''' </summary>
    Private Sub LstConnections_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles LstConnections.MouseUp
        If e.ChangedButton = Input.MouseButton.Left Then
            okClick()
        End If
    End Sub




    Private Sub LstConnections_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles LstConnections.SelectionChanged

    End Sub

    ''' <summary>
    ''' Typed Object for the interface but kept in a String field; the setter forwards the value to
    ''' connections so every later query uses it.
    ''' </summary>
    Public Property ConnectionString As Object Implements ISelection.ConnectionString
        Get
            Return _connectionstring
        End Get
        Set(value As Object)
            _connectionstring = value
            connections.ConnectionStringDatabase = value
        End Set


    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Also used as the reload after add, update, delete and the corner click, so any search text
    ''' filter and Name sort in effect are replaced by the plain ExtraFilter list.
    ''' </summary>
    Public Sub Load() Implements ISelection.Load
        _IsLoading = True
        loadAlfabet()
        LstConnections.IsTabStop = False
        SetFocusText()
        _IsLoading = False
    End Sub

    ''' <summary>
    ''' Hidden keeps the footer's layout space while Collapsed removes the grid-edit item's space
    ''' entirely.
    ''' </summary>
    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        Rmatagrid.Visibility = Windows.Visibility.Collapsed
    End Sub

    Public Sub visiblemenus(vis As System.Windows.Visibility)
        'nothing

        'nothing 
    End Sub

    Public Property UniqueIdentifier As Guid Implements ISelection.UniqueIdentifier

    Dim _NoHidden As Boolean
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
    ''' Example: with Hidden True and a stored filter of "GroupID = 3" this returns "GroupID = 3 and
    ''' Hidden = False"; with an empty stored filter it returns " Hidden = False"; with Hidden False
    ''' the stored text comes back unchanged.
    ''' </summary>
    Public Property ExtraFilter As String Implements ISelection.ExtraFilter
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
        Set(value As String)
            _ExtraFilter = value
        End Set
    End Property


    ''' <summary>
    ''' Binds the default collection view instead of the DataView, so rows are grouped and ordered
    ''' by GroupsGroupName, then by Sequence within each group.
    ''' </summary>
    Function loadAlfabet2()
        dvw = connections.GetListConnections(ExtraFilter)
        Dim dataView As ICollectionView = CollectionViewSource.GetDefaultView(dvw)
        dataView.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
        dataView.SortDescriptions.Add(New SortDescription("GroupsGroupName", ComponentModel.ListSortDirection.Ascending))
        dataView.SortDescriptions.Add(New SortDescription("Sequence", ComponentModel.ListSortDirection.Ascending))

        LstConnections.DataContext = dataView

    End Function
    ''' <summary>
    ''' Binds the DataView directly with no sort of its own, so rows keep the order
    ''' GetListConnections returns.
    ''' </summary>
    Function loadAlfabet()

        dvw = connections.GetListConnections(ExtraFilter)
        LstConnections.DataContext = dvw

    End Function


    Public Sub SetVisibility(VisState As Visibility) Implements ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub


    Public Sub SetFocusText() Implements ISelection.SetFocusText
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub

    Public Event ClickItem(Key As Guid) Implements ISelection.ClickItem
    Public Event ClickItemLong(ByVal ID As Guid) Implements ISelection.ClickItemLong
    Public Event ClickEdit() Implements ISelection.ClickEdit
    Public Event ClickClose() Implements ISelection.ClickClose
    Public Event ClickItemUrl(ByVal Url As String) Implements ISelection.ClickItemUrl
    Public Event ClickItemListUrl(ByVal Urls As List(Of String)) Implements ISelection.ClickItemListUrl


    ''' <summary>
    ''' SelectedIndex is -1 exactly when the list has no selection.
    ''' </summary>
    Function IsItemSelected() As Boolean Implements ISelection.IsItemSelected
        If LstConnections.SelectedIndex <> -1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the ConnectionID column of the selected DataRowView, passes it through
    ''' Crm.ClsGuid.ToGuid and builds a Guid from that; with no selection the function falls through
    ''' and returns Guid.Empty, so callers check IsItemSelected first.
    ''' </summary>
    Public Function GetConnectionID() As Guid

        If LstConnections.SelectedIndex <> -1 Then
            Dim rw As DataRowView = LstConnections.SelectedItem
            Return New Guid(Crm.ClsGuid.ToGuid(rw("ConnectionID")))
        End If
    End Function

    ''' <summary>
    ''' ConnectionID is stored before ClickItem is raised so handlers can read it from the control;
    ''' with no selection ReturnOk keeps whatever value it had.
    ''' </summary>
    Public Sub OkClick()
        If Not LstConnections.SelectedIndex = -1 Then
            ConnectionID = GetConnectionID()
            RaiseEvent ClickItem(ConnectionID)
            ReturnOk = True


        End If
    End Sub
    Public Property ReturnOk As Boolean Implements Interfaces.ISelection.ReturnOk

    Dim _connectionid As New Guid
    Public Property ConnectionID As Guid
        Get
            Return _connectionid
        End Get
        Set(value As Guid)
            _connectionid = value
        End Set
    End Property

    ''' <summary>
    ''' Single quotes are doubled so the text stays inside the quoted pattern: typing a'b gives
    ''' "Name like '%a''b%'", followed by " and " plus ExtraFilter when that filter is non-empty, so
    ''' the Hidden clause also applies.
    ''' </summary>
    Private Sub Alfabetsearch(txt As String) Handles SearchAlfabet.searchChanged
        If ExtraFilter <> "" Then
            dvw = connections.GetListConnections("Name like '%" & Replace(txt, "'", "''") & "%' and " & ExtraFilter)
        Else
            dvw = connections.GetListConnections("Name like '%" & Replace(txt, "'", "''") & "%'")
        End If
        dvw.Sort = "Name"
        LstConnections.DataContext = dvw
    End Sub



    ''' <summary>
    ''' Unlike Alfabetsearch, no search text is applied here, so this shows every row ExtraFilter
    ''' allows.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick


        _IsLoading = True

        ' ExtraFilter is passed, so this list keeps the caller's filter and the Hidden clause,
        ' sorted by Name.
        dvw = connections.GetListConnections(ExtraFilter)
        dvw.Sort = "Name"
        LstConnections.DataContext = dvw

        _IsLoading = False

    End Sub


    ''' <summary>
    ''' Only signals the host; closing or hiding the control is left to the ClickClose handler.
    ''' </summary>
    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub
    
    ''' <summary>
    ''' The Preview event fires before child elements in the footer can handle the button press.
    ''' </summary>
    Private Sub SptExtendedEdit1_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        'ButtonEdit click
        RaiseEvent ClickEdit()
    End Sub
    Private Sub CtrlConnectionsSelection_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetFocusText()
    End Sub


    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub
    ''' <summary>
    ''' Pushes the current connection string into the shared connections object before the dialog
    ''' uses it, and seeds GroupID from Crm.ClsGroups.GetDefaultID.
    ''' </summary>
    Public Sub AddNewITem()
        Dim frmDetail As New ScrConnectionsDetail
        Dim grps As New Crm.ClsGroups
        frmDetail.DefaulValues.Add("GroupID", grps.GetDefaultID)

        connections.ConnectionStringDatabase = ConnectionString
        frmDetail.Connections = connections
        frmDetail.Owner = Window.GetWindow(Me)
        frmDetail.StatusAddNew()
        frmDetail.ShowDialog()
        ' The dialog reports success only through Tag = "OK"; any other value leaves the list
        ' untouched.
        If frmDetail.Tag = "OK" Then
            Load()
            ' Selects the last row of the reloaded list; if the list is empty this is -1, which
            ' clears the selection.
            LstConnections.SelectedIndex = LstConnections.Items.Count - 1
        End If
    End Sub

    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub
    Public Sub deleteItem()
        If Not IsItemSelected() Then
            Exit Sub
        End If

        ' Fetching loads the selected record into the shared object, so its Name can appear in the
        ' prompt and Delete acts on that record.
        connections.Fetch(GetConnectionID())
        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & connections.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then
            If Not connections.Delete() Then
                MsgBox(connections.ErrorMessage)
            Else
                'Reload
                Load()

            End If

        End If
    End Sub

    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub

    Public Sub UptdateItem()

        If Not IsItemSelected() Then
            Exit Sub
        End If
        ' Saved before the dialog because Load rebinds the list and drops the selection, which is
        ' restored to the same position after a successful save.
        Dim LastIndex = LstConnections.SelectedIndex
        Dim frmDetail As New ScrConnectionsDetail
        frmDetail.Connections = connections
        frmDetail.StatusUpdate(GetConnectionID())
        frmDetail.Owner = Window.GetWindow(Me)
        frmDetail.ShowDialog()
        If frmDetail.Tag = "OK" Then
            Load()

            LstConnections.SelectedIndex = LastIndex
        End If

    End Sub

    Private Sub CtrlConnectionsSelection_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        ' The equality test matches Control alone, so Ctrl+Shift+U and similar combinations are
        ' ignored.
        If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Input.Key.U Then
            UptdateItem()
        End If

        If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Input.Key.A Then
            AddnewITem()
        End If

        If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Input.Key.D Then
            deleteItem()
        End If


        If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Input.Key.L Then
            RaiseEvent ClickEdit()
        End If


    End Sub

    ''' <summary>
    ''' Enter picks a row only when exactly one row is listed; with zero or several matches nothing
    ''' happens.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick

        If LstConnections.Items.Count = 1 Then
            LstConnections.SelectedIndex = 0
            okClick()
        End If

    End Sub

    ''' <summary>
    ''' The ribbon menu items call the same methods as the image buttons and shortcuts.
    ''' </summary>
    Private Sub RmAddNew_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RmAddNew.Click
        AddNewITem()
    End Sub

    Private Sub RmUpdate_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RmUpdate.Click
        UptdateItem()
    End Sub

    Private Sub RmDelete_Click(sender As Object, e As Windows.RoutedEventArgs) Handles RmDelete.Click
        deleteItem()
    End Sub

    Private Sub Rmatagrid_Click(sender As Object, e As Windows.RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' Reloads the full list, discarding the current search filter.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(sender As Object, e As Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown

        Load()
    End Sub

    Public Sub Refresh() Implements ISelection.Refresh
    End Sub

    ''' <summary>
    ''' Gives the list a minimum height of 200 and a one-unit border when shown as a selection
    ''' screen.
    ''' </summary>
    Public Function LayoutSelectionScreen()
        LstConnections.MinHeight = 200
        LstConnections.BorderThickness = New Thickness(1)
    End Function
End Class
