' Shows a WPF list of forbidden words that a host screen can pick from, add to, edit or delete,
' backed by the DataView that Crm.ClsForbiddenWords returns for a filter string. The host sets
' ConnectionString, which is passed on to the shared forbiddenwords object, and then calls Load to
' bind the list. Search text, the alphabetic button and the reload image rebuild dvw from a new
' filter. A left click, or Enter when only one row matches, raises ClickItem with the row's ID.
' Add and edit open ScrForbiddenWordsDetail modally with the same forbiddenwords instance and
' reload the list when the dialog's Tag is "OK".
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Partial Public Class CtrlForbiddenWordsSelection
    Implements Interfaces.ISelection


  
    ''' <summary>
    ''' This one instance is shared with the detail dialogs, and deleteItem fetches the selected
    ''' record into it, so its current record changes as the user works.
    ''' </summary>
    Public forbiddenwords As New Crm.ClsForbiddenWords
    Public SelectionView As viewLayout

    
    ''' <summary>
    ''' The replacement instance has no connection string until ConnectionString is set again or
    ''' AddNewITem copies it across.
    ''' </summary>
    Public Sub Unload()
        forbiddenwords = New Crm.ClsForbiddenWords

    End Sub

    Public Enum viewLayout
        Alfabet = 0
        Tree = 1
        Block = 2

    End Enum

  
    Public Sub itemMouseOver(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)

    End Sub

    ''' <summary>
    ''' A left mouse-up anywhere on the list confirms the current selection. OkClick does nothing if
    ''' no row is selected.
    ''' </summary>
    Private Sub LstForbiddenWords_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstForbiddenWords.MouseUp
        If e.ChangedButton = Input.MouseButton.Left Then
            okclick()
        End If
    End Sub

    Private Sub LstForbiddenWords_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstForbiddenWords.SelectionChanged

    End Sub

    ''' <summary>
    ''' The setter also pushes the value into forbiddenwords, so it must be set before Load queries
    ''' the database.
    ''' </summary>
    Public Property ConnectionString() Implements Interfaces.ISelection.ConnectionString
        Get
            Return _connectionstring
        End Get
        Set(ByVal value)
            _connectionstring = value
            forbiddenwords.ConnectionStringDatabase = value
        End Set
    End Property

    Dim _connectionstring As String
    Dim _IsLoading As Boolean

    

    Public Sub New()
        InitializeComponent()


    End Sub

    ''' <summary>
    ''' Load binds the filtered list without setting Sort, unlike the search handlers, which sort by
    ''' Word. It then moves keyboard focus to the search box.
    ''' </summary>
    Public Sub Load() Implements Interfaces.ISelection.Load
        _IsLoading = True

        loadAlfabet()
        LstForbiddenWords.IsTabStop = False
        SetFocusText()
        _IsLoading = False
    End Sub
    ''' <summary>
    ''' Hides the edit footer and collapses the datagrid menu item, which removes the ClickEdit
    ''' entry points that they carry.
    ''' </summary>
    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        Rmatagrid.Visibility = Windows.Visibility.Collapsed
    End Sub
    Public Sub visiblemenus(vis As Windows.Visibility)

    End Sub

    Dim dvw As System.Data.DataView
   
    Public Property UniqueIdentifier As System.Guid Implements Interfaces.ISelection.UniqueIdentifier
        Get
            Return _UniqueIdentifier
        End Get
        Set(value As System.Guid)
            _UniqueIdentifier = value
        End Set
    End Property

    Dim _UniqueIdentifier As Guid

    Dim _NoHidden As Boolean

    ''' <summary>
    ''' When True, rows whose Hidden column is True are left out of every list built from
    ''' ExtraFilter. The backing field is _NoHidden.
    ''' </summary>
    Public Property Hidden As Boolean Implements Interfaces.ISelection.Hidden
        Get
            Return _NoHidden
        End Get
        Set(value As Boolean)
            _NoHidden = value
        End Set
    End Property

    Dim _ExtraFilter As String = ""
    ''' <summary>
    ''' With Hidden True and a stored filter of "A = 1", the getter returns "A = 1 and Hidden =
    ''' False". With an empty stored filter it returns " Hidden = False". With Hidden False it
    ''' returns the stored filter unchanged.
    ''' </summary>
    Public Property ExtraFilter As String Implements Interfaces.ISelection.ExtraFilter
        Get
            If Hidden = True Then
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
    ''' <summary>
    ''' Wraps the DataView in its default collection view, groups rows by GroupsGroupName, and sorts
    ''' them by group name and then by Sequence within each group.
    ''' </summary>
    Function loadAlfabet2()

        dvw = forbiddenwords.GetListForbiddenWords(ExtraFilter)

        Dim view As ICollectionView = CollectionViewSource.GetDefaultView(dvw)

        view.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
        view.SortDescriptions.Add(New SortDescription("GroupsGroupName", ListSortDirection.Ascending))
        view.SortDescriptions.Add(New SortDescription("Sequence", ListSortDirection.Ascending))
        LstForbiddenWords.DataContext = view

    End Function
    Function loadAlfabet()

        dvw = forbiddenwords.GetListForbiddenWords(ExtraFilter)
        LstForbiddenWords.DataContext = dvw

    End Function

    Public Sub SetVisibility(ByVal VisState As System.Windows.Visibility) Implements Interfaces.ISelection.SetVisibility
        Me.Visibility = VisState

    End Sub

    Public Sub SetFocusText() Implements Interfaces.ISelection.SetFocusText
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub
    Public Event ClickItem(ByVal ForbiddenWordID As System.Guid) Implements Interfaces.ISelection.ClickItem
    Public Event ClickItemLong(ByVal ForbiddenWordID As System.Guid) Implements Interfaces.ISelection.ClickItemLong
    Public Event ClickEdit() Implements Interfaces.ISelection.ClickEdit
    Public Event ClickClose() Implements Interfaces.ISelection.ClickClose
    Public Event ClickItemUrl(ByVal Url As String) Implements Interfaces.ISelection.ClickItemUrl
    Public Event ClickItemListUrl(ByVal Urls As List(Of String)) Implements Interfaces.ISelection.ClickItemListUrl

    ''' <summary>
    ''' When nothing is selected, the function ends without a Return, so it yields the Boolean
    ''' default, False.
    ''' </summary>
    Public Function IsItemSelected() As Boolean Implements Interfaces.ISelection.IsItemSelected
        If LstForbiddenWords.SelectedIndex <> -1 Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' The ForbiddenWordID column is converted through Crm.ClsGuid.ToGuid before a Guid is built.
    ''' With no selection the function yields Guid.Empty.
    ''' </summary>
    Public Function GetForbiddenWordID() As Guid

        If LstForbiddenWords.SelectedIndex <> -1 Then

            Dim row As DataRowView = LstForbiddenWords.SelectedItem

            Dim ForbiddenWordID As Guid = New Guid(Crm.ClsGuid.ToGuid(row("ForbiddenWordID")))
            Return ForbiddenWordID

        End If
    End Function


    ''' <summary>
    ''' ForbiddenWordID is stored before ClickItem is raised, so handlers can read it, but ReturnOk
    ''' is only set to True after the handlers return.
    ''' </summary>
    Public Sub OkClick()
        If LstForbiddenWords.SelectedIndex <> -1 Then
            ForbiddenWordID = GetForbiddenWordID()
            RaiseEvent ClickItem(ForbiddenWordID)
            ReturnOk = True
        End If
    End Sub

    Dim _ReturnOk As Boolean
    Public Property ReturnOk As Boolean Implements Interfaces.ISelection.ReturnOk
        Get
            Return _ReturnOk
        End Get
        Set(value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Dim _forbiddenwordid As Guid = Nothing
    Public Property ForbiddenWordID As Guid
        Get
            Return _forbiddenwordid
        End Get
        Set(value As Guid)
            _forbiddenwordid = value
        End Set
    End Property


    ''' <summary>
    ''' Single quotes are doubled for the DataView filter syntax. For example, input o'b becomes
    ''' "Word like '%o''b%'". That clause is joined with ExtraFilter by "and" when ExtraFilter is
    ''' not empty, and the result is sorted by Word.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        Dim filterText As String = Replace(txt, "'", "''")

        If ExtraFilter <> "" Then
            dvw = forbiddenwords.GetListForbiddenWords(("Word like '%" + filterText + "%'" + " and " + ExtraFilter))

        Else
            dvw = forbiddenwords.GetListForbiddenWords(("Word like '%" + filterText + "%'"))
        End If
        dvw.Sort = "Word"
        LstForbiddenWords.DataContext = dvw

    End Sub

    ''' <summary>
    ''' Drops any search text filter but keeps ExtraFilter, and sorts the rows by Word.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        ' Passes ExtraFilter, so the caller filter and the Hidden rule apply to this list.
        dvw = forbiddenwords.GetListForbiddenWords(ExtraFilter)
        dvw.Sort = "Word"
        LstForbiddenWords.DataContext = dvw
        _IsLoading = False

    End Sub

    Private Sub hpEditForm_Close(sender As Object, e As RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub

    Private Sub SptExtendedEdit1_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    Private Sub CtrlForbiddenWordsSelection_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        SetFocusText()
    End Sub

    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub
    ''' <summary>
    ''' The new record is given the GroupID that Crm.ClsGroups.GetDefaultID returns. The connection
    ''' string is copied again so the shared object can save the record. After an "OK" close, the
    ''' list reloads and the last row is selected.
    ''' </summary>
    Public Sub AddNewITem()
        Dim forbiddenwordsdetail As New ScrForbiddenWordsDetail
        Dim grp As New Crm.ClsGroups
        forbiddenwordsdetail.DefaulValues.Add("GroupID", grp.GetDefaultID)
        forbiddenwords.ConnectionStringDatabase = ConnectionString
        forbiddenwordsdetail.ForbiddenWords = forbiddenwords
        forbiddenwordsdetail.Owner = Window.GetWindow(Me)
        forbiddenwordsdetail.StatusAddNew()
        forbiddenwordsdetail.ShowDialog()
        If forbiddenwordsdetail.Tag = "OK" Then
            Load()
            LstForbiddenWords.SelectedIndex = LstForbiddenWords.Items.Count - 1
        End If
    End Sub

    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub
    ''' <summary>
    ''' Fetch loads the selected record so the confirmation can show its Word. If Delete fails, its
    ''' ErrorMessage is shown and the list is not reloaded.
    ''' </summary>
    Public Sub deleteItem()
        If IsItemSelected() = False Then Exit Sub

        forbiddenwords.Fetch(GetForbiddenWordID)
        If APControls.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " + forbiddenwords.Word + "?", "Albatross Rss", Window.GetWindow(Me)) Then
            If Not forbiddenwords.Delete() Then
                MsgBox(forbiddenwords.ErrorMessage)
            Else
                Load()
            End If
        End If
    End Sub

    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub
    ''' <summary>
    ''' The selected index is saved before the dialog opens and restored after the reload, so it
    ''' points at whatever row sits at that position in the new list.
    ''' </summary>
    Public Sub UptdateItem()
        If IsItemSelected() = False Then Exit Sub
        Dim pos = LstForbiddenWords.SelectedIndex

        Dim forbiddenwordsdetail As New ScrForbiddenWordsDetail
        forbiddenwordsdetail.ForbiddenWords = forbiddenwords
        forbiddenwordsdetail.StatusUpdate(GetForbiddenWordID)
        forbiddenwordsdetail.Owner = Window.GetWindow(Me)
        forbiddenwordsdetail.ShowDialog()
        If forbiddenwordsdetail.Tag = "OK" Then
            Load()
            LstForbiddenWords.SelectedIndex = pos
        End If

    End Sub

    ''' <summary>
    ''' Modifiers must equal Control exactly, so Ctrl+U, Ctrl+A, Ctrl+D and Ctrl+L only fire without
    ''' Shift or Alt. Ctrl+L raises ClickEdit for the host.
    ''' </summary>
    Private Sub CtrlForbiddenWordsSelection_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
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
    ''' Enter in the search box selects and confirms the row only when exactly one row remains in
    ''' the list.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstForbiddenWords.Items.Count = 1 Then
            LstForbiddenWords.SelectedIndex = 0
            okclick()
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
    ''' Load rebuilds the list from ExtraFilter alone, which drops any search filter and any sort
    ''' set by the search handlers.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub

    Public Sub Refresh() Implements Interfaces.ISelection.Refresh

    End Sub

    ''' <summary>
    ''' Gives the list a minimum height of 200 and a one-unit border when it is shown as a full
    ''' selection screen.
    ''' </summary>
    Public Function LayoutSelectionScreen()
        LstForbiddenWords.MinHeight = 200
        LstForbiddenWords.BorderThickness = New Thickness(1)
    End Function
End Class
