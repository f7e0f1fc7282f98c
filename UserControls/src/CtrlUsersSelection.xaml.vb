' A WPF user control that lets the user pick one user from a list and reports the pick through the
' ISelection events. Load binds the list to the DataView that users.GetListUsers returns for
' ExtraFilter, then gives focus to the SearchAlfabet box. Typing in that box queries again with a
' Name filter combined with ExtraFilter, and the alphabetic button queries again without the name
' filter, both sorted by Name. A left mouse release on the list, or Enter when exactly one row is
' left, goes through OkClick, which stores the selected row's UserID, raises ClickItem and sets
' ReturnOk. ConnectionString must be set before Load, because its setter is what passes the
' connection to users.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Data
Imports System.Windows.Data
Imports System.ComponentModel
Imports Interfaces
Imports System.Windows.Input

Partial Public Class CtrlUsersSelection
    Inherits UserControl
    Implements Interfaces.ISelection

    Public Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum

    Public SelectionView As viewLayout
    ''' <summary>
    ''' Holds the connection string and serves every list query in this control; after Unload the
    ''' new instance needs ConnectionString set again.
    ''' </summary>
    Public users As New Crm.ClsUsers
#Region "Global Variabelen"
    Private _connectionstring As String
    Private _IsLoading As Boolean
    ''' <summary>
    ''' The DataView currently bound to LstUsers, replaced on every load or search.
    ''' </summary>
    Private dvw As DataView
    Private _UniqueIdentifier As Guid
    Private _NoHidden As Boolean
#End Region

    Public Sub Unload()
        users = New Crm.ClsUsers
    End Sub
    Public Sub itemMouseOver(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
    End Sub

    Private Sub LstUsers_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstUsers.MouseUp
        If e.ChangedButton = System.Windows.Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub

    Private Sub LstUsers_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstUsers.SelectionChanged

    End Sub
    Public Property ConnectionString() Implements Interfaces.ISelection.ConnectionString
        Get
            Return _connectionstring
        End Get
        Set(ByVal value)
            _connectionstring = value
            users.ConnectionStringDatabase = value
        End Set
    End Property

#Region "Constructor"
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
#End Region

    Public Property UniqueIdentifier() As Guid Implements Interfaces.ISelection.UniqueIdentifier
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As Guid)
            _UniqueIdentifier = value
        End Set
    End Property

#Region "Interface Implementation"
    Public Sub Load() Implements Interfaces.ISelection.Load
        _IsLoading = True
        loadAlfabet()
        ' Keeping the list out of the Tab order leaves keyboard focus with the search box that
        ' SetFocusText focuses next.
        LstUsers.IsTabStop = False
        SetFocusText()
        _IsLoading = False
    End Sub

    ''' <summary>
    ''' When True, ExtraFilter appends a condition that leaves out hidden users; the value is kept
    ''' in _NoHidden.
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
    Public Property ExtraFilter As String Implements Interfaces.ISelection.ExtraFilter
        Get
            ' Example: with Hidden True and _ExtraFilter "Active = True" the getter returns
            ' "Active = True and Hidden = False"; with an empty _ExtraFilter it returns " Hidden =
            ' False".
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
    Public Function loadAlfabet2()
        dvw = users.GetListUsers(ExtraFilter)
        Dim viewSource As ICollectionView = CollectionViewSource.GetDefaultView(dvw)
        ' Grouping by GroupsGroupName and sorting by group, then by Sequence, lists the users
        ' group by group in sequence order.
        viewSource.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
        viewSource.SortDescriptions.Add(New SortDescription("GroupsGroupName", ListSortDirection.Ascending))
        viewSource.SortDescriptions.Add(New SortDescription("Sequence", ListSortDirection.Ascending))
        LstUsers.DataContext = viewSource
    End Function

    Public Function loadAlfabet()
        dvw = users.GetListUsers(ExtraFilter)
        ' Binds the view as returned, so the row order is whatever GetListUsers produces.
        LstUsers.DataContext = dvw
    End Function

    Public Sub SetVisibility(ByVal VisState As System.Windows.Visibility) Implements Interfaces.ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub


    Public Sub SetFocusText() Implements Interfaces.ISelection.SetFocusText
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub

    Public Event ClickItem(ByVal uniqueIdentifier As System.Guid) Implements ISelection.ClickItem
    Public Event ClickItemLong(uniqueIdentifier As System.Guid) Implements Interfaces.ISelection.ClickItemLong
    Public Event ClickEdit() Implements Interfaces.ISelection.ClickEdit
    Public Event ClickClose() Implements Interfaces.ISelection.ClickClose
    Public Event ClickItemUrl(ByVal Url As String) Implements Interfaces.ISelection.ClickItemUrl
    Public Event ClickItemListUrl(ByVal Urls As List(Of String)) Implements Interfaces.ISelection.ClickItemListUrl

    Public Function IsItemSelected() As Boolean Implements Interfaces.ISelection.IsItemSelected
        ' SelectedIndex is -1 when no row is selected.
        If LstUsers.SelectedIndex <> -1 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function GetUserID() As Guid
        If LstUsers.SelectedIndex <> -1 Then
            Dim lvi As DataRowView = CType(LstUsers.SelectedItem, DataRowView)
            ' The row's UserID column is converted by Crm.ClsGuid.ToGuid and wrapped in a new
            ' Guid.
            Dim uid As New Guid(Crm.ClsGuid.ToGuid(lvi.Item("UserID")))
            Return uid
        Else
            ' Nothing for a Guid return gives Guid.Empty.
            Return Nothing
        End If
    End Function
    Public Sub OkClick()
        If LstUsers.SelectedIndex <> -1 Then
            ' UserID is set before ClickItem is raised so handlers can read it, and ReturnOk
            ' becomes True only after they have run.
            UserID = GetUserID()
            RaiseEvent ClickItem(UserID)
            ReturnOk = True
        End If
    End Sub
    Private _ReturnOk As Boolean
    Public Property ReturnOk As Boolean Implements Interfaces.ISelection.ReturnOk
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Private _userid As Guid = Nothing
    Public Property UserID As Guid
        Get
            Return _userid
        End Get
        Set(ByVal value As Guid)
            _userid = value
        End Set
    End Property
