' A WPF user control that lists multiple-search records from a ClsMultipleSearch DataView, sorts
' them by column header, and adds, updates or deletes them through a ScrMultipleSearchDetail
' dialog. It also runs criteria searches built by ColActionFields, manages saved queries in
' CmbQueries, and exports records. The constructor loads saved queries. ConnectionString must then
' be set before initCtrl creates the data object, binds the view and selects the first row. After
' each successful add, update or delete, the list is reset, the stored Filter is reapplied as
' RowFilter and the view is rebound. When Redirect is True, these actions raise events for the
' host instead.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports NorviTia
Imports Crm

Public Class GridMultipleSearch

    Event SelectionChanged(ByVal MultipeSearchID As Guid)
    Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Event Click_AddNew()
    Event Click_Delete(ByVal RvSelected As System.Data.DataRowView)
    Event Click_Update(ByVal RvSelected As System.Data.DataRowView)
    ''' <summary>
    ''' When True, the New button, UpdateRecord and DeleteRecord only raise Click_AddNew,
    ''' Click_Update or Click_Delete, and the host does the work.
    ''' </summary>
    Public Redirect As Boolean
    Event AddNew(ByVal MultipeSearchID As Guid)


    ''' <summary>
    ''' Remembered between header clicks so that a second click on the same column reverses the
    ''' sort.
    ''' </summary>
    Dim CurrentSortField As String
    Dim CurrentSortDirection As String


    ''' <summary>
    ''' Passed to the detail dialog on add. A GroupID entry is supplied there when this table has
    ''' none.
    ''' </summary>
    Public DefaulValues As New Collections.Hashtable

    ''' <summary>
    ''' Key under which ClsQueryManiputation saves and loads this screen's queries.
    ''' </summary>
    Dim NameSelection = "MultipleSearch Screen"

    ''' <summary>
    ''' Replaces any existing ClsMultipleSearch with a new one using the current ConnectionString,
    ''' so the property must be set first. The first row is selected only when the view is not
    ''' empty.
    ''' </summary>
    Public Sub initCtrl()
        MultipleSearch = New ClsMultipleSearch
        MultipleSearch.ConnectionStringDatabase = ConnectionString
        BindData()
        SelectFirstRow()

    End Sub
    ''' <summary>
    ''' True while OpenQueries refills CmbQueries, so the combo's SelectionChanged events raised by
    ''' the refill are ignored.
    ''' </summary>
    Dim IsLoadingQueries As Boolean

    Dim _ConnectionString As String
    Public Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property


    ''' <summary>
    ''' Loads the saved queries and sets the search button state, as the parameterless constructor
    ''' does.
    ''' </summary>
    Public Sub New(ConnectionString As String)
        InitializeComponent()
        ' Only stores the string. MultipleSearch is still created by initCtrl.
        _ConnectionString = ConnectionString
        ' statusSearchButton reads the combo's selected QueryItem, so the queries are loaded
        ' first.
        OpenQueries()
        statusSearchButton()
        ' Insert code required on object creation below this point.
    End Sub

    Dim _UniqueIdentifier As String = ""
    ''' <summary>
    ''' No use
    ''' </summary>
    Public Property UniqueIdentifier As String

        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As String)
            _UniqueIdentifier = value
        End Set
    End Property

    ''' <summary>
    ''' The header's Tag holds the column name used in DataView.Sort. Clicking Name gives "Name
    ''' ASC", clicking it again gives "Name DESC", a third click gives ASC again, and clicking any
    ''' other column starts at ASC.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim oGridViewColumnHeader As GridViewColumnHeader = e.OriginalSource
        Dim sortDirection As String
        Dim sortField As String = ""

        sortField = CType(oGridViewColumnHeader.Tag, String)

        If sortField = CurrentSortField And CurrentSortDirection = "ASC" Then
            sortDirection = "DESC"
        Else
            sortDirection = "ASC"
        End If

        CurrentSortDirection = sortDirection
        CurrentSortField = sortField

        ' Sorting the bound view reorders the list without rebinding.
        DvwMultipleSearch.Sort = sortField & " " & sortDirection
    End Sub

    Dim _IsRowSelected As Boolean
    ''' <summary>
    ''' The getter ignores any stored value and recomputes it from SelectedIndex, so a value set
    ''' here lasts only until the next read.
    ''' </summary>
    Public Property IsRowSelected As Boolean

        Get
            If LstMultipleSearch.SelectedIndex = -1 Then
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

    Dim _SelectValue As Guid

    ''' <summary>
    ''' The MultipeSearchID of the selected row; with no row selected, the last ID read or set.
    ''' </summary>
    Public Property SelectValue As Guid

        Get
            Dim rvr As DataRowView = LstMultipleSearch.SelectedItem
            If Not rvr Is Nothing Then
                _SelectValue = CType(rvr.Item("MultipeSearchID"), Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal value As Guid)
            _SelectValue = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the list's SelectedIndex (-1 with no selection) as an Object. The setter does
    ''' nothing.
    ''' </summary>
    Public Property GetSelectedRows As Object

        Get
            Return LstMultipleSearch.SelectedIndex()
        End Get
        Set(ByVal sel As Object)

        End Set
    End Property

    ''' <summary>
    ''' Returns False and leaves the selection unchanged when the view has no rows.
    ''' </summary>
    Public Function SelectFirstRow() As Boolean

        If Me.DvwMultipleSearch.Count > 0 Then
            Me.SelectRow(0)
            Return True
        End If
        Return False

    End Function

    Public Sub SelectRow(ByVal Row As Integer)

        ' The selection is set first because the scroll target is read back from SelectedItem.
        LstMultipleSearch.SelectedIndex() = Row
        Dim rvr As DataRowView = LstMultipleSearch.SelectedItem
        LstMultipleSearch.ScrollIntoView(rvr)

    End Sub

    Public Sub New()
        InitializeComponent()
        OpenQueries()
        statusSearchButton()
    End Sub

    Public Sub statusSearchButton()

        ' Passes the selected query's Editable flag to ColActionFields, which sets the search
        ' button state from it.
        Dim item As QueryItem = CmbQueries.SelectedItem
        ColActionFields.statusSearchButton(item.Editable)
    End Sub


#Region "Bind"
    Dim _DvwMultipleSearch As DataView

    ''' <summary>
    ''' Every view replacement goes through this setter, which also sets the list's DataContext so
    ''' the list shows the new view.
    ''' </summary>
    Public Property DvwMultipleSearch As DataView

        Get
            Return (_DvwMultipleSearch)
        End Get
        Set(ByVal value As DataView)
            _DvwMultipleSearch = value
            Me.LstMultipleSearch.DataContext = _DvwMultipleSearch
        End Set
    End Property

    Dim _MultipleSearch As ClsMultipleSearch

    Public Property MultipleSearch As ClsMultipleSearch

        Get
            Return (_MultipleSearch)
        End Get
        Set(ByVal value As ClsMultipleSearch)
            _MultipleSearch = value
        End Set
    End Property

    Public Function BindData() As Boolean
        Me.DvwMultipleSearch = MultipleSearch.DvwMultipleSearch
    End Function

    ''' <summary>
    ''' Stores the filter so that later reloads after add, update, delete or query reset reapply it.
    ''' </summary>
    Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        Me.MultipleSearch.DvwMultipleSearch.RowFilter = Filter
        Me.DvwMultipleSearch = MultipleSearch.DvwMultipleSearch


    End Function

