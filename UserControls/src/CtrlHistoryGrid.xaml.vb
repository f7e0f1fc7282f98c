' A WPF list control that shows history rows (date, name, url, user) from the DataView of a
' ClsHistory and lets the user add, edit, delete, sort and search them. Add, edit and delete
' either open a ScrHistoryDetail dialog or, when Redirect is True, only raise events for the host
' to handle. After each dialog save or delete, the data is reloaded with History.ResetList, the
' stored Filter is applied again and BindData rebinds the grid. Searches come from
' ColActionFields, whose criteria are built by SearchInit and saved or loaded as named queries
' through CmbQueries. The constructors only load the query list, so initCtrl must be called with
' ConnectionString set before anything uses History.
Imports Crm
Imports APControls
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports CommonLib
Partial Public Class GridHistory

    ''' <summary>
    '''history has been selected
    ''' </summary>
    ''' <param name="HistoryID"></param>
    ''' <remarks></remarks>
    Event SelectionChanged(ByVal HistoryID As System.Guid)
    Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    ''' <summary>
    ''' the user wants to add new History
    ''' </summary>
    ''' <remarks></remarks>
    Event Click_AddNew()
    ''' <summary>
    ''' the user wants to delete the History
    ''' </summary>
    ''' <remarks></remarks>
    Event Click_Delete(ByVal RvSelected As DataRowView)
    ''' <summary>
    ''' the user wants to update the History
    ''' </summary>
    ''' <remarks></remarks>
    Event Click_Update(ByVal RvSelected As DataRowView)
    ''' <summary>
    ''' When True, the New, edit and delete actions raise Click_AddNew, Click_Update or Click_Delete
    ''' instead of opening the detail dialog or deleting.
    ''' </summary>
    Public Redirect As Boolean
    Event AddNew(ByVal HistoryID As System.Guid)
    Dim CurrentSortField As String
    Dim CurrentSortDirection As String
    ''' <summary>
    ''' Handed to the detail dialog only when a new record is added.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Key under which this screen's saved queries are stored and loaded.
    ''' </summary>
    Private NameSelection As Object = "History Screen"
    ''' <summary>
    ''' Set while OpenQueries refills CmbQueries, so the combo's selection handler ignores changes
    ''' raised by the reload.
    ''' </summary>
    Private IsLoadingQueries As Boolean
    ''' <summary>
    ''' Creates the ClsHistory from ConnectionString, binds its view and selects the first row if
    ''' there is one; History stays Nothing until this runs.
    ''' </summary>
    Public Sub initCtrl()
        History = New ClsHistory
        History.ConnectionStringDatabase = ConnectionString
        BindData()
        SelectFirstRow()

    End Sub
    Public Property ConnectionString As String
    ''' <summary>
    ''' This constructor stores the connection string and loads the saved queries.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        InitializeComponent()
        ' Sets the backing field of the auto property, which initCtrl reads later.
        Me._ConnectionString = ConnectionString
        OpenQueries()
        ' Reads CmbQueries.SelectedItem, so it needs OpenQueries to have left an item selected.
        statusSearchButton()
    End Sub
    Private _UniqueIdentifier As String = ""
    Public Property UniqueIdentifier As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As String)
            _UniqueIdentifier = value
        End Set
    End Property
    ''' <summary>
    ''' The header Tag holds the column name. Clicking the sorted ascending column switches it to
    ''' DESC; any other click sorts ASC, e.g. Url gives ASC, Url again gives DESC, Url a third time
    ''' gives ASC.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim currentHeader As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)

        Dim sortField As String
        Dim sortDirection As String = ""
        sortField = CType(currentHeader.Tag, String)

        If sortField = Me.CurrentSortField And Me.CurrentSortDirection = "ASC" Then
            sortDirection = "DESC"
        Else
            sortDirection = "ASC"
        End If

        Me.CurrentSortDirection = sortDirection
        Me.CurrentSortField = sortField

        ' DataView sort syntax, e.g. "NameUrl DESC".
        DvwHistory.Sort = sortField & " " & sortDirection
    End Sub
    Event LinkNameUrlClicked(ByVal url As String)
    Private Sub Link_NameUrl(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim link As Hyperlink = CType(sender, Hyperlink)

        ' The hyperlink's Tag carries the url to pass on.
        RaiseEvent LinkNameUrlClicked(link.Tag)
    End Sub

    Private _IsRowSelected As Boolean


    ''' <summary>
    ''' The getter always recomputes from the list's SelectedIndex, so a value given to the setter
    ''' lasts only until the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean

        Get
            If LstHistory.SelectedIndex = -1 Then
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
    ''' Reads HistoryID from the selected row; with nothing selected it returns the last value it
    ''' stored, Guid.Empty at first.
    ''' </summary>
    Public Property SelectValue() As Guid
        Get
            Dim rv As DataRowView = CType(LstHistory.SelectedItem, DataRowView)
            If rv IsNot Nothing Then
                _SelectValue = CType(rv.Item("HistoryID"), Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal Value As Guid)

            _SelectValue = Value

        End Set
    End Property

    ''' <summary>
    ''' Returns the selected index, -1 when nothing is selected; values given to the setter are
    ''' discarded.
    ''' </summary>
    Public Property GetSelectedRows() As Object
        Get
            Return LstHistory.SelectedIndex
        End Get
        Set(ByVal Value As Object)
        End Set
    End Property
    ''' <summary>
    ''' Returns True only when the view has rows and the first one was selected.
    ''' </summary>
    Public Function SelectFirstRow() As Boolean
        ' Set the initial selection, if applicable
        If DvwHistory.Count > 0 Then
            SelectRow(0)

            Return True
        Else
            Return False
        End If
    End Function
    Public Sub SelectRow(ByVal Row As Integer)
        LstHistory.SelectedIndex = Row
        Dim lvi = CType(LstHistory.SelectedItem, DataRowView)

        ' Brings the newly selected row into view.
        LstHistory.ScrollIntoView(lvi)
    End Sub
    Public Sub New()
        InitializeComponent()
        OpenQueries()
        statusSearchButton()
    End Sub
    Public Sub statusSearchButton()
        Dim item As QueryItem = CmbQueries.SelectedItem
        ColActionFields.statusSearchButton(item.Editable)
    End Sub
    Private _DvwHistory As DataView
    Public Property DvwHistory() As DataView
        Get
            Return _DvwHistory
        End Get
        Set(ByVal Value As DataView)
            _DvwHistory = Value
            ' Setting DataContext is what makes the list show the new view.
            LstHistory.DataContext = _DvwHistory
        End Set
    End Property
    Private _History As ClsHistory
    Public Property History() As ClsHistory
        Get
            Return _History
        End Get
        Set(ByVal Value As ClsHistory)

            _History = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies History's current view into the grid. Return Nothing as Boolean always gives False.
    ''' </summary>
    Public Function BindData() As Boolean
        DvwHistory = History.DvwHistory
        Return Nothing
    End Function

    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        ' Stored so that later reloads after add, edit, delete or a query reset apply the same
        ' filter again.
        _Filter = Filter
        History.DvwHistory.RowFilter = Filter
        DvwHistory = History.DvwHistory
        Return Nothing
    End Function


    Private _FilerValue As Integer
    Public Property FilterValue() As Integer
        Get
            Return _FilerValue
        End Get

        Set(ByVal Value As Integer)
            _FilerValue = Value
        End Set
    End Property
    Private _Filter As String

    Public Property Filter() As String
        Get
            Return _Filter
        End Get

        Set(ByVal Value As String)
            _Filter = Value
        End Set
    End Property


    ''' <summary>
    ''' The dialog sets Tag to "OK" on save. On save the list is reloaded, the last row of the view
    ''' is selected and AddNew is raised with the dialog's HistoryID; on cancel nothing changes.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim frm As New ScrHistoryDetail
        frm.History = History
        frm.DefaulValues = DefaulValues

        frm.StatusAddNew()
        frm.Owner = Window.GetWindow(Me)
        frm.ShowDialog()
        If frm.Tag = "OK" Then
            History.ResetList()
            History.DvwHistory.RowFilter = Filter
            BindData()
            SelectRow(History.DvwHistory.Count - 1)

            RaiseEvent AddNew(frm.HistoryID)
        End If

    End Sub
    Private Sub NewClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Redirect Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If
    End Sub

    ''' <summary>
    ''' Linear scan of the view; if no row matches, the selection stays as it was.
    ''' </summary>
    Public Sub SelectRowByID(ByVal HistoryID As Guid)
        Dim a As Integer
        For a = 0 To Me.DvwHistory.Count - 1
            If CType(DvwHistory(a).Item("HistoryID"), Guid) = HistoryID Then
                LstHistory.SelectedItem = DvwHistory(a)
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Clicking an icon in a row need not select that row, so the row whose HistoryID is in the
    ''' image Tag is selected first. The update or delete that follows works on the selection. Any
    ''' exception here is ignored.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Try
            Dim ctrl As Image = CType(sender, Image)
            Dim rv As DataRowView = CType(LstHistory.SelectedItem, DataRowView)
            If rv Is Nothing Then
                Me.SelectRowByID(ctrl.Tag)
                Exit Sub
            End If
            If ClsGuid.ToGuid(rv.Item("HistoryID")) <> ClsGuid.ToGuid(ctrl.Tag) Then

                Me.SelectRowByID(ctrl.Tag)
            End If
        Catch
        End Try
    End Sub

    Public Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        SelectRecordPicture(sender)

        UpdateRecord()
    End Sub
    Public Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(sender)
        DeleteRecord()

    End Sub

    ''' <summary>
    ''' The selected index is kept before the dialog and selected again after it, whether the dialog
    ''' saved or not. In the Redirect branch the selected item may be Nothing.
    ''' </summary>
    Public Sub UpdateRecord()
        If Redirect Then
            Dim rv As DataRowView = CType(LstHistory.SelectedItem, DataRowView)
            RaiseEvent Click_Update(rv)
        Else
            If Not IsRowSelected Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
                Exit Sub
            End If
            Dim Selected As Integer = GetSelectedRows
            Dim SVal As Guid
            SVal = SelectValue


            Dim frm As New ScrHistoryDetail
            frm.History = History
            frm.StatusUpdate(SVal)

            frm.Owner = Window.GetWindow(Me)
            frm.ShowDialog()
            If frm.Tag = "OK" Then
                History.ResetList()
                History.DvwHistory.RowFilter = Filter
                BindData()
            End If
            SelectRow(Selected)
        End If
    End Sub
    ''' <summary>
    ''' The record is fetched so its Icon appears in the confirmation. A failed Delete shows
    ''' History.ErrorMessage and leaves the list as it is. A successful one saves, sets
    ''' Refresh.Refresh_History and reloads.
    ''' </summary>
    Public Sub DeleteRecord()
        If Redirect Then
            Dim rv As DataRowView = CType(LstHistory.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(rv)
        Else
            Dim SVal As Guid
            SVal = SelectValue
            History.Fetch(SVal)

            If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & History.Icon & "?", "Albatross Rss", Window.GetWindow(Me)) Then
                Dim indexlist As Integer = LstHistory.SelectedIndex
                If Not History.Delete() Then
                    MsgBox(History.ErrorMessage)
                    Exit Sub
                End If
                History.SaveAll()
                Refresh.Refresh_History = True
                History.ResetList()
                History.DvwHistory.RowFilter = Filter
                BindData()
                If History.DvwHistory.Count > 0 Then
                    ' Moves the selection up one row: deleting index 3 selects 2, while deleting
                    ' index 1 or 0 selects 0.
                    If indexlist - 1 > 0 Then
                        SelectRow(indexlist - 1)
                    Else
                        SelectRow(0)

                    End If
                End If

            End If
        End If
    End Sub

    Private Sub LstHistory_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstHistory.SelectionChanged

        ' When the selection is cleared, SelectValue returns the previous id, so the event repeats
        ' the last HistoryID.
        Dim Selected As Integer = GetSelectedRows
        Dim SVal As Guid
        SVal = SelectValue
        RaiseEvent SelectionChanged(SVal)

    End Sub


    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        ' Fixed margins of 35 and 60 are taken off the given size.
        LstHistory.Width = width - 35
        Me.LstHistory.Height = height - 60
    End Sub
    ''' <summary>
    ''' Sums the Width of every column header, so each header must be a GridViewColumnHeader. The
    ''' setter writes _IdealWidth, which this getter does not read.
    ''' </summary>
    Public Property IdealWidth As Integer
        Get
            Dim ca As GridView

            ca = LstHistory.View
            Dim ColumnWidth As Integer
            Dim column As GridViewColumn
            Dim header As GridViewColumnHeader
            For Each column In ca.Columns
                header = CType(column.Header, GridViewColumnHeader)

                ColumnWidth = CInt(ColumnWidth + header.Width)

            Next
            Return ColumnWidth
        End Get
        Set(ByVal value As Integer)
            _IdealWidth = value
        End Set
    End Property
    Public Function GetIdealWidth() As Integer
        Dim Ideal As Integer
        Dim ca As GridView

        ca = LstHistory.View

        ' For example, headers summing to 200 with 4 columns give 200 + 5 × 13.88888889 = 269.44,
        ' stored as 269. That is below 300, so 350 is returned.
        Ideal = IdealWidth + (ca.Columns.Count + 1) * 13.88888889
        If Ideal < 300 Then
            Ideal = 350
        End If
        Return Ideal

    End Function


    Private _IdealWidth As Integer

    Private Sub LstHistory_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstHistory.MouseDoubleClick
        UpdateRecord()
    End Sub
    ''' <summary>
    ''' datacontrol Sizechanged
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub GridHistory_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged


    End Sub

    ''' <summary>
    ''' Raised by ColActionFields when the user starts a search.
    ''' </summary>
    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub

    Public Sub searchSQl()
        Try
            ' A failed query shows its error message and the previous view stays bound.
            DvwHistory = History.GetListHistory(ColActionFields.SQL)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub BtnSearch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        ' Rebuilds the criteria fields, then updates the search button for the selected query.
        SearchInit()
        statusSearchButton()
    End Sub


    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub

    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        ' Index 0 means no saved query: the criteria panel is cleared and the full list is
        ' reloaded with Filter. Any other index rebuilds the fields, loads the saved query of that
        ' name into ColActionFields and runs it.
        If Not Me.IsLoaded Or IsLoadingQueries Then Exit Sub
        statusSearchButton()
        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            History.ResetList()
            History.DvwHistory.RowFilter = Filter
            BindData()
            Exit Sub
        End If

        SearchInit()

        Dim item As QueryItem = CmbQueries.SelectedItem

        ClsQueryManiputation.Open(item.Name, NameSelection, ColActionFields)
        searchSQl()

    End Sub
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' Changing the index raises CmbQueries_SelectionChanged, which reloads the unfiltered list
        ' once the control is loaded.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If CmbQueries.SelectedIndex = 0 Then
            History.ResetList()
            History.DvwHistory.RowFilter = Filter
            BindData()
        End If
        CmbQueries.SelectedIndex = 0
        ' Removes the criteria controls that BuildScreen placed in the panel.
        GrdSelection.Children.Clear()
    End Sub

    ''' <summary>
    ''' Clears the old fields and criteria, then defines the four searchable fields. The user field
    ''' is a list built from users with a non-null Logon: Logon is shown, and UserID as a string is
    ''' the value. AllFields must be assigned before AddCriteria and BuildScreen, which render the
    ''' controls into GrdSelection.
    ''' </summary>
    Public Sub SearchInit()
        ColActionFields.AllFields.ClearAll()


        ColActionFields.ClearAll()
        Dim AllFieldsSearch As ClsFieldsSearchCollection
        AllFieldsSearch = New ClsFieldsSearchCollection


        Dim item As ClsFieldsSearch
        item = New ClsFieldsSearch
        item.Name = "NavigateDateBack"
        item.Caption = "Date Time"
        item.TypeField = ETypeField.Ttime

        AllFieldsSearch.Add(item)

        item = New ClsFieldsSearch
        item.Name = "NameUrl"
        item.Caption = "Name"
        item.TypeField = ETypeField.Tvarchar

        AllFieldsSearch.Add(item)
        item = New ClsFieldsSearch
        item.Name = "Url"
        item.Caption = "Url"
        item.TypeField = ETypeField.Tvarchar

        AllFieldsSearch.Add(item)

        Dim list As New ArrayList
        Dim users As New ClsUsers
        Dim a As ClsTextID
        For i As Integer = 0 To users.DvwUsers.Count - 1
            If Not IsDBNull(users.DvwUsers(i)("Logon")) Then
                a = New ClsTextID
                a.text = users.DvwUsers(i)("Logon")
                a.ID = users.DvwUsers(i)("UserID").ToString
                list.Add(a)
            End If
        Next

        item = New ClsFieldsSearch
        ' Unlike the other field names, this one carries a table prefix.
        item.Name = "History.UserID"
        item.Caption = "User"
        item.TypeField = ETypeField.CMBList
        item.CmbValueList = list

        AllFieldsSearch.Add(item)


        ColActionFields.AllFields = AllFieldsSearch
        ColActionFields.AddCriteria()


        ColActionFields.BuildScreen(GrdSelection)


    End Sub
    ''' <summary>
    ''' Holds the search criteria and raises the search, hide, save, save-as and delete events
    ''' handled here.
    ''' </summary>
    WithEvents ColActionFields As New ClsFieldsSearchActionCollection
    ''' <summary>
    ''' save all the fields on the screen as ne query
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick

        ' Overwrites the currently selected saved query with the criteria now on screen.
        Dim query As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.save(query.Name, NameSelection, ColActionFields)

    End Sub
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick

        Dim Name = InputBox("Name for Query", "Save")
        ' InputBox returns an empty string on cancel, so nothing is saved then; after a save the
        ' combo is reloaded to list the new name.
        If Not Name = "" Then
            ClsQueryManiputation.save(Name, NameSelection, ColActionFields)

            OpenQueries()

        End If
        Exit Sub

    End Sub
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick

        ' Deletes the selected query, clears its criteria from the screen and reloads the combo.
        Dim query As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.DeleteQuery(query, NameSelection)

        GrdSelection.Children.Clear()

        OpenQueries()


    End Sub
    Public Sub HideButton()
        ' Only the New button is hidden; edit and delete stay reachable through the row icons and
        ' double-click.
        BtnNew.Visibility = Windows.Visibility.Collapsed

    End Sub

End Class