#Region "Search"
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        ' Doubling single quotes keeps a quote in the search text from ending the filter literal,
        ' e.g. O'Brien becomes O''Brien.
        Dim safeTxt As String = Replace(txt, "'", "''")
        If ExtraFilter <> "" Then
            ' Example: txt "an" with Hidden True and no extra filter gives "Name like '%an%' and
            ' Hidden = False".
            dvw = users.GetListUsers("Name like '%" & safeTxt & "%' and " & ExtraFilter)
        Else
            dvw = users.GetListUsers("Name like '%" & safeTxt & "%'")
        End If
        ' Search results are sorted by Name, unlike the initial load.
        dvw.Sort = "Name"
        LstUsers.DataContext = dvw
    End Sub
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        ' Like the search, this reloads with ExtraFilter, so the hidden-user rule applies here too.
        dvw = users.GetListUsers(ExtraFilter)
        dvw.Sort = "Name"
        LstUsers.DataContext = dvw
        _IsLoading = False
    End Sub

#End Region

    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub


    Private Sub CtrlUsersSelection_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetFocusText()
    End Sub

    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        ' Enter only confirms when the search has narrowed the list to a single user; otherwise
        ' nothing happens.
        If LstUsers.Items.Count = 1 Then
            LstUsers.SelectedIndex = 0
            OkClick()
        End If
    End Sub

    Private Sub IMGCorner_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        ' Clicking the corner image reloads the full list, dropping any name filter from the
        ' search.
        Load()
    End Sub

    Public Sub Refresh() Implements Interfaces.ISelection.Refresh

    End Sub
    Public Function LayoutSelectionScreen()
        ' Gives the list a minimum height of 200 and a one-unit border.
        LstUsers.MinHeight = 200
        LstUsers.BorderThickness = New Thickness(1)
    End Function

#End Region

End Class
