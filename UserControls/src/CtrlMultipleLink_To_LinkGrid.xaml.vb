' Shows MultipleLink_To_Link records in a sortable, filterable WPF list and supports adding,
' editing, deleting, reordering, exporting and saved-query search over them. initCtrl creates the
' ClsMultipleLink_To_Link business object whose DataView the other list methods read, sorts it by
' Sequence and binds it to LstMultipleLink_To_Link. Edits go through a modal
' ScrMultipleLink_To_LinkDetail dialog or, when Redirect is True, are raised as events for the
' host to handle. After a change the business object's list is reset, the stored Filter is
' reapplied as RowFilter and BindData rebinds the list. Search criteria live in ColActionFields,
' whose events run, save and delete queries stored under NameSelection.
Imports Crm
Imports CommonLib
Imports APControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input


Partial Public Class GridMultipleLink_To_Link
    Inherits UserControl

#Region "Event"


    ''' <summary>
    ''' Raised on every list selection change with the ID of the selected row, or the last cached ID
    ''' when nothing is selected.
    ''' </summary>
    Public Event SelectionChanged(ByVal MultipleToLinkID As Guid)
    ''' <summary>
    ''' Declared here but not raised anywhere in this class.
    ''' </summary>
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    ''' <summary>
    ''' Raised after the add dialog closes with OK, carrying the ID that the dialog reports for the
    ''' new record.
    ''' </summary>
    Public Event AddNew(ByVal MultipleToLinkID As Guid)

#End Region

#Region "Private members"
    ''' <summary>
    ''' When True, New, Update and Delete raise Click_AddNew, Click_Update or Click_Delete for the
    ''' host instead of opening the detail dialog or deleting here.
    ''' </summary>
    Public Redirect As Boolean
    ''' <summary>
    ''' CurrentSortField and CurrentSortDirection let a second click on the same header flip the
    ''' sort from ascending to descending.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String
    ''' <summary>
    ''' Handed to the detail screen on add so the new record can start with these values.
    ''' </summary>
    Public DefaulValues As New Hashtable()




    ''' <summary>
    ''' Key under which saved queries for this screen are loaded, saved and deleted.
    ''' </summary>
    Private NameSelection As Object = "MultipleLink_To_Link Screen"
    ''' <summary>
    ''' True while CmbQueries is being refilled, so that its SelectionChanged handler does nothing
    ''' during the reload.
    ''' </summary>
    Private IsLoadingQueries As Boolean
#End Region

