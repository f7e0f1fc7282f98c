' A WPF user control that shows the rows of a Crm.ClsContactDetail DataView in LstContactDetail,
' ordered by Sequence, and lets the user add, edit, delete and reorder them. The constructors load
' saved queries into CmbQueries; a caller then sets ConnectionString and calls initCtrl, which
' creates the data object, binds its view and selects the first row. Add and edit open a
' ScrContactDetailDetail dialog, and when its Tag is "OK" the list is reloaded, Filter is applied
' again and the view is rebound; with Redirect set, these actions raise events for the host
' instead. Up and down swap Sequence values between neighbouring rows. A query picked in
' CmbQueries builds search fields through ColActionFields and replaces the bound view with the
' query result.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CommonLib

Imports System.Windows.Controls.Primitives
Public Class GridContactDetail
    Inherits System.Windows.Controls.UserControl
    ''' <summary>
    ''' Raised with SelectValue, so when no row is selected it carries the last cached ID rather
    ''' than a fresh one.
    ''' </summary>
    Public Event SelectionChanged(ByVal ContactDetailID As System.Guid)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    ''' <summary>
    ''' When True, New, edit and delete do no work here and only raise Click_AddNew, Click_Update or
    ''' Click_Delete with the selected row, which may be Nothing.
    ''' </summary>
    Public Redirect As Boolean
    ''' <summary>
    ''' Handed to the detail dialog on add; AddNewRecord supplies DetailType when the host has not
    ''' set it.
    ''' </summary>
    Public DefaulValues As New Hashtable


    ''' <summary>
    ''' Raised only after the add dialog returns "OK", with the ID taken from that dialog.
    ''' </summary>
    Public Event AddNew(ByVal ContactDetailID As System.Guid)
    ''' <summary>
    ''' Remembers the last header sort so that a second click on the same column flips the
    ''' direction; BindData sets the field back to Sequence but leaves the direction alone.
    ''' </summary>
    Dim CurrentSortField As String
    Dim CurrentSortDirection As String

    ''' <summary>
    ''' Key under which ClsQueryManiputation stores and lists this control's saved queries.
    ''' </summary>
    Dim NameSelection As Object = "ContactDetail Screen"
  

    ''' <summary>
    ''' True only while OpenQueries refills the combo, so that CmbQueries_SelectionChanged ignores
    ''' the changes this causes.
    ''' </summary>
    Dim IsLoadingQueries As Boolean

