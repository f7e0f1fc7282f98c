' A WPF user control that lists search records from a ClsSearch data view and lets the user sort
' them by clicking column headers. Records are added, edited and deleted either by the control
' itself through a modal ScrSearchDetail dialog or, when Redirect is set, by raising events for
' the host to handle. Saved queries are loaded into CmbQueries through ClsQueryManiputation.
' Choosing a query builds criteria fields in GrdSelection through ColActionFields and runs the SQL
' they produce. ConnectionString must be set and initCtrl called before the list holds any data.
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.Data
Imports Microsoft.VisualBasic
Imports Telrirex.Common
Imports TELRIREX
Imports Crm
Imports System.Collections.Generic
Imports APControls
Imports Microsoft.Windows.Controls
Imports Settings.Settings
Imports Settings
Imports System.Speech
Imports Interfaces.Interfaces
Imports System.Net.Mail
Imports RsFeedReaderLight
Imports CommonLib


Partial Public Class GridSearch
#Region "Properties"

    ''' <summary>
    ''' Raised from LstSearch_SelectionChanged with the value of SelectValue, so with no row
    ''' selected it carries the last cached SearchID.
    ''' </summary>
    Public Delegate Sub SelectionChangedEventHandler(ByVal SearchID As Guid)
    Event SelectionChanged As SelectionChangedEventHandler
    Public Delegate Sub NavigateClickEventHandler(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)

    Event NavigateClick As NavigateClickEventHandler


    ''' <summary>
    ''' Raised by NewClick instead of opening the detail dialog when Redirect is True.
    ''' </summary>
    Public Delegate Sub Click_AddNewEventHandler()
    Event Click_AddNew As Click_AddNewEventHandler


    ''' <summary>
    ''' Carries the selected row, which is Nothing when no row is selected.
    ''' </summary>
    Public Delegate Sub Click_DeleteEventHandler(ByVal RvSelected As DataRowView)
    Event Click_Delete As Click_DeleteEventHandler


    Public Delegate Sub Click_UpdateEventHandler(ByVal RvSelected As DataRowView)
    Event Click_Update As Click_UpdateEventHandler

    ''' <summary>
    ''' When True, new, update and delete only raise Click_AddNew, Click_Update or Click_Delete.
    ''' When False, the control edits or deletes the record itself.
    ''' </summary>
    Public Redirect As Boolean

    ''' <summary>
    ''' Raised after the add dialog closes with OK, carrying the new record's SearchID.
    ''' </summary>
    Public Delegate Sub AddNewEventHandler(ByVal SearchID As Guid)
    Event AddNew As AddNewEventHandler


    ''' <summary>
    ''' Hold the last clicked header and its direction, so a second click on the same header
    ''' reverses the order.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String

    ''' <summary>
    ''' Handed to the detail dialog in AddNewRecord.
    ''' </summary>
    Public DefaulValues As New Hashtable
#End Region

#Region "Init"
    ''' <summary>
    ''' Key passed to every ClsQueryManiputation call, which scopes the saved queries this control
    ''' lists and stores.
    ''' </summary>
    Dim NameSelection As Object = "Search Screen"
    ''' <summary>
    ''' True while CmbQueries is being refilled, so CmbQueries_SelectionChanged ignores the
    ''' selection changes the refill causes.
    ''' </summary>
    Dim IsLoadingQueries As Boolean
    ''' <summary>
    ''' Creates a fresh ClsSearch on the current ConnectionString, then binds and selects the first
    ''' row. Set ConnectionString before calling this.
    ''' </summary>
    Public Sub initCtrl()
        Me.Search = New Crm.ClsSearch
        Me.Search.ConnectionStringDatabase = ConnectionString
        Me.BindData()
        Me.SelectFirstRow()
    End Sub
    Private _ConnectionString As String
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property
    Sub New(ByVal ConnectionString As String)


        ' This call is required by the designer.
        Me.InitializeComponent()

        ' This stores the connection string and loads the saved queries. initCtrl still has to
        ' be called to load data.
        Me._ConnectionString = ConnectionString
        OpenQueries()
        statusSearchButton()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private _UniqueIdentifier As String = ""

    Public Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier

        End Get
        Set(ByVal value As String)
            _UniqueIdentifier = value

        End Set
    End Property


    ''' <summary>
    ''' Example: clicking the header tagged Name gives "Name ASC", clicking it again gives "Name
    ''' DESC", and a third click gives "Name ASC". Clicking a different header always starts at ASC.
    ''' The header Tag must hold a column name of the view.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim headerClicked As GridViewColumnHeader = _
                CType(e.OriginalSource, GridViewColumnHeader)

        Dim header As String
        Dim direction As String = ""
        header = CStr(headerClicked.Tag)
        If header = CurrentSortField And CurrentSortDirection = "ASC" Then
            direction = "DESC"
        Else
            direction = "ASC"
        End If

        CurrentSortDirection = direction
        CurrentSortField = header
        Me.DvwSearch.Sort = header + " " + direction


    End Sub

#End Region

#Region "Select Row"
    Private _IsRowSelected As Boolean
    ''' <summary>
    ''' The getter ignores any value that was set and recomputes it from SelectedIndex, which is -1
    ''' when nothing is selected.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If Me.LstSearch.SelectedIndex = -1 Then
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

    Private _SelectValue As Guid
    ''' <summary>
    ''' Reads SearchID from the selected row. With no selection it returns the last cached value, or
    ''' Guid.Empty if none was ever read.
    ''' </summary>
    Public Property SelectValue() As Guid
        Get
            Dim RowSelected As DataRowView = CType(Me.LstSearch.SelectedItem, DataRowView)
            If Not RowSelected Is Nothing Then
                _SelectValue = CType(RowSelected.Item("SearchID"), Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal value As Guid)
            _SelectValue = value
        End Set
    End Property



    ''' <summary>
    ''' Returns the selected index as an Object, or -1 when no row is selected, rather than the rows
    ''' themselves.
    ''' </summary>
    Public Property GetSelectedRows() As Object
        Get
            Return Me.LstSearch.SelectedIndex
        End Get
        Set(ByVal value As Object)
        End Set
    End Property

    ''' <summary>
    ''' Returns False and leaves the selection alone when the view is empty.
    ''' </summary>
    Public Function SelectFirstRow() As Boolean
        If Me.DvwSearch.Count > 0 Then
            Me.SelectRow(0)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Row is an index into the sorted, filtered view. The row is scrolled into view so the
    ''' selection is visible.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)

        Me.LstSearch.SelectedIndex = Row
        Dim RowSelected As DataRowView
        RowSelected = CType(Me.LstSearch.SelectedItem, DataRowView)
        Me.LstSearch.ScrollIntoView(RowSelected)
    End Sub

