' A WPF list control that shows search robot records with their Name, Url and other flags, and
' lets the user sort, add, edit, delete, reorder, search with saved queries and export them. Rows
' come from the business object's DvwSearchRobots view: BindData sorts that view by Sequence and
' hands it to the DvwSearchRobots property, whose setter binds the list. After each successful
' add, edit, delete or reorder, the code calls ResetList, applies Filter again and calls BindData.
' When Redirect is true, add, update and delete raise events for the host instead of opening the
' detail window here. SearchRobots is set in initCtrl or through its property, and the methods
' that read it need it set first.
Imports Crm
Imports CommonLib
Imports System.Windows
Imports System.Windows.Controls

Imports System.Windows.Input
Imports System.Windows.Documents


''' <summary>
''' Interaction logic for ctrlSearchRobotsGrid.xaml
''' </summary>
Partial Public Class GridSearchRobots
    Inherits UserControl
#Region "Variables"
    ''' <summary>
    ''' Remembers the last header sort, so a second click on the same column switches ASC to DESC.
    ''' BindData puts the field back to "Sequence" but leaves the direction as it is.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String
    ''' <summary>
    ''' Default field values that AddNewRecord hands to the detail window for a new record.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Key under which ClsQueryManiputation stores and finds the saved queries for this screen.
    ''' </summary>
    Private NameSelection As Object = "SearchRobots Screen"
    'Used to avoid perform the selection change event during the loading of queries
    Private IsLoadingQueries As Boolean
#End Region
#Region "FrameWork Functions and Variables"

    'For Redirect (Internet Explorer) FrameWork
    Public Redirect As Boolean
    ''' <summary>
    ''' Raised on every list selection change with the id from SelectValue, which can be the
    ''' previously cached id when the selection is cleared.
    ''' </summary>
    Public Event SelectionChanged(ByVal SearchRobotsID As Guid)
    ''' <summary>
    ''' Raised by row hyperlinks: the link's Tag is the url and UniqueIdentifier is passed as
    ''' Parent.
    ''' </summary>
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    ''' <summary>
    ''' Click_AddNew, Click_Delete and Click_Update are raised instead of the local dialogs when
    ''' Redirect is true. The row they pass can be Nothing if no row is selected.
    ''' </summary>
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    ''' <summary>
    ''' Raised only after a local add that the detail window confirmed with Tag "OK".
    ''' </summary>
    Public Event AddNew(ByVal SearchRobotsID As Guid)

    'To Init the User Control
    Public Sub initCtrl()
        ' The connection string must be set on the new object before BindData reads its view.
        ' SelectFirstRow then does nothing when the view is empty.
        Dim item As New ClsSearchRobots
        SearchRobots = item
        'To connect to the correct database
        item.ConnectionStringDatabase = ConnectionString
        BindData()

        SelectFirstRow()

    End Sub

    'Connection String to the database
    Private _ConnectionString As String
    ''' <summary>
    ''' Read only by initCtrl, which gives it to the business object it creates.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property

    'Constructor with Tab Connection Parameter    
    Public Sub New(ByVal ConnectionString As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' Unlike the parameterless constructor, this one does not set the Up and Down button state.
        _ConnectionString = ConnectionString
        ' statusSearchButton reads CmbQueries.SelectedItem, so it runs after OpenQueries has
        ' filled the combo.
        OpenQueries()
        statusSearchButton()

    End Sub
    'Mechanism Used to lock a Record
    Private _UniqueIdentifier As String = ""
    ''' <summary>
    ''' Sent as the Parent argument of NavigateClick.
    ''' </summary>
    Public Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal Value As String)
            _UniqueIdentifier = Value
        End Set
    End Property

    ''' <summary>
    ''' The header's Tag holds the column name. Example: clicking Name sorts "Name ASC", clicking it
    ''' again gives "Name DESC", and clicking Url then gives "Url ASC". Up and Down are dimmed and
    ''' disabled because they swap Sequence values with the neighbouring row, which only matches
    ''' what is shown when the list is in Sequence order.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim oGvc As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)
        Dim SortField As String
        Dim SortDirection As String = ""

        SortField = oGvc.Tag
        If SortField = CurrentSortField And CurrentSortDirection = "ASC" Then
            SortDirection = "DESC"
        Else
            SortDirection = "ASC"
        End If
        CurrentSortDirection = SortDirection
        CurrentSortField = SortField
        DvwSearchRobots.Sort = SortField & " " & SortDirection
        'The sort colums are disable when a range of sort is activated
        BtnUp.IsEnabled = False
        BtnDown.IsEnabled = False
        BtnDown.Opacity = 0.5
        BtnUp.Opacity = 0.5


    End Sub

    Private Sub Link_Url(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim item As Hyperlink = CType(sender, Hyperlink)
        ' The name and uniqueIdentifier arguments go out empty and confirmation is False.
        RaiseEvent NavigateClick(item.Tag, "", "", UniqueIdentifier, False)
    End Sub
    'To Know that a row is selected
    Private _IsRowSelected As Boolean
    ''' <summary>
    ''' The getter ignores any stored value and works it out from SelectedIndex each time, so a
    ''' value set through the setter is replaced at the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If LstSearchRobots.SelectedIndex = -1 Then
                _IsRowSelected = False
            Else
                _IsRowSelected = True
            End If
            Return _IsRowSelected
        End Get
        Set(ByVal value As Boolean)
            _IsRowSelected = value
        End Set
    End Property
    'The field id into the data view
    Private _SelectValue As Guid
    ''' <summary>
    ''' Returns the id of the selected row. With no selection it returns the last cached id, or
    ''' Guid.Empty if none was ever read. Setting it only changes the cache and selects nothing.
    ''' </summary>
    Public Property SelectValue() As Guid

        Get
            Dim rvSelected As DataRowView = CType(LstSearchRobots.SelectedItem, DataRowView)
            If Not rvSelected Is Nothing Then
                _SelectValue = CType(rvSelected.Item("SearchRobotsID"), Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal value As Guid)
            _SelectValue = value
        End Set

    End Property
    'The index of the selected row
    Public Property GetSelectedRows() As Object
        Get
            Return LstSearchRobots.SelectedIndex
        End Get
        Set(ByVal value As Object)
        End Set
    End Property
    'To select the first row
    Public Function SelectFirstRow() As Boolean
        ' Returns True only when the view had at least one row to select.
        If DvwSearchRobots.Count > 0 Then
            SelectRow(0)
            Return True
        End If
        Return False
    End Function
    'To Select a Row
    Public Sub SelectRow(ByVal Row As Integer)
        ' Selecting by index raises LstSearchRobots_SelectionChanged. ScrollIntoView then brings
        ' the chosen row into sight.
        LstSearchRobots.SelectedIndex = Row
        Dim selectedItem As DataRowView = DirectCast(LstSearchRobots.SelectedItem, DataRowView)
        LstSearchRobots.ScrollIntoView(selectedItem)

    End Sub
#End Region
#Region "Declarations"

    Private _DvwSearchRobots As DataView

#End Region
#Region "Constructor"
    ''' <summary>
    ''' Unlike the connection-string constructor, this one also sets the Up and Down opacity through
    ''' statusButton.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        OpenQueries()
        statusSearchButton()
        statusButton()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Turns the query buttons on or off from the selected query's Editable flag. It needs a
    ''' selected combo item.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim qItem As QueryItem = CmbQueries.SelectedItem
        ColActionFields.statusSearchButton(qItem.Editable)
    End Sub
#End Region
#Region "Properties"
    ''' <summary>
    ''' The setter also sets the list's DataContext, so assigning a new view here is what refreshes
    ''' the grid.
    ''' </summary>
    Public Property DvwSearchRobots() As DataView
        Get
            Return _DvwSearchRobots
        End Get
        Set(ByVal value As DataView)
            _DvwSearchRobots = value
            LstSearchRobots.DataContext = _DvwSearchRobots
        End Set
    End Property
    Private _SearchRobots As ClsSearchRobots
    Public Property SearchRobots() As ClsSearchRobots
        Get
            Return _SearchRobots
        End Get
        Set(ByVal value As ClsSearchRobots)
            _SearchRobots = value
        End Set
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Puts back the Sequence ordering that Up and Down depend on, and turns those buttons back on
    ''' after a header sort turned them off.
    ''' </summary>
    Public Function BindData() As Boolean
        CurrentSortField = "Sequence"
        SearchRobots.DvwSearchRobots.Sort = "Sequence"
        DvwSearchRobots = SearchRobots.DvwSearchRobots
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True

    End Function
    ''' <summary>
    ''' Keeps the filter in _Filter, so every later reload after add, edit, delete or reorder
    ''' applies it again.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        SearchRobots.DvwSearchRobots.RowFilter = Filter
        SearchRobots.DvwSearchRobots.Sort = "Sequence"
        DvwSearchRobots = SearchRobots.DvwSearchRobots
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True

    End Function

    ''' <summary>
    ''' Opens the detail window as a modal dialog owned by this control's window. The window sets
    ''' Tag to "OK" when the record was saved.
    ''' </summary>
    Public Sub AddNewRecord()
        'Screen to add a record
        Dim frmScreen As ScrSearchRobotsDetail
        frmScreen = New ScrSearchRobotsDetail
        frmScreen.SearchRobots = SearchRobots
        frmScreen.DefaulValues = DefaulValues
        ' When the caller gave no GroupID, ClsGroups.GetDefaultID supplies one. Remove runs before
        ' Add because Hashtable.Add throws on a duplicate key.
        If Not DefaulValues.ContainsKey("GroupID") Then
            Dim item As New ClsGroups
            frmScreen.DefaulValues.Remove("GroupID")
            frmScreen.DefaulValues.Add("GroupID", item.GetDefaultID)
        End If
        frmScreen.StatusAddNew()
        frmScreen.Owner = Window.GetWindow(Me)
        frmScreen.ShowDialog()
        If frmScreen.Tag = "OK" Then
            SearchRobots.ResetList()
            ' The filter is set again on the business object's view after ResetList and before
            ' BindData rebinds it.
            SearchRobots.DvwSearchRobots.RowFilter = Filter
            BindData()

            ' Selects the last row of the filtered view, now in Sequence order.
            SelectRow(SearchRobots.DvwSearchRobots.Count - 1)
            RaiseEvent AddNew(frmScreen.SearchRobotsID)
        End If

    End Sub
    Private Sub NewClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnNew.Click
        If Redirect Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If

    End Sub
    ''' <summary>
    ''' Linear scan by id. When no row matches, the selection stays unchanged. A match raises
    ''' SelectionChanged.
    ''' </summary>
    Public Sub SelectRowByID(ByVal SearchRobotsID As Guid)
        Dim I As Integer
        For I = 0 To DvwSearchRobots.Count - 1
            Dim Temp As Object
            Temp = DvwSearchRobots.Item(I).Item("SearchRobotsID")
            If CType(Temp, Guid) = SearchRobotsID Then
                LstSearchRobots.SelectedItem = DvwSearchRobots.Item(I)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Each row's edit and delete icons carry the row id in Tag. Clicking an icon does not always
    ''' select its row, so this selects it first. Any exception is swallowed and the selection stays
    ''' as it was.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Try
            Dim img As Controls.Image
            Dim rvSelected As DataRowView
            img = CType(sender, Controls.Image)
            rvSelected = CType(LstSearchRobots.SelectedItem, DataRowView)
            If rvSelected Is Nothing Then
                SelectRowByID(CType(img.Tag, Guid))

                Exit Sub
            End If
            If ClsGuid.ToGuid(CType(rvSelected.Item("SearchRobotsID"), Guid)) <> ClsGuid.ToGuid(CType(img.Tag, Guid)) Then
                SelectRowByID(CType(img.Tag, Guid))
            End If


        Catch ex As Exception

        End Try

    End Sub

    Public Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' The order matters: the row is selected before UpdateRecord reads the selection.
        SelectRecordPicture(sender)
        UpdateRecord()
    End Sub
    Public Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' The clicked icon's row is selected first, so DeleteRecord acts on that record.
        SelectRecordPicture(sender)
        DeleteRecord()
    End Sub

    Private _FilerValue As Integer
    Public Property FilterValue() As Integer
        Get
            Return _FilerValue
        End Get
        Set(ByVal value As Integer)
            _FilerValue = value
        End Set
    End Property
    Private _Filter As String
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property

    ''' <summary>
    ''' In local mode the row is edited by index position. Example: after editing the row at index
    ''' 3, index 3 is selected again, whether the dialog was saved or cancelled.
    ''' </summary>
    Public Sub UpdateRecord()
        If Redirect Then
            Dim rvSelected As DataRowView
            rvSelected = CType(LstSearchRobots.SelectedItem, DataRowView)
            RaiseEvent Click_Update(rvSelected)
        Else

            If Not IsRowSelected Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
                Exit Sub
            End If
            Dim I As Integer = CType(GetSelectedRows, Integer)
            Dim item As Guid = SelectValue
            Dim frmScreen As ScrSearchRobotsDetail
            frmScreen = New ScrSearchRobotsDetail
            frmScreen.SearchRobots = SearchRobots
            frmScreen.StatusUpdate(item)
            frmScreen.Owner = Window.GetWindow(Me)
            frmScreen.ShowDialog()
            If frmScreen.Tag = "OK" Then
                SearchRobots.ResetList()
                SearchRobots.DvwSearchRobots.RowFilter = Filter
                BindData()
            End If
            SelectRow(I)
        End If
    End Sub
    ''' <summary>
    ''' Fetches the record first so its Name can appear in the confirmation prompt. The record is
    ''' committed with SaveAll only when Delete succeeds; otherwise the ErrorMessage is shown.
    ''' </summary>
    Public Sub DeleteRecord()
        If Redirect Then
            Dim rvSelected As DataRowView
            rvSelected = CType(LstSearchRobots.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(rvSelected)
        Else
            Dim item As Guid = SelectValue
            SearchRobots.Fetch(item)
            If APControls.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & SearchRobots.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then
                Dim I As Integer = LstSearchRobots.SelectedIndex
                If Not SearchRobots.Delete Then
                    MsgBox(SearchRobots.ErrorMessage)
                Else
                    SearchRobots.SaveAll()
                    'To Update the Callers
                    Refresh.Refresh_SearchRobots = True
                    SearchRobots.ResetList()
                    SearchRobots.DvwSearchRobots.RowFilter = Filter
                    BindData()
                    ' Selects the row above the deleted one. Example: deleting index 3 selects 2,
                    ' while deleting index 1 or 0 selects 0.
                    If SearchRobots.DvwSearchRobots.Count > 0 Then
                        If I - 1 > 0 Then
                            SelectRow(I - 1)
                        Else
                            SelectRow(0)
                        End If
                    End If
                End If

            End If
        End If

    End Sub
    Private Sub LstSearchRobots_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstSearchRobots.SelectionChanged
        ' Runs first, so the Up and Down dimming matches the new position before listeners are
        ' told.
        statusButton()

        Dim I As Integer = CType(GetSelectedRows, Integer)
        Dim item As Guid = SelectValue
        RaiseEvent SelectionChanged(item)
    End Sub
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)

        ' Subtracts fixed margins from the given size. Example: 800 by 600 gives a list of 765 by
        ' 540.
        Me.LstSearchRobots.Width = width - 35
        Me.LstSearchRobots.Height = height - 60
    End Sub
    Private _IdealWidth As Integer
    ''' <summary>
    ''' The getter starts at zero on each read and adds each column header's Width. Inside the
    ''' getter, the property name refers to its return value. The value stored by the setter is
    ''' never read here. Each column header must be a GridViewColumnHeader.
    ''' </summary>
    Property IdealWidth() As Integer
        Get
            Dim Item As GridViewColumn
            Dim gv As GridView = DirectCast(Me.LstSearchRobots.View, GridView)
            For Each Item In gv.Columns
                Dim ItemHeader As GridViewColumnHeader = Item.Header
                IdealWidth = IdealWidth + ItemHeader.Width
            Next
        End Get
        Set(ByVal value As Integer)
            Me._IdealWidth = value
        End Set
    End Property
    Public Function GetIdealWidth() As Integer
        Dim gv As GridView = DirectCast(Me.LstSearchRobots.View, GridView)
        ' Adds about 13.89 for each column plus one. Example: 4 columns whose headers total 400
        ' give 400 + 5 × 13.89 = 469. Results under 300 are raised to 350, so 2 columns totalling
        ' 200 give 242 and become 350, while a result of 310 stays 310.
        Dim inWidth As Integer = CType(IdealWidth + (gv.Columns.Count + 1) * 13.88888889, Integer)
        If inWidth < 300 Then
            inWidth = 350
        End If
        Return inWidth
    End Function

    Private Sub LstSearchRobots_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstSearchRobots.MouseDoubleClick
        'Edit a Record
        UpdateRecord()
    End Sub

    Private Sub GridSearchRobots_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
    End Sub
#End Region
#Region "Search"
    Public Sub DoitSql() Handles ColActionFields.SearchClick
        ' Runs the SQL that ColActionFields built from the criteria the user entered.
        searchSQl()
    End Sub

    Public Sub searchSQl()
        Try
            ' Replaces the grid's view with the search result. On failure the message is shown and
            ' the previous rows stay bound.
            DvwSearchRobots = SearchRobots.GetListSearchRobots(ColActionFields.SQL)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        ' Rebuilds the empty criteria editor, then refreshes the query buttons for the selected
        ' query.
        SearchInit()
        statusSearchButton()

    End Sub
    Public Sub OpenQueries()
        ' While the combo is being filled, the flag keeps CmbQueries_SelectionChanged from
        ' running.
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub
    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        ' Ignored during construction, before the control is loaded, and while OpenQueries fills
        ' the combo.
        If Not Me.IsLoaded Or IsLoadingQueries Then
            Exit Sub
        End If

        statusSearchButton()
        ' Index 0 means no saved query is chosen, so the criteria panel is cleared and the full
        ' filtered list comes back in Sequence order.
        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            SearchRobots.ResetList()
            SearchRobots.DvwSearchRobots.RowFilter = Filter

            BindData()
            Return
        End If

        ' Builds the field editor first, because Open loads the saved query's criteria into
        ' ColActionFields, which searchSQl then runs.
        SearchInit()
        Dim item As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.Open(item.Name, NameSelection, ColActionFields)

        searchSQl()
    End Sub
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' Returning the combo to index 0 makes CmbQueries_SelectionChanged reload the list once
        ' the control is loaded.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If CmbQueries.SelectedIndex = 0 Then
            SearchRobots.ResetList()
            SearchRobots.DvwSearchRobots.RowFilter = Filter
            BindData()
        End If
        CmbQueries.SelectedIndex = 0
        ' Also removes the criteria editor from the panel.
        GrdSelection.Children.Clear()

    End Sub
    ''' <summary>
    ''' Clears both the field definitions and the criteria, defines the searchable fields, then
    ''' builds the editor. AllFields must be assigned before AddCriteria and BuildScreen use it.
    ''' </summary>
    Public Sub SearchInit()

        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()

        Dim ColFields As New ClsFieldsSearchCollection

        Dim objField As ClsFieldsSearch

        objField = New ClsFieldsSearch
        objField.Name = "Name"
        objField.Caption = "Name"

        objField.TypeField = CommonLib.ETypeField.StrSql

        ColFields.Add(objField)
        objField = New ClsFieldsSearch
        objField.Name = "Url"
        objField.Caption = "Url"

        objField.TypeField = CommonLib.ETypeField.StrSql

        ColFields.Add(objField)
        'DualView
        objField = New ClsFieldsSearch
        objField.Name = "DualView"
        objField.Caption = "Dual View "

        objField.TypeField = CommonLib.ETypeField.Bit

        ColFields.Add(objField)
        'GroupId
        Dim Gid As New ArrayList
        Dim GrIndex As Integer
        Dim Gritem As New Crm.ClsGroups

        ' Fills the Group choices from ClsGroups. Groups with a null GroupName are skipped, and
        ' each ID is stored as a string.
        For GrIndex = 0 To Gritem.DvwGroups.Count - 1
            If Not IsDBNull(Gritem.DvwGroups.Item(GrIndex).Item("GroupName")) Then
                Dim listItem As New CommonLib.ClsTextID
                listItem.text = CType(Gritem.DvwGroups.Item(GrIndex).Item("GroupName"), String)
                listItem.ID = Gritem.DvwGroups.Item(GrIndex).Item("GroupID").ToString
                Gid.Add(listItem)
            End If
        Next
        objField = New ClsFieldsSearch
        ' Unlike the other field names, this one is qualified with a table name and is passed on
        ' as given.
        objField.Name = "SearchRobots.GroupID"
        objField.Caption = "Group"

        objField.TypeField = CommonLib.ETypeField.ComboId


        objField.CmbValueList = Gid
        ColFields.Add(objField)

        objField = New ClsFieldsSearch
        objField.Name = "RemoveTabs"
        objField.Caption = "Remove Tabs Before Open"

        objField.TypeField = CommonLib.ETypeField.Bit

        ColFields.Add(objField)

        objField = New ClsFieldsSearch
        objField.Name = "AutoLoad"
        objField.Caption = "Load found links automatically "
        objField.TypeField = CommonLib.ETypeField.Bit

        ColFields.Add(objField)

        objField = New ClsFieldsSearch
        objField.Name = "NeverClose"
        objField.Caption = "Confirmation before closing"
        objField.TypeField = CommonLib.ETypeField.Bit

        ColFields.Add(objField)

        objField = New ClsFieldsSearch
        objField.Name = "ImageBlock"
        objField.Caption = "Image Block"
        objField.TypeField = CommonLib.ETypeField.StrSql
        ColFields.Add(objField)


        objField = New ClsFieldsSearch
        objField.Name = "DefaultValue"
        objField.Caption = "Default"
        objField.TypeField = CommonLib.ETypeField.Bit
        ColFields.Add(objField)

        objField = New ClsFieldsSearch
        objField.Name = "WidthTab"
        objField.Caption = "Width Multiview"
        objField.TypeField = CommonLib.ETypeField.Int
        ColFields.Add(objField)


        objField = New ClsFieldsSearch
        objField.Name = "Hidden"
        objField.Caption = "Hidden"
        objField.TypeField = CommonLib.ETypeField.Bit
        ColFields.Add(objField)

        objField = New ClsFieldsSearch
        objField.Name = "OpenRssFeeds"
        objField.Caption = "Open RSS Feeds "

        objField.TypeField = CommonLib.ETypeField.Bit

        ColFields.Add(objField)


        ColActionFields.AllFields = ColFields

        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(GrdSelection)
    End Sub

#End Region
#Region "Query Interface"
    ''' <summary>
    ''' Declared WithEvents, so its search, hide and query save or delete events reach the handlers
    ''' in this control.
    ''' </summary>
    Private WithEvents ColActionFields As New ClsFieldsSearchActionCollection

    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim item As QueryItem = CmbQueries.SelectedItem
        ' Overwrites the selected query under its current name.
        ClsQueryManiputation.save(item.Name, NameSelection, ColActionFields)
    End Sub
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim newName As String = InputBox("Name for Query", "Save")
        ' An empty answer, which InputBox also returns on Cancel, saves nothing. After a save the
        ' combo is reloaded so the new name appears.
        If Not newName = "" Then
            ClsQueryManiputation.save(newName, NameSelection, ColActionFields)
            OpenQueries()
        End If
    End Sub
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim item As QueryItem = CmbQueries.SelectedItem
        ' Deletes the selected query, removes the criteria editor and reloads the query list.
        ClsQueryManiputation.DeleteQuery(item, NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()
    End Sub
#End Region
#Region "UpDown"
    Private Sub BtnDown_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
        CommandDown()

    End Sub
    Private Sub BtnUp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click
        CommandUp()
    End Sub
    ''' <summary>
    ''' Swaps the Sequence values of the selected row and the row above it, both saved through a
    ''' fresh business object. Example: A with Sequence 5 at index 2 and B with Sequence 3 at index
    ''' 1 become A = 3 and B = 5. When both are 4, A gets 3 and B keeps 4, so A still moves above B.
    ''' The top row is skipped and nothing changes. Errors, including having no selection, are
    ''' swallowed silently. The refresh flag is set even when nothing moves.
    ''' </summary>
    Public Sub CommandUp()
        Try
            Dim RvCurrent As DataRowView
            Dim I As Integer
            Dim CurrentIndex As Integer
            Dim FirstValue As Long

            Dim SecondValue As Long
            RvCurrent = CType(LstSearchRobots.SelectedItem, DataRowView)

            CurrentIndex = LstSearchRobots.SelectedIndex
            Refresh.Refresh_SearchRobots = True

            For I = 0 To DvwSearchRobots.Count - 1
                If DvwSearchRobots.Item(I).Item("SearchRobotsID") = RvCurrent.Item("SearchRobotsID") AndAlso Not I = 0 Then

                    FirstValue = CType(DvwSearchRobots.Item(I).Item("Sequence"), Long)
                    SecondValue = DvwSearchRobots.Item(I - 1).Item("Sequence")
                    If FirstValue = SecondValue Then
                        SecondValue = SecondValue - 1
                    End If

                    Dim id1 As Guid = CType(DvwSearchRobots.Item(I).Item("SearchRobotsID"), Guid)

                    Dim id2 As Guid = CType(DvwSearchRobots.Item(I - 1).Item("SearchRobotsID"), Guid)

                    Dim item As New Crm.ClsSearchRobots

                    item.Fetch(id1)
                    item.Sequence = SecondValue
                    item.Update()

                    item.Fetch(id2)


                    item.Sequence = FirstValue
                    item.Update()

                    SearchRobots.ResetList()
                    SearchRobots.DvwSearchRobots.RowFilter = Filter
                    BindData()
                    ' Selects the moved row's new position in the reloaded list.
                    SelectRow(CurrentIndex - 1)
                    Exit For
                End If

            Next
            statusButton()

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Mirror of CommandUp with the row below it: equal Sequence values push the next row's value
    ''' up by 1, so the selected row still moves down. The last row is skipped.
    ''' </summary>
    Public Sub CommandDown()
        Try
            Dim RvCurrent As DataRowView
            Dim I As Integer
            Dim CurrentIndex As Integer
            Dim FirstValue As Long
            Dim SecondValue As Long

            RvCurrent = CType(LstSearchRobots.SelectedItem, DataRowView)

            CurrentIndex = LstSearchRobots.SelectedIndex
            Refresh.Refresh_SearchRobots = True

            For I = 0 To DvwSearchRobots.Count - 1
                If DvwSearchRobots.Item(I).Item("SearchRobotsID") = RvCurrent.Item("SearchRobotsID") AndAlso Not I = DvwSearchRobots.Count - 1 Then

                    FirstValue = CType(DvwSearchRobots.Item(I).Item("Sequence"), Long)
                    SecondValue = DvwSearchRobots.Item(I + 1).Item("Sequence")
                    If FirstValue = SecondValue Then
                        SecondValue = SecondValue + 1
                    End If
                    Dim id1 As Guid = CType(DvwSearchRobots.Item(I).Item("SearchRobotsID"), Guid)
                    Dim id2 As Guid = CType(DvwSearchRobots.Item(I + 1).Item("SearchRobotsID"), Guid)


                    Dim item As New Crm.ClsSearchRobots

                    item.Fetch(id1)
                    item.Sequence = SecondValue
                    item.Update()

                    item.Fetch(id2)

                    item.Sequence = FirstValue
                    item.Update()

                    SearchRobots.ResetList()
                    SearchRobots.DvwSearchRobots.RowFilter = Filter
                    BindData()
                    SelectRow(CurrentIndex + 1)
                    Exit For

                End If

            Next
            statusButton()

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Changes only opacity, not IsEnabled. A click at either end still runs the command, which
    ''' then finds nothing to swap. With an empty list SelectedIndex and Items.Count - 1 are both
    ''' -1, so Down is dimmed.
    ''' </summary>
    Public Sub statusButton()
        If LstSearchRobots.SelectedIndex = LstSearchRobots.Items.Count - 1 Then
            BtnDown.Opacity = 0.5
        Else
            BtnDown.Opacity = 1

        End If
        If LstSearchRobots.SelectedIndex = 0 Then
            BtnUp.Opacity = 0.5
        Else
            BtnUp.Opacity = 1
        End If

    End Sub
#End Region


    Private Sub BtnExport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExport.Click

        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' Only the single ID in SelectValue is exported here, not the list's
        ' multi-selection.
        Dim Item As Guid = SelectValue
        Dim tbtIe As New Crm.ExportBuisiness
        tbtIe.ExportSearchRobots(Item, True)


    End Sub

    ''' <summary>
    ''' Connection.SelectConnection gives the target database. An empty result exports nothing.
    ''' Every selected row's id is collected and copied from the configured Options.Database.
    ''' </summary>
    Private Sub BtnExportDatabase_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExportDatabase.Click

        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If

        Dim ColRowId As New List(Of Guid)
        Dim I As Integer
        Dim rvSelected As DataRowView
        Dim Str As String = Connection.SelectConnection
        If Not Str = "" Then
            For I = 0 To LstSearchRobots.SelectedItems.Count - 1

                rvSelected = CType(LstSearchRobots.SelectedItems.Item(I), DataRowView)
                If Not rvSelected Is Nothing Then
                    ColRowId.Add(CType(rvSelected.Item("SearchRobotsID"), Guid))

                End If
            Next
            Dim tbi As New Crm.ExportBuisinessDataBase
            tbi.ExportSearchRobots(ColRowId, Crm.ClsGlobal.ToConnectionstring(Options.Database), Str)
        End If

    End Sub


    Public Sub HideButton()
        ' Collapsed rather than hidden, so the button takes no layout space.
        BtnNew.Visibility = System.Windows.Visibility.Collapsed

    End Sub

End Class
