' Shows multiple-link records from the DataView of a ClsMultipleLink object and lets the user
' sort, filter, run saved queries, reorder by Sequence, add, edit, delete and export them.
' initCtrl creates the data object; BindData sorts its view by Sequence and assigns it to
' DvwMultipleLink, whose setter rebinds the list. After each change the code calls ResetList,
' reapplies the stored Filter as RowFilter, rebinds and reselects a row by index. When Redirect is
' True, add, update and delete raise events for the host instead of opening ScrMultipleLinkDetail.
' Both constructors run OpenQueries before statusSearchButton, which expects CmbQueries to have a
' selected QueryItem.
Imports System.Windows
Imports System.Windows.Controls
Imports CommonLib
Imports APControls
Imports DataAccess
Imports Crm

''' <summary>
''' Interaction logic for ctrlMultipleLinkGrid.xaml
''' </summary>
Partial Public Class GridMultipleLink
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Carries the id of the selected row, or the last id SelectValue remembered when nothing is
    ''' selected.
    ''' </summary>
    Public Event SelectionChanged(ByVal MutipleLinkID As Guid)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    ''' <summary>
    ''' When True, NewClick, UpdateRecord and DeleteRecord only raise Click_AddNew, Click_Update or
    ''' Click_Delete and leave the work to the host.
    ''' </summary>
    Public Redirect As Boolean
    ''' <summary>
    ''' Raised only after the add dialog closes with Tag "OK", carrying the id the dialog reports
    ''' for the new record.
    ''' </summary>
    Public Event AddNew(ByVal MutipleLinkID As Guid)

    ''' <summary>
    ''' Remember the last header sort so that a second click on the same column reverses it;
    ''' BindData resets the field to "Sequence" but leaves the direction as it was.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String

    ''' <summary>
    ''' Unlike the parameterless constructor, this one sets no Up and Down button state.
    ''' </summary>
    Sub New(ByVal ConnectionString As String)
        ' This call is required by the designer.

        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        myConnectionString = ConnectionString
        ' Must run before statusSearchButton, which reads the query that OpenQueries leaves
        ' selected in CmbQueries.
        OpenQueries()
        statusSearchButton()
    End Sub

    ''' <summary>
    ''' Each header's Tag holds the view column to sort on. Clicking the same column while it is
    ''' ascending gives DESC; any other click gives ASC. Example: Name, Name, Name gives "Name ASC",
    ''' "Name DESC", "Name ASC", and switching to another column always restarts at ASC. Up and Down
    ''' are disabled and dimmed because they swap Sequence with the neighbouring row of the view,
    ''' which is the Sequence neighbour only while sorted by Sequence; BindData enables them again.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim Header As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)
        Dim SortField As String
        Dim Direction As String = ""
        SortField = Header.Tag
        If (SortField = CurrentSortField And CurrentSortDirection = "ASC") Then
            Direction = "DESC"
        Else
            Direction = "ASC"
        End If
        CurrentSortDirection = Direction
        CurrentSortField = SortField
        DvwMultipleLink.Sort = SortField & " " & Direction
        BtnUp.IsEnabled = False
        BtnDown.IsEnabled = False
        BtnDown.Opacity = 0.5
        BtnUp.Opacity = 0.5

    End Sub
    ''' <summary>
    ''' Initial values handed to the add dialog; AddNewRecord supplies a default GroupID when the
    ''' key is missing.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Key under which ClsQueryManiputation stores and loads the saved queries for this screen.
    ''' </summary>
    Private NameSelection As Object = "MultipleLink Screen"


    Private myConnectionString As String

    Public Property ConnectionString() As String
        Get
            ConnectionString = myConnectionString
        End Get

        Set(ByVal Value As String)
            myConnectionString = Value
        End Set
    End Property
    Private _UniqueIdentifier As String = ""
    Public Property UniqueIdentifier() As String
        Get
            UniqueIdentifier = _UniqueIdentifier

        End Get
        Set(ByVal Value As String)
            _UniqueIdentifier = Value
        End Set
    End Property
#Region "Init Control"
    ''' <summary>
    ''' Needs ConnectionString to be set first, because the new data object takes it before BindData
    ''' reads its view.
    ''' </summary>
    Public Sub initCtrl()
        MultipleLink = New ClsMultipleLink()
        MultipleLink.ConnectionStringDatabase = ConnectionString
        BindData()
        SelectFirstRow()

    End Sub
#End Region
#Region "Select Row"
    Private _IsRowSelected As Boolean
    ''' <summary>
    ''' The getter ignores the stored value and derives the result from SelectedIndex, so a value
    ''' set here is overwritten on the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If LstMultipleLink.SelectedIndex = -1 Then
                _IsRowSelected = False
            Else
                _IsRowSelected = True
            End If
            Return _IsRowSelected
        End Get
        Set(ByVal Value As Boolean)
            _IsRowSelected = Value
        End Set
    End Property
    Private _SelectValue As Guid
    ''' <summary>
    ''' Reads MutipleLinkID from the selected row; with no selection it returns the previous value,
    ''' which is an empty Guid if nothing was ever selected.
    ''' </summary>
    Public Property SelectValue() As Guid
        Get
            Dim RvSelected As DataRowView = CType(LstMultipleLink.SelectedItem, DataRowView)
            If Not RvSelected Is Nothing Then
                _SelectValue = CType(RvSelected.Item("MutipleLinkID"), Guid)
            End If
            SelectValue = _SelectValue
        End Get
        Set(ByVal Value As Guid)
            _SelectValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns SelectedIndex boxed as Object, -1 when nothing is selected; the setter discards its
    ''' value.
    ''' </summary>
    Public Property GetSelectedRows() As Object
        Get
            GetSelectedRows = LstMultipleLink.SelectedIndex
        End Get
        Set(ByVal Value As Object)

        End Set
    End Property

    ''' <summary>
    ''' Returns False and changes nothing when the view is empty.
    ''' </summary>
    Public Function SelectFirstRow() As Boolean
        If DvwMultipleLink.Count > 0 Then
            SelectRow(0)
            SelectFirstRow = True
        Else
            SelectFirstRow = False
        End If

    End Function
    ''' <summary>
    ''' Row is an index into the list's current sorted and filtered order, not a record id.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        LstMultipleLink.SelectedIndex = Row
        Dim selectedRvSelected As DataRowView = CType(LstMultipleLink.SelectedItem, DataRowView)
        LstMultipleLink.ScrollIntoView(selectedRvSelected)

    End Sub
#End Region
#Region "Search-Filter"
    ''' <summary>
    ''' Sets no connection string, so ConnectionString must be assigned before initCtrl; unlike the
    ''' other constructor it also sets the Up and Down opacity.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        OpenQueries()

        statusSearchButton()


        statusButton()


    End Sub
    ''' <summary>
    ''' Passes the Editable flag of the chosen saved query to the search panel.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim RvQueries As QueryItem

        RvQueries = CType(CmbQueries.SelectedItem, QueryItem)


        ColActionFields.statusSearchButton(RvQueries.Editable)

    End Sub

    Private _DvwMultipleLink As DataView
    ''' <summary>
    ''' Every rebind goes through this setter, which makes the view the list's DataContext.
    ''' </summary>
    Public Property DvwMultipleLink() As DataView
        Get
            DvwMultipleLink = _DvwMultipleLink
        End Get
        Set(ByVal Value As DataView)
            _DvwMultipleLink = Value
            LstMultipleLink.DataContext = _DvwMultipleLink
        End Set
    End Property
    Private _MultipleLink As ClsMultipleLink
    Public Property MultipleLink() As ClsMultipleLink
        Get
            MultipleLink = _MultipleLink
        End Get
        Set(ByVal Value As ClsMultipleLink)
            _MultipleLink = Value
        End Set
    End Property
    ''' <summary>
    ''' Sort is set on the data object's own view before it is assigned, so the list always comes
    ''' back in Sequence order; RowFilter is left as the caller set it.
    ''' </summary>
    Public Function BindData() As Boolean
        CurrentSortField = "Sequence"
        MultipleLink.DvwMultipleLink.Sort = "Sequence"
        DvwMultipleLink = MultipleLink.DvwMultipleLink
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True
    End Function
    ''' <summary>
    ''' Stores the filter so that later rebinds after add, update, delete or move can apply it
    ''' again.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        MultipleLink.DvwMultipleLink.RowFilter = Filter
        MultipleLink.DvwMultipleLink.Sort = "Sequence"
        DvwMultipleLink = MultipleLink.DvwMultipleLink
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True

    End Function
    Private _FilerValue As Integer
    Public Property FilterValue() As Integer
        Get
            FilterValue = _FilerValue
        End Get
        Set(ByVal Value As Integer)
            _FilerValue = Value
        End Set
    End Property
    Private _Filter As String
    Public Property Filter() As String
        Get
            Filter = _Filter
        End Get
        Set(ByVal Value As String)
            _Filter = Value
        End Set
    End Property
