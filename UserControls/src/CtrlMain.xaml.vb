' Manages a master-detail editor: the upper grid lists multiple-link records, and the lower grid
' lists the entries linked to the selected record. Each entry points through ReferenceID and
' TypeLinkId at a favorite (1), search robot (3), map (4), cloud (5), multiple search (6) or
' another multiple link (7). Every handler that adds, edits, removes or reorders entries writes
' through a new ClsMultipleLink_To_Link and then calls resetView to reload and refilter the lower
' grid. Any following SelectRow call must come after that refresh, because the row positions refer
' to the refreshed view. A type id must stay the same across SqlSpecial, UpdateDetal, the add
' buttons and AddnewDetail.
Imports System.Windows
Imports System.Windows.Controls
Imports Crm

Partial Public Class Ctrl_MultipeLinkToLink
    Inherits UserControl
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        DataGridMultipleLink_To_Link.Redirect = True
        ' The master grid gets its own ClsMultipleLink as a data source. The detail grid gets a
        ' ClsMultipleLink_To_Link that is configured with custom SQL below.
        Dim m As New ClsMultipleLink
        Me.DataGridMultipleLink.MultipleLink = m
        Dim mm As New ClsMultipleLink_To_Link
        ' The query is a union of six selects, one for each TypeLinkID. Each select inner-joins
        ' the table that matches that type and returns the referenced Name with a fixed label in
        ' TypeLinkTypeLinkName, so entries of mixed types appear in one list. For example, a row
        ' with TypeLinkID 4 whose ReferenceID equals a MapID shows the label 'Map' and that map's
        ' name. A row whose ReferenceID has no match in its type's table, or whose TypeLinkID has
        ' no branch here, does not appear. A new link type needs a branch here as well as code in
        ' the handlers.
        mm.SqlSpecial = "				SELECT  'Link' As TypeLinkTypeLinkName, MultipleLink_To_Link.MultipleToLinkID, MultipleLink_To_Link.MultipleLinkID, MultipleLink_To_Link.ReferenceID, MultipleLink_To_Link.TypeLinkId, MultipleLink_To_Link.Sequence , Favorites.Name as Name From  MultipleLink_To_Link inner join  favorites on MultipleLink_To_Link.ReferenceID = favorites.FavoriteID where TypeLinkID = 1				union				SELECT   'Map' As TypeLinkTypeLinkName, MultipleLink_To_Link.MultipleToLinkID, MultipleLink_To_Link.MultipleLinkID, MultipleLink_To_Link.ReferenceID, MultipleLink_To_Link.TypeLinkId, MultipleLink_To_Link.Sequence  , Map.Name as Name From  MultipleLink_To_Link inner join  Map on MultipleLink_To_Link.ReferenceID = Map.MapID  where TypeLinkID = 4				union				SELECT  'Search' As TypeLinkTypeLinkName, MultipleLink_To_Link.MultipleToLinkID, MultipleLink_To_Link.MultipleLinkID, MultipleLink_To_Link.ReferenceID, MultipleLink_To_Link.TypeLinkId, MultipleLink_To_Link.Sequence  , SearchRobots.Name as Name From  MultipleLink_To_Link inner join  SearchRobots on MultipleLink_To_Link.ReferenceID = SearchRobots.SearchRobotsID  where TypeLinkID = 3				union				SELECT  'Clouds App' As TypeLinkTypeLinkName, MultipleLink_To_Link.MultipleToLinkID, MultipleLink_To_Link.MultipleLinkID, MultipleLink_To_Link.ReferenceID, MultipleLink_To_Link.TypeLinkId, MultipleLink_To_Link.Sequence  , Clouds.Name as Name From  MultipleLink_To_Link inner join  Clouds on MultipleLink_To_Link.ReferenceID = Clouds.CloudID  where TypeLinkID = 5				union				SELECT  'Group' As TypeLinkTypeLinkName, MultipleLink_To_Link.MultipleToLinkID, MultipleLink_To_Link.MultipleLinkID, MultipleLink_To_Link.ReferenceID, MultipleLink_To_Link.TypeLinkId, MultipleLink_To_Link.Sequence  , MultipleLink.Name as Name From  MultipleLink_To_Link inner join  MultipleLink on MultipleLink_To_Link.ReferenceID = MultipleLink.MutipleLinkID  where TypeLinkID = 7				union				SELECT  'Multiple' As TypeLinkTypeLinkName, MultipleLink_To_Link.MultipleToLinkID, MultipleLink_To_Link.MultipleLinkID, MultipleLink_To_Link.ReferenceID, MultipleLink_To_Link.TypeLinkId, MultipleLink_To_Link.Sequence  , MultipleSearch.Name as Name				From  MultipleLink_To_Link inner join				MultipleSearch on MultipleLink_To_Link.ReferenceID = MultipleSearch.MultipeSearchID				where TypeLinkID = 6			"
        Me.DataGridMultipleLink_To_Link.MultipleLink_To_Link = mm

        ' The master grid is bound and its first row selected before the detail grid is bound.
        ' This gives DataGridMultipleLink.SelectValue a master ID, which every later detail filter
        ' and insert reads.
        Me.DataGridMultipleLink.BindData()
        Me.DataGridMultipleLink.SelectFirstRow()
        Me.DataGridMultipleLink_To_Link.BindData()

    End Sub

    Private _IdealHeight As Integer
    Property IdealHeight() As Integer
        Get
            Return _IdealHeight
        End Get
        Set(ByVal value As Integer)

            _IdealHeight = value

        End Set
    End Property
    Private _IdealWidht As Integer
    Property IdealWidht() As Integer
        Get
            Return _IdealWidht
        End Get
        Set(ByVal value As Integer)
            _IdealWidht = value
        End Set
    End Property

    ''' <summary>
    ''' The PersonID argument is not used. The filter key comes from the master grid's current
    ''' SelectValue, which builds a string such as " MultipleLinkID = '&lt;guid&gt;'" that compares
    ''' against the quoted GUID text.
    ''' </summary>
    Private Sub DataGridMultipleLink_SelectionChanged(ByVal PersonID As System.Guid) Handles DataGridMultipleLink.SelectionChanged

        DataGridMultipleLink_To_Link.BindDataFilter(" MultipleLinkID = '" & Trim(DataGridMultipleLink.SelectValue.ToString) & "'")
        ' After refiltering, the first detail row is selected, so the lower grid never keeps a
        ' selection from the previous master record.
        DataGridMultipleLink_To_Link.SelectFirstRow()

    End Sub
    ''' <summary>
    ''' Removes the detail entry that is currently selected. The delete and refresh happen only when
    ''' Fetch returns True for the selected ID; otherwise nothing changes.
    ''' </summary>
    Private Sub BtnRemoveMultipleLink_To_Link_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnRemoveMultipleLink_To_Link.Click
        Dim sid As Guid = DataGridMultipleLink_To_Link.SelectValue

        Dim ct As New ClsMultipleLink_To_Link
        If ct.Fetch(sid) = True Then

            ct.Delete()
            ' ResetList runs before BindDataFilter so that the refiltered view is built after the
            ' list reset and the deleted entry no longer shows.
            DataGridMultipleLink_To_Link.MultipleLink_To_Link.ResetList()
            DataGridMultipleLink_To_Link.BindDataFilter(" MultipleLinkID = '" & Trim(DataGridMultipleLink.SelectValue.ToString) & "'")
            DataGridMultipleLink_To_Link.SelectFirstRow()
        End If
    End Sub


    Private Sub CtrlMM_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

        Try
        Catch
        End Try

    End Sub


    ''' <summary>
    ''' Handles a new row raised by the detail grid, which supplies the new MultipleToLinkID. The
    ''' record is attached to the selected master and stored, then the detail view is reloaded and
    ''' its first row selected.
    ''' </summary>
    Private Sub DataGridMultipleLink_To_Link_AddNew(ByVal MultipleToLinkID As System.Guid) Handles DataGridMultipleLink_To_Link.AddNew

        Dim cd As New ClsMultipleLink_To_Link
        cd.MultipleToLinkID = MultipleToLinkID
        cd.MultipleLinkID = DataGridMultipleLink.SelectValue
        cd.AddNew()
        DataGridMultipleLink_To_Link.MultipleLink_To_Link.ResetList()
        DataGridMultipleLink_To_Link.BindDataFilter(" MultipleLinkID = '" & Trim(DataGridMultipleLink.SelectValue.ToString & "'"))
        DataGridMultipleLink_To_Link.SelectFirstRow()

    End Sub
    ''' <summary>
    ''' Moves the selected entry one place up by swapping its Sequence value with the entry just
    ''' above it in the view. The selected row is found by scanning the view for its
    ''' MultipleToLinkID. Example: if the view holds sequences 10, 20, 30 and the third row is
    ''' selected, that row is saved with 20 and the second row with 30. After resetView, position
    ''' i-1 is selected. When the first row is selected (n = 0), nothing happens.
    ''' </summary>
    Public Sub CommandUp()
        Dim rv As DataRowView = CType(DataGridMultipleLink_To_Link.LstMultipleLink_To_Link.SelectedItem, DataRowView)


        ' i is the list's selected index, while n is the row's position in the view. The later
        ' SelectRow(i - 1) assumes the list and the view show rows in the same order.
        Dim i As Integer = DataGridMultipleLink_To_Link.LstMultipleLink_To_Link.SelectedIndex
        For n As Integer = 0 To DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Count - 1
            If DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Item(n)("MultipleToLinkID") = rv("MultipleToLinkID") Then
                If n <> 0 Then
                    Dim vsequence As Long = CType(DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Item(n)("Sequence"), Long)
                    Dim vsequence_up As Long = CType(DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Item(n - 1)("Sequence"), Long)
                    Dim v_MultipleToLinkID As System.Guid = DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Item(n)("MultipleToLinkID")
                    Dim v_MultipleToLinkID_up As System.Guid = DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Item(n - 1)("MultipleToLinkID")
                    Dim c As New ClsMultipleLink_To_Link
                    ' One ClsMultipleLink_To_Link object is reused: it is fetched, updated, then
                    ' fetched again for the neighbouring row. Each Update therefore writes the
                    ' record that was fetched immediately before it.
                    c.Fetch(v_MultipleToLinkID)
                    c.Sequence = vsequence_up
                    c.Update()

                    c.Fetch(v_MultipleToLinkID_up)
                    c.Sequence = vsequence
                    c.Update()
                    ' The view is reloaded only after both updates, so the two rows never show
                    ' half-swapped sequences.
                    resetView()
                    DataGridMultipleLink_To_Link.SelectRow(i - 1)
                    Exit For
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Mirrors CommandUp, swapping Sequence with the entry below and then selecting position i+1.
    ''' When the last row of the view is selected, nothing happens.
    ''' </summary>
    Public Sub CommandDown()
        Dim rv As DataRowView = CType(DataGridMultipleLink_To_Link.LstMultipleLink_To_Link.SelectedItem, DataRowView)


        Dim i As Integer = DataGridMultipleLink_To_Link.LstMultipleLink_To_Link.SelectedIndex
        For n As Integer = 0 To DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Count - 1
            If DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Item(n)("MultipleToLinkID") = rv("MultipleToLinkID") Then
                If n <> DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Count - 1 Then
                    Dim vsequence As Long = CType(DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Item(n)("Sequence"), Long)
                    Dim vsequence_down As Long = CType(DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Item(n + 1)("Sequence"), Long)
                    Dim v_MultipleToLinkID As System.Guid = DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Item(n)("MultipleToLinkID")
                    Dim v_MultipleToLinkID_down As System.Guid = DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Item(n + 1)("MultipleToLinkID")
                    Dim c As New ClsMultipleLink_To_Link
                    c.Fetch(v_MultipleToLinkID)
                    c.Sequence = vsequence_down
                    c.Update()

                    c.Fetch(v_MultipleToLinkID_down)
                    c.Sequence = vsequence
                    c.Update()
                    resetView()
                    DataGridMultipleLink_To_Link.SelectRow(i + 1)
                    Exit For

                End If
            End If
        Next


    End Sub
    Private Sub BtnDown_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
        CommandDown()
    End Sub

    Private Sub BtnUp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click
        CommandUp()
    End Sub
    ''' <summary>
    ''' Opens the favorites picker as a modal dialog owned by this control's window. Only a
    ''' confirmed choice (ReturnOk) adds an entry linking that favorite to the selected master with
    ''' TypeLinkId 1.
    ''' </summary>
    Private Sub BtnAddFavorites_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAddFavorites.Click

        Dim s As New ScrFavoritesSelection
        s.Favorites.GridEditInvisible()
        s.Owner = Windows.Window.GetWindow(Me)
        s.ShowDialog()
        If s.ReturnOk = True Then
            Dim mt As New ClsMultipleLink_To_Link
            Dim f As New ClsFavorites
            f.Fetch(s.FavoriteID)
            mt.ReferenceID = s.FavoriteID
            mt.MultipleLinkID = DataGridMultipleLink.SelectValue
            mt.TypeLinkId = 1
            mt.AddNew()
            ' After the insert the view is refreshed, and the last row is selected on the
            ' expectation that the new entry ends up last in the view.
            resetView()
            selectLastRow()
        End If

    End Sub
    ''' <summary>
    ''' Works the same way as the favorites button but links a search robot with TypeLinkId 3, which
    ''' matches the 'Search' branch of SqlSpecial.
    ''' </summary>
    Private Sub BtnAddSearchRobots_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAddSearchRobots.Click

        Dim s As New ScrSearchRobotsSelection
        s.SearchRobots.GridEditInvisible()
        s.Owner = Windows.Window.GetWindow(Me)
        s.ShowDialog()
        If s.ReturnOk = True Then
            Dim mt As New ClsMultipleLink_To_Link
            Dim f As New ClsSearchRobots
            f.Fetch(s.SearchRobotsID)
            mt.ReferenceID = s.SearchRobotsID
            mt.MultipleLinkID = DataGridMultipleLink.SelectValue
            mt.TypeLinkId = 3
            mt.AddNew()
            resetView()
            selectLastRow()
        End If

    End Sub
    ''' <summary>
    ''' Links a picked map with TypeLinkId 4, which matches the 'Map' branch of SqlSpecial.
    ''' </summary>
    Private Sub BtnAddMap_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAddMap.Click

        Dim s As New ScrMapSelection
        s.Map.GridEditInvisible()
        s.Owner = Windows.Window.GetWindow(Me)
        s.ShowDialog()
        If s.ReturnOk = True Then
            Dim mt As New ClsMultipleLink_To_Link
            Dim f As New ClsMap
            f.Fetch(s.MapID)
            mt.ReferenceID = s.MapID
            mt.MultipleLinkID = DataGridMultipleLink.SelectValue
            mt.TypeLinkId = 4
            mt.AddNew()
            resetView()
            selectLastRow()
        End If

    End Sub
    ''' <summary>
    ''' Links a picked multiple search with TypeLinkId 6, which matches the 'Multiple' branch of
    ''' SqlSpecial.
    ''' </summary>
    Private Sub BtnAddMultipleSearch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAddMultipleSearch.Click

        Dim s As New ScrMultipleSearchSelection
        s.MultipleSearch.GridEditInvisible()
        s.Owner = Windows.Window.GetWindow(Me)
        s.ShowDialog()
        If s.ReturnOk = True Then
            Dim mt As New ClsMultipleLink_To_Link
            Dim f As New ClsMultipleSearch
            f.Fetch(s.MultipeSearchID)
            mt.ReferenceID = s.MultipeSearchID
            mt.MultipleLinkID = DataGridMultipleLink.SelectValue
            mt.TypeLinkId = 6
            mt.AddNew()
            resetView()
            selectLastRow()
        End If

    End Sub
    ''' <summary>
    ''' Links a picked cloud with TypeLinkId 5, which matches the 'Clouds App' branch of SqlSpecial.
    ''' </summary>
    Private Sub BtnAddClouds_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAddClouds.Click

        Dim s As New ScrCloudsSelection
        s.Clouds.GridEditInvisible()
        s.Owner = Windows.Window.GetWindow(Me)
        s.ShowDialog()
        If s.ReturnOk = True Then
            Dim mt As New ClsMultipleLink_To_Link
            Dim f As New ClsClouds
            f.Fetch(s.CloudID)
            mt.ReferenceID = s.CloudID
            mt.MultipleLinkID = DataGridMultipleLink.SelectValue
            mt.TypeLinkId = 5
            mt.AddNew()
            resetView()
            selectLastRow()
        End If

    End Sub
    ''' <summary>
    ''' Links another picked multiple-link record with TypeLinkId 7, which matches the 'Group'
    ''' branch of SqlSpecial.
    ''' </summary>
    Private Sub BtnAddMultipleLink_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAddMultipleLink.Click

        Dim s As New ScrMultipleLinkSelection
        s.MultipleLink.GridEditInvisible()
        s.Owner = Windows.Window.GetWindow(Me)
        s.ShowDialog()
        If s.ReturnOk = True Then
            Dim mt As New ClsMultipleLink_To_Link
            Dim f As New ClsMultipleLink
            f.Fetch(s.MutipleLinkID)
            mt.ReferenceID = s.MutipleLinkID
            mt.MultipleLinkID = DataGridMultipleLink.SelectValue
            mt.TypeLinkId = 7
            mt.AddNew()
            resetView()
            selectLastRow()
        End If

    End Sub
    ''' <summary>
    ''' Selects the final row of the detail view. On an empty view the index is Count - 1 = -1, and
    ''' the Try discards any exception SelectRow throws for it.
    ''' </summary>
    Function selectLastRow()
        Try
            Me.DataGridMultipleLink_To_Link.SelectRow(Me.DataGridMultipleLink_To_Link.DvwMultipleLink_To_Link.Count - 1)
        Catch

        End Try
    End Function
    ''' <summary>
    ''' Reloads the detail data, reapplies the filter for the currently selected master record and
    ''' selects the first row. Callers that want a different row select it after this returns.
    ''' </summary>
    Sub resetView()
        DataGridMultipleLink_To_Link.MultipleLink_To_Link.ResetList()
        DataGridMultipleLink_To_Link.BindDataFilter(" MultipleLinkID =  '" & Trim(DataGridMultipleLink.SelectValue.ToString & "'"))
        DataGridMultipleLink_To_Link.SelectFirstRow()
    End Sub

    ''' <summary>
    ''' Runs when the detail grid raises Click_Delete for a row. The record is fetched by that row's
    ''' MultipleToLinkID, deleted, and the view is refreshed.
    ''' </summary>
    Public Sub DeleteDetail(ByVal rv As System.Data.DataRowView) Handles DataGridMultipleLink_To_Link.Click_Delete
        Dim ct As New Crm.ClsMultipleLink_To_Link
        ct.Fetch(rv("MultipleToLinkID"))
        ct.Delete()
        resetView()
    End Sub

    ''' <summary>
    ''' Opens the edit screen that matches the row's TypeLinkID and loads the referenced record with
    ''' StatusUpdate(ReferenceID). Only a dialog closed with Tag "OK" triggers a refresh.
    ''' </summary>
    Public Sub UpdateDetal(ByVal rv As System.Data.DataRowView) Handles DataGridMultipleLink_To_Link.Click_Update
        ' The selected position is saved before the dialog opens, because resetView moves the
        ' selection to the first row. SelectRow(sela) then puts it back after an edit is
        ' confirmed.
        Dim sela As Integer = DataGridMultipleLink_To_Link.GetSelectedRows

        ' The case values follow the same numbering as SqlSpecial. A TypeLinkID with no case here
        ' opens no dialog.
        Select Case CInt(rv("TypeLinkID"))
            Case 1
                Dim s As New ScrFavoritesDetail
                Dim c As New Crm.ClsFavorites
                s.Favorites = c
                s.StatusUpdate(rv("ReferenceID"))
                s.Owner = Windows.Window.GetWindow(Me)
                s.ShowDialog()
                ' After a confirmed edit the view is reloaded so that the Name column, which comes
                ' from the joined table, shows the edited value.
                If s.Tag = "OK" Then
                    resetView()
                    DataGridMultipleLink_To_Link.SelectRow(sela)
                End If
            Case 3
                Dim s As New ScrSearchRobotsDetail
                Dim c As New Crm.ClsSearchRobots
                s.SearchRobots = c
                s.StatusUpdate(rv("ReferenceID"))
                s.Owner = Windows.Window.GetWindow(Me)
                s.ShowDialog()

                If s.Tag = "OK" Then
                    resetView()
                    DataGridMultipleLink_To_Link.SelectRow(sela)
                End If
            Case 4
                Dim s As New ScrMapDetail
                Dim c As New Crm.ClsMap
                s.Map = c
                s.StatusUpdate(rv("ReferenceID"))
                s.Owner = Windows.Window.GetWindow(Me)
                s.ShowDialog()

                If s.Tag = "OK" Then
                    resetView()
                    DataGridMultipleLink_To_Link.SelectRow(sela)
                End If
            Case 6
                Dim s As New ScrMultipleSearchDetail
                Dim c As New Crm.ClsMultipleSearch
                s.MultipleSearch = c
                s.StatusUpdate(rv("ReferenceID"))
                s.Owner = Windows.Window.GetWindow(Me)
                s.ShowDialog()

                If s.Tag = "OK" Then
                    resetView()
                    DataGridMultipleLink_To_Link.SelectRow(sela)
                End If
            Case 5
                Dim s As New ScrCloudsDetail
                Dim c As New Crm.ClsClouds
                s.Clouds = c
                s.StatusUpdate(rv("ReferenceID"))
                s.Owner = Windows.Window.GetWindow(Me)
                s.ShowDialog()

                If s.Tag = "OK" Then
                    resetView()
                    DataGridMultipleLink_To_Link.SelectRow(sela)
                End If
            Case 7
                Dim s As New ScrMultipleLinkDetail
                Dim c As New Crm.ClsMultipleLink
                s.MultipleLink = c
                s.StatusUpdate(rv("ReferenceID"))
                s.Owner = Windows.Window.GetWindow(Me)
                s.ShowDialog()

                If s.Tag = "OK" Then
                    resetView()
                    DataGridMultipleLink_To_Link.SelectRow(sela)
                End If
        End Select



    End Sub
    ''' <summary>
    ''' Runs when the detail grid raises Click_AddNew. It asks which kind of record to create, opens
    ''' that type's detail screen in add mode and, if the screen confirms, links the new record to
    ''' the selected master.
    ''' </summary>
    Public Sub AddnewDetail() Handles DataGridMultipleLink_To_Link.Click_AddNew


        Dim o As New APControls.options


        Dim l As New APControls.ClsOptionsDialog

        ' The order of the lstOptions.Add calls sets o.SelectIndex: 0 Favorites gives type 1, 1
        ' Search Robot gives 3, 2 Folder gives 4 (map), 3 Search Plus gives 6, 4 Cloud gives 5 and
        ' 5 Group gives 7. Reordering these entries without changing the cases below would create
        ' links of the wrong type.
        l.Item = "Favorites"
        l.IconFile = "link"
        o.lstOptions.Add(l)


        Dim l2 As New APControls.ClsOptionsDialog

        l2.Item = "Search Robot"
        l2.IconFile = "search"
        o.lstOptions.Add(l2)


        Dim l3 As New APControls.ClsOptionsDialog

        l3.Item = "Folder"
        l3.IconFile = "folder"
        o.lstOptions.Add(l3)


        Dim l4 As New APControls.ClsOptionsDialog

        l4.Item = "Search Plus"
        l4.IconFile = "searchplus"
        o.lstOptions.Add(l4)

        Dim l5 As New APControls.ClsOptionsDialog

        l5.Item = "Cloud"
        l5.IconFile = "Clouds"
        o.lstOptions.Add(l5)

        Dim l6 As New APControls.ClsOptionsDialog

        l6.Item = "Group"
        l6.IconFile = "Group"
        o.lstOptions.Add(l6)
        ' Fill is called only after all six options have been added.
        o.Fill()
        o.Owner = Windows.Window.GetWindow(Me)
        o.ShowDialog()


        ' A SelectIndex of -1 means no option was chosen, so nothing is created.
        If o.SelectIndex = -1 Then Exit Sub
        Dim gp As New Crm.ClsGroups
        Dim GrupDefautID As Guid = gp.GetDefaultID


        Select Case o.SelectIndex

            ' StatusAddNew puts the screen in create mode. After a confirmed save, s.FavoriteID
            ' holds the new favorite's ID, which becomes ReferenceID.
            Case 0

                Dim s As New ScrFavoritesDetail
                Dim c As New Crm.ClsFavorites
                s.Favorites = c
                s.StatusAddNew()

                s.Owner = Windows.Window.GetWindow(Me)
                s.ShowDialog()

                If s.Tag = "OK" Then
                    Dim mt As New ClsMultipleLink_To_Link
                    mt.ReferenceID = s.FavoriteID
                    mt.MultipleLinkID = DataGridMultipleLink.SelectValue
                    mt.TypeLinkId = 1
                    mt.AddNew()
                    ' Unlike the add buttons, this path leaves the first row selected after the
                    ' refresh instead of the last.
                    resetView()
                End If
            ' Creates a search robot and links it with TypeLinkId 3.
            Case 1

                Dim s As New ScrSearchRobotsDetail
                Dim c As New Crm.ClsSearchRobots
                s.SearchRobots = c
                s.StatusAddNew()
                s.Owner = Windows.Window.GetWindow(Me)
                s.ShowDialog()

                If s.Tag = "OK" Then
                    Dim mt As New ClsMultipleLink_To_Link
                    mt.ReferenceID = s.SearchRobotsID
                    mt.MultipleLinkID = DataGridMultipleLink.SelectValue
                    mt.TypeLinkId = 3
                    mt.AddNew()
                    resetView()
                End If
            ' The "Folder" option creates a map record, linked with TypeLinkId 4.
            Case 2

                Dim s As New ScrMapDetail
                Dim c As New Crm.ClsMap
                s.Map = c
                s.StatusAddNew()
                s.Owner = Windows.Window.GetWindow(Me)
                s.ShowDialog()

                If s.Tag = "OK" Then
                    Dim mt As New ClsMultipleLink_To_Link
                    mt.ReferenceID = s.MapID
                    mt.MultipleLinkID = DataGridMultipleLink.SelectValue
                    mt.TypeLinkId = 4
                    mt.AddNew()
                    resetView()

                End If
            ' The "Search Plus" option creates a multiple search, linked with TypeLinkId 6.
            Case 3

                Dim s As New ScrMultipleSearchDetail
                Dim c As New Crm.ClsMultipleSearch
                s.MultipleSearch = c
                s.StatusAddNew()
                s.Owner = Windows.Window.GetWindow(Me)
                s.ShowDialog()

                If s.Tag = "OK" Then
                    Dim mt As New ClsMultipleLink_To_Link
                    mt.ReferenceID = s.MultipeSearchID
                    mt.MultipleLinkID = DataGridMultipleLink.SelectValue
                    mt.TypeLinkId = 6
                    mt.AddNew()
                    resetView()
                End If
            ' Creates a cloud record and links it with TypeLinkId 5.
            Case 4

                Dim s As New ScrCloudsDetail
                Dim c As New Crm.ClsClouds
                s.Clouds = c
                s.StatusAddNew()

                s.Owner = Windows.Window.GetWindow(Me)
                s.ShowDialog()

                If s.Tag = "OK" Then
                    Dim mt As New ClsMultipleLink_To_Link
                    mt.ReferenceID = s.CloudID
                    mt.MultipleLinkID = DataGridMultipleLink.SelectValue
                    mt.TypeLinkId = 5
                    mt.AddNew()
                    resetView()
                End If
            ' The "Group" option creates another multiple-link record and nests it under the
            ' selected master with TypeLinkId 7.
            Case 5
                Dim s As New ScrMultipleLinkDetail
                Dim c As New Crm.ClsMultipleLink
                s.MultipleLink = c
                s.StatusAddNew()

                s.Owner = Windows.Window.GetWindow(Me)
                s.ShowDialog()

                If s.Tag = "OK" Then
                    Dim mt As New ClsMultipleLink_To_Link
                    mt.ReferenceID = s.MutipleLinkID
                    mt.MultipleLinkID = DataGridMultipleLink.SelectValue
                    mt.TypeLinkId = 7
                    mt.AddNew()
                    resetView()
                End If
        End Select



    End Sub
End Class