#Region "Properties"
    ''' <summary>
    ''' ConnectionString must be set first, because it is copied into the new data object here;
    ''' BindData reads _ContactDetail, so calling BindData before this would fail on Nothing.
    ''' </summary>
    Public Sub initCtrl()
        Me.ContactDetail = New Crm.ClsContactDetail
        Me.ContactDetail.ConnectionStringDatabase = Me.ConnectionString
        Me.BindData()
        Me.SelectFirstRow()

    End Sub
    Private _ConnectionString As String
    Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal Value As String)
            _ConnectionString = Value
        End Set
    End Property
    ''' <summary>
    ''' Stores the connection string but does not create ContactDetail; initCtrl is still needed.
    ''' Unlike the parameterless constructor it does not call statusButton.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        ' Call the InitializeComponent procedure 
        ' Any initialization code after InitializeComponent is called 
        MyBase.New()
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me._ConnectionString = ConnectionString
        ' Must come before statusSearchButton, which reads the item that OpenQueries selects in
        ' CmbQueries.
        OpenQueries()
        statusSearchButton()

    End Sub
    Private _UniqueIdentifier As String = ""
    Public Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal Value As String)
            _UniqueIdentifier = Value
        End Set
    End Property
    ''' <summary>
    ''' Each header's Tag holds the column to sort on. Clicking Name gives "Name ASC", clicking it
    ''' again gives "Name DESC", a third click gives "Name ASC", and a different column always
    ''' starts with ASC.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(sender As Object, e As RoutedEventArgs)


        Dim column As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)
        Dim SortBy As String
        Dim sortDirection As String = ""


        SortBy = column.Tag
        If SortBy = Me.CurrentSortField And Me.CurrentSortDirection = "ASC" Then
            sortDirection = "DESC"
        Else
            sortDirection = "ASC"
        End If

        Me.CurrentSortDirection = sortDirection
        Me.CurrentSortField = SortBy

        Me.DvwContactDetail.Sort = SortBy & " " & sortDirection
        ' Up and down swap a row with its neighbour in the view, which only matches Sequence
        ' order, so both are disabled while a header sort is active; BindData enables them again.
        BtnUp.IsEnabled = False
        BtnDown.IsEnabled = False
        BtnDown.Opacity = 0.5
        BtnUp.Opacity = 0.5
    End Sub
    Private _IsRowSelected As Boolean = False
    ''' <summary>
    ''' The getter works the value out again from SelectedIndex on every read, so a value passed to
    ''' the setter is overwritten the next time it is read.
    ''' </summary>
    Property IsRowSelected() As Boolean
        Get
            If LstContactDetail.SelectedIndex = -1 Then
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
    Dim _SelectValue As System.Guid
    ''' <summary>
    ''' Reads ContactDetailID from the selected row and caches it; with no selection it returns
    ''' whatever was last read or set.
    ''' </summary>
    Property SelectValue() As System.Guid
        Get
            Dim RvSelected As DataRowView = LstContactDetail.SelectedItem
            If Not RvSelected Is Nothing Then
                _SelectValue = CType(RvSelected.Item("ContactDetailID"), System.Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal Value As System.Guid)
            _SelectValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns SelectedIndex, which is -1 when nothing is selected; the setter does nothing.
    ''' </summary>
    Public Property GetSelectedRows()
        Get
            Return LstContactDetail.SelectedIndex
        End Get
        Set(ByVal Value)

        End Set
    End Property

    ''' <summary>
    ''' Returns False and leaves the selection alone when the bound view has no rows.
    ''' </summary>
    Public Function SelectFirstRow() As Boolean
        If Me.DvwContactDetail.Count > 0 Then
            SelectRow(0)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Setting SelectedIndex fires LstContactDetail_SelectionChanged, which updates the buttons and
    ''' raises SelectionChanged before the row is scrolled into view.
    ''' </summary>
    Sub SelectRow(ByVal Row As Integer)
        LstContactDetail.SelectedIndex = Row
        Dim SourceRow As DataRowView = LstContactDetail.SelectedItem
        LstContactDetail.ScrollIntoView(SourceRow)

    End Sub

#End Region


#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' Leaves ConnectionString empty; the host sets it and then calls initCtrl.
    ''' </summary>
    Public Sub New()
        ' Call the InitializeComponent procedure 
        ' Any initialization code after InitializeComponent is called 
        MyBase.New()
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        OpenQueries()
        statusSearchButton()
        statusButton()
    End Sub
    ''' <summary>
    ''' Passes the Editable flag of the selected query to ColActionFields, so a query must be
    ''' selected in CmbQueries before this runs.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim QueryItem As QueryItem = CmbQueries.SelectedItem
        Me.ColActionFields.statusSearchButton(QueryItem.Editable)

    End Sub
    Dim _DvwContactDetail As DataView
    ''' <summary>
    ''' Setting the view also makes it the DataContext of the list, so every assignment rebinds what
    ''' is shown.
    ''' </summary>
    Public Property DvwContactDetail() As DataView
        Get
            Return _DvwContactDetail
        End Get
        Set(ByVal Value As DataView)
            _DvwContactDetail = Value
            LstContactDetail.DataContext = Me._DvwContactDetail
        End Set
    End Property


    Dim _ContactDetail As Crm.ClsContactDetail
    Public Property ContactDetail() As Crm.ClsContactDetail
        Get
            Return _ContactDetail
        End Get
        Set(ByVal Value As Crm.ClsContactDetail)
            _ContactDetail = Value
        End Set
    End Property

    Dim _FilerValue As Integer
    ''' <summary>
    ''' Sorts the data object's view by Sequence and binds it, so that up and down, which depend on
    ''' Sequence order, are enabled again.
    ''' </summary>
    Public Function BindData() As Boolean
        CurrentSortField = "Sequence"
        Me._ContactDetail.DvwContactDetail.Sort = "Sequence"
        Me.DvwContactDetail = Me._ContactDetail.DvwContactDetail
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True

    End Function
    Dim _Filter As String
    ''' <summary>
    ''' Stores the filter in the same field that Filter exposes, so later reloads apply it again.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        Me._Filter = Filter
        Me._ContactDetail.DvwContactDetail.RowFilter = Filter
        Me._ContactDetail.DvwContactDetail.Sort = "Sequence"
        Me.DvwContactDetail = Me._ContactDetail.DvwContactDetail
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True
    End Function

    ''' <summary>
    ''' Opens the detail dialog in add mode. On "OK" it reloads the list, applies the filter again,
    ''' rebinds and selects the last row of the Sequence-sorted view, then raises AddNew.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim screen As New ScrContactDetailDetail
        screen.ContactDetail = Me.ContactDetail
        screen.DefaulValues = Me.DefaulValues
        If Not DefaulValues.ContainsKey("DetailType") Then

            Dim ClsLinkType = New Crm.ClsContactLinkType
            ' Remove does nothing when the key is absent, and it stops Add from throwing on a
            ' duplicate key.
            screen.DefaulValues.Remove("DetailType")
            screen.DefaulValues.Add("DetailType", ClsLinkType.GetDefaultID)
        End If
        screen.StatusAddNew()
        screen.Owner = System.Windows.Window.GetWindow(Me)
        screen.ShowDialog()
        ' The dialog sets its Tag to "OK" to report a save; any other value leaves the list
        ' untouched.
        If screen.Tag = "OK" Then
            Me.ContactDetail.ResetList()

            Me.ContactDetail.DvwContactDetail.RowFilter = Me.Filter
            Me.BindData()
            Me.SelectRow(Me.ContactDetail.DvwContactDetail.Count - 1)
            RaiseEvent AddNew(screen.ContactDetailID)
        End If
    End Sub
    Private Sub NewClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Redirect Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If

    End Sub

    Dim _IdealWidth As Integer
    ''' <summary>
    ''' Scans the bound view in order and selects the first row whose ID matches; when no row
    ''' matches, the selection is unchanged.
    ''' </summary>
    Public Sub SelectRowByID(ByVal ContactDetailID As System.Guid)
        Dim Cont As Integer = 0
        Dim Result As System.Guid

        For Cont = 0 To Me.DvwContactDetail.Count - 1
            Result = Me.DvwContactDetail(Cont)("ContactDetailID")
            If Result = ContactDetailID Then

                LstContactDetail.SelectedItem = Me.DvwContactDetail(Cont)
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' The sender is a row icon whose Tag holds that row's ID. The row is selected only if it is
    ''' not already selected, and any exception, such as a sender that is not an Image, is
    ''' swallowed.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Dim source As Image
        Dim SourceRow As DataRowView
        Dim result As System.Guid
        Try


            source = sender
            SourceRow = LstContactDetail.SelectedItem
            If SourceRow Is Nothing Then
                Me.SelectRowByID(source.Tag)
            Else
                result = CType(SourceRow("ContactDetailID"), Guid)
                ' Both sides are passed through Crm.ClsGuid.ToGuid before they are compared.
                If (Crm.ClsGuid.ToGuid(result) <> Crm.ClsGuid.ToGuid(source.Tag)) Then
                    Me.SelectRowByID(source.Tag)
                End If
            End If


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The icon's row is selected first, so that UpdateRecord and DeleteRecord act on it and not on
    ''' the row selected before.
    ''' </summary>
    Public Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        SelectRecordPicture(sender)
        Me.UpdateRecord()
    End Sub
    Public Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        SelectRecordPicture(sender)
        Me.DeleteRecord()
    End Sub

    Public Property FilterValue() As Integer
        Get
            Return _FilerValue
        End Get
        Set(ByVal Value As Integer)
            _FilerValue = Value
        End Set
    End Property

    ''' <summary>
    ''' RowFilter expression that is applied again after each ResetList in this control.
    ''' </summary>
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal Value As String)
            _Filter = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Without Redirect, a row must be selected. Its position is saved, the dialog opens in edit
    ''' mode, and the list is reloaded only on "OK".
    ''' </summary>
    Public Sub UpdateRecord()
        If Redirect Then
            Dim RvSelected As DataRowView
            RvSelected = LstContactDetail.SelectedItem
            RaiseEvent Click_Update(RvSelected)
        Else
            If Not IsRowSelected Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
                Exit Sub
            End If
            Dim Selected As Integer
            Selected = Me.GetSelectedRows
            Dim ContactDetailID As System.Guid = SelectValue
            Dim screen As New ScrContactDetailDetail
            screen.ContactDetail = Me.ContactDetail
            screen.StatusUpdate(ContactDetailID)

            screen.Owner = System.Windows.Window.GetWindow(Me)
            screen.ShowDialog()

            If screen.Tag = "OK" Then
                Me.ContactDetail.ResetList()

                Me.ContactDetail.DvwContactDetail.RowFilter = Me.Filter

                Me.BindData()
            End If
            ' Runs whether or not the dialog saved, and restores the selection by position, not by
            ' ID.
            Me.SelectRow(Selected)


        End If
    End Sub
    ''' <summary>
    ''' Fetch loads the record so that its Name can appear in the confirmation. After Delete and
    ''' SaveAll the list is reloaded and the row above is selected: deleting index 3 selects 2,
    ''' while index 1 or 0 selects 0.
    ''' </summary>
    Public Sub DeleteRecord()


        If Redirect Then
            Dim RvSelected As DataRowView
            RvSelected = Me.LstContactDetail.SelectedItem()
            RaiseEvent Click_Delete(RvSelected)
            Exit Sub
        End If
        ' With no selection, SelectValue gives the last cached ID.
        Dim ContactDetailID As System.Guid = SelectValue


        Me.ContactDetail.Fetch(ContactDetailID)
        If APControls.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " + Me.ContactDetail.Name + "?", "Albatross Rss", System.Windows.Window.GetWindow(Me)) Then
            Dim Selected As Integer
            Selected = Me.LstContactDetail.SelectedIndex()
            ' If Delete fails, its ErrorMessage is shown and nothing is saved or reloaded.
            If Not Me.ContactDetail.Delete() Then
                MsgBox(Me.ContactDetail.ErrorMessage)
                Exit Sub
            End If
            Me.ContactDetail.SaveAll()
            Refresh.Refresh_ContactDetail = True
            Me.ContactDetail.ResetList()

            Me.ContactDetail.DvwContactDetail.RowFilter = Me.Filter
            Me.BindData()
            If Me.ContactDetail.DvwContactDetail.Count > 0 Then
                If Selected - 1 > 0 Then
                    Me.SelectRow(Selected - 1)
                Else
                    Me.SelectRow(0)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' statusButton runs first, so the up and down opacity matches the new index before the host
    ''' hears of the change.
    ''' </summary>
    Private Sub LstContactDetail_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstContactDetail.SelectionChanged
        statusButton()
        Dim Selected As Integer
        Selected = Me.GetSelectedRows
        Dim ContactDetailID As Guid
        ContactDetailID = SelectValue
        RaiseEvent SelectionChanged(ContactDetailID)
    End Sub

    ''' <summary>
    ''' Leaves fixed margins; for example, a 500 by 400 size gives a list 465 wide and 340 high.
    ''' </summary>
    Public Sub setHeigtWidth(height As Integer, width As Integer)
        Me.LstContactDetail.Width = width - 35
        Me.LstContactDetail.Height = height - 60
    End Sub

    ''' <summary>
    ''' Inside the getter, the property name acts as the return variable, so this adds up every
    ''' column header's Width from zero each time it is read; the setter's field is not read here.
    ''' Each header must be a GridViewColumnHeader.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get
            Dim column As System.Windows.Controls.GridViewColumn
            Dim ListGridView As GridView = Me.LstContactDetail.View
            Dim Item As System.Windows.Controls.GridViewColumnHeader

            For Each column In ListGridView.Columns
                Item = column.Header

                IdealWidth += Item.Width

            Next
            Return IdealWidth

        End Get
        Set(ByVal Value As Integer)
            _IdealWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Adds about 13.89 for each column plus one. Four columns with headers totalling 400 give 400
    ''' + 5 × 13.89 ≈ 469; three columns of 60 give about 236, and any result under 300 becomes 350.
    ''' </summary>
    Public Function GetIdealWidth() As Integer

        Dim Width As Integer
        Dim ListGridView As GridView = Me.LstContactDetail.View
        Width = IdealWidth + ((ListGridView.Columns.Count + 1) * 13.88888889)
        If Width < 300 Then Width = 350
        Return Width
    End Function

    ''' <summary>
    ''' A double-click edits the selected row, or raises Click_Update when Redirect is set.
    ''' </summary>
    Private Sub LstContactDetail_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles LstContactDetail.MouseDoubleClick

        Me.UpdateRecord()
    End Sub

    Private Sub GridContactDetail_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
    End Sub