#End Region
#Region "Handles Event"
    ''' <summary>
    ''' Opens the detail dialog in add mode as a modal child of this control's window.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim ScrMultipleLinkDetail As New ScrMultipleLinkDetail()

        ScrMultipleLinkDetail.MultipleLink = MultipleLink
        ScrMultipleLinkDetail.DefaulValues = DefaulValues
        ' When the caller gave no GroupID, the default group id from ClsGroups is added to the
        ' dialog's values.
        If DefaulValues.ContainsKey("GroupID") = False Then
            Dim Groups As New Crm.ClsGroups
            ScrMultipleLinkDetail.DefaulValues.Remove("GroupID")
            ScrMultipleLinkDetail.DefaulValues.Add("GroupID", Groups.GetDefaultID)
        End If
        ScrMultipleLinkDetail.StatusAddNew()



        ScrMultipleLinkDetail.Owner = Window.GetWindow(Me)
        ScrMultipleLinkDetail.ShowDialog()

        ' Only "OK" reloads; closing the dialog any other way leaves the list as it was.
        If ScrMultipleLinkDetail.Tag = "OK" Then
            MultipleLink.ResetList()
            MultipleLink.DvwMultipleLink.RowFilter = Filter
            BindData()

            ' Selects the last row of the Sequence-sorted view after the reload.
            SelectRow(MultipleLink.DvwMultipleLink.Count - 1)
            RaiseEvent AddNew(ScrMultipleLinkDetail.MutipleLinkID)
        End If
    End Sub
    Private Sub NewClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnNew.Click
        If Redirect Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()

        End If
    End Sub
