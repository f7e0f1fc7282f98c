' Shows a list of cloud records drawn from a shared ClsClouds source as a WPF selection control
' behind Interfaces.ISelection. The list is either flat, sorted by Sequence, or grouped by group
' name, and options.ViewClouds holds the current choice. ConnectionString must be set before Load,
' because the setter passes it to clouds, which every fetch uses. Choosing a record raises
' ClickItem with its id. Adding, updating and deleting go through a modal ScrCloudsDetail dialog
' or a rights check, and Load runs again when the change succeeds.
Imports System
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports APGeneral.Rss
Imports APControls
Imports Crm
Imports Crm.ClsGuid
Imports Interfaces.Gen
Imports Settings


Partial Public Class CtrlCloudsSelection
    Implements Interfaces.ISelection


    '###################################################
    '#### Properties
    '###################################################


    Private _connectionstring As String
    ''' <summary>
    ''' Set to True while Load or the alphabetical reload runs, and back to False when each
    ''' finishes.
    ''' </summary>
    Private _IsLoading As Boolean
    Public Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum
    ''' <summary>
    ''' Holds the DataView fetched most recently; each loader and the search replace it before
    ''' binding it to the list.
    ''' </summary>
    Dim dvw As DataView
    Public SelectionView As viewLayout
    ''' <summary>
    ''' Shared by listing, rights checks, delete and the detail dialog, so a Fetch on it changes the
    ''' current record for all of these callers.
    ''' </summary>
    Public clouds As New ClsClouds

    Public Sub Unload()
        ' A new ClsClouds is created here and keeps the connection string set earlier.
        clouds = New ClsClouds
        clouds.ConnectionStringDatabase = _connectionstring
    End Sub

    Public Sub itemMouseOver(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
    End Sub

    ''' <summary>
    ''' Only a left-button release confirms the selection; other buttons change the selection
    ''' without raising ClickItem.
    ''' </summary>
    Private Sub LstClouds_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstClouds.MouseUp
        If e.ChangedButton = Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub
    Private Sub LstClouds_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstClouds.SelectionChanged
    End Sub
    ''' <summary>
    ''' The value is stored as text and passed to clouds right away, so set it before Load fetches
    ''' anything.
    ''' </summary>
    Public Property ConnectionString As Object Implements Interfaces.ISelection.ConnectionString
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As Object)
            _connectionstring = CStr(value)
            clouds.ConnectionStringDatabase = CStr(value)
        End Set
    End Property
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub
   
    ''' <summary>
    ''' A ViewClouds value of 0 chooses the flat list and any other value chooses the grouped list.
    ''' Non-administrators go through GridEditInvisible in both rights blocks. Administrators get
    ''' the edit image, the footer and every menu entry shown.
    ''' </summary>
    Public Sub Load() Implements Interfaces.ISelection.Load
        _IsLoading = True
        If options.ViewClouds = 0 Then
            loadAlfabet()
        Else
            loadAlfabet2()
        End If
        Connection.handlesHp(hpLineLayout)

        If Not user.Administrator Then
            imgEdit.Visibility = Windows.Visibility.Hidden
            GridEditInvisible()
        Else
            imgEdit.Visibility = Windows.Visibility.Visible
        End If


        If Not user.Administrator Then
            GridEditInvisible()
        Else
            SptExtendedEditFooter.Visibility = Windows.Visibility.Visible
            BrdExtendedEditFooter.Visibility = Windows.Visibility.Visible
            visiblemenus(Windows.Visibility.Visible)
        End If
        ' Tab skips the list, so keyboard focus goes to the search box that SetFocusText selects.
        LstClouds.IsTabStop = False
        SetFocusText()
        _IsLoading = False
    End Sub

    ''' <summary>
    ''' Hides the footer and the Rmatagrid entry. When user.CanAddFavorites is true, the add, update
    ''' and delete controls stay visible, and PossibleToDo then decides for each record.
    ''' </summary>
    Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        Rmatagrid.Visibility = Windows.Visibility.Collapsed
        If (user.CanAddFavorites = False) Then
            visiblemenus(Windows.Visibility.Collapsed)
        Else
            visiblemenus(Windows.Visibility.Visible)
        End If
    End Sub

    Sub visiblemenus(ByVal vis As Windows.Visibility)
        imgAddNew.Visibility = vis
        imgDelete.Visibility = vis
        imgUpdate.Visibility = vis
        RmAddNew.Visibility = vis
        RmUpdate.Visibility = vis
        RmDelete.Visibility = vis
    End Sub
    Public Property UniqueIdentifier As Guid  Implements Interfaces.ISelection.UniqueIdentifier  
    Private _NoHidden As Boolean

    ''' <summary>
    ''' Backed by _NoHidden; when True, ExtraFilter adds a condition that excludes hidden rows.
    ''' </summary>
    Public Property Hidden As Boolean  Implements Interfaces.ISelection.Hidden 
        Get
            Return _NoHidden
        End Get
        Set(ByVal value As Boolean)
            _NoHidden = value
        End Set
    End Property
    Private _ExtraFilter As String = ""
    ''' <summary>
    ''' Example: with Hidden True and "X = 1" stored, this returns "X = 1 and Hidden = False". With
    ''' nothing stored it returns " Hidden = False" alone. With Hidden False the stored text comes
    ''' back unchanged.
    ''' </summary>
    Public Property ExtraFilter As String Implements Interfaces.ISelection.ExtraFilter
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
        Set(ByVal value As String)
            _ExtraFilter = value
        End Set
    End Property
    ''' <summary>
    ''' The grouped layout wraps the fetched rows in their default collection view. The group-name
    ''' sort comes first so groups appear alphabetically, and Sequence then orders the rows inside
    ''' each group.
    ''' </summary>
    Public Function loadAlfabet2()
        options.ViewClouds = 1
        Connection.handlesHpGroup(hpGroupStyle, 1)

        dvw = clouds.GetListClouds(ExtraFilter)

        Dim view1 As ICollectionView = CollectionViewSource.GetDefaultView(dvw)

        view1.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
        view1.SortDescriptions.Add(New SortDescription("GroupsGroupName", ListSortDirection.Ascending))
        view1.SortDescriptions.Add(New SortDescription("Sequence", ListSortDirection.Ascending))

        LstClouds.DataContext = view1
        setview(viewLayout.Alfabet)

    End Function
    ''' <summary>
    ''' The flat layout binds the DataView directly, sorted by Sequence. The group toggle is enabled
    ''' only when more than one group row comes back: one group leaves it disabled, two enable it.
    ''' </summary>
    Public Function loadAlfabet()
        options.ViewClouds = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)
        blockGuid = Guid.Empty

        dvw = clouds.GetListClouds(ExtraFilter)
        dvw.Sort = "Sequence"
        LstClouds.DataContext = dvw
        Dim viewgs As DataView = clouds.GetGroupName(Hidden)
        If viewgs.Count > 1 Then
            hpGroupStyle.IsEnabled = True
        Else : hpGroupStyle.IsEnabled = False
        End If
        setview(viewLayout.Alfabet)
    End Function
    ''' <summary>
    ''' Administrators always pass. For anyone else the selected record is fetched into clouds, and
    ''' it passes only if it belongs to the current user and is private. Otherwise a message is
    ''' shown and False is returned. Either way, clouds may now hold the selected record.
    ''' </summary>
    Public Function PossibleToDo() As Boolean
        If user.Administrator Then
            Return True
        End If

        clouds.Fetch(GetCloudID)
        If clouds.UserID = user.UserID And clouds.PrivateItem Then
            Return True
        Else

            clsMessageBox.MessageBoxOK("You don't have the user rights to edit or delete this record", "Albatross Rss", Window.GetWindow(Me))
            Return False
        End If

    End Function
    Public Sub SetVisibility(ByVal VisState As Windows.Visibility)  Implements Interfaces.ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub


    Public Sub SetFocusText() Implements Interfaces.ISelection.SetFocusText
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub


#Region " Events"
    Public Event ClickItem(ByVal ID As System.Guid) Implements Interfaces.ISelection.ClickItem
    Public Event ClickItemLong(ByVal ID As Guid) Implements Interfaces.ISelection.ClickItemLong
    Public Event ClickEdit() Implements Interfaces.ISelection.ClickEdit
    Public Event ClickClose() Implements Interfaces.ISelection.ClickClose
    Public Event ClickItemUrl(ByVal Url As String) Implements Interfaces.ISelection.ClickItemUrl
    Public Event ClickItemListUrl(ByVal Urls As List(Of String)) Implements Interfaces.ISelection.ClickItemListUrl

#End Region


    '###################################################
    '#### Method
    '###################################################

    Public Function IsItemSelected() As Boolean Implements Interfaces.ISelection.IsItemSelected
        ' SelectedIndex is -1 when nothing is selected.
        If LstClouds.SelectedIndex <> -1 Then
            Return True
        Else
            Return False

        End If
    End Function

    ''' <summary>
    ''' Reads the CloudID column of the selected row and passes it through ClsGuid.ToGuid. Callers
    ''' check for a selection before calling.
    ''' </summary>
    Public Function GetCloudID() As Guid
        If LstClouds.SelectedIndex <> -1 Then
            Dim dr As DataRowView = CType(LstClouds.SelectedItem, DataRowView)
            Return New Guid(ClsGuid.ToGuid(CType(dr("CloudID"), Guid)))
        End If
    End Function

    ''' <summary>
    ''' Stores the id in CloudID before raising ClickItem, so handlers can read CloudID; with no
    ''' selection nothing happens.
    ''' </summary>
    Public Sub OkClick()
        If Not LstClouds.SelectedIndex = -1 Then
            CloudID = GetCloudID()
            RaiseEvent ClickItem(CloudID)
            ReturnOk = True
        End If
    End Sub
    Public Property ReturnOk As Boolean  Implements Interfaces.ISelection.ReturnOk 
    Private _cloudid As New Guid
    Public Property CloudID As Guid
        Get
            Return _cloudid
        End Get
        Set(ByVal value As Guid)
            _cloudid = value
        End Set
    End Property


    ''' <summary>
    ''' Single quotes in the typed text are doubled so it stays inside the literal: typing O'Neil
    ''' gives Name like '%O''Neil%'. The search joins ExtraFilter with "and", sorts by Name and
    ''' switches the stored view to flat.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        options.ViewClouds = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)
        If ExtraFilter <> "" Then
            dvw = clouds.GetListClouds("Name like '%" & Replace(txt, "'", "''") & "%' and " & ExtraFilter)
        Else : dvw = clouds.GetListClouds("Name like '%" & Replace(txt, "'", "''") & "%'")
        End If
        dvw.Sort = "Name"
        LstClouds.DataContext = dvw
    End Sub


    ''' <summary>
    ''' Reloads the whole list with ExtraFilter, sorted by Name rather than by Sequence.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        options.ViewClouds = 0
        Connection.handlesHpGroup(hpGroupStyle, 0)
        dvw = clouds.GetListClouds(ExtraFilter)
        dvw.Sort = "Name"
        LstClouds.DataContext = dvw
        _IsLoading = False
    End Sub

    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub

    ''' <summary>
    ''' Uses the preview event, so ClickEdit is raised before any child element of the footer
    ''' handles the press.
    ''' </summary>
    Private Sub SptExtendedEdit1_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    Public Sub openSelection()

    End Sub

    Private Sub CtrlCloudsSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        SetFocusText()
    End Sub
    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub
    ''' <summary>
    ''' The dialog gets the default GroupID from ClsGroups and shares clouds. On an "OK" tag the
    ''' list reloads and the last row is selected.
    ''' </summary>
    Public Sub AddNewITem()
        Dim ScrCloudsDetail As New ScrCloudsDetail
        Dim grps As New ClsGroups
        ScrCloudsDetail.DefaulValues.Add("GroupID", grps.GetDefaultID)
        clouds.ConnectionStringDatabase = CStr(ConnectionString)
        ScrCloudsDetail.Clouds = clouds
        ScrCloudsDetail.Owner = Window.GetWindow(Me)
        ScrCloudsDetail.StatusAddNew()
        ScrCloudsDetail.ShowDialog()
        If ScrCloudsDetail.Tag = "OK" Then
            Load()
            LstClouds.SelectedIndex = LstClouds.Items.Count - 1
        End If

    End Sub
    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub
    ''' <summary>
    ''' Order matters: selection check, rights check, then a fetch so the prompt can show the record
    ''' name. A failed delete shows clouds.ErrorMessage and skips the reload.
    ''' </summary>
    Public Sub deleteItem()
        If Not IsItemSelected() Then Exit Sub
        If Not PossibleToDo() Then Exit Sub

        clouds.Fetch(GetCloudID)

        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & clouds.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then

            If Not clouds.Delete Then
                MsgBox(clouds.ErrorMessage)
                Exit Sub
            End If
            Load()

        End If

    End Sub
    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub
    ''' <summary>
    ''' The index is saved before the dialog opens, and the same position is selected again after
    ''' the reload. Reselection goes by position, not by id.
    ''' </summary>
    Public Sub UptdateItem()

        If Not IsItemSelected() Then Exit Sub
        If Not PossibleToDo() Then Exit Sub

        Dim Index As Integer = LstClouds.SelectedIndex
        Dim ScrCloudsDetail As New ScrCloudsDetail
        ScrCloudsDetail.Clouds = clouds
        ScrCloudsDetail.StatusUpdate(GetCloudID())
        ScrCloudsDetail.Owner = Window.GetWindow(Me)
        ScrCloudsDetail.ShowDialog()
        If ScrCloudsDetail.Tag = "OK" Then
            Load()
            LstClouds.SelectedIndex = Index

        End If

    End Sub
    ''' <summary>
    ''' Modifiers must equal Control exactly, so a combination such as Ctrl+Shift+U does nothing.
    ''' Adding also needs administrator or add-favorites rights. Update and delete leave the rights
    ''' check to PossibleToDo.
    ''' </summary>
    Private Sub CtrlCloudsSelection_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.U Then
            UptdateItem()
        End If
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.A And (user.Administrator Or user.CanAddFavorites) Then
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
    ''' Enter confirms only when exactly one row is left; with none or several, nothing happens.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstClouds.Items.Count = 1 Then
            LstClouds.SelectedIndex = 0
            OkClick()

        End If
    End Sub
    Public Sub BlockMouseEnter(ByVal Gd As Guid)  
    End Sub
    Public Sub treeitemMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim u As TreeViewItem = CType(sender, TreeViewItem)
        If Not u Is Nothing Then
            If Not u.Tag = Nothing Then
            End If
        End If
    End Sub
    Private blockGuid As Guid
    ''' <summary>
    ''' Records blockGuid and raises ClickItem directly, without touching the list selection or
    ''' CloudID.
    ''' </summary>
    Public Sub stpClicl(ByVal T As System.Guid)
        blockGuid = T
        RaiseEvent ClickItem(T)
    End Sub


    ''' <summary>
    ''' Shows the search box and the list and sets SelectionView to Alfabet, whatever layout is
    ''' passed in.
    ''' </summary>
    Public Function setview(ByVal Tp As viewLayout)

        SearchAlfabet.Visibility = Windows.Visibility.Visible
        LstClouds.Visibility = Windows.Visibility.Visible
        SelectionView = viewLayout.Alfabet

    End Function
    Private Sub RmAddNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmAddNew.Click
        AddNewITem()
    End Sub
    Private Sub RmUpdate_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmUpdate.Click
        UptdateItem()
    End Sub
    Private Sub RmDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmDelete.Click
        deleteItem()
    End Sub
    Private Sub Rmatagrid_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub
    Private Sub RmHid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmHid.Click
        setHide()
    End Sub

  
    ''' <summary>
    ''' Keeps the menu check mark in step with options.HidePanels each time the menu's visibility
    ''' changes, so changes made elsewhere show up.
    ''' </summary>
    Private Sub cm_IsVisibleChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cm.IsVisibleChanged
        If options.HidePanels Then
            RmHid.IsChecked = True
        Else
            RmHid.IsChecked = False
        End If
    End Sub
    ''' <summary>
    ''' Flips options.HidePanels between True and False.
    ''' </summary>
    Public Sub setHide()
        If options.HidePanels Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If
    End Sub
    ''' <summary>
    ''' Clicking the corner image runs a full Load, including the rights-based visibility.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub
    Public Sub Refresh() Implements Interfaces.ISelection.Refresh
    End Sub
    ''' <summary>
    ''' Flips the one-line setting, refreshes the button through handlesHp, then reloads in the
    ''' current layout.
    ''' </summary>
    Private Sub hpLineLayout_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpLineLayout.Click
        If options.OneLineLayout Then
            options.OneLineLayout = False
        Else
            options.OneLineLayout = True
        End If
        Connection.handlesHp(hpLineLayout)
        openSelection()
        If options.ViewClouds = 1 Then
            loadAlfabet2()
        Else
            loadAlfabet()
        End If
    End Sub
 
    ''' <summary>
    ''' Switches between the flat and grouped layouts. Each loader already sets ViewClouds, so the
    ''' assignments after it repeat the same value before the button state is refreshed.
    ''' </summary>
    Private Sub hpGroupStyle_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpGroupStyle.Click
        If options.ViewClouds = 0 Then
            loadAlfabet2()
            options.ViewClouds = 1
        Else : loadAlfabet()
            options.ViewClouds = 0
        End If

        Connection.handlesHpGroup(hpGroupStyle, CInt(options.ViewClouds))

    End Sub

    ''' <summary>
    ''' Gives the list a minimum height of 200 and a one-unit border.
    ''' </summary>
    Public Function LayoutSelectionScreen()
        LstClouds.MinHeight = 200
        LstClouds.BorderThickness = New Thickness(1)
    End Function
End Class