#End Region

    Sub New()
        InitializeComponent()
        Call Me.OpenQueries()
        Call statusSearchButton()

    End Sub

    ''' <summary>
    ''' Enables or disables the search action according to the selected query's Editable flag.
    ''' CmbQueries must already have a selected item, which is why OpenQueries runs before this in
    ''' both constructors.
    ''' </summary>
    Sub statusSearchButton()
        Dim itm As QueryItem
        itm = CType(Me.CmbQueries.SelectedItem, QueryItem)
        Me.ColActionFields.statusSearchButton(itm.Editable)
    End Sub
#Region "Search"
    Private _DvwSearch As DataView
    ''' <summary>
    ''' Assigning the view also resets LstSearch.DataContext, so every assignment rebinds the list.
    ''' </summary>
    Public Property DvwSearch() As DataView
        Get
            Return _DvwSearch
        End Get
        Set(ByVal value As DataView)
            _DvwSearch = value
            Me.LstSearch.DataContext = _DvwSearch
        End Set
    End Property

    Private _Search As ClsSearch
    Public Property Search() As ClsSearch
        Get
            Return _Search
        End Get
        Set(ByVal value As ClsSearch)
            _Search = value
        End Set
    End Property


    ''' <summary>
    ''' Only the sort is set here. Any RowFilter already on Search.DvwSearch is kept, so callers set
    ''' the filter before calling this.
    ''' </summary>
    Public Function BindData() As Boolean

        Me.Search.DvwSearch.Sort = "Sequence"
        Me.DvwSearch = Me.Search.DvwSearch

    End Function
    ''' <summary>
    ''' The filter is stored in _Filter so that later reloads after add, update, delete or clearing
    ''' a query apply it again.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        Me._Filter = Filter
        Me.Search.DvwSearch.RowFilter = Filter
        Me.Search.DvwSearch.Sort = "Sequence"
        Me.DvwSearch = Me.Search.DvwSearch

    End Function
#End Region


#Region "New"
    ''' <summary>
    ''' The dialog is modal, and a Tag of "OK" means it saved. The list is then reloaded with the
    ''' filter and the last row of the Sequence-sorted view is selected. For example, with 5 rows
    ''' SelectRow(4) is called.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim itemNav As New ScrSearchDetail
        itemNav.Search = Me.Search
        itemNav.DefaulValues = Me.DefaulValues
        itemNav.StatusAddNew()
        itemNav.Owner = Window.GetWindow(Me)
        itemNav.ShowDialog()

        If itemNav.Tag = "OK" Then
            Me.Search.ResetList()
            Me.Search.DvwSearch.RowFilter = Me.Filter
            Me.BindData()

            Me.SelectRow(Me.Search.DvwSearch.Count - 1)

            RaiseEvent AddNew(itemNav.SearchID)

        End If
    End Sub
#End Region

#Region "New Click"
    ''' <summary>
    ''' Delegates to the host when Redirect is set, otherwise opens the add dialog here.
    ''' </summary>
    Private Sub NewClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Me.Redirect Then
            RaiseEvent Click_AddNew()
        Else
            Call Me.AddNewRecord()
        End If

    End Sub