#End Region
#Region "Other function"
    ''' <summary>
    ''' Linear scan of the view; when no row has the id the selection is left unchanged.
    ''' </summary>
    Public Sub SelectRowByID(ByVal MutipleLinkID As Guid)
        Dim RowCounter As Integer

        For RowCounter = 0 To DvwMultipleLink.Count - 1
            If CType(DvwMultipleLink(RowCounter)("MutipleLinkID"), Guid) = MutipleLinkID Then
                LstMultipleLink.SelectedItem = DvwMultipleLink(RowCounter)
                Exit For

            End If
        Next
    End Sub
    ''' <summary>
    ''' The clicked row icon's Tag holds that row's MutipleLinkID. The row is selected first, so the
    ''' following update or delete acts on the clicked row and not on an earlier selection. Any
    ''' exception, such as a Tag that is not a Guid, is ignored and the selection stays as it was.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)

        Try

            Dim Image1 As Image = CType(sender, Image)

            Dim selectedRvSelected As DataRowView = CType(LstMultipleLink.SelectedItem, DataRowView)
            If selectedRvSelected Is Nothing Then
                SelectRowByID(CType(Image1.Tag, Guid))
            ElseIf ClsGuid.ToGuid(CType(selectedRvSelected("MutipleLinkID"), Guid)) <> ClsGuid.ToGuid(CType(Image1.Tag, Guid)) Then
                SelectRowByID(CType(Image1.Tag, Guid))
            End If
        Catch


        End Try

    End Sub
    Public Sub UpdateRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(sender)
        UpdateRecord()
    End Sub
    Public Sub DeleteRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(sender)
        DeleteRecord()
    End Sub
    ''' <summary>
    ''' Index and id are taken before the dialog opens. Afterwards the row is selected again by
    ''' index, cancel included, so if the reload changed the order a different record may end up
    ''' selected.
    ''' </summary>
    Public Sub UpdateRecord()
        If Redirect Then
            ' In redirect mode the event is raised even with no selection, passing Nothing.
            Dim RvSelected As DataRowView = CType(LstMultipleLink.SelectedItem, DataRowView)
            RaiseEvent Click_Update(RvSelected)
            Exit Sub
        End If
        If IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim RowSelected As Integer
        Dim RowId As Guid
        RowSelected = GetSelectedRows
        RowId = SelectValue

        Dim ScrMultipleLinkDetail As New ScrMultipleLinkDetail()

        ScrMultipleLinkDetail.MultipleLink = MultipleLink
        ScrMultipleLinkDetail.StatusUpdate(RowId)


        ScrMultipleLinkDetail.Owner = Window.GetWindow(Me)
        ScrMultipleLinkDetail.ShowDialog()
        If ScrMultipleLinkDetail.Tag = "OK" Then
            MultipleLink.ResetList()
            MultipleLink.DvwMultipleLink.RowFilter = Filter
            BindData()


        End If
        SelectRow(RowSelected)
    End Sub
    Public Sub DeleteRecord()
        If Redirect Then
            Dim RvSelected As DataRowView = CType(LstMultipleLink.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(RvSelected)
            Exit Sub
        End If
        Dim RowId As Guid
        Dim RowSelected As Integer
        RowId = SelectValue
        ' Loads the record so that its Name can appear in the confirmation prompt.
        MultipleLink.Fetch(RowId)
        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & MultipleLink.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then
            RowSelected = LstMultipleLink.SelectedIndex
            ' When Delete returns False its ErrorMessage is shown and the list is not reloaded; on
            ' success SaveAll runs and the shared flag tells other views to reload their multiple
            ' links.
            If MultipleLink.Delete() = False Then
                MsgBox(MultipleLink.ErrorMessage)
                Exit Sub
            Else
                MultipleLink.SaveAll()
                Refresh.Refresh_MultipleLink = True
            End If

            MultipleLink.ResetList()
            MultipleLink.DvwMultipleLink.RowFilter = Filter
            BindData()
            ' Selects the row before the deleted one, but never below 0. Example: deleting index 3
            ' selects 2; deleting index 1 or 0 selects 0. Nothing is selected when the list is now
            ' empty.
            If MultipleLink.DvwMultipleLink.Count > 0 Then
                If RowSelected - 1 > 0 Then
                    SelectRow(RowSelected - 1)
                Else
                    SelectRow(0)
                End If
            End If
        End If

    End Sub
#End Region
#Region "LstMultipleLink"
    ''' <summary>
    ''' Updates the Up and Down opacity for the new position, then reports the selected id.
    ''' </summary>
    Private Sub LstMultipleLink_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstMultipleLink.SelectionChanged
        statusButton()
        Dim RowSelected As Integer
        Dim RowId As Guid
        RowSelected = GetSelectedRows
        RowId = SelectValue
        RaiseEvent SelectionChanged(RowId)
    End Sub
    ''' <summary>
    ''' The list fills the given size minus fixed margins of 35 horizontally and 60 vertically.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        LstMultipleLink.Width = width - 35
        LstMultipleLink.Height = height - 60

    End Sub
    Private _IdealWidth As Integer
    ''' <summary>
    ''' Adds up the header widths; each column's Header is expected to be a GridViewColumnHeader.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get
            Dim TotalWidth As Integer

            Dim gv As GridView = CType(LstMultipleLink.View, GridView)
            Dim col As GridViewColumn
            Dim h As GridViewColumnHeader
            For Each col In gv.Columns
                h = CType(col.Header, GridViewColumnHeader)
                TotalWidth += h.Width

            Next

            Return TotalWidth
        End Get
        Set(ByVal Value As Integer)
            _IdealWidth = Value
        End Set
    End Property
    ''' <summary>
    ''' Adds about 13.89 for each column plus one more, and the Integer assignment rounds the Double
    ''' sum. Example: three columns totalling 400 give 400 + 4 × 13.89 = 455.56, returned as 456. A
    ''' result below 300 is replaced by 350, so 256 becomes 350 while 306 is kept.
    ''' </summary>
    Public Function GetIdealWidth() As Integer
        Dim IdealWidth As Integer

        Dim gv As GridView = CType(LstMultipleLink.View, GridView)

        IdealWidth = Me.IdealWidth + ((gv.Columns.Count() + 1) * 13.88888889)
        If (IdealWidth < 300) Then
            IdealWidth = 350
        End If

        Return IdealWidth
    End Function
    Private Sub LstMultipleLink_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstMultipleLink.MouseDoubleClick
        UpdateRecord()


    End Sub

    ''' <summary>
    ''' Runs the SQL built from the current criteria and binds the result directly. Neither Sort nor
    ''' RowFilter is set here, and the Up and Down enabled state stays as it was. Any failure is
    ''' swallowed and the previous list stays.
    ''' </summary>
    Public Sub searchSQl()
        Try

            DvwMultipleLink = MultipleLink.GetListMultipleLink(ColActionFields.SQL)
        Catch

        End Try

    End Sub
    Private Sub GridMultipleLink_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub
    ''' <summary>
    ''' Runs when the search panel raises SearchClick.
    ''' </summary>
    Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()

    End Sub

#End Region
#Region "Queries"
    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click


        ' Rebuilds an empty criteria panel without running a search.
        SearchInit()

        statusSearchButton()

    End Sub

    ''' <summary>
    ''' Set while the query combo is refilled, so that the selection changes this causes are ignored
    ''' by CmbQueries_SelectionChanged.
    ''' </summary>
    Private IsLoadingQueries As Boolean
    Public Sub OpenQueries()
        IsLoadingQueries = True

        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)



        IsLoadingQueries = False
    End Sub

    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        ' Also ignored before the control is loaded.
        If Not Me.IsLoaded Or IsLoadingQueries Then Return

        statusSearchButton()

        ' Index 0 clears the criteria panel and reloads the full filtered list instead of running
        ' a saved query.
        If CmbQueries.SelectedIndex = 0 Then

            GrdSelection.Children.Clear()

            MultipleLink.ResetList()

            MultipleLink.DvwMultipleLink.RowFilter = Filter
            BindData()
            Exit Sub
        End If
        SearchInit()
        Dim RvQueries As QueryItem

        RvQueries = CType(CmbQueries.SelectedItem, QueryItem)

        ' Loads the saved criteria of the named query into the panel, which SearchInit has just
        ' rebuilt, and then runs it.
        ClsQueryManiputation.Open(RvQueries.Name, NameSelection, ColActionFields)

        searchSQl()
    End Sub