#Region "Init"
    ''' <summary>
    ''' Must run before the list shows data, because BindData and the edit methods read
    ''' MultipleLink_To_Link, which is only created here.
    ''' </summary>
    Public Sub initCtrl()

        MultipleLink_To_Link = New ClsMultipleLink_To_Link
        MultipleLink_To_Link.ConnectionStringDatabase = ConnectionString
        BindData()
        Me.SelectFirstRow()

    End Sub

    Public Property ConnectionString() As String

    ''' <summary>
    ''' Stores the connection string for initCtrl to hand to the business object, then loads the
    ''' saved queries; it does not bind data itself.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        MyBase.New()
        ColActionFields = New ClsFieldsSearchActionCollection()
        InitializeComponent()
        _ConnectionString = ConnectionString
        ' OpenQueries fills CmbQueries first, because statusSearchButton reads the combo's
        ' selected QueryItem.
        OpenQueries()
        statusSearchButton()

    End Sub

    Public Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As String)
            _UniqueIdentifier = value
        End Set
    End Property

    Private _UniqueIdentifier As String = ""

    ''' <summary>
    ''' Each header's Tag holds the column name used in the DataView sort expression. Clicking Name
    ''' once gives "Name ASC"; clicking it again gives "Name DESC". Clicking another column then
    ''' starts at ASC again.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)


        ' Sort the ListView when clicked

        Dim clickedColumn As GridViewColumnHeader = e.OriginalSource
        Dim header As String = ""
        Dim sortDirection As String = ""
        header = clickedColumn.Tag


        If header = CurrentSortField And CurrentSortDirection = "ASC" Then
            sortDirection = "DESC"

        Else
            sortDirection = "ASC"

        End If
        CurrentSortDirection = sortDirection
        CurrentSortField = header
        DvwMultipleLink_To_Link.Sort = header & " " & sortDirection
        ' Up and Down are switched off and dimmed because they swap Sequence values with the
        ' neighbouring row, which only makes sense while the list is ordered by Sequence. BindData
        ' switches them back on.
        BtnUp.IsEnabled = False
        BtnDown.IsEnabled = False
        BtnDown.Opacity = 0.5
        BtnUp.Opacity = 0.5
    End Sub

    ''' <summary>
    ''' The getter recomputes the value from SelectedIndex on every read, so a value assigned
    ''' through the setter is overwritten on the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If Me.LstMultipleLink_To_Link.SelectedIndex = -1 Then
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
    Private _IsRowSelected As Boolean

    ''' <summary>
    ''' Reads MultipleToLinkID from the selected row. With nothing selected it returns the last
    ''' value it read or was assigned.
    ''' </summary>
    Public Property SelectValue() As Guid
        Get
            Dim Selected As DataRowView = CType(Me.LstMultipleLink_To_Link.SelectedItem, DataRowView)
            If Selected IsNot Nothing Then
                _SelectValue = CType(Selected.Item("MultipleToLinkID"), Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal value As Guid)

            _SelectValue = value

        End Set
    End Property
    Private _SelectValue As Guid
    ''' <summary>
    ''' Returns the selected index, or -1 when no row is selected, typed as Object; assignments are
    ''' ignored.
    ''' </summary>
    Public Property GetSelectedRows() As Object
        Get
            Return Me.LstMultipleLink_To_Link.SelectedIndex
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    ''' <summary>
    ''' Returns False without changing the selection when the view is empty.
    ''' </summary>
    Public Function SelectFirstRow() As Boolean
        If DvwMultipleLink_To_Link.Count > 0 Then
            SelectRow(0)
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' The index is a position in the currently sorted and filtered view, not a Sequence value.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        ' Select Row with index 
        Me.LstMultipleLink_To_Link.SelectedIndex = Row
        Dim RowView As DataRowView = Me.LstMultipleLink_To_Link.SelectedItem
        ' Ensure that the row is visible when we select it
        LstMultipleLink_To_Link.ScrollIntoView(RowView)


    End Sub

#End Region

#Region "New, Update and Delete"


    ''' <summary>
    ''' Parameterless form used by the designer; unlike the other constructor it also sets the
    ''' Up/Down opacity through statusButton.
    ''' </summary>
    Public Sub New()
        ColActionFields = New ClsFieldsSearchActionCollection()
        InitializeComponent()

        OpenQueries()
        statusSearchButton()
        statusButton()
    End Sub

    ''' <summary>
    ''' Lets ColActionFields enable or disable its search controls according to whether the selected
    ''' saved query is marked Editable.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim ActionCombo = DirectCast(CmbQueries.SelectedItem, QueryItem)
        ColActionFields.statusSearchButton(ActionCombo.Editable)
    End Sub

    ''' <summary>
    ''' Setting the view also makes it the DataContext of the list, which is how every rebind
    ''' reaches the screen.
    ''' </summary>
    Public Property DvwMultipleLink_To_Link() As DataView
        Get
            Return _DvwMultipleLink_To_Link
        End Get
        Set(ByVal Value As DataView)
            _DvwMultipleLink_To_Link = Value
            LstMultipleLink_To_Link.DataContext = _DvwMultipleLink_To_Link
        End Set
    End Property

    Private _DvwMultipleLink_To_Link As DataView

    Public Property MultipleLink_To_Link() As ClsMultipleLink_To_Link
        Get
            Return _MultipleLink_To_Link
        End Get
        Set(ByVal Value As ClsMultipleLink_To_Link)
            _MultipleLink_To_Link = Value
        End Set
    End Property

    Private _MultipleLink_To_Link As ClsMultipleLink_To_Link




    ''' <summary>
    ''' Rebinding resets the sort to Sequence and records it as CurrentSortField, which undoes any
    ''' header sort and makes Up/Down usable again.
    ''' </summary>
    Public Function BindData() As Boolean
        CurrentSortField = "Sequence"
        Me.MultipleLink_To_Link.DvwMultipleLink_To_Link.Sort = "Sequence"
        Me.DvwMultipleLink_To_Link = MultipleLink_To_Link.DvwMultipleLink_To_Link
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True


    End Function

    ''' <summary>
    ''' Unlike BindData, this also remembers the filter in _Filter, so later reloads after add,
    ''' edit, delete and reorder reapply it.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        Me.MultipleLink_To_Link.DvwMultipleLink_To_Link.RowFilter = Filter
        Me.MultipleLink_To_Link.DvwMultipleLink_To_Link.Sort = "Sequence"
        Me.DvwMultipleLink_To_Link = MultipleLink_To_Link.DvwMultipleLink_To_Link
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True

    End Function

    ''' <summary>
    ''' Opens the detail dialog in add mode on the shared business object and waits for it to close.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim ScrDetail As New ScrMultipleLink_To_LinkDetail
        ScrDetail.MultipleLink_To_Link = MultipleLink_To_Link
        ScrDetail.DefaulValues = DefaulValues
        ScrDetail.StatusAddNew()

        'Use the parent of for the child, this ensures 
        'that the child opens in the same location as the parnt
        ScrDetail.Owner = Window.GetWindow(Me)
        ScrDetail.ShowDialog()

        ' Select correct row, if any.
        If ScrDetail.Tag = "OK" Then
            Me.MultipleLink_To_Link.ResetList()
            MultipleLink_To_Link.DvwMultipleLink_To_Link.RowFilter = Filter
            Me.BindData()
            ' Selects the last row in Sequence order, expecting the new record to sort at the end.
            Me.SelectRow(MultipleLink_To_Link.DvwMultipleLink_To_Link.Count - 1)
            'Return businessobject knows a mew item is added
            RaiseEvent AddNew(ScrDetail.MultipleToLinkID)
        Else

        End If
    End Sub
    ''' <summary>
    ''' Handles the New button: the host handles the add when Redirect is True, otherwise the dialog
    ''' opens here.
    ''' </summary>
    Private Sub NewClick(sender As Object, e As RoutedEventArgs) Handles BtnNew.Click
        If Redirect = True Then

            RaiseEvent Click_AddNew()
        Else



            AddNewRecord()

        End If
    End Sub
    ''' <summary>
    ''' Linear scan of the current view that selects the first row with a matching ID. When no row
    ''' matches, the selection stays as it was.
    ''' </summary>
    Public Sub SelectRowByID(ByVal MultipleToLinkID As Guid)
        Dim intRow As Integer

        For intRow = 0 To DvwMultipleLink_To_Link.Count - 1
            If CType(DvwMultipleLink_To_Link(intRow)("MultipleToLinkID"), Guid) = MultipleToLinkID Then
                Me.LstMultipleLink_To_Link.SelectedItem = DvwMultipleLink_To_Link(intRow)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Called from the edit and delete icons in the rows. The image's Tag holds that row's
    ''' MultipleToLinkID, and the row is selected so the following action works on the clicked
    ''' record rather than on the previously selected one.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)

        Dim LobjImage As Image
        Dim Selected As DataRowView
        Try
            LobjImage = CType(sender, Image)
            Selected = CType(Me.LstMultipleLink_To_Link.SelectedItem, DataRowView)

            If Selected Is Nothing Then
                'Current selected item is nothing, so it does not matter
                'which record is clicked to update

                SelectRowByID(CType(LobjImage.Tag, Guid))
                Exit Sub
            End If
            'It matter which record is clicked and if it is not the current record 
            'that is selected we need to select the clicked
            If ClsGuid.ToGuid(CType(Selected("MultipleToLinkID"), Guid)) = ClsGuid.ToGuid(CType(LobjImage.Tag, Guid)) Then
                'Correct record is selected allways fides becaus user can go with previous then next and that will be the correct
                'one
            Else
                'It is the clicked record
                SelectRowByID(CType(LobjImage.Tag, Guid))
            End If

        Catch

        End Try

    End Sub
    ''' <summary>
    ''' Selects the row whose edit icon was clicked, then edits it.
    ''' </summary>
    Public Sub UpdateRecordIcon(sender As Object, e As MouseButtonEventArgs)
        SelectRecordPicture(sender)
        UpdateRecord()
    End Sub
    ''' <summary>
    ''' Selects the row whose delete icon was clicked, then deletes it.
    ''' </summary>
    Public Sub DeleteRecordIcon(sender As Object, e As MouseButtonEventArgs)
        SelectRecordPicture(sender)
        DeleteRecord()
    End Sub

    Public Property FilterValue() As Integer
        Get
            Return _FilerValue
        End Get
        Set(ByVal value As Integer)
            _FilerValue = value
        End Set
    End Property
    Private _FilerValue As Integer
    ''' <summary>
    ''' Reapplied as RowFilter after every reload in this class.
    ''' </summary>
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property
    Private _Filter As String
    ''' <summary>
    ''' The host receives the selected row, which is Nothing when no row is selected.
    ''' </summary>
    Public Sub UpdateRecord()

        If Redirect = True Then
            Dim ScrName = CType(Me.LstMultipleLink_To_Link.SelectedItem, DataRowView)
            RaiseEvent Click_Update(ScrName)
        Else

            If Not IsRowSelected Then

                MsgBox("Select first a Row", 64)
                Exit Sub
            End If

            ' The index is saved before the dialog opens so the same position can be selected
            ' again after the reload; this matches the same record only if the reload leaves the
            ' row order unchanged.
            Dim LintSelectedIndex = CInt(Me.GetSelectedRows)

            Dim LgdlSelectValue = SelectValue
            Dim ScrDetail As New ScrMultipleLink_To_LinkDetail
            ScrDetail.MultipleLink_To_Link = MultipleLink_To_Link
            ScrDetail.StatusUpdate(LgdlSelectValue)

            'Use the parent of for the child, this ensures 
            'that the child opens in the same location as the parent
            ScrDetail.Owner = Window.GetWindow(Me)
            ScrDetail.ShowDialog()
            If ScrDetail.Tag = "OK" Then
                MultipleLink_To_Link.ResetList()
                MultipleLink_To_Link.DvwMultipleLink_To_Link.RowFilter = Filter
                BindData()
            Else

            End If
            ' Select correct row, if any.
            SelectRow(LintSelectedIndex)
        End If

    End Sub

    ''' <summary>
    ''' Fetches the selected record into the shared business object so its Name can appear in the
    ''' confirmation and Delete acts on it.
    ''' </summary>
    Public Sub DeleteRecord()

        Dim LstrMessage As String
        If Redirect = True Then
            Dim ScrName = CType(Me.LstMultipleLink_To_Link.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(ScrName)

        Else
            Dim LgdlSelectValue = SelectValue
            Me.MultipleLink_To_Link.Fetch(LgdlSelectValue)


            If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & MultipleLink_To_Link.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then

                Dim LintRow As Integer = LstMultipleLink_To_Link.SelectedIndex
                ' A failed Delete shows the business object's ErrorMessage and leaves the list
                ' unchanged.
                If Not (MultipleLink_To_Link.Delete) Then

                    LstrMessage = MultipleLink_To_Link.ErrorMessage
                    MsgBox(LstrMessage)
                    Exit Sub
                End If

                MultipleLink_To_Link.SaveAll()
                'Must be done for every record that has links to other tables
                'In this way we make sure that the datacontext is refreshed for the other
                'datatable
                Refresh.Refresh_MultipleLink_To_Link = True
                'ResetList nust be done before the BindDta because Businessobject will be stale
                MultipleLink_To_Link.ResetList()
                MultipleLink_To_Link.DvwMultipleLink_To_Link.RowFilter = Filter
                Me.BindData()


                ' After deleting index 3 the row at index 2 is selected. Index 1 gives LintRow - 1
                ' = 0, which fails the > 0 test, so index 0 is selected, as it is after deleting
                ' index 0.
                If MultipleLink_To_Link.DvwMultipleLink_To_Link.Count > 0 Then

                    ' Select correct row, if any.
                    If LintRow - 1 > 0 Then
                        SelectRow(LintRow - 1)
                    Else
                        SelectRow(0)
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Updates the Up/Down opacity for the new position, then tells listeners which ID is selected.
    ''' </summary>
    Private Sub LstMultipleLink_To_Link_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstMultipleLink_To_Link.SelectionChanged
        statusButton()
        Dim LintSelectedIndex = CInt(Me.GetSelectedRows)
        Dim LgdlSelectValue = SelectValue
        RaiseEvent SelectionChanged(LgdlSelectValue)


    End Sub