#End Region

#Region "Update"

    ''' <summary>
    ''' Linear scan of the view. If no row matches, the selection stays as it was.
    ''' </summary>
    Public Sub SelectRowByID(ByVal SearchID As Guid)
        For i As Integer = 0 To Me.DvwSearch.Count() - 1

            If CType(Me.DvwSearch(i)("SearchID"), Guid) = SearchID Then
                Me.LstSearch.SelectedItem = Me.DvwSearch(i)
                Exit For
            End If
        Next
    End Sub


    ''' <summary>
    ''' Row icons carry their record's SearchID in Tag. This makes the clicked icon's row the
    ''' selected one before update or delete act on the selection. Both Guids are compared as
    ''' strings through ClsGuid.ToGuid. Any exception, such as a sender that is not an Image or a
    ''' Tag that is not a Guid, is swallowed and leaves the selection unchanged.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Try
            Dim pct As Image = CType(sender, Image)

            Dim RowSelected As DataRowView
            RowSelected = CType(Me.LstSearch.SelectedItem, DataRowView)
            If RowSelected Is Nothing Then
                Me.SelectRowByID(CType(pct.Tag, Guid))
                Exit Sub
            End If
            Dim RowGuid As String = Crm.ClsGuid.ToGuid(CType(RowSelected("SearchID"), Guid))
            Dim GuidTag As String = Crm.ClsGuid.ToGuid(CType(pct.Tag, Guid))

            If RowGuid <> GuidTag Then
                Me.SelectRowByID(CType(pct.Tag, Guid))
            End If

        Catch
        End Try
        Return
    End Sub
    ''' <summary>
    ''' The row is selected first because UpdateRecord and DeleteRecord work on the current
    ''' selection.
    ''' </summary>
    Public Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Me.SelectRecordPicture(sender)
        Me.UpdateRecord()
    End Sub
    Public Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Me.SelectRecordPicture(sender)
        Me.DeleteRecord()
    End Sub

    Private _FilerValue As Integer

    Public Property FilterValue() As Integer
        Get
            Return Me._FilerValue
        End Get
        Set(ByVal value As Integer)
            Me._FilerValue = value
        End Set
    End Property
    Private _Filter As String

    ''' <summary>
    ''' Reapplied as Search.DvwSearch.RowFilter each time the list is reloaded after a change.
    ''' </summary>
    Public Property Filter() As String
        Get
            Return Me._Filter
        End Get
        Set(ByVal value As String)
            Me._Filter = value
        End Set
    End Property

    ''' <summary>
    ''' The index is captured before the dialog opens and is reselected afterwards, whether the
    ''' dialog was confirmed or cancelled. This keeps the same position selected after the list
    ''' reloads.
    ''' </summary>
    Public Sub UpdateRecord()

        If Me.Redirect Then
            Dim RowSelected As DataRowView
            RowSelected = CType(Me.LstSearch.SelectedItem, DataRowView)
            RaiseEvent Click_Update(RowSelected)
        Else
            If Me.IsRowSelected = False Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
                Exit Sub
            End If

            Dim i As Integer = Me.GetSelectedRows
            Dim SearchId As Guid = Me.SelectValue
            Dim itemNav As New ScrSearchDetail
            itemNav.Search = Me.Search
            itemNav.StatusUpdate(SearchId)
            itemNav.Owner = Window.GetWindow(Me)
            itemNav.ShowDialog()

            If itemNav.Tag = "OK" Then
                Me.Search.ResetList()
                Me.Search.DvwSearch.RowFilter = Me.Filter
                Me.BindData()
            End If
            Me.SelectRow(i)
        End If
    End Sub