#Region "Query"
    Public Sub DoitSql() Handles ColActionFields.SearchClick
        Me.searchSQl()
    End Sub

    ''' <summary>
    ''' Runs the SQL that ColActionFields builds from the current criteria; the result keeps its own
    ''' sort, and the up and down state is left as it was.
    ''' </summary>
    Public Sub searchSQl()
        Try
            ' The view is replaced by the query result. On an exception the error message is shown
            ' and the previous view stays bound.
            Me.DvwContactDetail = Me.ContactDetail.GetListContactDetail(Me.ColActionFields.SQL)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds empty search fields in GrdSelection and then updates the search button for the
    ''' selected query.
    ''' </summary>
    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        Me.SearchInit()
        statusSearchButton()
       
    End Sub

    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, Me.NameSelection)
        IsLoadingQueries = False

    End Sub

    ''' <summary>
    ''' Ignored before the control is loaded or while OpenQueries refills the list. Index 0 clears
    ''' the criteria and reloads the full filtered list; any other entry loads its saved criteria
    ''' and runs the query.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged


        If Not Me.IsLoaded Or (IsLoadingQueries = True) Then Exit Sub

        statusSearchButton()

        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            Me.ContactDetail.ResetList()
            Me.ContactDetail.DvwContactDetail.RowFilter = Filter
            Me.BindData()
            Exit Sub
        End If
        ' The field definitions must exist before ClsQueryManiputation.Open fills them with the
        ' saved criteria.
        Me.SearchInit()
        Dim QueryItem As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.Open(QueryItem.Name, Me.NameSelection, Me.ColActionFields)
        Me.searchSQl()


    End Sub

    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' Setting index 0 runs the index-0 branch of CmbQueries_SelectionChanged once the control
        ' is loaded.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If Me.CmbQueries.SelectedIndex = 0 Then
            Me.ContactDetail.ResetList()
            Me.ContactDetail.DvwContactDetail.RowFilter = Filter
            Me.BindData()
        End If
        Me.CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
    End Sub
    ''' <summary>
    ''' Clears earlier criteria and defines the searchable fields, then assigns them to
    ''' ColActionFields, adds the criteria and builds the input controls in GrdSelection, in that
    ''' order.
    ''' </summary>
    Public Sub SearchInit()
        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()
        Dim _ColFieldsSearch As New ClsFieldsSearchCollection
        Dim Search As CommonLib.ClsFieldsSearch
        Dim Clslink As Crm.ClsContactLinkType

        Dim ArrayField As ArrayList

        Search = New ClsFieldsSearch
        Search.Name = "Name"
        Search.Caption = "Name"
        Search.TypeField = CommonLib.ETypeField.FString
        _ColFieldsSearch.Add(Search)


        Search = New ClsFieldsSearch
        Search.Name = "DetailUrl"
        Search.Caption = "Url"
        Search.TypeField = CommonLib.ETypeField.FString
        _ColFieldsSearch.Add(Search)

        ArrayField = New ArrayList
        Dim Link As ClsTextID

        Clslink = New Crm.ClsContactLinkType
        ' Link types with a null LinkType are skipped; each option shows LinkType and carries
        ' ContactLinkTypeID as a string.
        For Cont = 0 To Clslink.DvwContactLinkType.Count - 1
            If Not IsDBNull(Clslink.DvwContactLinkType(Cont)("LinkType")) Then
                Link = New ClsTextID
                Link.text = Clslink.DvwContactLinkType(Cont)("LinkType")
                Link.ID = Clslink.DvwContactLinkType(Cont)("ContactLinkTypeID").ToString
                ArrayField.Add(Link)

            End If
        Next
        Search = New ClsFieldsSearch
        Search.Name = "ContactDetail.DetailType"
        Search.Caption = "Type "
        Search.TypeField = CommonLib.ETypeField.FComboBox
        Search.CmbValueList = ArrayField

        _ColFieldsSearch.Add(Search)
        Search = New ClsFieldsSearch
        Search.Name = "GroupName"
        Search.Caption = "Group Name"
        Search.TypeField = CommonLib.ETypeField.FString

        _ColFieldsSearch.Add(Search)

        Search = New ClsFieldsSearch
        Search.Name = "ImageUrl"
        Search.Caption = "Image Block"
        Search.TypeField = CommonLib.ETypeField.FString
        _ColFieldsSearch.Add(Search)

        Search = New ClsFieldsSearch
        Search.Name = "ExcludeCloudWebsite"
        Search.Caption = "Exclude Cloud Website"
        Search.TypeField = CommonLib.ETypeField.FBoolean
        _ColFieldsSearch.Add(Search)

        Search = New ClsFieldsSearch
        Search.Name = "CloudNewWindow"
        Search.Caption = "Link Cloud Website New Window"
        Search.TypeField = CommonLib.ETypeField.FBoolean
        _ColFieldsSearch.Add(Search)


        ColActionFields.AllFields = _ColFieldsSearch
        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(GrdSelection)
    End Sub

    ''' <summary>
    ''' Declared WithEvents so that its search, hide and view save/delete events reach the handlers
    ''' in this control.
    ''' </summary>
    Private WithEvents ColActionFields As New CommonLib.ClsFieldsSearchActionCollection

    ''' <summary>
    ''' Overwrites the saved query selected in CmbQueries with the current criteria.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick

        Dim QueryItem As UserControls.QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.save(QueryItem.Name, Me.NameSelection, Me.ColActionFields)
    End Sub
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim NameQuery As String
        ' InputBox returns an empty string on cancel, so nothing is saved; after a save the combo
        ' is reloaded so the new query appears.
        NameQuery = InputBox("Name for Query", "Save")
        If NameQuery <> "" Then
            ClsQueryManiputation.save(NameQuery, Me.NameSelection, Me.ColActionFields)
            Me.OpenQueries()
        End If

    End Sub
    ''' <summary>
    ''' Deletes the selected saved query, clears the criteria panel and reloads the combo.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick

        Dim QueryItem As UserControls.QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.DeleteQuery(QueryItem, Me.NameSelection)
        GrdSelection.Children.Clear()
        Me.OpenQueries()

    End Sub


#End Region

    Private Sub BtnDown_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
        CommandDown()
    End Sub

    Private Sub BtnUp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click
        CommandUp()
    End Sub

    ''' <summary>
    ''' Swaps Sequence between the selected row and the row above it. If A has 10 and the selected B
    ''' has 20, B gets 10 and A gets 20. If both have 5, B gets 4 and A keeps 5, so the order still
    ''' changes. Nothing happens on the first row, and any exception, such as no selection, is
    ''' swallowed.
    ''' </summary>
    Sub CommandUp()
        Try
            Dim RvSelected As DataRowView
            Dim Selected As Integer
            RvSelected = Me.LstContactDetail.SelectedItem()
            Selected = LstContactDetail.SelectedIndex()
            Refresh.Refresh_ContactDetail = True
            Dim idCurrent, idPrevious As Guid

            Dim Cont As Integer = 0
            For Cont = 0 To Me.DvwContactDetail.Count - 1
                If Me.DvwContactDetail(Cont)("ContactDetailID") = RvSelected("ContactDetailID") AndAlso Cont <> 0 Then

                    Dim Value, PreviousValue As Long

                    Value = Me.DvwContactDetail(Cont)("Sequence")
                    PreviousValue = Me.DvwContactDetail(Cont - 1)("Sequence")
                    If Value = PreviousValue Then
                        PreviousValue = PreviousValue - 1
                    End If
                    idCurrent = Me.DvwContactDetail(Cont)("ContactDetailID")
                    idPrevious = Me.DvwContactDetail(Cont - 1)("ContactDetailID")
                    ' One new instance fetches and updates each of the two rows in turn; the bound
                    ' list is then reloaded to show the new order.
                    Dim ClscategoryProductLink As New Crm.ClsContactDetail
                    ClscategoryProductLink.Fetch(idCurrent)
                    ClscategoryProductLink.Sequence = PreviousValue
                    ClscategoryProductLink.Update()
                    ClscategoryProductLink.Fetch(idPrevious)
                    ClscategoryProductLink.Sequence = Value

                    ClscategoryProductLink.Update()

                    Me.ContactDetail.ResetList()

                    Me.ContactDetail.DvwContactDetail.RowFilter = Me.Filter

                    Me.BindData()
                    ' Selected - 1 follows the moved row to its new position.
                    Me.SelectRow(Selected - 1)

                    Exit For

                End If

            Next
            statusButton()

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The mirror of CommandUp, swapping with the row below. If the selected A has 10 and B has 20,
    ''' A gets 20 and B gets 10. If both have 7, A gets 8 and B keeps 7. Nothing happens on the last
    ''' row.
    ''' </summary>
    Sub CommandDown()
        Try
            Dim RvSelected As DataRowView
            Dim Selected As Integer
            RvSelected = Me.LstContactDetail.SelectedItem()
            Selected = LstContactDetail.SelectedIndex()
            Refresh.Refresh_ContactDetail = True
            Dim idCurrent, idNext As Guid

            Dim Cont As Integer = 0
            For Cont = 0 To Me.DvwContactDetail.Count - 1
                If Me.DvwContactDetail(Cont)("ContactDetailID") = RvSelected("ContactDetailID") AndAlso Cont <> Me.DvwContactDetail.Count - 1 Then

                    Dim Value, NextValue As Long

                    Value = Me.DvwContactDetail(Cont)("Sequence")
                    NextValue = Me.DvwContactDetail(Cont + 1)("Sequence")
                    If Value = NextValue Then
                        NextValue = NextValue + 1
                    End If
                    idCurrent = Me.DvwContactDetail(Cont)("ContactDetailID")
                    idNext = Me.DvwContactDetail(Cont + 1)("ContactDetailID")
                    Dim ClscategoryProductLink As New Crm.ClsContactDetail
                    ClscategoryProductLink.Fetch(idCurrent)
                    ClscategoryProductLink.Sequence = NextValue
                    ClscategoryProductLink.Update()
                    ClscategoryProductLink.Fetch(idNext)
                    ClscategoryProductLink.Sequence = Value

                    ClscategoryProductLink.Update()

                    Me.ContactDetail.ResetList()

                    Me.ContactDetail.DvwContactDetail.RowFilter = Me.Filter

                    Me.BindData()
                    Me.SelectRow(Selected + 1)

                    Exit For

                End If

            Next
            statusButton()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Changes only opacity, never IsEnabled. Down is dimmed at the last index and Up at index 0;
    ''' with an empty list, an index of -1 equals a count of 0 minus 1, so Down is dimmed.
    ''' </summary>
    Public Sub statusButton()

        If LstContactDetail.SelectedIndex = LstContactDetail.Items.Count - 1 Then
            BtnDown.Opacity = 0.5
        Else
            BtnDown.Opacity = 1
        End If
        If LstContactDetail.SelectedIndex = 0 Then
            BtnUp.Opacity = 0.5
        Else
            BtnUp.Opacity = 1
        End If

    End Sub

    ''' <summary>
    ''' Collapses only BtnNew; edit, delete and reorder stay available.
    ''' </summary>
    Public Sub HideButton()
        BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub

End Class
