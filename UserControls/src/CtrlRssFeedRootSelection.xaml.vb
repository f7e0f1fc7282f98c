' A WPF selection list of RSS feed root records with a title search box, add, update and delete
' through a modal detail dialog, and an event raised when a row is chosen. Every list load asks
' the shared rssfeedroot object for a DataView and binds it as the list's DataContext, so each
' reload replaces the list's contents and drops the current selection. The ConnectionString setter
' pushes its value into rssfeedroot, and the same object is handed to the detail dialog and used
' for fetching and deleting. A row is committed by a left mouse release on the list, or by
' pressing Enter when the search leaves exactly one row.
Imports Crm
Imports Interfaces
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports APControls

''' <summary>
''' Interaction logic for CtrlRssFeedRootSelection.xaml
''' </summary>
Partial Public Class CtrlRssFeedRootSelection
    Inherits System.Windows.Controls.UserControl
    Implements ISelection
    ''' <summary>
    ''' Shared data object: it supplies the list data, is passed to ScrRssFeedRootDetail, and Fetch
    ''' in deleteItem overwrites its current record.
    ''' </summary>
    Public rssfeedroot As ClsRssFeedRoot = New ClsRssFeedRoot
  Private _connectionstring As String
  Public SelectionView As viewLayout
  Private _IsLoading As Boolean
  Private dvw As DataView
  Enum viewLayout
    Alfabet
    Tree
    Block
  End Enum
  Public Sub Unload()
    ' The fresh instance gets the connection string only when the ConnectionString setter or
    ' AddNewITem assigns it again.
    rssfeedroot = New ClsRssFeedRoot
  End Sub
  Public Sub itemMouseOver(ByVal sender As Object, ByVal e As MouseEventArgs)
  End Sub
  Private Sub LstRssFeedRoot_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstRssFeedRoot.MouseUp
    ' Only a left-button release commits the selection; other buttons leave it uncommitted.
    If e.ChangedButton = Input.MouseButton.Left Then
      OkClick()
    End If
  End Sub

  Private Sub LstRssFeedRoot_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstRssFeedRoot.SelectionChanged
  End Sub
  Public Property ConnectionString Implements Interfaces.ISelection.ConnectionString
    Get
      Return _connectionstring
    End Get
    Set(ByVal value As Object)
      ' The property has no declared type, so value is an Object that is implicitly converted to
      ' String here.
      _connectionstring = value
      rssfeedroot.ConnectionStringDatabase = value
    End Set
  End Property
  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub
  Public Sub Load() Implements Interfaces.ISelection.Load
    _IsLoading = True
    ' Initial load uses Sequence order, while the search and alphabetic paths use title order.
    loadAlfabet()
    LstRssFeedRoot.IsTabStop = False
    SetFocusText()
    _IsLoading = False
  End Sub
  ''' <summary>
  ''' Hidden keeps the footer's layout space, while Collapsed removes the grid item from layout.
  ''' </summary>
  Public Sub GridEditInvisible()
    SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
    BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
    Rmatagrid.Visibility = Windows.Visibility.Collapsed
  End Sub
  Public Sub visiblemenus(ByVal vis As Windows.Visibility)
  End Sub
  Public Property UniqueIdentifier As System.Guid Implements Interfaces.ISelection.UniqueIdentifier
  Private _NoHidden As Boolean
  ''' <summary>
  ''' Backed by _NoHidden; when True, ExtraFilter adds a clause that excludes hidden rows.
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
      ' With _ExtraFilter "GroupID = 3" this returns "GroupID = 3 and Hidden = False"; with an
      ' empty filter it returns " Hidden = False".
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
  Public Function loadAlfabet2()

    dvw = rssfeedroot.GetListRssFeedRoot(ExtraFilter)

    ' GetDefaultView returns the shared default view of dvw, so the grouping and sorting below
    ' apply to any binding of this same DataView.
    Dim view As ICollectionView = CollectionViewSource.GetDefaultView(dvw)
    view.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
    view.SortDescriptions.Add(New SortDescription("GroupsGroupName", ListSortDirection.Ascending))
    view.SortDescriptions.Add(New SortDescription("Sequence", ListSortDirection.Ascending))
    LstRssFeedRoot.DataContext = view
  End Function

  Public Function loadAlfabet()
    dvw = rssfeedroot.GetListRssFeedRoot(ExtraFilter)
    dvw.Sort = "Sequence"
    LstRssFeedRoot.DataContext = dvw
  End Function

  Public Sub SetVisibility(ByVal VisState As System.Windows.Visibility) Implements Interfaces.ISelection.SetVisibility
    Me.Visibility = VisState
  End Sub
  Public Sub SetFocusText() Implements Interfaces.ISelection.SetFocusText
    SearchAlfabet.Focus()
    SearchAlfabet.setFocusText()
  End Sub
  Public Event ClickItem(ByVal Id As Guid) Implements Interfaces.ISelection.ClickItem
  Public Event ClickItemLong(ByVal Id As Long)
  Public Event ClickItemGuid(ByVal Id As Guid) Implements Interfaces.ISelection.ClickItemLong
  Public Event ClickEdit() Implements Interfaces.ISelection.ClickEdit
  Public Event ClickClose() Implements Interfaces.ISelection.ClickClose
  Public Event ClickItemUrl(ByVal LoadUrl As String) Implements Interfaces.ISelection.ClickItemUrl
  Public Event ClickItemListUrl(ByVal Urls As List(Of String)) Implements Interfaces.ISelection.ClickItemListUrl
  Public Function IsItemSelected() As Boolean Implements Interfaces.ISelection.IsItemSelected
    If LstRssFeedRoot.SelectedIndex <> -1 Then
      Return True
    End If
    Return False
  End Function
  Public Function GetRssFeedRootID() As Long
    ' Returns the RssFeedRootID column of the selected row; with no selection the function falls
    ' through and returns 0, the default for Long.
    If LstRssFeedRoot.SelectedIndex <> -1 Then
      Dim dv As DataRowView = LstRssFeedRoot.SelectedItem
      Return dv("RssFeedRootID")
    End If
  End Function
  Public Sub OkClick()
    If LstRssFeedRoot.SelectedIndex <> -1 Then
      ' The Long id is narrowed into the Integer property and widened again for the event;
      ' ReturnOk is set only after handlers of ClickItemLong have run.
      RssFeedRootID = GetRssFeedRootID()
      RaiseEvent ClickItemLong(RssFeedRootID)
      ReturnOk = True
    End If
  End Sub
  Private _ReturnOk As Boolean
  Public Property ReturnOk As Boolean Implements Interfaces.ISelection.ReturnOK
    Get
      Return _ReturnOk
    End Get
    Set(ByVal value As Boolean)
      _ReturnOk = value
    End Set
  End Property
  Private _rssfeedrootid As Integer
  Public Property RssFeedRootID As Integer
    Get
      Return _rssfeedrootid
    End Get
    Set(value As Integer)
      _rssfeedrootid = value
    End Set
  End Property
  Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
    ' Doubling single quotes keeps the text inside the quoted literal, e.g. O'Brien becomes title
    ' like '%O''Brien%'.
    txt = Replace(txt, "'", "''")
    ' The title condition is ANDed with ExtraFilter, so hidden-row exclusion still applies while
    ' searching.
    If ExtraFilter <> "" Then
      dvw = rssfeedroot.GetListRssFeedRoot("title like '%" + txt + "%' and " + ExtraFilter)
    Else
      dvw = rssfeedroot.GetListRssFeedRoot("title like '%" + txt + "%'")
    End If
    dvw.Sort = "title"
    LstRssFeedRoot.DataContext = dvw
  End Sub
  Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
    _IsLoading = True
    ' Reloads the unfiltered list (ExtraFilter only), dropping any search text, in title order.
    dvw = rssfeedroot.GetListRssFeedRoot(ExtraFilter)
    dvw.Sort = "title"
    LstRssFeedRoot.DataContext = dvw
    _IsLoading = False
  End Sub
  Private Sub hpEditForm_Close(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
    RaiseEvent ClickClose()
  End Sub
  Private Sub SptExtendedEdit1_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
    RaiseEvent ClickEdit()
  End Sub
  Private Sub CtrlRssFeedRootSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
    SetFocusText()
  End Sub

  Public Sub Addnew() Handles imgAddNew.MouseDown
    AddNewITem()
  End Sub
  Public Sub AddNewITem()
    Dim win As New ScrRssFeedRootDetail
    Dim grp As New ClsGroups
    ' GroupID is pre-filled with the default group id from ClsGroups before the dialog opens.
    win.DefaulValues.Add("GroupID", grp.GetDefaultID)
    rssfeedroot.ConnectionStringDatabase = ConnectionString
    win.RssFeedRoot = rssfeedroot
    win.Owner = Window.GetWindow(Me)
    win.StatusAddNew()
    win.ShowDialog()
    ' The dialog signals success through Tag "OK"; the list is reloaded in Sequence order and the
    ' last row selected, which picks the new record only if it sorts last.
    If win.Tag = "OK" Then
      Load()
      LstRssFeedRoot.SelectedIndex = LstRssFeedRoot.Items.Count - 1
    End If
  End Sub

  Public Sub Delete() Handles imgDelete.MouseDown
    deleteItem()
  End Sub
  Public Sub deleteItem()
    If IsItemSelected() = False Then
      Exit Sub
    End If

    ' Loads the selected record into the shared object so its title can be shown in the prompt and
    ' Delete acts on that record.
    rssfeedroot.Fetch(GetRssFeedRootID)
    If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & rssfeedroot.title & "?", "Albatross Rss", Window.GetWindow(Me)) = True Then
      If rssfeedroot.Delete = False Then
        ' On failure the list is not reloaded and the object's ErrorMessage is shown.
        MsgBox(rssfeedroot.ErrorMessage)
      Else
        Load()
      End If
    End If

  End Sub

  Public Sub update() Handles imgUpdate.MouseDown
    UptdateItem()
  End Sub
  Public Sub UptdateItem()
    If IsItemSelected() = False Then
      Exit Sub
    End If
    ' Load rebinds the list and loses the selection, so the old position is restored afterwards;
    ' this is by index, not by id.
    Dim formerIndex As Integer = LstRssFeedRoot.SelectedIndex
    Dim win As New ScrRssFeedRootDetail
    win.RssFeedRoot = rssfeedroot
    win.StatusUpdate(GetRssFeedRootID)
    win.Owner = Window.GetWindow(Me)
    win.ShowDialog()
    If win.Tag = "OK" Then
      Load()
      LstRssFeedRoot.SelectedIndex = formerIndex
    End If
  End Sub
  Private Sub CtrlRssFeedRootSelection_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.PreviewKeyDown
    ' Modifiers must equal Control exactly, so Ctrl+Shift+U does not match; e.Handled is not set,
    ' so the key continues to the focused element.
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
  Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
    ' Enter commits only when the current filter leaves exactly one row, selecting it first so
    ' OkClick sees a selection.
    If LstRssFeedRoot.Items.Count = 1 Then
      LstRssFeedRoot.SelectedIndex = 0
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

  Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
    ' Clicking the corner image reloads via Load, clearing any search filter and returning to
    ' Sequence order.
    Load()
  End Sub
  Public Sub Refresh() Implements Interfaces.ISelection.Refresh
  End Sub
  Public Function LayoutSelectionScreen()
    ' Gives the list a minimum height and a one-unit border.
    LstRssFeedRoot.MinHeight = 200
    LstRssFeedRoot.BorderThickness = New Windows.Thickness(1)
  End Function

End Class
