' A contact picker that loads contacts from a Crm.ClsContacts source into the LstContacts list and
' reports the chosen contact through the ClickItem event. Load reads options.ViewContacts and
' takes one of two paths: loadAlfabet shows a flat list sorted by Sequence, and loadAlfabet2 shows
' the list grouped by group name. The ExtraFilter getter shapes both queries, and the search box
' replaces the list with name matches. The ConnectionString must be set before Load, because it is
' passed on to the contacts object that runs every query. Expanders in the item template call the
' handlers at the bottom, which either select the contact or build a detail panel of its links.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Class CtrlContactsSelection
    Inherits UserControl
    Implements Interfaces.ISelection

    Public Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum
    Public SelectionView As viewLayout

    ''' <summary>
    ''' Declared without a type, so it holds Nothing until SetSelectionStatus sets it to True.
    ''' Expander_Expanded tests it to decide between picking the contact and showing its details.
    ''' </summary>
    Dim SelectionStatus
    Public contacts As Crm.ClsContacts = New Crm.ClsContacts


    Public Sub Unload()
        ' A fresh contacts object does not have the connection string, so it is copied over again.
        ' Otherwise the next Load would query with no connection.
        contacts = New Crm.ClsContacts
        contacts.ConnectionStringDatabase = _connectionstring
    End Sub

    Public Sub itemMouseOver(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
    End Sub

    Private Sub LstContacts_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstContacts.MouseUp
        ' OkClick does nothing when no row is selected, so a click on empty space raises no event.
        If e.ChangedButton = Input.MouseButton.Left Then

            OkClick()
        End If

    End Sub

    Public Sub SetSelectionStatus()

        ' Switches expanders into pick mode: expanding one selects and reports the contact instead
        ' of opening its link panel.
        SelectionStatus = True

        BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed

    End Sub

    Private Sub LstContacts_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstContacts.SelectionChanged

    End Sub
    Private _connectionstring As String
    Public Property ConnectionString() Implements Interfaces.ISelection.ConnectionString
        Get
            Return _connectionstring
        End Get
        Set(ByVal value)
            _connectionstring = value
            ' The setter passes the value on to the contacts object, so setting this property is
            ' what prepares the control for Load.
            contacts.ConnectionStringDatabase = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub


    Private _IsLoading As Boolean
    Private dvw As DataView

    Public Sub Load() Implements Interfaces.ISelection.Load
        _IsLoading = True
        ' 0 means the flat alphabetic list; any other value means the grouped view.
        If options.ViewContacts = 0 Then
            loadAlfabet()
        Else
            loadAlfabet2()
        End If

        Connection.handlesHp(hpLineLayout)

        LstContacts.IsTabStop = False

        SetFocusText()
        ' _IsLoading is only True while the list is being rebuilt.
        _IsLoading = False

    End Sub
    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        Rmatagrid.Visibility = Windows.Visibility.Collapsed

    End Sub
    Public Sub visiblemenus(ByVal vis As Visibility)
    End Sub

    Private _UniqueIdentifier As Guid
    Property UniqueIdentifier As Guid Implements Interfaces.ISelection.UniqueIdentifier
        Set(ByVal value As Guid)
            _UniqueIdentifier = value
        End Set
        Get
            Return _UniqueIdentifier
        End Get
    End Property

    Private _NoHidden As Boolean
    Public Property Hidden() As Boolean Implements Interfaces.ISelection.Hidden
        Set(ByVal value As Boolean)
            _NoHidden = value

        End Set
        Get
            Return _NoHidden
        End Get
    End Property

    Private _ExtraFilter As String = ""

    Public Property ExtraFilter() As String Implements Interfaces.ISelection.ExtraFilter
        Set(ByVal value As String)
            _ExtraFilter = value
        End Set
        Get
            ' Hidden is set through the property backed by _NoHidden. When True, hidden contacts
            ' are excluded. For example, an empty filter gives " Hidden = False", and "Type = 1"
            ' gives "Type = 1 and Hidden = False".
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
    End Property

    Public Function loadAlfabet2()
        options.ViewContacts = 1
        Connection.handlesHpGroup(hpGroupStyle, 1)

        ' Each call fetches a new view, so filters and sorts added here start from nothing instead
        ' of piling onto an earlier view.
        dvw = contacts.GetListContacts(ExtraFilter)
        Dim lcv As ComponentModel.ICollectionView
        lcv = CollectionViewSource.GetDefaultView(dvw)
        ' Groups rows by GroupsGroupName. Rows are sorted by group name first and then by Sequence
        ' within each group, so groups appear in name order.
        lcv.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
        lcv.SortDescriptions.Add(New ComponentModel.SortDescription("GroupsGroupName", System.ComponentModel.ListSortDirection.Ascending))
        lcv.SortDescriptions.Add(New ComponentModel.SortDescription("Sequence", System.ComponentModel.ListSortDirection.Ascending))

        LstContacts.DataContext = lcv

        setview(viewLayout.Alfabet)
    End Function
    Public Function loadAlfabet()

        'change setting to zero (alfabetic list)
        options.ViewContacts = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)

        ' A flat reload clears the block chosen through stpClicl.
        blockGuid = Guid.Empty

        dvw = contacts.GetListContacts(ExtraFilter)

        ' The flat view keeps the stored Sequence order. The search paths sort by Name instead.
        dvw.Sort = "Sequence"
        LstContacts.DataContext = dvw


        Dim dvwgroup As DataView = contacts.GetGroupName(Hidden)
        ' Grouping is only offered when there are at least two groups. With one group, or none,
        ' the group button is disabled.
        If dvwgroup.Count > 1 Then
            hpGroupStyle.IsEnabled = True
        Else
            hpGroupStyle.IsEnabled = False
        End If

        setview(viewLayout.Alfabet)
    End Function
    Public Sub SetVisibility(ByVal VisState As Visibility) Implements Interfaces.ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub

    Public Sub SetFocusText() Implements Interfaces.ISelection.SetFocusText

        SearchAlfabet.Focus()
        ' Calls both the WPF Focus and the search control's own setFocusText.
        SearchAlfabet.setFocusText()

    End Sub

    Public Event ClickItem(ByVal contactId As Guid) Implements Interfaces.ISelection.ClickItem
    Public Event ClickItemLong(ByVal ID As Guid) Implements Interfaces.ISelection.ClickItemLong
    Public Event ClickEdit() Implements Interfaces.ISelection.ClickEdit
    Public Event ClickClose() Implements Interfaces.ISelection.ClickClose
    Public Event ClickItemUrl(ByVal url As String) Implements Interfaces.ISelection.ClickItemUrl
    Public Event ClickItemListUrl(ByVal Urls As List(Of String)) Implements Interfaces.ISelection.ClickItemListUrl

    Public Function IsItemSelected() As Boolean Implements Interfaces.ISelection.IsItemSelected
        If LstContacts.SelectedIndex <> -1 Then
            Return True
        End If
        Return False
    End Function
    Public Function GetContactID() As Guid
        Dim contactGuid As New Guid
        ' When nothing is selected, the result is the empty Guid, which is all zeros.
        If LstContacts.SelectedIndex <> -1 Then
            Dim drv As DataRowView = LstContacts.SelectedItem
            ' The ContactID column is converted through Crm.ClsGuid.ToGuid before the Guid is
            ' built.
            Dim aa As New Guid(Crm.ClsGuid.ToGuid(drv("ContactID")))
            Return aa
        End If
        Return contactGuid
    End Function

    Public Sub OkClick()

        If LstContacts.SelectedIndex <> -1 Then
            ' ContactID is stored before the event is raised, so handlers can read it back from
            ' the property.
            ContactID = GetContactID()
            RaiseEvent ClickItem(ContactID)
            ReturnOk = True
        End If

    End Sub

    Private _ReturnOk As Boolean
    Public Property ReturnOk() As Boolean Implements Interfaces.ISelection.ReturnOk
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
        Get
            Return _ReturnOk
        End Get
    End Property


    Private _contactid As Guid = New Guid
    Public Property ContactID() As Guid
        Get
            Return _contactid
        End Get
        Set(ByVal value As Guid)
            _contactid = value

        End Set
    End Property

    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        options.ViewContacts = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)
        ' Doubling each single quote keeps a name such as O'Neil inside the quoted like pattern,
        ' giving "Name like '%O''Neil%'". When ExtraFilter is non-empty, it is joined on with "
        ' and ".
        Dim safeTxt As String = Replace(txt, "'", "''")
        If ExtraFilter <> "" Then
            ' Search always shows the flat list. That is why ViewContacts is reset to 0 and the
            ' group button is updated above.
            dvw = contacts.GetListContacts("Name like '%" + safeTxt + "%'" & " and " & ExtraFilter)
        Else
            dvw = contacts.GetListContacts("Name like '%" + safeTxt + "%'")
        End If
        dvw.Sort = "Name"
        LstContacts.DataContext = dvw
    End Sub

    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        options.ViewContacts = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)
        ' ExtraFilter is read through its getter, so the extra filter and the hidden-contact rule
        ' still apply after an alphabet click.
        dvw = contacts.GetListContacts(ExtraFilter)
        dvw.Sort = "Name"
        LstContacts.DataContext = dvw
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

    Private Sub CtrlContactsSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetFocusText()
    End Sub

    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        ' Enter picks the contact only when the search has narrowed the list to exactly one item.
        If LstContacts.Items.Count = 1 Then
            LstContacts.SelectedIndex = 0
            OkClick()
        End If
    End Sub

    Private blockGuid As Guid

    Public Sub BlockMouseEnter(ByVal Gd As System.Guid)
    End Sub

    Public Sub treeitemMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim o As TreeViewItem
        o = CType(sender, TreeViewItem)
        If Not o Is Nothing Then
            If Not o.Tag = Nothing Then
            End If
        End If
    End Sub

    Public Sub stpClicl(ByVal T As Guid)

        ' Remembers the last block clicked, then reports it just like a list pick.
        blockGuid = T

        RaiseEvent ClickItem(T)
    End Sub

    Public Function setview(ByVal Tp As viewLayout)
        SearchAlfabet.Visibility = Windows.Visibility.Visible
        LstContacts.Visibility = Windows.Visibility.Visible
        SelectionView = viewLayout.Alfabet
    End Function

    Private Sub Rmatagrid_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub RmHid_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmHid.Click
        setHide()
    End Sub

    ''' <summary>
    ''' Each time the context menu is shown, the hide-panels check mark is refreshed from
    ''' options.HidePanels.
    ''' </summary>
    Private Sub cm_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cm.IsVisibleChanged
        If options.HidePanels Then
            RmHid.IsChecked = True
        Else
            RmHid.IsChecked = False
        End If
    End Sub
    Public Sub setHide()
        ' Flips the global HidePanels option. The menu check mark catches up the next time the
        ' menu becomes visible.
        If options.HidePanels Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If
    End Sub

    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        ' Clicking the corner image runs the full Load, which reloads in the saved layout and
        ' refocuses the search box.
        Load()
    End Sub
    Public Sub Refresh() Implements Interfaces.ISelection.Refresh
    End Sub

    Private Sub hpLineLayout_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpLineLayout.Click
        If options.OneLineLayout Then
            options.OneLineLayout = False
        Else
            options.OneLineLayout = True
        End If
        ' After the line layout option is flipped, the current layout is reloaded so the items are
        ' built again with the new setting.
        Connection.handlesHp(hpLineLayout)
        openSelection()

        If options.ViewContacts = 1 Then
            loadAlfabet2()
        Else
            loadAlfabet()
        End If
    End Sub
    Private Sub hpGroupStyle_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpGroupStyle.Click
        ' loadAlfabet2 and loadAlfabet already store the new ViewContacts value. The assignments
        ' after them set the same value again before the button is updated.
        If options.ViewContacts = 0 Then
            loadAlfabet2()
            options.ViewContacts = 1
        Else
            loadAlfabet()
            options.ViewContacts = 0
        End If
        Connection.handlesHpGroup(hpGroupStyle, options.ViewContacts)


    End Sub
    Public Function LayoutSelectionScreen()

        LstContacts.MinHeight = 200
        LstContacts.BorderThickness = New Thickness(1)
    End Function

    Public Sub hpclick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The Tag holds the url that CreatePanelItem stored on the hyperlink.
        Dim s As Documents.Hyperlink = sender
        RaiseEvent ClickItemUrl(s.Tag.ToString)
    End Sub
    Public Function CreatePanelItem(ByVal title As String, ByVal url As String, ByVal icon As String) As StackPanel
        Dim mypanel As New StackPanel
        mypanel.Orientation = Orientation.Horizontal


        Dim s As New Image
        Dim bp As BitmapImage
        ' An empty icon picks a picture based on the url. Any other icon text uses the Home image.
        If icon = "" Then
            bp = New BitmapImage(New Uri(GlobalMod.GetPictureFromUrlTag(url), UriKind.RelativeOrAbsolute))
        Else
            bp = New BitmapImage(New Uri("./Resources/Home.png", UriKind.RelativeOrAbsolute))
        End If
        s.Source = bp
        s.Width = 15
        s.Height = 15
        mypanel.Children.Add(s)
        Dim mytb As New TextBlock
        With mytb
            .Margin = New Thickness(5)
        End With
        Dim h As New Windows.Documents.Hyperlink

        With mytb
            .VerticalAlignment = Windows.VerticalAlignment.Center
            .Focusable = False
            .Inlines.Add(h)
        End With
        With h
            .Tag = url
            .Focusable = False
            .Inlines.Add(title)
        End With

        AddHandler h.Click, AddressOf hpclick

        mypanel.Children.Add(mytb)

        Return mypanel
    End Function
    Public Function CreatePanel(ByVal ContacId As Guid) As StackPanel
        Dim mypanel As New StackPanel
        With mypanel
            .Margin = New Thickness(5)
            .Orientation = Orientation.Vertical
        End With
        Dim mycontact As New Crm.ClsContacts
        Dim mycontactDetail As New Crm.ClsContactDetail


        Dim v As New DataView
        mycontact.Fetch(ContacId)

        If mycontact.Startpage <> "" Then
            ' The contact's start page, when it has one, is always the first link in the panel.
            mypanel.Children.Add(CreatePanelItem("Start Page", mycontact.Startpage, "Home"))
        End If

        ' Lists the contact's detail rows by matching the Guid text in the filter. Each row is
        ' then fetched on its own, and rows whose Fetch fails are skipped.
        v = mycontactDetail.GetListContactDetail("ContactID = '" + ContacId.ToString + "'")
        For i As Integer = 0 To v.Count - 1
            If mycontactDetail.Fetch(CType(v(i)("ContactDetailID"), Guid)) Then
                mypanel.Children.Add(CreatePanelItem(mycontactDetail.Name, CommonLib.CommonFunctions.adaptionUrl(mycontactDetail.DetailUrl, mycontactDetail.DetailType), ""))
            End If
        Next

        Return mypanel

    End Function

    ''' <summary>
    ''' Walks the current view row by row and selects the first row whose ContactID matches. dvw
    ''' must already be loaded by Load or a search. If no row matches, the selection is left
    ''' unchanged.
    ''' </summary>
    Public Sub SelectRowByID(ByVal ContactID As Guid)
        For ii As Integer = 0 To dvw.Count - 1
            If CType(dvw(ii)("ContactID"), Guid) = ContactID Then
                LstContacts.SelectedItem = dvw(ii)
                Exit For
            End If
        Next

    End Sub

    Private Sub Expander_Expanded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim myExpander As Expander = CType(sender, Expander)
            ' In pick mode the expander is never filled. The contact is selected in the list and
            ' reported through ClickItem.
            If SelectionStatus = True Then
                ContactID = New Guid(CType(myExpander.Tag.ToString, String))
                SelectRowByID(ContactID)
                RaiseEvent ClickItem(New Guid(CType(myExpander.Tag.ToString, String)))
                Exit Sub
            End If

            Dim mybd As New Border
            mybd.Margin = New Thickness(30, 3, 0, 3)
            mybd.CornerRadius = New CornerRadius(5)
            mybd.BorderThickness = New Thickness(1)
            mybd.Background = Brushes.FloralWhite
            mybd.BorderBrush = Brushes.Gray
            mybd.Child = CreatePanel(New Guid(CType(myExpander.Tag.ToString, String)))
            ' The width tracks the panel width minus 130. For example, a PanelWidth of 300 gives
            ' 170. At 150 or less, the border keeps its natural width.
            If options.PanelWidth > 150 Then
                mybd.Width = (options.PanelWidth - 130)
            End If


            myExpander.Content = mybd

        Catch ex As Exception

        End Try

    End Sub

    Private Sub Expander_Collapsed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try

            Dim myExpander As Expander = CType(sender, Expander)
            ' Dropping the content means the next expand builds the panel again, so it shows
            ' current detail data.
            myExpander.Content = Nothing
        Catch ex As Exception

        End Try
    End Sub

End Class