#End Region

#Region "Delete"
    ''' <summary>
    ''' Fetch loads the record so its Name can appear in the confirmation. A failed Delete shows
    ''' ErrorMessage and saves nothing. On success the change is saved, the shared
    ''' Refresh.Refresh_Search flag is set and the list reloads. The selection then moves up one
    ''' row: deleting at index 3 selects index 2, while deleting at index 1 or 0 selects index 0.
    ''' </summary>
    Public Sub DeleteRecord()

        If Me.Redirect Then
            Dim RowSelected As DataRowView
            RowSelected = CType(Me.LstSearch.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(RowSelected)
        Else


            Dim SearchId As Guid = Me.SelectValue
            Me.Search.Fetch(SearchId)
            If APControls.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & Me.Search.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then
                Dim i As Integer = Me.LstSearch.SelectedIndex
                If Not Me.Search.Delete Then
                    MsgBox(Me.Search.ErrorMessage)
                    Exit Sub
                End If
                Me.Search.SaveAll()
                Refresh.Refresh_Search = True
                Me.Search.ResetList()
                Me.Search.DvwSearch.RowFilter = Me.Filter
                Me.BindData()
                If Me.Search.DvwSearch.Count > 0 Then
                    If i - 1 > 0 Then
                        Me.SelectRow(i - 1)
                    Else
                        Me.SelectRow(0)
                    End If
                End If

            End If
        End If


    End Sub
#End Region

#Region "Selection"
    ''' <summary>
    ''' Fires on every selection change, including changes made in code by SelectRow and
    ''' SelectRowByID.
    ''' </summary>
    Private Sub LstSearch_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstSearch.SelectionChanged
        Dim I As Integer = CInt(Me.GetSelectedRows)
        Dim SearchId As Guid = Me.SelectValue
        RaiseEvent SelectionChanged(SearchId)
    End Sub
#End Region

#Region "View"
    ''' <summary>
    ''' Leaves margins of 35 and 60 pixels. For example, 800 by 600 gives a list 765 wide and 540
    ''' high.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)

        Me.LstSearch.Width = width - 35
        Me.LstSearch.Height = height - 60
    End Sub

    Private _IdealWidth As Integer
    ''' <summary>
    ''' Sums the widths of the column headers, and each column's Header must be a
    ''' GridViewColumnHeader.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get
            Dim gridView As GridView = CType(Me.LstSearch.View, GridView)
            Dim _IdealWidth As Integer
            For Each col As GridViewColumn In gridView.Columns
                Dim clh As GridViewColumnHeader = CType(col.Header, GridViewColumnHeader)
                _IdealWidth += clh.Width
            Next
            Return _IdealWidth
        End Get
        Set(ByVal value As Integer)
            _IdealWidth = value
        End Set
    End Property

    ''' <summary>
    ''' Adds about 13.9 pixels for each column plus one. Example: 3 columns totalling 250 give 250 +
    ''' 4 × 13.89 = 305.6, stored as 306. Totals under 300 become 350; for instance, 200 + 55.6
    ''' rounds to 256, which becomes 350.
    ''' </summary>
    Public Function GetIdealWidth() As Integer
        Dim gridView As GridView = CType(Me.LstSearch.View, GridView)
        Dim Width As Integer = ((Me.IdealWidth + ((gridView.Columns.Count + 1) * (13.88888889))))
        If Width < 300 Then
            Width = 350
        End If
        Return Width
    End Function


#End Region
    ''' <summary>
    ''' A double-click goes through UpdateRecord, so with Redirect set it raises Click_Update
    ''' instead.
    ''' </summary>
    Private Sub LstSearch_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstSearch.MouseDoubleClick
        Me.UpdateRecord()
    End Sub

    Private Sub GridSearch_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub

#Region "Query"

    ''' <summary>
    ''' Runs the search when ColActionFields raises SearchClick.
    ''' </summary>
    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()

    End Sub

    ''' <summary>
    ''' Runs the SQL that ColActionFields builds from the entered criteria. Assigning the result
    ''' through DvwSearch rebinds the list.
    ''' </summary>
    Public Sub searchSQl()
        Try
            ' A failed query shows its error message and leaves the current view unchanged.
            Me.DvwSearch = Me.Search.GetListSearch(ColActionFields.SQL)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds empty criteria fields, then refreshes the search action's state.
    ''' </summary>
    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        Call Me.SearchInit()
        Call statusSearchButton()
    End Sub

    ''' <summary>
    ''' The flag is raised around the refill so that the combo box's own selection events do not
    ''' reload the list.
    ''' </summary>
    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(Me.CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub
    ''' <summary>
    ''' Changes are ignored before the control has loaded and during a refill. Index 0 means no
    ''' saved query, so the criteria are cleared and the full filtered list is shown. Any other
    ''' index rebuilds the fields, loads that query's saved criteria and runs it.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        If Not Me.IsLoaded Or IsLoadingQueries Then
            Exit Sub
        End If
        Call statusSearchButton()
        If Me.CmbQueries.SelectedIndex = 0 Then
            Me.GrdSelection.Children.Clear()

            Me.Search.ResetList()
            Me.Search.DvwSearch.RowFilter = Me.Filter
            Me.BindData()
        Else
            Me.SearchInit()
            Dim itm As QueryItem
            itm = CType(Me.CmbQueries.SelectedItem, QueryItem)
            ClsQueryManiputation.Open(itm.Name, NameSelection, Me.ColActionFields)
            Me.searchSQl()
        End If
    End Sub

    ''' <summary>
    ''' Handles HideClick by returning the control to the no-query state.
    ''' </summary>
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' Once the control is loaded, changing the index to 0 raises
        ' CmbQueries_SelectionChanged, which clears the criteria and reloads the list.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If Me.CmbQueries.SelectedIndex = 0 Then
            Me.Search.ResetList()
            Me.Search.DvwSearch.RowFilter = Me.Filter
            Me.BindData()
        End If
        Me.CmbQueries.SelectedIndex = 0
        Me.GrdSelection.Children.Clear()
    End Sub

    ''' <summary>
    ''' Clears the previous criteria, then defines the searchable fields, each with an identifier
    ''' Name, a Caption shown to the user and a Text or YesNo type. AddCriteria and BuildScreen then
    ''' place the criteria controls into GrdSelection.
    ''' </summary>
    Public Sub SearchInit()
        Me.ColActionFields.AllFields.ClearAll()
        Me.ColActionFields.ClearAll()
        Dim _ClsFieldsSearch As New ClsFieldsSearchCollection
        Dim ItemField As ClsFieldsSearch

        ItemField = New ClsFieldsSearch
        ItemField.Name = "Name"
        ItemField.Caption = "Name"
        ItemField.TypeField = ETypeField.Text
        _ClsFieldsSearch.add(ItemField)


        ItemField = New ClsFieldsSearch
        ItemField.Name = "Url"
        ItemField.Caption = "Url"
        ItemField.TypeField = ETypeField.Text
        _ClsFieldsSearch.add(ItemField)

        ItemField = New ClsFieldsSearch
        ItemField.Name = "Google"
        ItemField.Caption = "Use Google Search Engine"
        ItemField.TypeField = ETypeField.YesNo
        _ClsFieldsSearch.add(ItemField)


        ItemField = New ClsFieldsSearch
        ItemField.Name = "Logon"
        ItemField.Caption = "Logon"
        ItemField.TypeField = ETypeField.Text
        _ClsFieldsSearch.add(ItemField)

        ItemField = New ClsFieldsSearch
        ItemField.Name = "PassWord"
        ItemField.Caption = "PassWord"
        ItemField.TypeField = ETypeField.Text
        _ClsFieldsSearch.add(ItemField)

        ItemField = New ClsFieldsSearch
        ItemField.Name = "Hint"
        ItemField.Caption = "Hint"
        ItemField.TypeField = ETypeField.Text
        _ClsFieldsSearch.add(ItemField)

        ItemField = New ClsFieldsSearch
        ItemField.Name = "LogonHTMLFiekd"
        ItemField.Caption = "Logon Name"
        ItemField.TypeField = ETypeField.Text
        _ClsFieldsSearch.add(ItemField)

        ItemField = New ClsFieldsSearch
        ItemField.Name = "PasswordHTMLFiekd"
        ItemField.Caption = "Password Name"
        ItemField.TypeField = ETypeField.Text
        _ClsFieldsSearch.add(ItemField)

        ItemField = New ClsFieldsSearch
        ItemField.Name = "ShowLogonScreen"
        ItemField.Caption = "Show Logon Box"
        ItemField.TypeField = ETypeField.YesNo
        _ClsFieldsSearch.add(ItemField)


        Me.ColActionFields.AllFields = _ClsFieldsSearch
        Me.ColActionFields.AddCriteria()
        Me.ColActionFields.BuildScreen(Me.GrdSelection)
    End Sub

    ''' <summary>
    ''' Declared WithEvents so that its search, hide and save events reach the handlers in this
    ''' class.
    ''' </summary>
    Private WithEvents ColActionFields As New ClsFieldsSearchActionCollection
#End Region

    ''' <summary>
    ''' Overwrites the currently selected query with the current criteria.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim itm As QueryItem
        itm = CType(Me.CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.save(itm.Name, NameSelection, Me.ColActionFields)
    End Sub
    ''' <summary>
    ''' An empty name, which InputBox also returns on Cancel, saves nothing. After saving, the combo
    ''' box is refilled so the new query appears.
    ''' </summary>
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim naam As String = InputBox("Name for Query", "Save")
        If naam <> "" Then
            ClsQueryManiputation.save(naam, NameSelection, Me.ColActionFields)
            Me.OpenQueries()
        End If

    End Sub
    ''' <summary>
    ''' Deletes the selected query, clears its criteria fields and refills the combo box.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim itm As QueryItem
        itm = CType(Me.CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.DeleteQuery(itm, NameSelection)
        Me.GrdSelection.Children.Clear()
        Me.OpenQueries()
    End Sub

#Region "Export"
    ''' <summary>
    ''' Exports only the single selected record, identified by SelectValue.
    ''' </summary>
    Private Sub BtnExport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExport.Click
        If Me.IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim SearchId As Guid = Me.SelectValue
        Dim Exim As New ExportBuisiness
        Exim.ExportSearch(SearchId, True)


    End Sub

    ''' <summary>
    ''' Exports every selected row to the connection named by Connection.SelectConnection. The
    ''' source is the options.Database connection, and an empty name cancels. Rows that are not
    ''' DataRowView items are skipped.
    ''' </summary>
    Private Sub BtnExportDatabase_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExportDatabase.Click
        If Me.IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim SearchIds As New List(Of Guid)
        Dim Naam As String = Connection.SelectConnection
        If Naam <> "" Then
            Dim RowSelect As DataRowView
            For i As Integer = 0 To Me.LstSearch.SelectedItems.Count - 1
                RowSelect = CType(Me.LstSearch.SelectedItems(i), DataRowView)

                If Not RowSelect Is Nothing Then
                    SearchIds.Add(CType(RowSelect("SearchID"), Guid))
                End If
            Next
            Dim Exim As New ExportBuisinessDataBase
            Exim.ExportSearch(SearchIds, ClsGlobal.ToConnectionstring(options.Database), Naam)

        End If
    End Sub

#End Region

#Region "Buttons"

    ''' <summary>
    ''' Collapsed removes the New button from the layout instead of only hiding it.
    ''' </summary>
    Public Sub HideButton()
        Me.BtnNew.Visibility = System.Windows.Visibility.Collapsed

    End Sub
#End Region
End Class