#End Region
    ''' <summary>
    ''' Leaves a 35-pixel horizontal and 60-pixel vertical margin, so a 600 by 400 area gives a 565
    ''' by 340 list.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        Me.LstMultipleLink_To_Link.Width = width - 35
        Me.LstMultipleLink_To_Link.Height = height - 60
    End Sub

#Region "IdealWidth For Autoscroll"
    ''' <summary>
    ''' The getter adds up the header widths of all GridView columns, so each column header must be
    ''' a GridViewColumnHeader element. The setter stores _IdealWidth, which the getter does not
    ''' read.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get
            Dim l_view As GridView = CType(LstMultipleLink_To_Link.View,  _
             GridView)
            Dim total_width As Integer
            For Each column As GridViewColumn In l_view.Columns
                Dim header As GridViewColumnHeader = CType(column.Header, GridViewColumnHeader)
                total_width += header.Width
            Next column
            Return total_width

        End Get
        Set(ByVal value As Integer)
            _IdealWidth = value
        End Set
    End Property
    Private _IdealWidth As Integer
    ''' <summary>
    ''' Adds about 13.89 pixels per column plus one. For example, 4 columns with header widths
    ''' summing to 200 give 200 + 5 * 13.89 = 269.4, stored as 269. Because that is below 300, 350
    ''' is returned.
    ''' </summary>
    Public Function GetIdealWidth() As Integer
        Dim l_view As GridView = CType(LstMultipleLink_To_Link.View,  _
         GridView)
        Dim total_width As Integer = IdealWidth + (l_view.Columns.Count + 1) * 13.88888889
        If total_width < 300 Then
            total_width = 350

        End If
        Return total_width
    End Function

