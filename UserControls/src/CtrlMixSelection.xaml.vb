' A WPF user control that lists mixes from ClsMix so the user can pick one, shown as a flat name
' list or grouped by group name, and reports the chosen ID through the ClickItem event. Load picks
' the layout from options.ViewMix. The search box, the group toggle and the line-layout toggle
' each rebuild the list through GetListMix with the ExtraFilter text. A left mouse-up on the list,
' or Enter when a search leaves one row, runs OkClick, which stores MixID, raises ClickItem and
' sets ReturnOk. ConnectionString passes its value to the current mix only at the moment it is
' set, and Unload swaps in a new ClsMix.
Imports System.Data.SqlClient
Imports Crm
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Markup

Imports System.Windows.Resources
Imports Classes
Imports APControls
Imports System.ComponentModel.BackgroundWorker
Imports System.Windows.Threading
Imports DataAccess
Imports Interfaces

Partial Public Class CtrlMixSelection : Inherits UserControl : Implements ISelection
    ''' <summary>
    ''' The new ClsMix gets no connection string here; only the ConnectionString setter hands one to
    ''' mix.
    ''' </summary>
    Public Sub Unload()
        mix = New ClsMix
    End Sub
    Public Sub itemMouseOver(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

    End Sub
    Private Sub LstMix_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstMix.MouseUp
        ' Only left-button releases confirm, and OkClick reads the selection the click has just
        ' made, so one click both selects and confirms.
        If e.ChangedButton = Input.MouseButton.Left Then OkClick()
    End Sub
    Private Sub LstMix_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles LstMix.SelectionChanged
    End Sub
    Property ConnectionString() Implements Interfaces.ISelection.ConnectionString
        Get
            Return _connectionstring
        End Get
        Set(ByVal Value)
            _connectionstring = Value
            ' Keeps the data object in step so later GetListMix and GetGroupName calls use this
            ' connection.
            mix.ConnectionStringDatabase = Value
        End Set
    End Property
    Public mix As New ClsMix
    Public Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum
    Public SelectionView As CtrlMixSelection.viewLayout

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub
    Sub Load() Implements Interfaces.ISelection.Load
        ' IsLoading reports True while the list is rebuilt below.
        _IsLoading = True
        ' A ViewMix of 0 gives the flat list, and any other value gives the grouped view.
        If options.ViewMix = 0 Then
            loadAlfabet()
        Else
            loadAlfabet2()
        End If

        handlesHp(hpLineLayout)

        ' Takes the list out of the tab order so the search box set up by SetFocusText keeps
        ' keyboard input.
        LstMix.IsTabStop = False
        SetFocusText()
        _IsLoading = False
    End Sub

    Private _connectionstring As String
    Private dvw As DataView

    Private _IsLoading As Boolean
    Public Property IsLoading() As Boolean
        Get
            Return _IsLoading
        End Get
        Set(ByVal value As Boolean)
            _IsLoading = value
        End Set
    End Property
    Private _UniqueIdentifier As Guid
    Public Property UniqueIdentifier() As Guid Implements ISelection.UniqueIdentifier
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As Guid)
            _UniqueIdentifier = value
        End Set
    End Property

    Private _NoHidden As Boolean
    Public Property Hidden() As Boolean Implements Interfaces.ISelection.Hidden
        Get
            Return _NoHidden
        End Get
        Set(ByVal value As Boolean)
            _NoHidden = value
        End Set
    End Property
    Private _ExtraFilter As String = ""
    Public Property ExtraFilter() As String Implements Interfaces.ISelection.ExtraFilter
        Get
            ' Hidden True means rows with Hidden set are left out: an empty filter gives " Hidden
            ' = False", and "Active = 1" gives "Active = 1 and Hidden = False".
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
    Function loadAlfabet2()
        ' Storing 1 makes the next Load or line-layout toggle reopen the grouped view.
        options.ViewMix = 1

        handlesHpGroup(hpGroupStyle, 1)
        dvw = mix.GetListMix(ExtraFilter)

        ' Sorting by GroupsGroupName first keeps each group's rows together under its header, then
        ' orders them by Name within the group.
        Dim cv As ComponentModel.ICollectionView = CollectionViewSource.GetDefaultView(dvw)
        cv.GroupDescriptions.Add(New PropertyGroupDescription("GroupsGroupName"))
        cv.SortDescriptions.Add(New System.ComponentModel.SortDescription("GroupsGroupName", ComponentModel.ListSortDirection.Ascending))
        cv.SortDescriptions.Add(New System.ComponentModel.SortDescription("Name", ComponentModel.ListSortDirection.Ascending))
        LstMix.DataContext = cv
        setview(viewLayout.Alfabet)


    End Function
    Function loadAlfabet()
        options.ViewMix = 0
        handlesHpGroup(hpGroupStyle, 0)
        ' Clears the guid that stpClicl records.
        blockGuid = Guid.Empty

        dvw = mix.GetListMix(ExtraFilter)
        LstMix.DataContext = dvw
        Dim dv = mix.GetGroupName()
        ' Grouping is offered only when GetGroupName returns more than one row, because one group
        ' or none would add nothing to the list.
        If dv.Count > 1 Then
            hpGroupStyle.IsEnabled = True
        Else
            hpGroupStyle.IsEnabled = False
        End If
        setview(viewLayout.Alfabet)
    End Function

    Sub SetVisibility(ByVal VisState As Visibility) Implements Interfaces.ISelection.SetVisibility
        Me.Visibility = VisState
    End Sub


    Sub SetFocusText() Implements Interfaces.ISelection.SetFocusText
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub

    Public Event ClickItem(ByVal Guid As System.Guid) Implements ISelection.ClickItem
    Public Event ClickItemLong(ByVal Guid As System.Guid) Implements ISelection.ClickItemLong
    Public Event ClickEdit() Implements ISelection.ClickEdit
    Public Event ClickClose() Implements ISelection.ClickClose
    Public Event ClickItemUrl(ByVal url As String) Implements ISelection.ClickItemUrl
    Public Event ClickItemListUrl(ByVal url As List(Of String)) Implements ISelection.ClickItemListUrl

    ''' <summary>
    ''' With no selection the function ends without a Return and so yields False.
    ''' </summary>
    Public Function IsItemSelected() As Boolean Implements Interfaces.ISelection.IsItemSelected
        If LstMix.SelectedIndex <> -1 Then
            Return True
        End If
    End Function
    ''' <summary>
    ''' Reads the MixID column of the selected DataRowView through ClsGuid.ToGuid, and returns
    ''' Guid.Empty when nothing is selected.
    ''' </summary>
    Public Function GetMixID() As Guid
        If LstMix.SelectedIndex <> -1 Then
            Dim r As DataRowView
            r = LstMix.SelectedItem
            Dim myGuid As New Guid(ClsGuid.ToGuid(CType(r("MixID"), Guid)))
            Return myGuid
        End If
    End Function

    Public Sub OkClick()
        If LstMix.SelectedIndex <> -1 Then
            MixID = GetMixID()

            RaiseEvent ClickItem(MixID)
            ReturnOk = True
        End If


    End Sub

    Private _ReturnOk As Boolean
    Public Property ReturnOk() As Boolean Implements Interfaces.ISelection.ReturnOk
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property

    Private _mixid As Guid = Nothing
    Public Property MixID() As Guid
        Get
            Return _mixid
        End Get
        Set(ByVal value As Guid)
            _mixid = value
        End Set
    End Property
    ''' <summary>
    ''' Prepares text for a DataView LIKE filter: brackets, * and % are wrapped in brackets to match
    ''' literally, and a single quote is doubled to stay inside the quoted string, so "50%'s"
    ''' becomes "50[%]''s".
    ''' </summary>
    Private Function EscapeLikeValue(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Dim sb As New System.Text.StringBuilder()
        For Each c As Char In value
            Select Case c
                Case "["c, "]"c, "*"c, "%"c
                    sb.Append("[").Append(c).Append("]")
                Case "'"c
                    sb.Append("''")
                Case Else
                    sb.Append(c)
            End Select
        Next
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Each change of the search text forces the flat view and filters names that contain the
    ''' escaped text, sorted by Name.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        options.ViewMix = 0

        handlesHpGroup(hpGroupStyle, 0)
        Dim safeTxt As String = EscapeLikeValue(txt)
        If ExtraFilter <> "" Then
            ' With Hidden set and no extra filter, typing "ab" gives "Name like '%ab%' and  Hidden
            ' = False".
            dvw = mix.GetListMix("Name like '%" & safeTxt & "%' and " & ExtraFilter)
        Else
            dvw = mix.GetListMix("Name like '%" & safeTxt & "%'")
        End If
        dvw.Sort = "Name"
        LstMix.DataContext = dvw
    End Sub
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        ' Shows every row again in the flat view, sorted by Name, after the alphabet button is
        ' pressed.
        _IsLoading = True
        options.ViewMix = 0
        handlesHpGroup(hpGroupStyle, 0)
        ' Lists every mix that ExtraFilter allows.
        dvw = mix.GetListMix(ExtraFilter)
        dvw.Sort = "Name"
        LstMix.DataContext = dvw
        _IsLoading = False
    End Sub
    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub
    Sub openSelection()

    End Sub

    Private Sub CtrlMixSelection_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded

        SetFocusText()
    End Sub

    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick

        ' Enter confirms only when exactly one row is left; with none or several, nothing happens.
        If LstMix.Items.Count = 1 Then
            LstMix.SelectedIndex = 0
            OkClick()
        End If
    End Sub
    Public Sub BlockMouseEnter(ByVal Gd As Guid)

    End Sub


    Sub treeitemMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim tree = CType(sender, TreeViewItem)
        If tree IsNot Nothing Then
            If Not (tree.Tag = Nothing) Then

            End If
        End If

    End Sub


    Dim blockGuid As Guid
    ''' <summary>
    ''' Records the guid and raises ClickItem directly, without setting MixID or ReturnOk as OkClick
    ''' does.
    ''' </summary>
    Sub stpClicl(ByVal T As Guid)
        blockGuid = T

        RaiseEvent ClickItem(T)

    End Sub
    ''' <summary>
    ''' Tp is not read: both views end up here with the search box and list visible and
    ''' SelectionView set to Alfabet.
    ''' </summary>
    Function setview(ByVal Tp As viewLayout)
        SearchAlfabet.Visibility = Windows.Visibility.Visible

        LstMix.Visibility = Windows.Visibility.Visible

        SelectionView = viewLayout.Alfabet

    End Function
    Private Sub RmHid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmHid.Click
        setHide()
    End Sub
    ''' <summary>
    ''' Each time cm's visibility changes, the menu check is matched to options.HidePanels, so it
    ''' shows changes made elsewhere.
    ''' </summary>
    Private Sub cm_IsVisibleChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cm.IsVisibleChanged
        If options.HidePanels = True Then
            RmHid.IsChecked = True
        Else
            RmHid.IsChecked = False
        End If
    End Sub
    ''' <summary>
    ''' Flips the shared HidePanels option that the menu check mirrors.
    ''' </summary>
    Public Sub setHide()
        If options.HidePanels = True Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If

    End Sub

    ''' <summary>
    ''' Clicking the corner image reruns Load, rebuilding the list in the layout stored in ViewMix.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub
    Public Sub Refresh() Implements Interfaces.ISelection.Refresh
    End Sub

    Private Sub hpLineLayout_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpLineLayout.Click
        ' Flips the one-line option, updates its hyperlink and then reloads the current view so
        ' the new layout is applied.
        If options.OneLineLayout = True Then
            options.OneLineLayout = False
        Else
            options.OneLineLayout = True
        End If

        handlesHp(hpLineLayout)

        openSelection()


        If options.ViewMix = 1 Then
            loadAlfabet2()
        Else
            loadAlfabet()
        End If


    End Sub

    Private Sub hpGroupStyle_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpGroupStyle.Click
        ' Each load method also stores its own ViewMix value, so the assignment after it repeats
        ' that value before the toggle's state is redrawn.
        If options.ViewMix = 0 Then
            loadAlfabet2()
            options.ViewMix = 1
        Else
            loadAlfabet()
            options.ViewMix = 0
        End If
        handlesHpGroup(hpGroupStyle, CInt(options.ViewMix))
    End Sub
    ''' <summary>
    ''' Gives the list a minimum height of 200 and a one-unit border.
    ''' </summary>
    Public Function LayoutSelectionScreen()

        LstMix.MinHeight = 200
        LstMix.BorderThickness = New Thickness(1)
    End Function
End Class
