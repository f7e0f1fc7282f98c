' A WPF selection control that shows records from a Crm.ClsForbidden object in a list box,
' filtered by an optional caller filter and a Hidden clause. Load, the search handler and the
' alphabetic handler each ask GetListForbidden for a new DataView and bind it as the list's
' DataContext. A left mouse-up, or Enter when exactly one match remains, reads the selected row's
' ForBiddenID, raises ClickItem and sets ReturnOk. Add, update and delete open a detail dialog or
' a confirmation box that work on the same ClsForbidden instance, then call Load to refresh the
' list. ConnectionString should be set before Load, because the Forbidden object carries it into
' every query.
Imports System.Data.SqlClient
Imports System.Data
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls.Primitives
Imports system.Object
Imports Interfaces


Public Class CtrlForbiddenSelection
    Inherits System.Windows.Controls.UserControl
    Implements Interfaces.ISelection
    Public Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum
    Public SelectionView As viewLayout
    Public Sub Unload()
        ' Replaces the shared Forbidden object. The connection string set earlier is carried over
        ' to the new instance.
        Forbidden = New Crm.ClsForbidden
        Forbidden.ConnectionStringDatabase = _connectionstring
    End Sub
    Public Sub itemMouseOver(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
    End Sub

    ''' <summary>
    ''' Any left-button release over the list commits the current selection, even a click on a row
    ''' that is already selected. With no row selected, OkClick does nothing.
    ''' </summary>
    Private Sub LstForbidden_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstForbidden.MouseUp
        If e.ChangedButton = Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub

    Private Sub LstForbidden_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstForbidden.SelectionChanged
    End Sub


    Private _connectionstring As String
    Dim dvw As DataView
    Private _UniqueIdentifier As System.Guid
    Private _NoHidden As Boolean
    Private _ExtraFilter As String = ""
    Private _IsLoading As Boolean


    ''' <summary>
    ''' The property is untyped, so it is Object. The setter also pushes the value into Forbidden,
    ''' so later GetListForbidden, Fetch and Delete calls use it.
    ''' </summary>
    Public Property ConnectionString() Implements Interfaces.ISelection.ConnectionString
        Get
            Return _connectionstring
        End Get
        Set(ByVal value)

            _connectionstring = value
            Forbidden.ConnectionStringDatabase = value
        End Set
    End Property
    ''' <summary>
    ''' The same instance is given to the detail dialog in AddNewITem and UptdateItem, and
    ''' deleteItem uses it for Fetch and Delete.
    ''' </summary>
    Public forbidden As New Crm.ClsForbidden
    Private _ReturnOk As Boolean
    ''' <summary>
    ''' Nothing on a Guid gives Guid.Empty until OkClick stores a real id.
    ''' </summary>
    Dim _forbiddenid As System.Guid = Nothing
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()


    End Sub

    ''' <summary>
    ''' loadAlfabet applies ExtraFilter but no sort, so after Load the rows appear in the order
    ''' GetListForbidden returns them. Tab stop is turned off on the list and focus goes to the
    ''' search box.
    ''' </summary>
    Public Sub Load() Implements Interfaces.ISelection.Load
        _IsLoading = True
        loadAlfabet()

        LstForbidden.IsTabStop = False
        SetFocusText()
        _IsLoading = False
    End Sub
    ''' <summary>
    ''' Hidden keeps the footer's layout space, while Collapsed removes the grid menu entry from the
    ''' layout entirely.
    ''' </summary>
    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        Rmatagrid.Visibility = Windows.Visibility.Collapsed
    End Sub
    Public Sub visiblemenus(ByVal vis As Windows.Visibility)
    End Sub

#Region "Properties"
    Public Property UniqueIdentifier() As Guid Implements ISelection.UniqueIdentifier
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal Value As Guid)

            _UniqueIdentifier = Value
        End Set
    End Property
    ''' <summary>
    ''' When True, ExtraFilter adds a clause that excludes hidden rows. The backing field is
    ''' _NoHidden.
    ''' </summary>
    Public Property Hidden() As Boolean Implements ISelection.Hidden
        Get
            Return _NoHidden
        End Get
        Set(ByVal Value As Boolean)
            _NoHidden = Value
        End Set
    End Property

    ''' <summary>
    ''' With Hidden True and an empty _ExtraFilter, the result is " Hidden = False". With Hidden
    ''' True and "A = 1", it is "A = 1 and Hidden = False". With Hidden False, _ExtraFilter is
    ''' returned unchanged.
    ''' </summary>
    Public Property ExtraFilter() As String Implements ISelection.ExtraFilter
        Get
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

        Set(ByVal Value As String)
            _ExtraFilter = Value
        End Set
    End Property
    ''' <summary>
    ''' Groups rows by GroupsGroupName through the view's default collection view, then sorts by
    ''' group and by Sequence within each group.
    ''' </summary>
    Public Function loadAlfabet2()
        dvw = Forbidden.GetListForbidden(ExtraFilter)
        Dim myView As ICollectionView = CollectionViewSource.GetDefaultView(dvw)
        myView.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
        myView.SortDescriptions.Add(New SortDescription("GroupsGroupName", System.ComponentModel.ListSortDirection.Ascending))
        myView.SortDescriptions.Add(New SortDescription("Sequence", System.ComponentModel.ListSortDirection.Ascending))
        LstForbidden.DataContext = myView
    End Function
    Public Function loadAlfabet()
        dvw = Forbidden.GetListForbidden(ExtraFilter)

        LstForbidden.DataContext = dvw

    End Function

    Public Sub SetVisibility(ByVal VisState As System.Windows.Visibility) Implements Interfaces.ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub

    Public Sub SetFocusText() Implements Interfaces.ISelection.SetFocusText
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub

    Public Event ClickItem(ByVal forbiddenid As Guid) Implements Interfaces.ISelection.ClickItem
    Public Event ClickItemLong(ByVal forbiddenid As Guid) Implements Interfaces.ISelection.ClickItemLong


    Public Event ClickEdit() Implements ISelection.ClickEdit
    Public Event ClickClose() Implements ISelection.ClickClose
    Public Event ClickItemUrl(ByVal url As String) Implements ISelection.ClickItemUrl
    Public Event ClickItemListUrl(ByVal Urls As List(Of String)) Implements ISelection.ClickItemListUrl


    ''' <summary>
    ''' With no selection the function reaches its end without a Return, so it yields the Boolean
    ''' default, False.
    ''' </summary>
    Public Function IsItemSelected() As Boolean Implements Interfaces.ISelection.IsItemSelected
        If LstForbidden.SelectedIndex <> -1 Then
            Return True
        End If
    End Function
    ''' <summary>
    ''' Converts the selected row's ForBiddenID column with Crm.ClsGuid.ToGuid and wraps the result
    ''' in a Guid. With no selection it returns the default, Guid.Empty.
    ''' </summary>
    Public Function GetForBiddenID() As Guid
        Dim row As System.Data.DataRowView

        If LstForbidden.SelectedIndex <> -1 Then
            row = CType(LstForbidden.SelectedItem, System.Data.DataRowView)
            Return New Guid(Crm.ClsGuid.ToGuid(row("ForBiddenID")))
        End If
    End Function
    ''' <summary>
    ''' ForBiddenID is stored before ClickItem is raised, so handlers can read it. ReturnOk becomes
    ''' True only after all handlers have run.
    ''' </summary>
    Public Sub OkClick()
        If LstForbidden.SelectedIndex <> -1 Then


            ForBiddenID = GetForBiddenID()
            RaiseEvent ClickItem(ForBiddenID)
            ReturnOk = True


        End If
    End Sub

    Public Property ReturnOk() As Boolean Implements Interfaces.ISelection.ReturnOk
        Get
            Return _ReturnOk
        End Get
        Set(ByVal Value As Boolean)
            _ReturnOk = Value
        End Set
    End Property
    Public Property ForBiddenID() As System.Guid
        Get
            Return _forbiddenid
        End Get
        Set(ByVal Value As System.Guid)
            _forbiddenid = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Apostrophes are doubled so the text stays a valid quoted literal. For example, O'Neil
    ''' becomes "Name like '%O''Neil%'". The caller filter and Hidden clause are ANDed after the
    ''' name test. Empty text gives the pattern '%%', which matches any name.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        txt = Replace(txt, "'", "''")
        If ExtraFilter <> "" Then
            dvw = Forbidden.GetListForbidden("Name like '%" + txt + "%' and " + ExtraFilter)
        Else
            dvw = Forbidden.GetListForbidden("Name like '%" + txt + "%'")
        End If

        dvw.Sort = "Name"

        LstForbidden.DataContext = dvw

    End Sub

    ''' <summary>
    ''' Unlike Load, this reload sorts by Name, and it drops any search text.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        ' ExtraFilter is applied, so rows removed by the caller filter or the Hidden clause stay
        ' out of this list.
        dvw = Forbidden.GetListForbidden(ExtraFilter)
        dvw.Sort = "Name"
        LstForbidden.DataContext = dvw
        _IsLoading = False
    End Sub
    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub

    Private Sub SptExtendedEdit1_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' Focuses the search box when the control is shown, independently of Load.
    ''' </summary>
    Private Sub CtrlForbiddenSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetFocusText()
    End Sub
    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub
    ''' <summary>
    ''' GroupID is defaulted from ClsGroups.GetDefaultID, and the connection string is pushed again
    ''' before the dialog opens. A Tag of "OK" marks a save; the list is then reloaded and its last
    ''' entry selected.
    ''' </summary>
    Public Sub AddNewITem()
        Dim frm As New ScrForbiddenDetail
        Dim Groups As New Crm.ClsGroups
        frm.DefaulValues.Add("GroupID", Groups.GetDefaultID)
        Forbidden.ConnectionStringDatabase = ConnectionString
        frm.Forbidden = Forbidden
        frm.Owner = Window.GetWindow(Me)
        frm.StatusAddNew()
        frm.ShowDialog()
        If frm.Tag = "OK" Then
            Load()
            LstForbidden.SelectedIndex = LstForbidden.Items.Count - 1
        End If
    End Sub
    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub
    ''' <summary>
    ''' Fetch loads the selected record so its Name can appear in the confirmation. If Delete fails,
    ''' its ErrorMessage is shown and the list is left as it was.
    ''' </summary>
    Public Sub deleteItem()
        If IsItemSelected() = False Then
            Exit Sub
        End If
        Forbidden.Fetch(GetForBiddenID)

        If APControls.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & Forbidden.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then
            If Forbidden.Delete() = False Then
                MsgBox(Forbidden.ErrorMessage)
            Else
                Load()
            End If
        End If
    End Sub
    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub
    ''' <summary>
    ''' The index is saved before the dialog because Load rebinds the list and clears the selection.
    ''' The same position is selected afterwards, which is a different row if the reload changed the
    ''' order.
    ''' </summary>
    Public Sub UptdateItem()

        Dim oldrow As Integer
        Dim frm As ScrForbiddenDetail
        If IsItemSelected() = False Then
            Exit Sub
        End If

        oldrow = LstForbidden.SelectedIndex

        frm = New ScrForbiddenDetail
        frm.Forbidden = Forbidden
        frm.StatusUpdate(GetForBiddenID)
        frm.Owner = Window.GetWindow(Me)

        frm.ShowDialog()
        If frm.Tag = "OK" Then

            Load()

            LstForbidden.SelectedIndex = oldrow
        End If

    End Sub

    Private Sub CtrlForbiddenSelection_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        ' The modifiers are compared with =, so only Control alone matches; Ctrl+Shift+U does not.
        ' The event is never marked handled, so the key still reaches child controls.
        If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Input.Key.U Then
            UptdateItem()
        End If
        If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Input.Key.A Then
            AddNewITem()
        End If
        If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Input.Key.D Then
            deleteItem()
        End If
        If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Input.Key.L Then
            RaiseEvent ClickEdit()
        End If
    End Sub
    ''' <summary>
    ''' The single remaining row is selected first so that OkClick has a selection to commit.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstForbidden.Items.Count = 1 Then
            LstForbidden.SelectedIndex = 0
            OkClick()
        End If

    End Sub

    Private Sub RmAddNew_Click(sender As Object, e As RoutedEventArgs) Handles RmAddNew.Click
        AddNewITem()
    End Sub

    Private Sub RmUpdate_Click(sender As Object, e As RoutedEventArgs) Handles RmUpdate.Click
        UptdateItem()
    End Sub

    Private Sub RmDelete_Click(sender As Object, e As RoutedEventArgs) Handles RmDelete.Click
        deleteItem()
    End Sub

    Private Sub Rmatagrid_Click(sender As Object, e As RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' Reloads with only ExtraFilter, which clears any search narrowing.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub

#Region "Not Used"
    ''' <summary>
    ''' Required by ISelection but has no body; the list is refreshed through Load instead.
    ''' </summary>
    Public Sub Refresh() Implements ISelection.Refresh

    End Sub

    Public Function LayoutSelectionScreen()
        LstForbidden.MinHeight = 200
        LstForbidden.BorderThickness = New System.Windows.Thickness(1)
    End Function
#End Region

End Class
