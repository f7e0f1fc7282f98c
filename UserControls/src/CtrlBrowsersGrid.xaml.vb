' A WPF user control that lists browser records from Crm.ClsBrowsers in LstBrowsers through a
' bound DataView, with header-click sorting and add, edit and delete through a modal
' ScrBrowsersDetail dialog, or through events to the host when Redirect is True. The host sets
' ConnectionString and then calls initCtrl, which creates Browsers, binds its view and selects the
' first row; the record operations use Browsers and assume it already exists. The constructors
' load the saved queries into CmbQueries. Choosing a query builds search fields through SearchInit
' and ColActionFields and replaces the bound view with the query result, while index 0 reloads the
' plain list. After each successful change the list is reset, filtered again with Filter, rebound
' and a row is selected again.
Imports System.Windows
Imports System.Windows.Controls

Public Class GridBrowsers
    Public Event SelectionChanged(ByVal BrowserID As System.Guid)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As System.Data.DataRowView)
    Public Event Click_Update(ByVal RvSelected As System.Data.DataRowView)
    ''' <summary>
    ''' When True, the New button, UpdateRecord and DeleteRecord raise Click_AddNew, Click_Update or
    ''' Click_Delete instead of opening the dialog or deleting.
    ''' </summary>
    Public Redirect As Boolean
    Public Event AddNew(ByVal BrowserID As System.Guid)

    ''' <summary>
    ''' Sort state kept between header clicks so that a second click on the same header can reverse
    ''' the order.
    ''' </summary>
    Dim CurrentSortField As String
    Dim CurrentSortDirection As String
    ''' <summary>
    ''' Needs ConnectionString set first, and replaces any earlier Browsers object on each call.
    ''' </summary>
    Public Sub initCtrl()
        Browsers = New Crm.ClsBrowsers
        Browsers.ConnectionStringDatabase = Me.ConnectionString
        Me.BindData()
        Me.SelectFirstRow()
    End Sub
    Dim _ConnectionString As String
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property
    ''' <summary>
    ''' Loads the saved queries and sets the search button, as New() does.
    ''' </summary>
    Public Sub New(ConnectionString As String)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        _ConnectionString = ConnectionString
        ' OpenQueries runs first because statusSearchButton reads Editable from
        ' CmbQueries.SelectedItem, which is Nothing until the combo has a selected item.
        OpenQueries()
        statusSearchButton()
    End Sub
    ''' <summary>
    ''' Default field values handed to the detail dialog when a new record is added.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Key under which this screen's queries are saved, loaded and deleted through
    ''' ClsQueryManiputation.
    ''' </summary>
    Private NameSelection = "Browsers Screen"
    ''' <summary>
    ''' True while CmbQueries is being refilled, so CmbQueries_SelectionChanged ignores the
    ''' selection changes this causes.
    ''' </summary>
    Private IsLoadingQueries As Boolean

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
    ''' The header's Tag holds the column name. Example: the first click on BrowserName gives
    ''' "BrowserName ASC", the next "BrowserName DESC", the next ASC again; a click on another
    ''' header always starts with ASC.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim headerClicked As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)
        Dim field As String = ""
        Dim direction As String = ""

        field = headerClicked.Tag

        ' toggle sort direction if user clicked the same header, otherwise use ascending
        If field = CurrentSortField And CurrentSortDirection = "ASC" Then
            direction = "DESC"
        Else
            direction = "ASC"
        End If
        ' Sort the DefaultView by naming the field
        CurrentSortDirection = direction
        CurrentSortField = field
        DvwBrowsers.Sort = field & " " & direction

    End Sub
    Private _IsRowSelected As Boolean

    ''' <summary>
    ''' The getter always recomputes the value from SelectedIndex, so a value given to the setter is
    ''' overwritten on the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If LstBrowsers.SelectedIndex = -1 Then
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
    ''' <summary>
    ''' The BrowserID of the selected row; with no row selected, the last ID read or set.
    ''' </summary>
    Private _SelectValue As System.Guid
    Public Property SelectValue() As System.Guid
        Get
            Dim RvSelect As System.Data.DataRowView = CType(LstBrowsers.SelectedItem, System.Data.DataRowView)
            If Not RvSelect Is Nothing Then
                _SelectValue = CType(RvSelect.Item("BrowserID"), System.Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal value As System.Guid)
            _SelectValue = value
        End Set
    End Property
    ''' <summary>
    ''' Returns SelectedIndex, which is -1 when nothing is selected; the setter stores nothing.
    ''' </summary>
    Public Property GetSelectedRows() As Object
        Get
            Return LstBrowsers.SelectedIndex
        End Get
        Set(ByVal value As Object)

        End Set
    End Property
    ''' <summary>
    ''' Returns False when the view is empty, so the caller can tell whether any row was selected.
    ''' </summary>
    Public Function SelectFirstRow() As Boolean


        If DvwBrowsers.Count > 0 Then
            SelectRow(0)

            Return True
        End If
        Return False

    End Function
    ''' <summary>
    ''' Sets the index and then scrolls that row into view so that it is visible.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)

        LstBrowsers.SelectedIndex = Row
        Dim tmpRow As System.Data.DataRowView = LstBrowsers.SelectedItem


        LstBrowsers.ScrollIntoView(tmpRow)

    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        OpenQueries()
        statusSearchButton()
    End Sub
    ''' <summary>
    ''' Passes the selected query's Editable flag to ColActionFields to set the state of the search
    ''' button.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim item As QueryItem = CmbQueries.SelectedItem
        Me.ColActionFields.statusSearchButton(item.Editable)
    End Sub


    Private _DvwBrowsers As System.Data.DataView

    ''' <summary>
    ''' Every assignment also sets LstBrowsers.DataContext, so assigning a view is what rebinds the
    ''' list.
    ''' </summary>
    Public Property DvwBrowsers() As System.Data.DataView
        Get
            Return _DvwBrowsers
        End Get
        Set(ByVal value As System.Data.DataView)
            _DvwBrowsers = value
            LstBrowsers.DataContext = _DvwBrowsers
        End Set
    End Property
    Private _Browsers As Crm.ClsBrowsers

    Public Property Browsers() As Crm.ClsBrowsers
        Get
            Return _Browsers
        End Get
        Set(ByVal value As Crm.ClsBrowsers)
            _Browsers = value
        End Set
    End Property

    Public Function BindData() As Boolean
        Me.DvwBrowsers = Browsers.DvwBrowsers


    End Function
    Dim _FilerValue As Integer
    Dim _Filter As String
    ''' <summary>
    ''' Stores the filter as Filter, which the reloads after add, update, delete and query reset
    ''' apply again.
    ''' </summary>
    Public Function BindDataFilter(Filter As String) As Boolean
        _Filter = Filter
        Browsers.DvwBrowsers.RowFilter = Filter

        Me.DvwBrowsers = Browsers.DvwBrowsers


    End Function
    ''' <summary>
    ''' The dialog shares this control's Browsers object, and a Tag of "OK" marks a saved record.
    ''' The list is then reset, filtered, rebound and its last row selected, and AddNew reports the
    ''' dialog's BrowserID.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim winDetail As New ScrBrowsersDetail

        winDetail.Browsers = Browsers

        winDetail.DefaulValues = DefaulValues

        winDetail.StatusAddNew()
        winDetail.Owner = Window.GetWindow(Me)
        winDetail.ShowDialog()
        If winDetail.Tag = "OK" Then
            Browsers.ResetList()
            Browsers.DvwBrowsers.RowFilter = Filter
            Me.BindData()
            Me.SelectRow(Browsers.DvwBrowsers.Count - 1)
            RaiseEvent AddNew(winDetail.BrowserID)
        End If
    End Sub

    Private Sub NewClick(sender As Object, e As RoutedEventArgs) Handles BtnNew.Click
        If Me.Redirect = True Then
            RaiseEvent Click_AddNew()
        Else
            Me.AddNewRecord()
        End If
    End Sub
    ''' <summary>
    ''' Linear scan of the view. When no row has the ID, the selection stays as it was.
    ''' </summary>
    Public Sub SelectRowByID(ByVal BrowserID As System.Guid)
        Dim Cont As Integer = 0

        For Cont = 0 To DvwBrowsers.Count - 1
            If DvwBrowsers.Item(Cont).Item("BrowserID") = BrowserID Then
                LstBrowsers.SelectedItem = DvwBrowsers.Item(Cont)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' An icon's Tag holds its row's BrowserID, so clicking an icon first moves the selection to
    ''' that row unless the row is already selected. Any exception, such as a sender that is not an
    ''' Image, is swallowed and the selection is left as it was.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Try
            Dim Picture As Image = sender
            Dim Row_Selected As System.Data.DataRowView
            Row_Selected = LstBrowsers.SelectedItem
            If Row_Selected Is Nothing Then
                Me.SelectRowByID(Picture.Tag)
                Exit Sub
            End If
            If Crm.ClsGuid.ToGuid(Row_Selected.Item("BrowserID")) <> Crm.ClsGuid.ToGuid(Picture.Tag) Then
                Me.SelectRowByID(Picture.Tag)
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Selects the icon's row first so that UpdateRecord and DeleteRecord act on that row.
    ''' </summary>
    Public Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(sender)
        UpdateRecord()
    End Sub
    Public Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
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
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property
    ''' <summary>
    ''' With Redirect set, the selected row, which is Nothing when none is selected, goes to the
    ''' host without the selection check. Otherwise the index is saved before the dialog and
    ''' selected again afterwards, whether or not the dialog returned OK.
    ''' </summary>
    Public Sub UpdateRecord()
        If Redirect = True Then
            Dim Row_Selected As System.Data.DataRowView = LstBrowsers.SelectedItem
            RaiseEvent Click_Update(Row_Selected)
            Exit Sub
        End If
        If IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If


        Dim index As Integer
        index = Me.GetSelectedRows
        Dim BrowserID As System.Guid
        BrowserID = Me.SelectValue
        Dim winDetail As New ScrBrowsersDetail

        winDetail.Browsers = Browsers

        winDetail.StatusUpdate(BrowserID)
        winDetail.Owner = Window.GetWindow(Me)
        winDetail.ShowDialog()
        If winDetail.Tag = "OK" Then
            Browsers.ResetList()
            Browsers.DvwBrowsers.RowFilter = Filter
            Me.BindData()

        End If
        Me.SelectRow(index)
    End Sub
    ''' <summary>
    ''' The ID comes from SelectValue, so with no row selected it is the last ID read or set. Fetch
    ''' loads that record so its BrowserName can be shown in the prompt.
    ''' </summary>
    Public Sub DeleteRecord()
        If Redirect = True Then
            Dim Row_Selected As System.Data.DataRowView = LstBrowsers.SelectedItem
            RaiseEvent Click_Delete(Row_Selected)
            Exit Sub
        End If
        Dim BrowserID As System.Guid
        BrowserID = Me.SelectValue
        Browsers.Fetch(BrowserID)
        If APControls.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & Browsers.BrowserName & "?", _
                                       "Albatross Rss", Window.GetWindow(Me)) Then
            Dim index As Integer = LstBrowsers.SelectedIndex
            ' A failed Delete shows ErrorMessage and stops before SaveAll, so nothing is saved.
            If Browsers.Delete = False Then
                MsgBox(Browsers.ErrorMessage)
                Exit Sub
            End If
            Browsers.SaveAll()
            ' Sets the shared Refresh_Browsers flag after the delete has been saved.
            Refresh.Refresh_Browsers = True
            Browsers.ResetList()
            Browsers.DvwBrowsers.RowFilter = Filter
            Me.BindData()
            If Browsers.DvwBrowsers.Count > 0 Then
                ' Selects the row above the deleted one. Example: deleting index 3 selects 2,
                ' while deleting index 1 or 0 selects 0.
                If index - 1 > 0 Then
                    Me.SelectRow(index - 1)
                Else
                    Me.SelectRow(0)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Reports SelectValue; when the selection is cleared, this is the previously known ID.
    ''' </summary>
    Private Sub LstBrowsers_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles LstBrowsers.SelectionChanged
        Dim index As Integer
        index = Me.GetSelectedRows
        Dim BrowserID As System.Guid
        BrowserID = Me.SelectValue
        RaiseEvent SelectionChanged(BrowserID)
    End Sub
    ''' <summary>
    ''' Subtracts fixed margins from the control's size. Example: height 400 and width 500 give a
    ''' list 465 wide and 340 high.
    ''' </summary>
    Public Sub setHeigtWidth(height As Integer, width As Integer)
        Me.LstBrowsers.Width = width - 35
        Me.LstBrowsers.Height = height - 60

    End Sub
    Dim _IdealWidth As Integer
    ''' <summary>
    ''' Sums the header widths, so every column's Header must be a GridViewColumnHeader. The value
    ''' given to the setter is stored but never returned by the getter.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get
            Dim gridView As GridView = CType(Me.LstBrowsers.View, GridView)

            Dim totWidth As Integer
            For Each column As GridViewColumn In gridView.Columns
                Dim headerClicked As GridViewColumnHeader = CType(column.Header, GridViewColumnHeader)
                totWidth = totWidth + headerClicked.Width
            Next
            Return totWidth
        End Get

        Set(value As Integer)
            _IdealWidth = value
        End Set
    End Property
    Public Function GetIdealWidth() As Integer
        Dim gridView As GridView = CType(Me.LstBrowsers.View, GridView)

        ' Adds about 13.89 per column plus one. Example: headers summing to 400 with 5 columns
        ' give 400 + 6 × 13.89 ≈ 483.3, stored as 483. Headers summing to 200 with 3 columns give
        ' about 256, which is below 300 and so becomes 350.
        Dim totWidth As Integer = Me.IdealWidth + ((gridView.Columns.Count + 1) * 13.88888889)
        If totWidth < 300 Then totWidth = 350
        Return totWidth

    End Function


    ''' <summary>
    ''' A double-click edits the selected row, or sends it to the host when Redirect is set.
    ''' </summary>
    Private Sub LstBrowsers_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles LstBrowsers.MouseDoubleClick
        Me.UpdateRecord()
    End Sub

    Private Sub GridBrowsers_SizeChanged(sender As System.Object, e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub
    ''' <summary>
    ''' Runs the query that ColActionFields built when its search is triggered.
    ''' </summary>
    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()

    End Sub
    ''' <summary>
    ''' Replaces the bound view with the query result. On error the message is shown and the
    ''' previous view stays, and the stored Filter isn't applied here.
    ''' </summary>
    Public Sub searchSQl()
        Try

            Me.DvwBrowsers = Browsers.GetListBrowsers(ColActionFields.SQL)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds empty search fields and then updates the state of the search button for the
    ''' selected query.
    ''' </summary>
    Private Sub BtnSearch_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        SearchInit()
        statusSearchButton()
    End Sub

    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub

    ''' <summary>
    ''' Changes are ignored before the control is loaded and while queries are being reloaded. Index
    ''' 0 clears the criteria panel and reloads the stored list. Any other index rebuilds the
    ''' fields, loads the saved criteria into ColActionFields and runs the query.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        If Me.IsLoaded = False Or IsLoadingQueries = True Then Exit Sub
        statusSearchButton()

        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            Me.Browsers.ResetList()
            Me.Browsers.DvwBrowsers.RowFilter = Me.Filter
            BindData()
        Else
            SearchInit()
            Dim item As QueryItem = CmbQueries.SelectedItem
            ClsQueryManiputation.Open(item.Name, NameSelection, ColActionFields)
            searchSQl()
        End If
    End Sub


    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' If the index actually changes, this triggers CmbQueries_SelectionChanged, which
        ' reloads the list without a query.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If CmbQueries.SelectedIndex = 0 Then
            Me.Browsers.ResetList()
            Me.Browsers.DvwBrowsers.RowFilter = Me.Filter
            BindData()
        End If
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
    End Sub
    ''' <summary>
    ''' Clears the old criteria, defines the four searchable string fields, and then adds criteria
    ''' and draws the search screen into GrdSelection.
    ''' </summary>
    Public Sub SearchInit()
        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()
        Dim allFields As CommonLib.ClsFieldsSearchCollection = New CommonLib.ClsFieldsSearchCollection
        Dim field As CommonLib.ClsFieldsSearch

        field = New CommonLib.ClsFieldsSearch
        field.Name = "BrowserName"
        field.Caption = "Name"
        field.TypeField = CommonLib.ETypeField.String
        allFields.Add(field)

        field = New CommonLib.ClsFieldsSearch
        field.Name = "RegistryKey"
        field.Caption = "Registry Key"
        field.TypeField = CommonLib.ETypeField.String
        allFields.Add(field)


        field = New CommonLib.ClsFieldsSearch
        field.Name = "Executable"
        field.Caption = "Executable"
        field.TypeField = CommonLib.ETypeField.String
        allFields.Add(field)

        field = New CommonLib.ClsFieldsSearch
        field.Name = "Download"
        field.Caption = "Download"
        field.TypeField = CommonLib.ETypeField.String
        allFields.Add(field)

        ColActionFields.AllFields = allFields
        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(GrdSelection)
    End Sub
    ''' <summary>
    ''' Declared WithEvents, so its search, hide and save/delete-view events are handled by the
    ''' methods of this control.
    ''' </summary>
    Private WithEvents ColActionFields As New CommonLib.ClsFieldsSearchActionCollection
    ''' <summary>
    ''' Saves the current criteria under the name of the selected query.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim item As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.save(item.Name, NameSelection, ColActionFields)
    End Sub

    ''' <summary>
    ''' An empty name, which is also what Cancel gives, saves nothing. After a save, the combo is
    ''' reloaded so that it lists the new query.
    ''' </summary>
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim NameQuery As String

        NameQuery = InputBox("Name for Query", "Save")

        If NameQuery = "" Then
            Exit Sub
        End If

        ClsQueryManiputation.save(NameQuery, NameSelection, ColActionFields)
        OpenQueries()
    End Sub

    ''' <summary>
    ''' Deletes the selected query, clears the criteria panel and reloads the combo.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim item As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.DeleteQuery(item, NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()
    End Sub

    ''' <summary>
    ''' Collapsed also frees the layout space of the New button.
    ''' </summary>
    Public Sub HideButton()
        BtnNew.Visibility = Windows.Visibility.Collapsed


    End Sub
End Class
