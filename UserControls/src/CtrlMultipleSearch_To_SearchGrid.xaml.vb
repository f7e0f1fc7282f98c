' WPF user control that lists MultipleSearch_To_Search records in a ListView bound to a DataView
' taken from a shared ClsMultipleSearch_To_Search object, normally sorted by Sequence. Records are
' added or edited through a modal detail screen, deleted after confirmation, reordered by swapping
' Sequence values with a neighbour, and exported. Saved queries are handled by
' ClsQueryManiputation and a ClsFieldsSearchActionCollection, whose criteria screen runs a SQL
' search that replaces the bound view. The connection string must be set and initCtrl called
' before the data methods run. After each change the list is reset, the stored Filter reapplied
' and BindData called again.
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports APControls
Imports CommonLib
Imports Crm

Partial Public Class GridMultipleSearch_To_Search
    Inherits UserControl

    ''' <summary>
    ''' Raised from the list's selection handler with the ID of the selected row, or the last ID
    ''' read when nothing is selected.
    ''' </summary>
    Public Event SelectionChanged(ByVal MultipleSearch_To_SearchID As Guid)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    ''' <summary>
    ''' When True, the New, Update and Delete actions raise Click_AddNew, Click_Update or
    ''' Click_Delete for the host instead of opening the detail screen or deleting here.
    ''' </summary>
    Public Redirect As Boolean
    Public Event AddNew(ByVal MultipleSearch_To_SearchID As Guid)


    ''' <summary>
    ''' Remembered between header clicks, so a second click on the same column reverses the order;
    ''' BindData resets the field to Sequence.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String
    ''' <summary>
    ''' Handed to the detail screen in AddNewRecord to prefill new records.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Key under which this screen's queries are opened, saved and deleted by ClsQueryManiputation.
    ''' </summary>
    Dim NameSelection As Object = "MultipleSearch_To_Search Screen"


    ''' <summary>
    ''' Creates the business object that BindData, the reload paths and the delete and reorder code
    ''' all work on. It must run after ConnectionString is set, then it binds the view and selects
    ''' the first row if there is one.
    ''' </summary>
    Public Sub initCtrl()
        Dim c As New ClsMultipleSearch_To_Search
        MultipleSearch_To_Search = c
        c.ConnectionStringDatabase = ConnectionString
        BindData()
        SelectFirstRow()
    End Sub

    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal Value As String)
            _ConnectionString = Value
        End Set
    End Property

    Public Sub New(ByVal ConnectionString As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        _ConnectionString = ConnectionString
        ' Fills the query combo before statusSearchButton reads its selected item.
        OpenQueries()
        statusSearchButton()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Private _ConnectionString As String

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
    ''' The column header's Tag holds the DataView column name. A click toggles ASC to DESC only
    ''' when the same column is already ascending; any other click sorts ascending. Up and Down are
    ''' disabled and dimmed because reordering swaps neighbours in Sequence order, and BindData
    ''' turns them back on.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim column As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)
        Dim sortBy As String
        Dim sortDirection As String = ""

        sortBy = column.Tag
        If sortBy = CurrentSortField And CurrentSortDirection = "ASC" Then
            sortDirection = "DESC"
        Else
            sortDirection = "ASC"
        End If

        CurrentSortDirection = sortDirection
        CurrentSortField = sortBy


        DvwMultipleSearch_To_Search.Sort = sortBy + " " + sortDirection
        BtnUp.IsEnabled = False
        BtnDown.IsEnabled = False
        BtnDown.Opacity = 0.5
        BtnUp.Opacity = 0.5
    End Sub

    Private _IsRowSelected As Boolean
    ''' <summary>
    ''' The getter recomputes the value from the list's SelectedIndex on every read, so a value
    ''' stored through the setter lasts only until the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If LstMultipleSearch_To_Search.SelectedIndex = -1 Then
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
    ''' Reads the ID from the selected row when there is one. Otherwise it returns the last value it
    ''' read or was given.
    ''' </summary>
    Public Property SelectValue() As Guid
        Get
            Dim RvSelected As DataRowView = CType(LstMultipleSearch_To_Search.SelectedItem, DataRowView)
            If RvSelected IsNot Nothing Then
                _SelectValue = CType(RvSelected.Item("MultipleSearch_To_SearchID"), Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal Value As Guid)
            _SelectValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the selected index, -1 when nothing is selected; the setter ignores its value.
    ''' </summary>
    Public Property GetSelectedRows() As Object
        Get
            Return LstMultipleSearch_To_Search.SelectedIndex
        End Get
        Set(ByVal Value As Object)

        End Set
    End Property

    Public Function SelectFirstRow() As Boolean
        If DvwMultipleSearch_To_Search.Count > 0 Then
            SelectRow(0)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Setting SelectedIndex raises the list's SelectionChanged handler, so button opacity and the
    ''' SelectionChanged event follow before the row is scrolled into view.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        LstMultipleSearch_To_Search.SelectedIndex = Row
        Dim RvSelected As DataRowView = CType(LstMultipleSearch_To_Search.SelectedItem, DataRowView)
        LstMultipleSearch_To_Search.ScrollIntoView(RvSelected)
    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        OpenQueries()
        statusSearchButton()
        statusButton()

    End Sub


    Public Sub statusSearchButton()

        Dim Query As QueryItem = CmbQueries.SelectedItem
        ' Uses Editable from the selected query; without a selected item nothing is changed.
        If Query Is Nothing Then Exit Sub
        ColActionFields.statusSearchButton(Query.Editable)

    End Sub

    Private _DvwMultipleSearch_To_Search As DataView
    ''' <summary>
    ''' The setter also points the list's DataContext at the new view, so assigning this property is
    ''' what refreshes the grid.
    ''' </summary>
    Public Property DvwMultipleSearch_To_Search() As DataView
        Get
            Return _DvwMultipleSearch_To_Search
        End Get
        Set(ByVal Value As DataView)
            _DvwMultipleSearch_To_Search = Value
            LstMultipleSearch_To_Search.DataContext = _DvwMultipleSearch_To_Search
        End Set
    End Property
    Private _MultipleSearch_To_Search As ClsMultipleSearch_To_Search
    Public Property MultipleSearch_To_Search() As ClsMultipleSearch_To_Search
        Get
            Return _MultipleSearch_To_Search
        End Get
        Set(ByVal Value As ClsMultipleSearch_To_Search)
            _MultipleSearch_To_Search = Value
        End Set
    End Property


    ''' <summary>
    ''' Forces Sequence order on the business object's view and rebinds it. It re-enables Up and
    ''' Down, which a header sort or the row-reorder code depend on.
    ''' </summary>
    Public Function BindData() As Boolean
        CurrentSortField = "Sequence"
        MultipleSearch_To_Search.DvwMultipleSearch_To_Search.Sort = "Sequence"
        DvwMultipleSearch_To_Search = MultipleSearch_To_Search.DvwMultipleSearch_To_Search
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True
    End Function

    ''' <summary>
    ''' Stores the filter in Filter, so every later reload applies the same RowFilter before
    ''' rebinding.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        MultipleSearch_To_Search.DvwMultipleSearch_To_Search.RowFilter = Filter
        MultipleSearch_To_Search.DvwMultipleSearch_To_Search.Sort = "Sequence"
        DvwMultipleSearch_To_Search = MultipleSearch_To_Search.DvwMultipleSearch_To_Search
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True
    End Function

    ''' <summary>
    ''' Hands the shared business object and the default values to the detail screen, which is shown
    ''' modally over this control's window. Only a Tag of "OK" reloads the list. The last row of the
    ''' Sequence-sorted view is then selected and the new ID raised through AddNew.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim Scr As New ScrMultipleSearch_To_SearchDetail

        'Assign Ctl
        Scr.MultipleSearch_To_Search = MultipleSearch_To_Search
        Scr.DefaulValues = DefaulValues
        ''Do AddNew
        Scr.StatusAddNew()
        ''Show Screen
        Scr.Owner = Window.GetWindow(Me)
        Scr.ShowDialog()

        If Scr.Tag = "OK" Then
            'Reload
            MultipleSearch_To_Search.ResetList()
            MultipleSearch_To_Search.DvwMultipleSearch_To_Search.RowFilter = Filter
            BindData()
            SelectRow(MultipleSearch_To_Search.DvwMultipleSearch_To_Search.Count - 1)
            RaiseEvent AddNew(Scr.MultipleSearch_To_SearchID)
        End If
    End Sub

    Private Sub NewClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Redirect Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If
    End Sub

    ''' <summary>
    ''' Linear search of the current view by ID; when no row matches, the selection stays as it is.
    ''' </summary>
    Public Sub SelectRowByID(ByVal MultipleSearch_To_SearchID As Guid)

        Dim I As Integer
        For I = 0 To DvwMultipleSearch_To_Search.Count - 1

            If CType(DvwMultipleSearch_To_Search(I).Item("MultipleSearch_To_SearchID"), Guid) = MultipleSearch_To_SearchID Then
                LstMultipleSearch_To_Search.SelectedItem = DvwMultipleSearch_To_Search(I)
                Exit For
            End If
        Next

    End Sub


    ''' <summary>
    ''' Each row's icon carries the row ID in its Tag. When the clicked icon's row is not the
    ''' selected one, that row is selected first, so the following update or delete acts on the
    ''' clicked row. Any exception here is swallowed.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Try

            Dim Pic As Image = CType(sender, Image)

            Dim RvSelected As DataRowView = CType(LstMultipleSearch_To_Search.SelectedItem, DataRowView)
            If RvSelected Is Nothing Then
                SelectRowByID(CType(Pic.Tag, Guid))
                Exit Sub
            End If
            If ClsGuid.ToGuid(CType(RvSelected.Item("MultipleSearch_To_SearchID"), Guid)) <> ClsGuid.ToGuid(CType(Pic.Tag, Guid)) Then

                SelectRowByID(CType(Pic.Tag, Guid))

            End If
        Catch


        End Try
    End Sub
    Public Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        SelectRecordPicture(sender)
        UpdateRecord()
    End Sub

    Public Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        SelectRecordPicture(sender)
        DeleteRecord()
    End Sub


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
    Public Property [Filter]() As String
        Get
            Return _Filter
        End Get
        Set(ByVal Value As String)
            _Filter = Value
        End Set
    End Property

    ''' <summary>
    ''' In the non-redirect path the selected index is captured before the dialog. After an "OK"
    ''' reload the same position is reselected, which is also done on cancel.
    ''' </summary>
    Public Sub UpdateRecord()
        If Redirect Then
            Dim RvSelected As DataRowView = CType(LstMultipleSearch_To_Search.SelectedItem, DataRowView)
            RaiseEvent Click_Update(RvSelected)
        Else
            If Not IsRowSelected Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
                Exit Sub
            End If
            Dim vSelectedRow As Integer = GetSelectedRows
            Dim myGuid As Guid = SelectValue
            Dim Scr As New ScrMultipleSearch_To_SearchDetail
            Scr.MultipleSearch_To_Search = MultipleSearch_To_Search
            Scr.StatusUpdate(myGuid)
            Scr.Owner = Window.GetWindow(Me)
            Scr.ShowDialog()
            If Scr.Tag = "OK" Then
                MultipleSearch_To_Search.ResetList()
                MultipleSearch_To_Search.DvwMultipleSearch_To_Search.RowFilter = Filter

                BindData()
            End If
            SelectRow(vSelectedRow)

        End If

    End Sub


    ''' <summary>
    ''' Fetch loads the selected record into the shared business object before confirmation, so
    ''' Delete and SaveAll act on that record. A failed Delete shows its error message and leaves
    ''' the list untouched.
    ''' </summary>
    Public Sub DeleteRecord()
        If Redirect Then

            Dim RvSelected As DataRowView = CType(LstMultipleSearch_To_Search.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(RvSelected)

        Else

            Dim mySelectedGuid As Guid = SelectValue
            MultipleSearch_To_Search.Fetch(mySelectedGuid)
            If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record?", "Albatross Rss") Then

                Dim vSelectedRow As Integer
                vSelectedRow = LstMultipleSearch_To_Search.SelectedIndex

                If Not MultipleSearch_To_Search.Delete Then
                    MsgBox(MultipleSearch_To_Search.ErrorMessage)
                    Exit Sub
                End If

                MultipleSearch_To_Search.SaveAll()

                ' Sets a shared flag named for this entity; the reorder commands set the same
                ' flag.
                Refresh.Refresh_MultipleSearch_To_Search = True
                MultipleSearch_To_Search.ResetList()
                MultipleSearch_To_Search.DvwMultipleSearch_To_Search.RowFilter = Filter
                BindData()

                ' Moves the selection to the previous row: deleting row 3 selects row 2, while
                ' deleting row 1 or row 0 selects row 0. When the list is now empty, nothing is
                ' selected.
                If MultipleSearch_To_Search.DvwMultipleSearch_To_Search.Count > 0 Then
                    If vSelectedRow - 1 > 0 Then
                        SelectRow(vSelectedRow - 1)
                    Else
                        SelectRow(0)
                    End If
                End If

            End If
        End If
    End Sub

    Private Sub LstMultipleSearch_To_Search_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles LstMultipleSearch_To_Search.SelectionChanged
        statusButton()
        Dim RowSelected As Integer = GetSelectedRows
        Dim mySelectedGuid As Guid = SelectValue
        RaiseEvent SelectionChanged(mySelectedGuid)
    End Sub

    ''' <summary>
    ''' The list is made smaller than the given size to leave room for the surrounding controls:
    ''' setHeigtWidth(600, 800) gives a list 765 wide and 540 high.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)

        LstMultipleSearch_To_Search.Width = width - 35
        LstMultipleSearch_To_Search.Height = height - 60

    End Sub

    Private _IdealWidth As Integer
    Public Property IdealWidth() As Integer
        Get
            Dim objGridView As GridView = CType(LstMultipleSearch_To_Search.View, GridView)
            For Each column As GridViewColumn In objGridView.Columns
                Dim header As GridViewColumnHeader = CType(column.Header, GridViewColumnHeader)
                IdealWidth = IdealWidth + header.Width
            Next
        End Get
        Set(ByVal Value As Integer)
            _IdealWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Adds a padding of 13.88888889 per column plus one to the IdealWidth value; with 3 columns
    ''' that is 4 × 13.888… ≈ 55.6. Assigning to an Integer rounds the sum, and any total under 300
    ''' is raised to 350.
    ''' </summary>
    Public Function GetIdealWidth() As Integer
        Dim IdealHeight As Integer
        Dim objGridView As GridView = CType(LstMultipleSearch_To_Search.View, GridView)
        IdealHeight = IdealWidth + (objGridView.Columns.Count + 1) * 13.88888889

        If IdealHeight < 300 Then
            IdealHeight = 350
        End If
        Return IdealHeight
    End Function

    Private Sub LstMultipleSearch_To_Search_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles LstMultipleSearch_To_Search.MouseDoubleClick

        UpdateRecord()

    End Sub


    Private Sub GridMultipleSearch_To_Search_SizeChanged(ByVal sender As Object, ByVal e As SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub

    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub

    ''' <summary>
    ''' Replaces the bound view with the rows returned for the SQL built by the criteria collection.
    ''' Errors are shown in a message box, and the previous view then stays bound.
    ''' </summary>
    Public Sub searchSQl()
        Try
            DvwMultipleSearch_To_Search = MultipleSearch_To_Search.GetListMultipleSearch_To_Search(ColActionFields.SQL)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub BtnSearch_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnSearch.Click
        SearchInit()
        statusSearchButton()
    End Sub

    Dim IsLoadingQueries As Boolean
    ''' <summary>
    ''' The flag makes CmbQueries_SelectionChanged ignore the selection changes caused while the
    ''' combo is being refilled.
    ''' </summary>
    Public Sub OpenQueries()
        IsLoadingQueries = True

        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)

        IsLoadingQueries = False


    End Sub

    ''' <summary>
    ''' Ignored before the control has loaded or while queries are being reloaded. Index 0 removes
    ''' the criteria screen and reloads the full filtered list. Any other entry rebuilds the
    ''' criteria fields, loads the saved query into ColActionFields and runs its SQL.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        If Not Me.IsLoaded Or IsLoadingQueries Then Exit Sub
        statusSearchButton()
        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            MultipleSearch_To_Search.ResetList()
            MultipleSearch_To_Search.DvwMultipleSearch_To_Search.RowFilter = Filter
            BindData()
            Exit Sub
        End If

        SearchInit()
        Dim Query As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.Open(Query.Name, NameSelection, ColActionFields)
        searchSQl()

    End Sub


    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' Setting index 0 raises CmbQueries_SelectionChanged, which reloads the full list once the
        ' control is loaded.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If CmbQueries.SelectedIndex = 0 Then
            MultipleSearch_To_Search.ResetList()
            MultipleSearch_To_Search.DvwMultipleSearch_To_Search.RowFilter = Filter
            BindData()
        End If
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
    End Sub

    ''' <summary>
    ''' Both the active criteria and the field list are cleared before a new list is built. Sequence
    ''' is offered as the only searchable field, as a single-line entry. AllFields has to be
    ''' assigned before AddCriteria and BuildScreen, which draw the criteria into GrdSelection.
    ''' </summary>
    Public Sub SearchInit()

        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()


        Dim allfields As New ClsFieldsSearchCollection

        Dim fld As New ClsFieldsSearch

        fld.Name = "Sequence"

        fld.Caption = "Sequence"

        Dim lookup = CommonLib.ETypeField.SingleLine
        fld.TypeField = lookup
        allfields.Add(fld)


        ColActionFields.AllFields = allfields
        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(GrdSelection)

    End Sub

    ''' <summary>
    ''' WithEvents lets this control handle the criteria screen's search, hide, save, save-as and
    ''' delete events.
    ''' </summary>
    Private WithEvents ColActionFields As New ClsFieldsSearchActionCollection

    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick

        Dim Query As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.save(Query.Name, NameSelection, ColActionFields)

    End Sub

    ''' <summary>
    ''' An empty name, which is also what InputBox returns on Cancel, saves nothing. After a save
    ''' the combo is refilled so the new query appears.
    ''' </summary>
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim Name As String = InputBox("Name for Query", "Save", "")
        If Name <> "" Then
            ClsQueryManiputation.save(Name, NameSelection, ColActionFields)
            OpenQueries()
        End If

    End Sub

    ''' <summary>
    ''' Removes the selected query, clears its criteria screen and refills the combo.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick

        Dim Query As QueryItem = CmbQueries.SelectedItem

        ClsQueryManiputation.DeleteQuery(Query, NameSelection)
        ' Rebind grid
        GrdSelection.Children.Clear()


        OpenQueries()

    End Sub

    Private Sub BtnDown_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnDown.Click
        CommandDown()

    End Sub

    Private Sub BtnUp_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnUp.Click
        CommandUp()
    End Sub

    ''' <summary>
    ''' Swaps the Sequence values of the selected row and the row above it; the first row cannot
    ''' move up. Two fresh business objects save the rows one after the other, and the first failed
    ''' Update shows its error and stops, leaving any earlier update in place. Example: sequences
    ''' 10, 20, 30 with index 2 selected give that row 20 and the row above 30. After resorting,
    ''' index 1 is selected.
    ''' </summary>
    Public Sub CommandUp()
        Try
            Dim RvSelected As DataRowView = CType(LstMultipleSearch_To_Search.SelectedItem, DataRowView)
            Dim RvSelectedIndex As Integer = LstMultipleSearch_To_Search.SelectedIndex
            If RvSelected Is Nothing Then Exit Sub
            Dim I As Integer
            'Refresh
            Refresh.Refresh_MultipleSearch_To_Search = True
            For I = 0 To DvwMultipleSearch_To_Search.Count - 1
                'Looking for selected order
                'i is selected position, if selected position is 0 then is not possible to move up
                If DvwMultipleSearch_To_Search(I).Item("MultipleSearch_To_SearchID") = RvSelected.Item("MultipleSearch_To_SearchID") AndAlso I <> 0 Then

                    Dim SelectedSequence As Long = CLng(DvwMultipleSearch_To_Search(I).Item("Sequence"))
                    Dim SelectedSequenceToSwitch As Long = CLng(DvwMultipleSearch_To_Search(I - 1).Item("Sequence"))
                    ' Equal values would make the swap a no-op, so the value written to the
                    ' selected row is lowered by one: with both at 5, the selected row gets 4 and
                    ' the other keeps 5.
                    If SelectedSequence = SelectedSequenceToSwitch Then
                        SelectedSequenceToSwitch = SelectedSequenceToSwitch - 1
                    End If

                    Dim Selectedid As Guid = CType(DvwMultipleSearch_To_Search(I).Item("MultipleSearch_To_SearchID"), Guid)
                    Dim SelectedIdToSwitch As Guid = CType(DvwMultipleSearch_To_Search(I - 1).Item("MultipleSearch_To_SearchID"), Guid)
                    Dim setstage As New ClsMultipleSearch_To_Search

                    'Exchange the sequence
                    setstage.Fetch(Selectedid)
                    setstage.Sequence = SelectedSequenceToSwitch
                    If Not setstage.Update() Then MsgBox(setstage.ErrorMessage) : Exit Sub

                    setstage.Fetch(SelectedIdToSwitch)
                    setstage.Sequence = SelectedSequence
                    If Not setstage.Update() Then MsgBox(setstage.ErrorMessage) : Exit Sub

                    MultipleSearch_To_Search.ResetList()
                    MultipleSearch_To_Search.DvwMultipleSearch_To_Search.RowFilter = Filter
                    BindData()

                    SelectRow(RvSelectedIndex - 1)

                    Exit For
                End If
            Next
            statusButton()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ' Move the row down
    Public Sub CommandDown()
        Try
            Dim RvSelected As DataRowView = CType(LstMultipleSearch_To_Search.SelectedItem, DataRowView)
            Dim RvSelectedIndex As Integer = LstMultipleSearch_To_Search.SelectedIndex
            If RvSelected Is Nothing Then Exit Sub
            Dim I As Integer
            'Refresh
            Refresh.Refresh_MultipleSearch_To_Search = True
            For I = 0 To DvwMultipleSearch_To_Search.Count - 1
                'Looking for selected order
                'i is selected position, if selected position is the last row then is not possible to move down
                If DvwMultipleSearch_To_Search(I).Item("MultipleSearch_To_SearchID") = RvSelected.Item("MultipleSearch_To_SearchID") AndAlso I <> DvwMultipleSearch_To_Search.Count - 1 Then
                    Dim SelectedSequence As Long = CLng(DvwMultipleSearch_To_Search(I).Item("Sequence"))
                    Dim SelectedSequenceToSwitch As Long = CLng(DvwMultipleSearch_To_Search(I + 1).Item("Sequence"))
                    ' With both at 5, the selected row gets 6 and the row below gets 5, so the two
                    ' end up in a different order.
                    If SelectedSequence = SelectedSequenceToSwitch Then
                        SelectedSequenceToSwitch = SelectedSequenceToSwitch + 1
                    End If

                    Dim Selectedid As Guid = CType(DvwMultipleSearch_To_Search(I).Item("MultipleSearch_To_SearchID"), Guid)
                    Dim SelectedIdToSwitch As Guid = CType(DvwMultipleSearch_To_Search(I + 1).Item("MultipleSearch_To_SearchID"), Guid)
                    Dim setstage As New ClsMultipleSearch_To_Search
                    'Exchange the sequence
                    setstage.Fetch(Selectedid)
                    setstage.Sequence = SelectedSequenceToSwitch
                    If Not setstage.Update() Then MsgBox(setstage.ErrorMessage) : Exit Sub

                    setstage.Fetch(SelectedIdToSwitch)
                    setstage.Sequence = SelectedSequence
                    If Not setstage.Update() Then MsgBox(setstage.ErrorMessage) : Exit Sub

                    MultipleSearch_To_Search.ResetList()
                    MultipleSearch_To_Search.DvwMultipleSearch_To_Search.RowFilter = Filter
                    BindData()
                    SelectRow(RvSelectedIndex + 1)

                    Exit For
                End If
            Next
            statusButton()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only dims the buttons; IsEnabled is left as BindData or the header sort set it. On an empty
    ''' list the index -1 equals Items.Count - 1, so Down is dimmed and Up stays bright.
    ''' </summary>
    Public Sub statusButton()
        If LstMultipleSearch_To_Search.SelectedIndex = LstMultipleSearch_To_Search.Items.Count - 1 Then
            BtnDown.Opacity = 0.5
        Else
            BtnDown.Opacity = 1
        End If
        If LstMultipleSearch_To_Search.SelectedIndex = 0 Then
            BtnUp.Opacity = 0.5
        Else
            BtnUp.Opacity = 1
        End If
    End Sub

    ''' <summary>
    ''' Exports only the record whose ID SelectValue returns.
    ''' </summary>
    Private Sub BtnExport_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnExport.Click

        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim myGuid As Guid = SelectValue
        Dim ExportBuisiness As New ExportBuisiness

        ExportBuisiness.ExportMultipleSearch_To_Search(myGuid, True)

    End Sub

    ''' <summary>
    ''' An empty string from Connection.SelectConnection stops the export. Otherwise the IDs of
    ''' every selected row are collected and exported from the configured database to the chosen
    ''' connection.
    ''' </summary>
    Private Sub BtnExportDatabase_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnExportDatabase.Click
        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim Listguid As New List(Of Guid)
        Dim strconn As String = Connection.SelectConnection()
        If strconn <> "" Then

            Dim I As Integer
            For I = 0 To LstMultipleSearch_To_Search.SelectedItems.Count - 1
                Dim RvSelected As DataRowView = CType(LstMultipleSearch_To_Search.SelectedItems(I), DataRowView)
                If Not RvSelected Is Nothing Then
                    Listguid.Add(CType(RvSelected.Item("MultipleSearch_To_SearchID"), Guid))
                End If
            Next


            Dim ExportBuisinessDataBase As New ExportBuisinessDataBase
            ExportBuisinessDataBase.ExportMultipleSearch_To_Search(Listguid, ClsGlobal.ToConnectionstring(options.Database), strconn)
        End If
    End Sub

    ''' <summary>
    ''' Collapsed rather than hidden, so the button takes no layout space.
    ''' </summary>
    Public Sub HideButton()
        BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub
End Class