#End Region

#Region "Add Record"
    ''' <summary>
    ''' The dialog sets its Tag to "OK" when the record was saved. Only then is the list reloaded
    ''' with the stored Filter, the last row selected and AddNew raised with the new record's ID.
    ''' </summary>
    Sub AddNewRecord()
        Dim Detail As New ScrMultipleSearchDetail

        Detail.MultipleSearch = MultipleSearch
        Detail.DefaulValues = DefaulValues
        ' Without a caller-supplied group, the default ID from ClsGroups is used. Remove runs
        ' before Add so that Hashtable.Add cannot fail on an existing key.
        If Not DefaulValues.ContainsKey("GroupID") Then
            Dim grup As New ClsGroups
            Detail.DefaulValues.Remove("GroupID")
            Detail.DefaulValues.Add("GroupID", grup.GetDefaultID)
        End If
        Detail.StatusAddNew()
        Detail.Owner = Window.GetWindow(Me)
        Detail.ShowDialog()

        If Detail.Tag = "OK" Then

            MultipleSearch.ResetList()
            MultipleSearch.DvwMultipleSearch.RowFilter = Filter
            Me.BindData()
            Me.SelectRow(MultipleSearch.DvwMultipleSearch.Count - 1)
            RaiseEvent AddNew(Detail.MultipeSearchID)
        End If
    End Sub

    Private Sub NewClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click

        If Redirect Then
            RaiseEvent Click_AddNew()
        Else
            Me.AddNewRecord()
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Linear scan that selects the first row with a matching ID. If no row matches, the selection
    ''' is left as it was.
    ''' </summary>
    Public Sub SelectRowByID(ByVal MultipeSearchID As Guid)
        For Row As Integer = 0 To Me.DvwMultipleSearch.Count - 1

            If CType(Me.DvwMultipleSearch.Item(Row).Item("MultipeSearchID"), Guid) = MultipeSearchID Then
                LstMultipleSearch.SelectedItem = Me.DvwMultipleSearch.Item(Row)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' sender is a row's icon Image whose Tag holds that row's ID. Clicking the icon may not select
    ''' its row, so the row is selected here before the action runs. Any exception, such as a failed
    ''' cast, is swallowed and the selection is left unchanged.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)


        Try

            Dim img As Image = sender

            Dim rvr As DataRowView = LstMultipleSearch.SelectedItem
            If rvr Is Nothing Then
                SelectRowByID(CType(img.Tag, Guid))
                Exit Sub
            End If


            ' Reselects only when the icon belongs to a different row than the current selection.
            If ClsGuid.ToGuid(CType(rvr.Item("MultipeSearchID"), Guid)) <> ClsGuid.ToGuid(CType(img.Tag, Guid)) Then
                SelectRowByID(CType(img.Tag, Guid))
            End If
        Catch
        End Try
    End Sub

    Public Sub UpdateRecordIcon(sender As Object, e As MouseButtonEventArgs)
        SelectRecordPicture(sender)
        UpdateRecord()


    End Sub

    Public Sub DeleteRecordIcon(sender As Object, e As MouseButtonEventArgs)
        SelectRecordPicture(sender)
        DeleteRecord()


    End Sub


    Dim _FilerValue As Integer

    Public Property FilterValue As Integer

        Get
            Return _FilerValue
        End Get
        Set(ByVal value As Integer)
            _FilerValue = value
        End Set
    End Property
    ''' <summary>
    ''' Row filter reapplied to MultipleSearch's view after each reset, so a reload keeps the host's
    ''' filtering.
    ''' </summary>
    Dim _Filter As String

    Public Property Filter As String

        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property

