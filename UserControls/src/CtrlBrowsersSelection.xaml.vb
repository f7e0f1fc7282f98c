' Lets the user pick a browser record from a list bound to a DataView that Crm.ClsBrowsers fills,
' then reports the choice through the ISelection events. A filter string runs through every query:
' ExtraFilter, which can add a hidden-row condition, combines with the search box text. A
' confirmed selection comes from a left-button mouse-up or from Enter on a one-row result; either
' path stores BrowserID, raises ClickItem and sets ReturnOk. Add, update and delete open
' ScrBrowsersDetail as a modal dialog or ask a yes/no question, and then call Load again to
' rebuild the list.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input

Public Class CtrlBrowsersSelection
    Implements Interfaces.ISelection

    Public Enum viewLayout
        Alfabet = 0
        Tree = 1
        Block = 2
    End Enum

    ''' <summary>
    ''' Replaces the shared browsers object with a fresh instance; later queries and dialogs use the
    ''' new one.
    ''' </summary>
    Public Sub Unload()
        browsers = New Crm.ClsBrowsers
    End Sub

    Public Sub itemMouseOver(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

    End Sub

    Private Sub LstBrowsers_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstBrowsers.MouseUp

        If e.ChangedButton = System.Windows.Input.MouseButton.Left Then
            OkClick()
        End If

    End Sub
    Private Sub LstBrowsers_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstBrowsers.SelectionChanged

    End Sub

    ''' <summary>
    ''' Pushes the value to the shared browsers object as well, so queries made after assignment run
    ''' against this connection.
    ''' </summary>
    Public Property ConnectionString() Implements Interfaces.ISelection.ConnectionString
        Get
            Return _connectionstring
        End Get
        Set(ByVal value)
            _connectionstring = value
            browsers.ConnectionStringDatabase = value
        End Set
    End Property
    Public SelectionView As viewLayout
    Public browsers As New Crm.ClsBrowsers
    Private _connectionstring As String
    Private _IsLoading As Boolean
    Dim dvw As DataView
    Public Sub New()


        'This call is required for the designer.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Rebuilds the list with the current ExtraFilter and no search text, then moves keyboard focus
    ''' to the search box. The list is taken out of the tab order so focus stays on searching.
    ''' </summary>
    Public Sub Load() Implements Interfaces.ISelection.Load

        _IsLoading = True
        loadAlfabet()
        LstBrowsers.IsTabStop = False
        SetFocusText()
        _IsLoading = False
    End Sub
    ''' <summary>
    ''' Hidden keeps the footer's layout space while making it invisible; Collapsed also removes the
    ''' Rmatagrid item's space.
    ''' </summary>
    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Visibility.Hidden
        Rmatagrid.Visibility = Visibility.Collapsed
    End Sub
    Public Sub visiblemenus(ByVal vis As System.Windows.Visibility)

    End Sub
    Private _UniqueIdentifier As Guid
    Public Property UniqueIdentifier As System.Guid Implements Interfaces.ISelection.UniqueIdentifier
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As System.Guid)
            _UniqueIdentifier = value
        End Set
    End Property
    Public Property Hidden As Boolean Implements Interfaces.ISelection.Hidden
        Get
            Return _NoHidden
        End Get
        Set(ByVal value As Boolean)
            _NoHidden = value
        End Set
    End Property
    Private _NoHidden As Boolean
    Private _ExtraFilter As String = ""
    ''' <summary>
    ''' When Hidden is True, a condition excluding hidden rows is added. With a stored filter "X",
    ''' the getter returns "X and Hidden = False". With an empty stored filter it returns " Hidden =
    ''' False" by itself, so callers never get a dangling "and".
    ''' </summary>
    Public Property ExtraFilter As String Implements Interfaces.ISelection.ExtraFilter
        Get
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
    ''' <summary>
    ''' Groups the rows by GroupsGroupName, then sorts by group name and by Sequence within each
    ''' group. Binding goes through the default collection view, so the grouping applies to the
    ''' bound list.
    ''' </summary>
    Public Function loadAlfabet2()

        Dim vv As System.ComponentModel.ICollectionView
        dvw = browsers.GetListBrowsers(ExtraFilter)

        vv = CollectionViewSource.GetDefaultView(dvw)
        vv.GroupDescriptions.Add(New System.Windows.Data.PropertyGroupDescription("GroupsGroupName"))
        vv.SortDescriptions.Add(New System.ComponentModel.SortDescription("GroupsGroupName", System.ComponentModel.ListSortDirection.Ascending))
        vv.SortDescriptions.Add(New System.ComponentModel.SortDescription("Sequence", System.ComponentModel.ListSortDirection.Ascending))

        LstBrowsers.DataContext = vv

    End Function
    ''' <summary>
    ''' Binds the raw DataView with no explicit sort, so rows appear in the order GetListBrowsers
    ''' returns them.
    ''' </summary>
    Public Function loadAlfabet()
        dvw = browsers.GetListBrowsers(ExtraFilter)

        LstBrowsers.DataContext = dvw

    End Function
    Public Sub SetVisibility(ByVal VisState As System.Windows.Visibility) Implements Interfaces.ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub
    Public Sub SetFocusText() Implements Interfaces.ISelection.SetFocusText
        ' The cast selects UIElement.Focus so the search control itself takes focus before its
        ' inner text field is focused.
        CType(SearchAlfabet, UIElement).Focus()
        SearchAlfabet.setFocusText()
    End Sub
    ' <summary>
    ' Occurs when item clicked
    ' </summary>
    Public Event ClickItem(ByVal ID As Guid) Implements Interfaces.ISelection.ClickItem
    ' <summary>
    ' Occurs when item clicked and long
    ' </summary>
    Public Event ClickItemLong(ByVal ID As Guid) Implements Interfaces.ISelection.ClickItemLong
    ' <summary>
    ' Occurs when clicked edit
    ' </summary>
    Public Event ClickEdit() Implements Interfaces.ISelection.ClickEdit
    ' <summary>
    ' Occurs when close selection
    ' </summary>
    Public Event ClickClose() Implements Interfaces.ISelection.ClickClose
    ' <summary>
    ' Occurs when item clicked and url
    ' </summary>
    Public Event ClickItemUrl(ByVal url As String) Implements Interfaces.ISelection.ClickItemUrl
    ' <summary>
    ' Occurs when item clicked and urllist
    ' </summary>
    Public Event ClickItemListUrl(ByVal urls As List(Of String)) Implements Interfaces.ISelection.ClickItemListUrl

    ''' <summary>
    ''' SelectedIndex is -1 when no row is selected.
    ''' </summary>
    Public Function IsItemSelected() As Boolean Implements Interfaces.ISelection.IsItemSelected
        If LstBrowsers.SelectedIndex <> -1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' When nothing is selected the function ends without a Return, so the caller gets the default
    ''' empty Guid. Otherwise the BrowserID column of the selected DataRowView is converted through
    ''' Crm.ClsGuid.ToGuid.
    ''' </summary>
    Public Function GetBrowserID() As System.Guid
        If LstBrowsers.SelectedIndex <> -1 Then
            Dim drv As DataRowView = CType(LstBrowsers.SelectedItem, DataRowView)

            Return New Guid(Crm.ClsGuid.ToGuid(drv("BrowserID")))
        End If
    End Function
    ''' <summary>
    ''' Does nothing without a selection, so ReturnOk and BrowserID keep their earlier values.
    ''' </summary>
    Public Sub OkClick()
        If LstBrowsers.SelectedIndex <> -1 Then
            BrowserID = GetBrowserID()
            RaiseEvent ClickItem(BrowserID)
            ReturnOk = True
        End If
    End Sub
    Public Property ReturnOk As Boolean Implements Interfaces.ISelection.ReturnOk

    Private _browserid As New Guid
    Public Property BrowserID() As Guid
        Get
            Return _browserid
        End Get
        Set(ByVal Value As Guid)
            _browserid = Value
        End Set
    End Property

    ''' <summary>
    ''' Doubling apostrophes keeps the typed text inside the quoted literal of the filter
    ''' expression; "O'Neil" becomes "O''Neil". The search condition is joined with "and" only when
    ''' ExtraFilter is non-empty. Results are sorted by name.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        Dim safeTxt As String = Replace(txt, "'", "''")
        If ExtraFilter <> "" Then
            dvw = browsers.GetListBrowsers("BrowserName like '%" & safeTxt & "%'" & " and " & ExtraFilter)
        Else
            dvw = browsers.GetListBrowsers("BrowserName like '%" & safeTxt & "%'")
        End If
        dvw.Sort = "BrowserName"
        LstBrowsers.DataContext = dvw
    End Sub

    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        ' Lists the rows by name with ExtraFilter applied and without the search text.
        dvw = browsers.GetListBrowsers(ExtraFilter)
        ' Sorting by name here differs from Load, which leaves rows in query order.
        dvw.Sort = "BrowserName"
        LstBrowsers.DataContext = dvw
        _IsLoading = False
    End Sub

    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub

    Private Sub SptExtendedEdit1_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    Private Sub CtrlBrowsersSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        SetFocusText()
    End Sub

    Public Sub Addnew()
        AddNewITem()
    End Sub
    ''' <summary>
    ''' Pre-fills the GroupID field with the default group ID. The stored connection string is
    ''' reapplied to browsers before the dialog shares that object, for example after Unload has
    ''' replaced it.
    ''' </summary>
    Public Sub AddNewITem() Handles imgAddNew.MouseDown

        Dim scr As New ScrBrowsersDetail
        Dim grp As New Crm.ClsGroups

        scr.DefaulValues.Add("GroupID", grp.GetDefaultID)


        browsers.ConnectionStringDatabase = ConnectionString
        scr.Browsers = browsers
        scr.Owner = Window.GetWindow(Me)
        scr.StatusAddNew()
        scr.ShowDialog()

        ' Tag holds "OK" only when the dialog confirmed. The list is then reloaded and the last
        ' row selected, which depends on the order GetListBrowsers returns.
        If scr.Tag = "OK" Then
            Load()
            LstBrowsers.SelectedIndex = LstBrowsers.Items.Count - 1
        End If
    End Sub

    Public Sub Delete()
        deleteItem()
    End Sub
    ''' <summary>
    ''' Fetches the selected record first so the confirmation can show its name. A failed Delete
    ''' shows the object's ErrorMessage and leaves the list unchanged. A successful one reloads the
    ''' list.
    ''' </summary>
    Public Sub deleteItem() Handles imgDelete.MouseDown
        If Not IsItemSelected() Then
            Exit Sub
        End If
        browsers.Fetch(GetBrowserID)
        If APControls.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & browsers.BrowserName & "?", "Albatross Rss", Window.GetWindow(Me)) Then

            If browsers.Delete() = False Then
                MsgBox(browsers.ErrorMessage)
            Else
                Load()
            End If
        Else
            Exit Sub
        End If
    End Sub

    Public Sub update()
        UptdateItem()
    End Sub

    ''' <summary>
    ''' The selected position is saved before the dialog and restored after the reload. The restore
    ''' goes by index, not by ID, so it lands on whatever row now holds that position.
    ''' </summary>
    Public Sub UptdateItem() Handles imgUpdate.MouseDown
        If Not IsItemSelected() Then
            Exit Sub
        End If
        Dim tim As Integer = LstBrowsers.SelectedIndex

        Dim scr As New ScrBrowsersDetail
        scr.Browsers = browsers


        scr.StatusUpdate(GetBrowserID)


        scr.Owner = Window.GetWindow(Me)
        scr.ShowDialog()
        If scr.Tag = "OK" Then
            Load()
            LstBrowsers.SelectedIndex = tim
        End If
    End Sub

    ''' <summary>
    ''' PreviewKeyDown tunnels from the parent, so these shortcuts fire even while the search box
    ''' has focus. The modifier check requires Control alone; Ctrl+Shift+U, for example, does not
    ''' match.
    ''' </summary>
    Private Sub CtrlBrowsersSelection_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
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
    ''' Enter confirms only when the search leaves exactly one row. With zero or several rows
    ''' nothing happens.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstBrowsers.Items.Count = 1 Then

            LstBrowsers.SelectedIndex = 0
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

    ''' <summary>
    ''' Clicking the corner image reloads the list and clears any search filter.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub

    Public Sub Refresh() Implements Interfaces.ISelection.Refresh

    End Sub
    ''' <summary>
    ''' Sets a minimum list height of 200 and a one-unit border.
    ''' </summary>
    Public Function LayoutSelectionScreen()
        Me.LstBrowsers.MinHeight = 200
        Me.LstBrowsers.BorderThickness = New System.Windows.Thickness(1)
    End Function

End Class