#End Region
#Region "Actions/Fields Search"
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' Setting index 0 goes through CmbQueries_SelectionChanged, which clears the panel and
        ' rebinds when the control is loaded and the index actually changes.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If CmbQueries.SelectedIndex = 0 Then
            MultipleLink.ResetList()
            MultipleLink.DvwMultipleLink.RowFilter = Filter
            BindData()
        End If
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
    End Sub
    ''' <summary>
    ''' Clears previous criteria, defines the searchable fields, then assigns them, adds a criteria
    ''' row and draws the panel into GrdSelection; AllFields must be assigned before AddCriteria and
    ''' BuildScreen. Each Name is the column name the generated SQL uses; GroupID carries the
    ''' MultipleLink prefix.
    ''' </summary>
    Public Sub SearchInit()

        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()


        Dim Obj As New ClsFieldsSearchCollection
        Dim FieldsSearch As ClsFieldsSearch

        FieldsSearch = New ClsFieldsSearch
        FieldsSearch.Name = "Name"
        FieldsSearch.Caption = "Name"
        FieldsSearch.TypeField = ETypeField.cTextBox
        Obj.Add(FieldsSearch)

        ' Bind the combobox that is bound to Group
        Dim ValuesCollection As New Collections.ArrayList
        Dim Groups As New ClsGroups
        Dim aStr As ClsTextID
        Dim counter As Integer

        ' Groups with a null GroupName are left out of the combo; each entry keeps its GroupID as
        ' a string.
        For counter = 0 To Groups.DvwGroups.Count - 1
            If IsDBNull(Groups.DvwGroups(counter)("GroupName")) = False Then
                aStr = New ClsTextID
                aStr.text = Groups.DvwGroups(counter)("GroupName")
                aStr.ID = Groups.DvwGroups(counter)("GroupID").ToString
                ValuesCollection.Add(aStr)
            End If
        Next

        FieldsSearch = New ClsFieldsSearch
        FieldsSearch.Name = "MultipleLink.GroupID"
        FieldsSearch.Caption = "Group"
        FieldsSearch.TypeField = ETypeField.cCombobox
        FieldsSearch.CmbValueList = ValuesCollection
        Obj.Add(FieldsSearch)



        FieldsSearch = New ClsFieldsSearch
        FieldsSearch.Name = "DefaultValue"
        FieldsSearch.Caption = "Startup"
        FieldsSearch.TypeField = ETypeField.cCheckBox
        Obj.Add(FieldsSearch)

        FieldsSearch = New ClsFieldsSearch
        FieldsSearch.Name = "RemoveTabs"
        FieldsSearch.Caption = "Remove Tabs Before Open"
        FieldsSearch.TypeField = ETypeField.cCheckBox
        Obj.Add(FieldsSearch)


        FieldsSearch = New ClsFieldsSearch
        FieldsSearch.Name = "OneTabView"
        FieldsSearch.Caption = "Multiple View"
        FieldsSearch.TypeField = ETypeField.cCheckBox
        Obj.Add(FieldsSearch)

        FieldsSearch = New ClsFieldsSearch
        FieldsSearch.Name = "OneTabItems"
        FieldsSearch.Caption = "Items Visible"
        FieldsSearch.TypeField = ETypeField.cIntegerUpDown
        Obj.Add(FieldsSearch)

        FieldsSearch = New ClsFieldsSearch
        FieldsSearch.Name = "FitOnePage"
        FieldsSearch.Caption = "Fit to one page"
        FieldsSearch.TypeField = ETypeField.cCheckBox
        Obj.Add(FieldsSearch)

        FieldsSearch = New ClsFieldsSearch
        FieldsSearch.Name = "LinksSameTab"
        FieldsSearch.Caption = "New Links Same Tab ( Multiview)"
        FieldsSearch.TypeField = ETypeField.cCheckBox
        Obj.Add(FieldsSearch)

        FieldsSearch = New ClsFieldsSearch
        FieldsSearch.Name = "ImageBlock"
        FieldsSearch.Caption = "Image Block"
        FieldsSearch.TypeField = ETypeField.cTextBox
        Obj.Add(FieldsSearch)


        ColActionFields.AllFields = Obj

        ColActionFields.AddCriteria()

        ColActionFields.BuildScreen(GrdSelection)


    End Sub

    ''' <summary>
    ''' WithEvents lets this control handle the panel's Search, Hide, Save, Save As and Delete
    ''' events.
    ''' </summary>
    Private WithEvents ColActionFields As New ClsFieldsSearchActionCollection

    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim RvQueries As QueryItem

        RvQueries = CType(CmbQueries.SelectedItem, QueryItem)
        ' Overwrites the saved query currently selected in the combo with the panel's criteria.
        ClsQueryManiputation.save(RvQueries.Name, NameSelection, ColActionFields)

    End Sub

    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim Name As String
        Name = InputBox("Name for Query", "Save")
        ' InputBox returns an empty string on Cancel, so nothing is saved; after a save the combo
        ' is reloaded to list the new name.
        If Name <> "" Then
            ClsQueryManiputation.save(Name, NameSelection, ColActionFields)
            OpenQueries()
        End If


    End Sub

    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick

        Dim RvQueries As QueryItem

        RvQueries = CType(CmbQueries.SelectedItem, QueryItem)

        ' Deletes the selected query, then clears the panel and reloads the combo.
        ClsQueryManiputation.DeleteQuery(RvQueries, NameSelection)


        GrdSelection.Children.Clear()
        OpenQueries()
    End Sub