#Region "Update Record"
    ''' <summary>
    ''' With Redirect set, the selected row is passed on as it is, including Nothing when no row is
    ''' selected. Otherwise a selection is required.
    ''' </summary>
    Sub UpdateRecord()

        If Redirect Then
            Dim rvSelected As DataRowView = LstMultipleSearch.SelectedItem
            RaiseEvent Click_Update(rvSelected)
            Exit Sub
        End If

        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If

        Dim intSelect As Integer = Me.GetSelectedRows
        Dim UId As Guid = Me.SelectValue
        Dim Detail As New ScrMultipleSearchDetail

        Detail.MultipleSearch = MultipleSearch
        Detail.StatusUpdate(UId)
        Detail.Owner = Window.GetWindow(Me)
        Detail.ShowDialog()

        If Detail.Tag = "OK" Then
            MultipleSearch.ResetList()
            MultipleSearch.DvwMultipleSearch.RowFilter = Filter
            Me.BindData()
        End If
        Me.SelectRow(intSelect)

    End Sub

#End Region

#Region "Delete Record"
    ''' <summary>
    ''' Fetch loads the record so that its Name can appear in the confirmation. After a successful
    ''' Delete, SaveAll persists the change and the list is reloaded with the stored Filter.
    ''' Delete's ErrorMessage is shown when it fails.
    ''' </summary>
    Sub DeleteRecord()

        Dim UId As Guid
        Dim RvSelected As DataRowView

        If Redirect Then
            RvSelected = LstMultipleSearch.SelectedItem
            RaiseEvent Click_Delete(RvSelected)
            Exit Sub
        End If

        UId = Me.SelectValue
        Me.MultipleSearch.Fetch(UId)

        If APControls.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & MultipleSearch.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then

            Dim row As Integer = Me.LstMultipleSearch.SelectedIndex
            If Not Me.MultipleSearch.Delete() Then
                MsgBox(Me.MultipleSearch.ErrorMessage)
            Else
                Me.MultipleSearch.SaveAll()
                ' Marks multiple-search data as changed through the shared Refresh flag.
                Refresh.Refresh_MultipleSearch = True
                Me.MultipleSearch.ResetList()
                Me.MultipleSearch.DvwMultipleSearch.RowFilter = Filter
                Me.BindData()

                If MultipleSearch.DvwMultipleSearch.Count > 0 Then


                    ' Deleting index 3 selects index 2. Deleting index 1 or 0 selects index 0. If
                    ' the reloaded view is empty, nothing is selected.
                    If row - 1 > 0 Then
                        SelectRow(row - 1)
                    Else
                        SelectRow(0)
                    End If

                End If
            End If

        End If

    End Sub
#End Region

#Region "LstMultipleSearch_SelectionChanged"
    Private Sub LstMultipleSearch_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstMultipleSearch.SelectionChanged

        ' With no selection, SelectValue returns the last ID it read or was given, so that ID is
        ' what gets raised.
        Dim sel As Integer = Me.GetSelectedRows
        Dim UId As Guid = Me.SelectValue


        RaiseEvent SelectionChanged(UId)

    End Sub

#End Region


    ''' <summary>
    ''' Leaves a margin of 35 for width and 60 for height around the list.
    ''' </summary>
    Public Sub setHeigtWidth(height As Integer, width As Integer)
        LstMultipleSearch.Width = width - 35
        LstMultipleSearch.Height = height - 60
    End Sub

    Dim _IdealWidth As Integer
    Public Property IdealWidth As Integer

        Get
            ' Inside the getter, IdealWidth acts as the return variable. It starts at 0 and sums
            ' the header widths, and the stored _IdealWidth is never read. Each column header must
            ' be a GridViewColumnHeader.
            Dim gv As GridView = LstMultipleSearch.View
            Dim gvh As GridViewColumnHeader
            For Each cols As GridViewColumn In gv.Columns
                gvh = cols.Header
                IdealWidth += gvh.Width
            Next

            Return IdealWidth
        End Get

        Set(ByVal value As Integer)
            _IdealWidth = value
        End Set
    End Property


    Public Function GetIdealWidth() As Integer

        Dim Ideal As Integer
        Dim gv As GridView = LstMultipleSearch.View
        ' Adds about 13.89 per column plus one. For example, three headers 100 wide give 300 + 4 ×
        ' 13.89 = 355.56, stored as 356. Four headers 50 wide give 269, which is below 300 and
        ' becomes 350, so results from 300 to 349 are kept as they are.
        Ideal = IdealWidth + ((gv.Columns.Count + 1) * 13.88888889)

        If Ideal < 300 Then
            Ideal = 350
        End If
        Return Ideal

    End Function