#End Region


#Region "Grid Selection"
#Region "Grid SelecTion"


#Region "Grid Seletion Left Top"
    ''' <summary>
    ''' Holds the searchable fields and criteria. Its SearchClick, HideClick and
    ''' ViewSave/SaveAs/Delete events drive the query handlers below.
    ''' </summary>
    Private WithEvents ColActionFields As ClsFieldsSearchActionCollection


#End Region
#End Region
#End Region

    ''' <summary>
    ''' Double-clicking a row edits it, or passes it to the host when Redirect is True.
    ''' </summary>
    Private Sub LstMultipleLink_To_Link_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles LstMultipleLink_To_Link.MouseDoubleClick
        UpdateRecord()
    End Sub


    Private Sub GridMultipleLink_To_Link_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
    End Sub
#Region "Grid Selection"
#Region "Grid SelecTion"
#Region "QueryManagement"

#Region "SearchQuery"
    ''' <summary>
    ''' Runs the SQL built from the current criteria when the search panel's search action fires.
    ''' </summary>
    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub
    Public Sub searchSQl()
        Try
            ' The query result replaces the bound view as it comes back, without the Sequence
            ' sort or Filter applied. On an exception the error message is shown and the previous
            ' view stays bound.
            DvwMultipleLink_To_Link = MultipleLink_To_Link.GetListMultipleLink_To_Link(ColActionFields.SQL)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the criteria panel, then updates the search controls for the selected saved query.
    ''' </summary>
    Private Sub BtnSearch_Click(sender As Object, e As RoutedEventArgs) Handles BtnSearch.Click
        SearchInit()
        statusSearchButton()
    End Sub
#End Region
#Region "View"

    ''' <summary>
    ''' ClsQueryManiputation.OpenQueries refills CmbQueries, which raises SelectionChanged; the flag
    ''' makes the handler skip that reload.
    ''' </summary>
    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub
    ''' <summary>
    ''' Index 0 is treated as "no query": the criteria panel is cleared and the full, filtered list
    ''' is reloaded. Any other entry rebuilds the search fields, loads that query's saved criteria
    ''' by name and runs the search.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        ' Also skipped before the control has loaded, because the business object may not exist
        ' yet.
        If Me.IsLoaded = False Or IsLoadingQueries = True Then Exit Sub
        statusSearchButton()
        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            MultipleLink_To_Link.ResetList()
            MultipleLink_To_Link.DvwMultipleLink_To_Link.RowFilter = Filter
            BindData()
        Else
            SearchInit()
            Dim Qry As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)

            ClsQueryManiputation.Open(Qry.Name, NameSelection, ColActionFields)


            searchSQl()

        End If

    End Sub

    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' Setting index 0 goes through CmbQueries_SelectionChanged, which reloads the full
        ' list once the control is loaded.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If CmbQueries.SelectedIndex = 0 Then
            MultipleLink_To_Link.ResetList()
            MultipleLink_To_Link.DvwMultipleLink_To_Link.RowFilter = Filter
            BindData()
        End If
        CmbQueries.SelectedIndex = 0
        ' Removes the criteria panel built by SearchInit.
        GrdSelection.Children.Clear()
    End Sub



#End Region

#Region "Query Selection Building"
    ''' <summary>
    ''' Clears the previous fields and criteria first, so repeated searches do not add duplicate
    ''' fields to the panel.
    ''' </summary>
    Public Sub SearchInit()

        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()

        Dim LtblFields = New ClsFieldsSearchCollection
        Dim Field As ClsFieldsSearch

        'Here you add the fields that can be searched on in this screen.
        Field = New ClsFieldsSearch
        Field.Name = "Sequence"
        Field.Caption = "Sequence"
        Field.TypeField = ETypeField.cCurrency
        LtblFields.Add(Field)
        Dim ListType = New ArrayList()
        Dim TypeLink = New ClsTypeLink()
        ' Options for the Type field come from ClsTypeLink's view: each row's TypeLinkName becomes
        ' the text and its TypeLinkId the value. Rows with a null name are left out.
        For intRow = 0 To TypeLink.DvwTypeLink.Count - 1
            If (IsDBNull(TypeLink.DvwTypeLink(intRow)("TypeLinkName")) = False) Then
                Dim LobjTextID As New clsTextID
                LobjTextID.Text = CStr(TypeLink.DvwTypeLink(intRow)("TypeLinkName"))
                LobjTextID.ID = TypeLink.DvwTypeLink(intRow)("TypeLinkId").ToString()
                ListType.Add(LobjTextID)
            End If
        Next

        Field = New ClsFieldsSearch
        ' Qualified with the table name, unlike Sequence and Name.
        Field.Name = "MultipleLink_To_Link.TypeLinkId"
        Field.Caption = "Type"
        Field.TypeField = ETypeField.cCmbTextBox
        Field.CmbValueList = ListType
        LtblFields.Add(Field)


        Field = New ClsFieldsSearch
        Field.Name = "Name"
        Field.Caption = "Name"
        Field.TypeField = ETypeField.ctext
        LtblFields.Add(Field)


        ' AllFields has to be assigned before AddCriteria and BuildScreen, which draw the criteria
        ' controls into GrdSelection from it.
        ColActionFields.AllFields = LtblFields
        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(GrdSelection)
    End Sub

#End Region


#Region "SaveQuery"

    ''' <summary>
    ''' Overwrites the saved query currently selected in CmbQueries with the current criteria.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim Qry As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.save(Qry.Name, NameSelection, ColActionFields)

    End Sub
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim LstrName As String
        ' An empty name, which includes a cancelled InputBox, saves nothing. After a save the
        ' combo is reloaded so the new query appears.
        LstrName = InputBox("Name for Query", "Save", "")
        If LstrName <> "" Then
            ClsQueryManiputation.save(LstrName, NameSelection, ColActionFields)
            OpenQueries()
        End If
    End Sub
    ''' <summary>
    ''' Deletes the selected saved query, clears the criteria panel and reloads the combo.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim Qry As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.DeleteQuery(Qry, NameSelection)

        GrdSelection.Children.Clear()
        OpenQueries()

    End Sub


#End Region
#End Region
#End Region
#End Region
    Private Sub BtnDown_Click(sender As Object, e As RoutedEventArgs) Handles BtnDown.Click
        CommandDown()

    End Sub

    Private Sub BtnUp_Click(sender As Object, e As RoutedEventArgs) Handles BtnUp.Click
        CommandUp()
    End Sub

#Region "Highlight Selection"


    ''' <summary>
    ''' Moves the selected row one place up by swapping its Sequence with the row above it and
    ''' saving both. At index 0 nothing is saved. Errors are swallowed, including the one raised
    ''' when no row is selected.
    ''' </summary>
    Public Sub CommandUp()
        Dim RowView As DataRowView
        Dim LintSelectedIndex As Integer
        Dim LintNewSelectedIndex As Integer
        Dim LguiSortSelected As Guid
        Dim LguiSortNext As Guid
        Dim LobjSort As ClsMultipleLink_To_Link
        Dim LintTmpIndex As Long
        Dim LintTmpSort As Long
        Try
            RowView = CType(LstMultipleLink_To_Link.SelectedItem, DataRowView)
            LintSelectedIndex = LstMultipleLink_To_Link.SelectedIndex
            ' Sets the shared refresh flag for MultipleLink_To_Link, as DeleteRecord does after a
            ' delete.
            Refresh.Refresh_MultipleLink_To_Link = True
            For LintNewSelectedIndex = 0 To DvwMultipleLink_To_Link.Count - 1
                If DvwMultipleLink_To_Link(LintNewSelectedIndex)("MultipleToLinkID") = RowView("MultipleToLinkID") Then
                    'Omdraaien
                    If LintNewSelectedIndex <> 0 Then
                        LintTmpIndex = DvwMultipleLink_To_Link(LintNewSelectedIndex)("Sequence")
                        LintTmpSort = DvwMultipleLink_To_Link(LintNewSelectedIndex - 1)("Sequence")
                        ' If the selected row has Sequence 5 and the row above has 3, they become
                        ' 3 and 5. If both are 4, the selected row gets 3 and the upper row gets
                        ' 4, so the order still changes.
                        If LintTmpIndex = LintTmpSort Then LintTmpSort = LintTmpSort - 1
                        LguiSortSelected = CType(DvwMultipleLink_To_Link(LintNewSelectedIndex)("MultipleToLinkID"), Guid)
                        LguiSortNext = CType(DvwMultipleLink_To_Link(LintNewSelectedIndex - 1)("MultipleToLinkID"), Guid)

                        ' A separate business object does the saves, so the shared one is only
                        ' touched by the reload below.
                        LobjSort = New ClsMultipleLink_To_Link
                        LobjSort.Fetch(LguiSortSelected)
                        LobjSort.Sequence = LintTmpSort
                        LobjSort.Update()
                        LobjSort.Fetch(LguiSortNext)
                        LobjSort.Sequence = LintTmpIndex
                        LobjSort.Update()

                        MultipleLink_To_Link.ResetList()
                        MultipleLink_To_Link.DvwMultipleLink_To_Link.RowFilter = Filter
                        BindData()

                        ' After the reload, which sorts by Sequence, the moved row sits one index
                        ' higher up and is selected there.
                        SelectRow(LintSelectedIndex - 1)
                        Exit For
                    End If

                End If
            Next
            statusButton()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Mirror of CommandUp. It swaps Sequence with the row below, does nothing on the last row, and
    ''' bumps the lower value by one when both are equal.
    ''' </summary>
    Public Sub CommandDown()
        Dim RowView As DataRowView
        Dim LintSelectedIndex As Integer
        Dim LintNewSelectedIndex As Integer
        Dim LguiSortSelected As Guid
        Dim LguiSortNext As Guid
        Dim LobjSort As ClsMultipleLink_To_Link
        Dim LintTmpIndex As Long
        Dim LintTmpSort As Long
        Try
            RowView = CType(LstMultipleLink_To_Link.SelectedItem, DataRowView)
            LintSelectedIndex = LstMultipleLink_To_Link.SelectedIndex
            Refresh.Refresh_MultipleLink_To_Link = True
            For LintNewSelectedIndex = 0 To DvwMultipleLink_To_Link.Count - 1
                If DvwMultipleLink_To_Link(LintNewSelectedIndex)("MultipleToLinkID") = RowView("MultipleToLinkID") Then

                    If LintNewSelectedIndex <> DvwMultipleLink_To_Link.Count - 1 Then
                        LintTmpIndex = DvwMultipleLink_To_Link(LintNewSelectedIndex)("Sequence")
                        LintTmpSort = DvwMultipleLink_To_Link(LintNewSelectedIndex + 1)("Sequence")
                        ' If both rows have Sequence 4, the selected row gets 5 and the lower row
                        ' gets 4, so the selected row moves after it.
                        If LintTmpIndex = LintTmpSort Then LintTmpSort = LintTmpSort + 1
                        LguiSortSelected = CType(DvwMultipleLink_To_Link(LintNewSelectedIndex)("MultipleToLinkID"), Guid)
                        LguiSortNext = CType(DvwMultipleLink_To_Link(LintNewSelectedIndex + 1)("MultipleToLinkID"), Guid)

                        LobjSort = New ClsMultipleLink_To_Link
                        LobjSort.Fetch(LguiSortSelected)
                        LobjSort.Sequence = LintTmpSort
                        LobjSort.Update()
                        LobjSort.Fetch(LguiSortNext)
                        LobjSort.Sequence = LintTmpIndex
                        LobjSort.Update()
                        MultipleLink_To_Link.ResetList()
                        MultipleLink_To_Link.DvwMultipleLink_To_Link.RowFilter = Filter
                        BindData()

                        SelectRow(LintSelectedIndex + 1)
                        Exit For
                    End If
                End If
            Next
            statusButton()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The buttons are dimmed rather than disabled at the ends of the list. With an empty list,
    ''' SelectedIndex -1 equals Items.Count - 1, so Down is dimmed and Up stays at full opacity.
    ''' </summary>
    Public Sub statusButton()

        If Me.LstMultipleLink_To_Link.SelectedIndex = Me.LstMultipleLink_To_Link.Items.Count - 1 Then
            Me.BtnDown.Opacity = 0.5
        Else
            Me.BtnDown.Opacity = 1
        End If
        If Me.LstMultipleLink_To_Link.SelectedIndex = 0 Then
            Me.BtnUp.Opacity = 0.5
        Else
            Me.BtnUp.Opacity = 1
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Exports only the record whose ID SelectValue returns; the meaning of the True flag lies in
    ''' ExportBuisiness.
    ''' </summary>
    Private Sub BtnExport_Click(sender As Object, e As RoutedEventArgs) Handles BtnExport.Click
        If IsRowSelected = False Then
            MsgBox("Select first a Row", 64)
            Exit Sub
        End If
        Dim LgdlSelectValue = SelectValue
        Dim ObjExport As New ExportBuisiness

        ObjExport.ExportMultipleLink_To_Link(LgdlSelectValue, True)
    End Sub

    ''' <summary>
    ''' Asks for a target connection and exports every selected row, so multi-selection exports
    ''' several records. An empty connection string exports nothing.
    ''' </summary>
    Private Sub BtnExportDatabase_Click(sender As Object, e As RoutedEventArgs) Handles BtnExportDatabase.Click
        If IsRowSelected = False Then
            MsgBox("Select first a Row", 64)
            Exit Sub
        End If

        Dim LintIndex As Integer
        Dim RowView As DataRowView
        Dim Mylist As New List(Of Guid)
        Dim strConnection = Connection.SelectConnection()
        If strConnection <> "" Then
            For LintIndex = 0 To LstMultipleLink_To_Link.SelectedItems.Count - 1
                RowView = CType(LstMultipleLink_To_Link.SelectedItems(LintIndex), DataRowView)
                If Not RowView Is Nothing Then
                    Mylist.Add(CType(RowView("MultipleToLinkID"), Guid))
                End If
            Next
            Dim obj As New ExportBuisinessDataBase
            ' The source connection comes from the configured options database, the target from
            ' the user's choice.
            obj.ExportMultipleLink_To_Link(Mylist, ClsGlobal.ToConnectionstring(options.Database), strConnection)
        End If
    End Sub

    ''' <summary>
    ''' Hides the New button, for example when the host adds records itself.
    ''' </summary>
    Public Sub HideButton()
        Me.BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub

End Class
