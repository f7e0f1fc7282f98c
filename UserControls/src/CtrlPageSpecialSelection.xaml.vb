' A WPF selection control that lists page-special records from a DataView fetched through the
' pagespecial object and bound as the list's DataContext. Load shows the filtered list sorted by
' Sequence. Typing in the search box fetches rows whose Name contains the text, sorted by Name.
' The alphabetic button fetches the whole filtered list sorted by Name. A left mouse-up on the
' list, or Enter when exactly one row shows, reads the selected row's PageSpecialID, raises
' ClickItem and sets ReturnOk.
Imports Crm.ClsPageSpecial
Imports Crm.ClsGuid
Imports System.Windows.input
Imports Interfaces
Imports System.Windows.Media.Animation

Imports Crm.ClsRelation
Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data

Public Class CtrlPageSpecialSelection
    Implements Interfaces.ISelection


    Public Enum viewLayout
        Alfabet = 0
        Tree = 1
        Block = 2
    End Enum
    Public SelectionView As viewLayout
    ''' <summary>
    ''' Every fetch goes through this object. Unload swaps in a new instance, and this control
    ''' passes the connection string to it only when ConnectionString is assigned again.
    ''' </summary>
    Public pagespecial As Crm.ClsPageSpecial = New Crm.ClsPageSpecial
    Private _connectionstring As String
    Public Sub Unload()
        pagespecial = New Crm.ClsPageSpecial
    End Sub
    Private _IsLoading As Boolean

    Public Sub itemMouseOver(sender As Object, e As System.Windows.Input.MouseEventArgs)
    End Sub

    ''' <summary>
    ''' Only a left-button release confirms the current selection. Right and middle releases are
    ''' ignored.
    ''' </summary>
    Private Sub LstPageSpecial_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles lstPageSpecial.MouseUp
        If e.ChangedButton <> Input.MouseButton.Left Then
            Exit Sub
        End If

        OkClick()
    End Sub
    Private Sub LstPageSpecial_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles lstPageSpecial.SelectionChanged
    End Sub
    ''' <summary>
    ''' The setter stores the value locally and on pagespecial. Because the backing field is a
    ''' String, a non-string value is converted when it is stored.
    ''' </summary>
    Public Property ConnectionString As Object Implements ISelection.ConnectionString
        Get
            Return _connectionstring
        End Get
        Set(value As Object)
            _connectionstring = value
            pagespecial.ConnectionStringDatabase = value
        End Set
    End Property

    Public Sub New()
        ' Dit aanroep is vereist voor de ontwerpfunctie.
        InitializeComponent()

        ' Voeg alle initialisaties toe na de aanroep van InitializeComponent().

    End Sub
    Public Sub Load() Implements Interfaces.ISelection.Load
        _IsLoading = True

        loadAlfabet()
        ' Assigning 0 converts to False, so Tab skips the list and focus can stay in the search
        ' box.
        lstPageSpecial.IsTabStop = 0
        SetFocusText()
        _IsLoading = False
    End Sub

    Public Property UniqueIdentifier As System.Guid Implements ISelection.UniqueIdentifier

    Private _NoHidden As Boolean
    ''' <summary>
    ''' When True, ExtraFilter adds a clause that excludes rows whose Hidden column is True.
    ''' </summary>
    Public Property Hidden As Boolean Implements ISelection.Hidden
        Get
            Return _NoHidden
        End Get
        Set(value As Boolean)
            _NoHidden = value
        End Set
    End Property
    Private _ExtraFilter As String = ""
    Public Property ExtraFilter As String Implements ISelection.ExtraFilter
        Get
            ' For example, with Hidden True and _ExtraFilter "Active = True" this returns "Active
            ' = True and Hidden = False". With an empty _ExtraFilter it returns " Hidden = False".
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
    Dim dvw As DataView
    ''' <summary>
    ''' Groups rows under GroupsGroupName headers, sorted by group and then by Sequence, using the
    ''' default collection view of the newly fetched DataView.
    ''' </summary>
    Public Function loadAlfabet2()
        dvw = pagespecial.GetListPageSpecial(ExtraFilter)
        Dim groupView As System.ComponentModel.ICollectionView = CollectionViewSource.GetDefaultView(dvw)
        groupView.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
        groupView.SortDescriptions.Add(New SortDescription("GroupsGroupName", System.ComponentModel.ListSortDirection.Ascending))
        groupView.SortDescriptions.Add(New SortDescription("Sequence", System.ComponentModel.ListSortDirection.Ascending))
        lstPageSpecial.DataContext = groupView
    End Function

    Public Function loadAlfabet()
        dvw = pagespecial.GetListPageSpecial(ExtraFilter)
        dvw.Sort = "Sequence"
        lstPageSpecial.DataContext = dvw
    End Function

    Public Sub SetVisibility(VisState As System.Windows.Visibility) Implements ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub

    Public Sub SetFocusText() Implements ISelection.SetFocusText
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub

    Public Event ClickItem(PageSpecialid As Guid) Implements ISelection.ClickItem
    Public Event ClickItemLong(ByVal ID As Guid) Implements ISelection.ClickItemLong

    Public Event ClickEdit() Implements ISelection.ClickEdit
    Public Event ClickClose() Implements ISelection.ClickClose
    Public Event ClickItemUrl(url As String) Implements ISelection.ClickItemUrl
    Public Event ClickItemListUrl(ByVal Urls As List(Of String)) Implements ISelection.ClickItemListUrl


    Public Function IsItemSelected() As Boolean Implements ISelection.IsItemSelected
        If Me.lstPageSpecial.SelectedIndex <> -1 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns Nothing, which is Guid.Empty, when no row is selected. The cast assumes the list
    ''' items are DataRowView rows from dvw.
    ''' </summary>
    Public Function GetPageSpecialID() As Guid
        If Me.lstPageSpecial.SelectedIndex <> -1 Then
            Dim dv As DataRowView = CType(Me.lstPageSpecial.SelectedItem, DataRowView)
            Dim item = New Guid(Crm.ClsGuid.ToGuid(dv.Item("PageSpecialID")))
            Return item
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Does nothing when no row is selected, so ReturnOk keeps its earlier value.
    ''' </summary>
    Public Sub OkClick()
        If Me.lstPageSpecial.SelectedIndex <> -1 Then
            PageSpecialID = GetPageSpecialID()
            RaiseEvent ClickItem(PageSpecialID)
            ' ReturnOk is set only after ClickItem is raised, so handlers of that event still see
            ' the earlier value.
            ReturnOk = True
        End If

    End Sub

    Private _ReturnOk As Boolean
    Public Property ReturnOk As Boolean Implements Interfaces.ISelection.ReturnOk
        Get
            Return _ReturnOk
        End Get
        Set(value As Boolean)
            _ReturnOk = value
        End Set
    End Property

    Private _pagespecialid As Guid = Nothing
    Public Property PageSpecialID As Guid
        Get
            Return _pagespecialid
        End Get
        Set(value As Guid)
            _pagespecialid = value
        End Set
    End Property

    Private Sub Alfabetsearch(txt As String) Handles SearchAlfabet.searchChanged
        ' Doubling single quotes keeps the text inside the quoted literal. For example, O'Brien
        ' becomes "Name like '%O''Brien%'".
        txt = Replace(txt, "'", "''")
        ' ExtraFilter already carries the Hidden clause. With Hidden True and no caller filter,
        ' searching x gives "Name like '%x%' and  Hidden = False".
        If ExtraFilter <> "" Then
            dvw = pagespecial.GetListPageSpecial("Name like '%" & txt & "%' and " & ExtraFilter)
        Else
            dvw = pagespecial.GetListPageSpecial("Name like '%" & txt & "%'")
        End If
        ' Search results sort by Name, while Load sorts by Sequence.
        dvw.Sort = "Name"
        lstPageSpecial.DataContext = dvw
    End Sub

    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True

        ' This passes ExtraFilter, so the caller filter and the Hidden clause apply to this list.
        dvw = pagespecial.GetListPageSpecial(ExtraFilter)
        dvw.Sort = "Name"
        lstPageSpecial.DataContext = dvw
        _IsLoading = False
    End Sub

    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub


    ''' <summary>
    ''' Focusing the search box on load lets the user type a filter straight away.
    ''' </summary>
    Private Sub CtrlPageSpecialSelection_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetFocusText()

    End Sub
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        ' Auto-confirms only when the search leaves exactly one row. Zero rows or several rows
        ' leave the selection to the user.
        If lstPageSpecial.Items.Count = 1 Then
            lstPageSpecial.SelectedIndex = 0
            OkClick()
        End If

    End Sub

    ''' <summary>
    ''' Clicking the corner image reruns Load, which drops any search text filter and restores the
    ''' Sequence order.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub

    Public Sub Refresh() Implements Interfaces.ISelection.Refresh
    End Sub

    ''' <summary>
    ''' Gives the list a minimum height of 200 and a one-unit border on every side.
    ''' </summary>
    Public Function LayoutSelectionScreen()
        Dim sw = Me.lstPageSpecial
        sw.MinHeight = 200
        sw.BorderThickness = New Thickness(1)
    End Function
End Class