#Region "MouseDoubleClick"
    ''' <summary>
    ''' Double-clicking a row behaves like the update action, including Redirect handling.
    ''' </summary>
    Private Sub LstMultipleSearch_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstMultipleSearch.MouseDoubleClick
        UpdateRecord()
    End Sub

#End Region

    Private Sub GridMultipleSearch_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub

    'Search
    Public Sub DoitSql() Handles ColActionFields.SearchClick
        Me.searchSQl()
    End Sub

    ''' <summary>
    ''' If the query fails, the error message is shown and the current view is kept.
    ''' </summary>
    Sub searchSQl()

        Try
            ' The SQL comes from the criteria in ColActionFields. The resulting view replaces the
            ' current one, and the stored Filter is not applied to it.
            Me.DvwMultipleSearch = MultipleSearch.GetListMultipleSearch(ColActionFields.SQL)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click

        ' Rebuilds an empty criteria screen.
        SearchInit()
        statusSearchButton()
    End Sub

    Sub OpenQueries()
        IsLoadingQueries = True

        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)

        IsLoadingQueries = False

    End Sub

    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged

        ' Skips events raised before the control is loaded or while OpenQueries refills the combo.
        If Not IsLoaded Or IsLoadingQueries Then
            Exit Sub
        End If
        statusSearchButton()
        ' Index 0 clears the criteria screen and shows the full list with the stored Filter. Any
        ' other entry rebuilds the fields, loads the saved query into ColActionFields and runs it.
        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            MultipleSearch.ResetList()
            MultipleSearch.DvwMultipleSearch.RowFilter = Filter
            BindData()
            Exit Sub
        End If
        SearchInit()

        Dim item As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.Open(item.Name, NameSelection, ColActionFields)
        searchSQl()


    End Sub

    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If CmbQueries.SelectedIndex = 0 Then
            MultipleSearch.ResetList()
            MultipleSearch.DvwMultipleSearch.RowFilter = Filter
            BindData()
        End If
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Clears the previous criteria, then defines six search fields whose Name values are passed to
    ''' ColActionFields as the fields to search on. The Group combo is built from ClsGroups, and
    ''' groups with a null GroupName are skipped.
    ''' </summary>
    Public Sub SearchInit()
        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()
        Dim Fields As New CommonLib.ClsFieldsSearchCollection
        Dim field As New CommonLib.ClsFieldsSearch

        'TextBox
        field.Name = "Name"
        field.Caption = "Name"
        field.TypeField = CommonLib.ETypeField.TextBox
        Fields.Add(field)


        'ComboBox

        Dim groups As New ArrayList

        Dim Grou As New ClsGroups
        For i = 0 To Grou.DvwGroups.Count - 1
            If Not IsDBNull(Grou.DvwGroups.Item(i).Item("GroupName")) Then
                Dim item As New CommonLib.ClsTextID
                item.text = CType(Grou.DvwGroups.Item(i).Item("GroupName"), String)
                item.ID = Grou.DvwGroups.Item(i).Item("GroupID").ToString
                groups.Add(item)
            End If
        Next

        field = New CommonLib.ClsFieldsSearch
        field.Name = "MultipleSearch.GroupID"
        field.Caption = "Group"
        field.TypeField = CommonLib.ETypeField.ComboBoxItem
        field.CmbValueList = groups
        Fields.Add(field)

        'CheckBox
        field = New CommonLib.ClsFieldsSearch
        field.Name = "NeverClose"
        field.Caption = "Never close this tab"
        field.TypeField = CommonLib.ETypeField.CheckBox
        Fields.Add(field)

        field = New CommonLib.ClsFieldsSearch
        field.Name = "RemoveTabs"
        field.Caption = "Remove Tabs Before Open"
        field.TypeField = CommonLib.ETypeField.CheckBox
        Fields.Add(field)

        field = New CommonLib.ClsFieldsSearch
        field.Name = "ImageBlock"
        field.Caption = "Image Block"
        field.TypeField = CommonLib.ETypeField.TextBox
        Fields.Add(field)


        'CheckBox
        field = New CommonLib.ClsFieldsSearch
        field.Name = "Hidden"
        field.Caption = "Hidden"
        field.TypeField = CommonLib.ETypeField.CheckBox
        Fields.Add(field)

        ' The fields are assigned before AddCriteria, and BuildScreen then draws the criteria into
        ' GrdSelection.
        ColActionFields.AllFields = Fields
        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(GrdSelection)
    End Sub

    ''' <summary>
    ''' Raises the search, hide, save, save-as and delete-query events handled in this class.
    ''' </summary>
    WithEvents ColActionFields As New CommonLib.ClsFieldsSearchActionCollection

    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick

        Dim item As QueryItem = CmbQueries.SelectedItem
        ' Overwrites the currently selected query with the current criteria.
        ClsQueryManiputation.save(item.Name, NameSelection, ColActionFields)

    End Sub

    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick

        Dim sName As String = InputBox("Name for Query", "Save")

        ' An empty name, which InputBox also returns on Cancel, saves nothing. After a save, the
        ' combo is reloaded so that the new query appears.
        If sName <> "" Then
            ClsQueryManiputation.save(sName, NameSelection, ColActionFields)
            OpenQueries()
        End If

    End Sub

    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick

        Dim item As QueryItem = CmbQueries.SelectedItem
        ' After deleting the selected query, the criteria screen is cleared and the query list is
        ' reloaded.
        ClsQueryManiputation.DeleteQuery(item, NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()

    End Sub

#Region "Export"
    Private Sub BtnExport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExport.Click

        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        ' Exports only the current record.
        Dim UId As Guid = Me.SelectValue
        Dim bus As New ExportBuisiness
        bus.ExportMultipleSearch(UId, True)


    End Sub

    Private Sub BtnExportDatabase_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExportDatabase.Click

        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If

        Dim UId As New List(Of Guid)
        ' The user chooses a target connection, and an empty result skips the export. All selected
        ' rows are copied from the database in options.Database to the chosen one.
        Dim StrConnectionstring As String = Connection.SelectConnection

        If StrConnectionstring <> "" Then
            Dim rv As DataRowView
            Dim i As Integer

            For i = 0 To Me.LstMultipleSearch.SelectedItems.Count - 1
                rv = Me.LstMultipleSearch.SelectedItems.Item(i)

                If Not rv Is Nothing Then
                    UId.Add(CType(rv.Item("MultipeSearchID"), Guid))
                End If

            Next

            Dim bus As New ExportBuisinessDataBase

            bus.ExportMultipleSearch(UId, ClsGlobal.ToConnectionstring(options.Database), StrConnectionstring)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Hides the New button.
    ''' </summary>
    Public Sub HideButton()
        BtnNew.Visibility = Windows.Visibility.Collapsed

    End Sub

End Class
