' Presents a searchable list of PsWd records from a ClsPsWds instance and lets the user pick, add,
' edit or delete one. Load and the search handlers ask pswds.GetListPsWds for a DataView under a
' filter string and bind it as the list's DataContext. A left click on the list or Enter with a
' single match raises ClickItem with the selected row's PsWdID and sets ReturnOk. Add and update
' open a ScrPsWdsDetail dialog that shares the same pswds object, then reload the list when the
' dialog's Tag is "OK".
Imports System.Data.SqlClient
Imports Crm
Imports interfaces
Imports NorviTia
Imports System.Windows
Imports system.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input

Partial Public Class CtrlPsWdsSelection
    Implements ISelection
    ''' <summary>
    ''' Replaces pswds with a new instance; ConnectionString is not passed on to it here, so only
    ''' later sets of ConnectionString, or AddNewITem, give it a connection string.
    ''' </summary>
    Sub Unload()
        pswds = New ClsPsWds
    End Sub
    Public pswds As ClsPsWds
    Public Sub itemMouseOver(sender As Object, e As System.Windows.Input.MouseEventArgs)
        
    End Sub


    ''' <summary>
    ''' A left-button release on the list counts as choosing the selected row. OkClick ignores the
    ''' release when no row is selected.
    ''' </summary>
    Private Sub LstPsWds_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles LstPsWds.MouseUp
        If e.ChangedButton = Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub

    Private Sub LstPsWds_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstPsWds.SelectionChanged

    End Sub


    Private _connectionstring As String
    ''' <summary>
    ''' The setter also forwards the value to pswds, so pswds must already exist when this is set;
    ''' the constructor creates it for that reason.
    ''' </summary>
    Public Property ConnectionString As Object Implements ISelection.ConnectionString
        Get
            Return _connectionstring
        End Get
        Set(value As Object)
            _connectionstring = value
            pswds.ConnectionStringDatabase = value
        End Set
    End Property
    Sub New()

        ' Created before InitializeComponent so that any ConnectionString assignment made during
        ' initialisation finds an object to forward to.
        pswds = New ClsPsWds
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private _IsLoading As Boolean

    ''' <summary>
    ''' Rebinds the list with the current ExtraFilter, takes the list out of the tab order and moves
    ''' keyboard focus into the search box.
    ''' </summary>
    Sub Load() Implements ISelection.Load

        _IsLoading = True

        loadAlfabet()
        LstPsWds.IsTabStop = False
        SetFocusText()
        _IsLoading = False

    End Sub
    ''' <summary>
    ''' Hidden keeps the two footer elements' layout space, while Collapsed removes the Rmatagrid
    ''' entry from layout completely.
    ''' </summary>
    Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        Rmatagrid.Visibility = Windows.Visibility.Collapsed
    End Sub
    Private dvw As DataView

    Sub visiblemenus(ByVal vis As Windows.Visibility)

    End Sub
    Public Property UniqueIdentifier As Guid Implements Interfaces.ISelection.UniqueIdentifier

    Public Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum
    Public SelectionView As viewLayout

    Private _NoHidden As Boolean
    ''' <summary>
    ''' Setting this to True makes the ExtraFilter getter add a Hidden = False condition.
    ''' </summary>
    Property Hidden As Boolean Implements ISelection.Hidden
        Get
            Return _NoHidden
        End Get
        Set(value As Boolean)
            _NoHidden = value
        End Set
    End Property
    Private _ExtraFilter As String = ""
    Property ExtraFilter As String Implements ISelection.ExtraFilter
        Get
            ' Combines the stored filter with the Hidden clause. With Hidden set and "X = 1"
            ' stored, the result is "X = 1 and Hidden = False"; with nothing stored it is " Hidden
            ' = False".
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
    ''' Binds through the default collection view, grouped by GroupsGroupName and sorted by group
    ''' name, then Sequence, rather than binding the raw DataView as loadAlfabet does.
    ''' </summary>
    Function loadAlfabet2() As Object
        dvw = pswds.GetListPsWds(ExtraFilter)

        Dim GroupView = CollectionViewSource.GetDefaultView(dvw)
        Dim Groupdescription As PropertyGroupDescription = New PropertyGroupDescription("GroupsGroupName")
        GroupView.GroupDescriptions.Add(Groupdescription)

        GroupView.SortDescriptions.Add(New System.ComponentModel.SortDescription("GroupsGroupName", System.ComponentModel.ListSortDirection.Ascending))
        GroupView.SortDescriptions.Add(New System.ComponentModel.SortDescription("Sequence", System.ComponentModel.ListSortDirection.Ascending))
        LstPsWds.DataContext = GroupView

    End Function
    Function loadAlfabet()
        dvw = pswds.GetListPsWds(ExtraFilter)
        LstPsWds.DataContext = dvw


    End Function

    Public Sub SetVisibility(ByVal VisState As System.Windows.Visibility) Implements Interfaces.ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub

    Public Sub SetFocusText() Implements Interfaces.ISelection.SetFocusText
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub


    Public Event ClickItem(ID As Guid) Implements ISelection.ClickItem
    Public Event ClickItemLong(ID As Guid) Implements ISelection.ClickItemLong
    Public Event ClickEdit() Implements ISelection.ClickEdit
    Public Event ClickClose() Implements ISelection.ClickClose
    Public Event ClickItemUrl(ByVal Url As String) Implements ISelection.ClickItemUrl
    Public Event ClickItemListUrl(ByVal vList As List(Of String)) Implements ISelection.ClickItemListUrl

    ''' <summary>
    ''' SelectedIndex is -1 when nothing is selected, so any other value means a row is chosen.
    ''' </summary>
    Public Function IsItemSelected() As Boolean Implements Interfaces.ISelection.IsItemSelected
        If LstPsWds.SelectedIndex <> -1 Then
            Return True
        End If
        Return False

    End Function
    ''' <summary>
    ''' Reads the PsWdID column of the selected DataRowView and converts it through ClsGuid. Callers
    ''' check for a selection before relying on the result.
    ''' </summary>
    Public Function GetPsWdID() As Guid
        Dim dvr As DataRowView

        If LstPsWds.SelectedIndex <> -1 Then
            dvr = LstPsWds.SelectedItem
            Return New Guid(ClsGuid.ToGuid(CType(dvr("PsWdID"), Guid)))
        End If
    End Function

    ''' <summary>
    ''' Stores the chosen ID in PsWdID before raising ClickItem, so handlers can read either the
    ''' event argument or the property.
    ''' </summary>
    Public Sub OkClick()
        If LstPsWds.SelectedIndex <> -1 Then
            PsWdID = GetPsWdID()

            RaiseEvent clickitem(PsWdID)
            ReturnOk = True
        End If

    End Sub
    Private _ReturnOk As Boolean
    Public Property ReturnOk As Boolean Implements ISelection.ReturnOk
        Set(value As Boolean)
            _ReturnOk = value
        End Set
        Get
            Return _ReturnOk
        End Get
    End Property
    Private _pswdid As Guid
    Public Property PsWdID As Guid
        Get
            Return _pswdid
        End Get
        Set(value As Guid)

            _pswdid = value

        End Set
    End Property


    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        ' Doubles single quotes so the typed text stays inside the quoted literal. For example,
        ' O'Brien becomes PassWordName like '%O''Brien%'.
        Dim safeTxt As String = Replace(txt, "'", "''")
        ' The name condition is combined with ExtraFilter, which also carries the Hidden clause,
        ' so searching keeps the same restrictions that Load applies.
        If ExtraFilter <> "" Then
            dvw = pswds.GetListPsWds("PassWordName like '%" & safeTxt & "%' and " & ExtraFilter)
        Else
            dvw = pswds.GetListPsWds("PassWordName like '%" & safeTxt & "%'")
        End If

        dvw.Sort = "PassWordName"

        LstPsWds.DataContext = dvw
    End Sub
    ''' <summary>
    ''' Loads with an empty filter, so ExtraFilter and the Hidden restriction do not apply to this
    ''' list, which is sorted by name.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True

        dvw = pswds.GetListPsWds("")
        dvw.Sort = "PassWordName"
        LstPsWds.DataContext = dvw


        _IsLoading = False
    End Sub
    Private Sub hpEditForm_Close(sender As Object, e As Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub
    Private Sub SptExtendedEdit1_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    Private Sub CtrlPsWdsSelection_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetFocusText()
    End Sub
    Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub
    ''' <summary>
    ''' Gives the dialog a default GroupID and the current UserID. It also hands over pswds after
    ''' re-applying ConnectionString, so the dialog saves through the same connection.
    ''' </summary>
    Public Sub AddNewITem()
        Dim Frm As New ScrPsWdsDetail
        Dim grps As New ClsGroups
        Frm.DefaulValues.Add("GroupID", grps.GetDefaultID)
        pswds.ConnectionStringDatabase = ConnectionString
        Frm.DefaulValues.Add("UserID", user.UserID)
        Frm.PsWds = pswds
        Frm.Owner = Window.GetWindow(Me)
        Frm.StatusAddNew()

        Frm.ShowDialog()

        ' The dialog signals a save by setting Tag to "OK"; on any other outcome the list is left
        ' as it was.
        If Frm.Tag = "OK" Then
            Load()
            ' After reloading, the last row of the unsorted reloaded list is selected.
            LstPsWds.SelectedIndex = Me.LstPsWds.Items.Count - 1
        End If


    End Sub

    Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub

    Public Sub deleteItem()
        If Not IsItemSelected() Then

            Return
        End If


        ' Fetches the selected record first so its PassWordName can appear in the confirmation
        ' text.
        pswds.Fetch(GetPsWdID)
        If Not APControls.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & pswds.PassWordName & "?", "Albatross Rss", Window.GetWindow(Me)) Then
            Return
        End If


        ' Delete reports failure by returning False, and the reason is shown from ErrorMessage.
        ' The list is reloaded only after a successful delete.
        If Not pswds.Delete Then
            MsgBox(pswds.ErrorMessage)
            Return
        End If
        Load()


    End Sub

    Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub
    Public Sub UptdateItem()
        If Not IsItemSelected() Then

            Return
        End If

        ' The index is saved before the dialog opens so the same position can be selected again
        ' after Load rebinds the list.
        Dim selindex As Integer = LstPsWds.SelectedIndex
        Dim Frm As New ScrPsWdsDetail
        Frm.PsWds = pswds
        Frm.StatusUpdate(GetPsWdID)
        Frm.Owner = Window.GetWindow(Me)
        Frm.ShowDialog()

        If Frm.Tag = "OK" Then
            Load()
            LstPsWds.SelectedIndex = selindex
        End If
    End Sub

    Private Sub CtrlPsWdsSelection_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        ' Modifiers is compared for equality, so these shortcuts fire only for Ctrl alone. For
        ' example, Ctrl+Shift+U does not trigger an update.
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.U Then

            UptdateItem()
        End If
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.A Then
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
    ''' Enter in the search box picks a row only when the filter has narrowed the list to exactly
    ''' one item.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstPsWds.Items.Count = 1 Then
            LstPsWds.SelectedIndex = 0
            OkClick()
        End If

    End Sub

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

    Private Sub IMGCorner_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub

#Region "INTERFACE ISELECTION"


    Function LayoutSelectionScreen()
        ' Sets a minimum height of 200 and a one-unit border around the list.
        Me.LstPsWds.MinHeight = 200
        Me.LstPsWds.BorderThickness = New Thickness(1)
    End Function

    Public Sub Refresh() Implements ISelection.Refresh

    End Sub

#End Region 'INTERFACE ISELECTION

End Class