#End Region
#Region "Command Down/Up"
    Private Sub BtnDown_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
        CommandDown()
    End Sub

    Private Sub BtnUp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click
        CommandUp()
    End Sub
    ''' <summary>
    ''' Swaps Sequence with the row above in the view, writes both records through a separate
    ''' ClsMultipleLink, reloads with the filter and moves the selection up one. Example: Sequence 5
    ''' below 3 becomes 3 and the neighbour 5. Equal values 4 and 4 become 3 and 4, so the order
    ''' still changes. The first row does not move. Any exception, for example the
    ''' NullReferenceException when nothing is selected, ends the move silently.
    ''' </summary>
    Public Sub CommandUp()
        Try
            Dim SelectedResult As DataRowView = CType(LstMultipleLink.SelectedItem, DataRowView)

            Dim RowSelect As Integer = LstMultipleLink.SelectedIndex

            Dim itemIndex As Integer
            ' The flag is set before the loop, so it is raised even when no row moves.
            Refresh.Refresh_MultipleLink = True
            For itemIndex = 0 To DvwMultipleLink.Count - 1
                If (DvwMultipleLink(itemIndex)("MutipleLinkID") = SelectedResult("MutipleLinkID")) Then
                    If Not (itemIndex = 0) Then

                        Dim i As Long = DvwMultipleLink(itemIndex)("Sequence")
                        Dim i2 As Long = DvwMultipleLink(itemIndex - 1)("Sequence")

                        If (i = i2) Then
                            i2 = i2 - 1
                        End If

                        Dim ID1 As Guid = DvwMultipleLink(itemIndex)("MutipleLinkID")
                        Dim ID2 As Guid = DvwMultipleLink(itemIndex - 1)("MutipleLinkID")

                        Dim RelateObj As New ClsMultipleLink
                        RelateObj.Fetch(ID1)

                        RelateObj.Sequence = i2
                        RelateObj.Update()

                        RelateObj.Fetch(ID2)

                        RelateObj.Sequence = i
                        RelateObj.Update()

                        MultipleLink.ResetList()
                        MultipleLink.DvwMultipleLink.RowFilter = Filter

                        BindData()

                        SelectRow(RowSelect - 1)

                        Exit For
                    End If
                End If
            Next
            statusButton()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Mirror of CommandUp with the row below. Example: Sequence 3 above 5 becomes 5 and the
    ''' neighbour 3; equal values 4 and 4 become 5 and 4. The last row does not move.
    ''' </summary>
    Public Sub CommandDown()
        Try
            Dim SelectedResult As DataRowView = CType(LstMultipleLink.SelectedItem, DataRowView)
            Dim RowSelect As Integer = LstMultipleLink.SelectedIndex

            Dim itemIndex As Integer
            Refresh.Refresh_MultipleLink = True
            For itemIndex = 0 To DvwMultipleLink.Count - 1

                If (DvwMultipleLink(itemIndex)("MutipleLinkID") = SelectedResult("MutipleLinkID")) Then
                    If Not (itemIndex = DvwMultipleLink.Count - 1) Then

                        Dim i As Long = DvwMultipleLink(itemIndex)("Sequence")
                        Dim i2 As Long = DvwMultipleLink(itemIndex + 1)("Sequence")

                        If (i = i2) Then
                            i2 = i2 + 1
                        End If

                        Dim ID1 As Guid = DvwMultipleLink(itemIndex)("MutipleLinkID")
                        Dim ID2 As Guid = DvwMultipleLink(itemIndex + 1)("MutipleLinkID")

                        Dim RelateObj As New ClsMultipleLink
                        RelateObj.Fetch(ID1)

                        RelateObj.Sequence = i2
                        RelateObj.Update()

                        RelateObj.Fetch(ID2)

                        RelateObj.Sequence = i
                        RelateObj.Update()

                        MultipleLink.ResetList()
                        MultipleLink.DvwMultipleLink.RowFilter = Filter


                        BindData()

                        SelectRow(RowSelect + 1)
                        Exit For
                    End If
                End If
            Next
            statusButton()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Only the opacity changes here; IsEnabled is handled by the header click and BindData. With
    ''' no selection and an empty list, SelectedIndex -1 equals Count - 1, so Down is dimmed.
    ''' </summary>
    Public Sub statusButton()

        If LstMultipleLink.SelectedIndex = LstMultipleLink.Items.Count - 1 Then
            BtnDown.Opacity = 0.5
        Else
            BtnDown.Opacity = 1
        End If
        If LstMultipleLink.SelectedIndex = 0 Then
            BtnUp.Opacity = 0.5
        Else
            BtnUp.Opacity = 1
        End If


    End Sub

    Private Sub BtnExport_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExport.Click


        If IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim RowId As Guid
        RowId = SelectValue
        ' Exports only the single row SelectValue returns, even when several rows are selected.
        Dim ex As New ExportBuisiness
        ex.ExportMultipleLink(RowId, True)
    End Sub

    ''' <summary>
    ''' SelectConnection supplies the target connection string, and an empty result cancels. Every
    ''' selected row's id is then exported from the configured database to that target.
    ''' </summary>
    Private Sub BtnExportDatabase_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExportDatabase.Click
        If IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim ListMultiples As New Generic.List(Of Guid)
        Dim ConnectionString As String


        ConnectionString = Connection.SelectConnection()
        If ConnectionString <> "" Then
            Dim counter As Integer
            Dim RvSelected As DataRowView
            For counter = 0 To LstMultipleLink.SelectedItems.Count - 1
                RvSelected = CType(LstMultipleLink.SelectedItems(counter), DataRowView)
                If Not RvSelected Is Nothing Then
                    ListMultiples.Add(CType(RvSelected("MutipleLinkID"), Guid))

                End If
            Next

            Dim ex As New ExportBuisinessDataBase
            ex.ExportMultipleLink(ListMultiples, CType(ClsGlobal.ToConnectionstring(options.Database), String), ConnectionString)
        End If
    End Sub


    ''' <summary>
    ''' Only the New button is collapsed; the other actions stay visible.
    ''' </summary>
    Public Sub HideButton()
        Me.BtnNew.Visibility = System.Windows.Visibility.Collapsed

    End Sub


#End Region

End Class
