' A WPF control that lists PsWds records from a ClsPsWds object in the LstPsWds ListView. It sorts
' when a column header is clicked. It adds, edits and deletes records through the ScrPsWdsDetail
' dialog, or raises events instead when Redirect is True. It also searches through saved queries
' handled by ClsQueryManiputation and ClsFieldsSearchActionCollection. The constructors fill the
' saved-query combo box, but PsWds exists only after initCtrl runs, so ConnectionString must be
' set and initCtrl called before any data method. Every reload runs PsWds.ResetList, reapplies
' Filter, then BindData, which pushes the view into the list through the DvwPsWds setter.
Imports CommonLib
Imports DataAccess
Imports System.Data.SqlClient
Imports CommonLib.Interfaces
Imports System.Windows
Imports System.Windows.Controls
Imports APControls
Imports Crm
Imports Settings
Partial Public Class GridPsWds

    Inherits UserControl

    ''' <summary>
    ''' Raised from LstPsWds_SelectionChanged with the id read through SelectValue; with no
    ''' selection it carries the last cached id, which starts as Guid.Empty.
    ''' </summary>
    Public Event SelectionChanged(ByVal PsWdID As System.Guid)

    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    ''' <summary>
    ''' Raised instead of opening the add dialog when Redirect is True.
    ''' </summary>
    Public Event Click_AddNew()
    ''' <summary>
    ''' Raised instead of the built-in delete when Redirect is True; the row passed is Nothing if
    ''' nothing is selected.
    ''' </summary>
    Public Event Click_Delete(ByVal RvSelected As System.Data.DataRowView)
    Public Event Click_Update(ByVal RvSelected As System.Data.DataRowView)

    ''' <summary>
    ''' When True, New, update and delete do no work themselves and only raise Click_AddNew,
    ''' Click_Update or Click_Delete for the host.
    ''' </summary>
    Public Redirect As Boolean


    ''' <summary>
    ''' Raised after the add dialog closes with Tag "OK", carrying the PsWdID the dialog reports.
    ''' </summary>
    Public Event AddNew(ByVal PsWdID As System.Guid)
    ''' <summary>
    ''' Together with CurrentSortDirection, remembers the last sort so a second click on the same
    ''' header can reverse it.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String
    ''' <summary>
    ''' Passed to the detail dialog only when adding, never when updating.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Key under which ClsQueryManiputation loads, saves and deletes this screen's saved queries.
    ''' </summary>
    Private NameSelection As Object = "PsWds Screen"
    ''' <summary>
    ''' Set while OpenQueries refills CmbQueries so CmbQueries_SelectionChanged ignores the changes
    ''' this causes.
    ''' </summary>
    Private IsLoadingQueries As Boolean

    Private _ConnectionString As String
    Private _UniqueIdentifier As String = ""




    Public Property ConnectionString() As String
        Get
            Return Me._ConnectionString
        End Get
        Set(ByVal value As String)
            Me._ConnectionString = value
        End Set

    End Property

    ''' <summary>
    ''' Replaces any existing data object, so it must run after ConnectionString is set; it binds
    ''' the list and selects row 0 when there are rows.
    ''' </summary>
    Public Sub initCtrl()
        PsWds = New ClsPsWds
        PsWds.ConnectionStringDatabase = Me.ConnectionString
        BindData()
        SelectFirstRow()
    End Sub


    ''' <summary>
    ''' Stores the connection string but does not create PsWds; initCtrl must still be called.
    ''' OpenQueries runs first because statusSearchButton reads the combo's selected query.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me._ConnectionString = ConnectionString
        OpenQueries()
        statusSearchButton()

    End Sub
    Public Property UniqueIdentifier() As String
        Get
            Return Me._UniqueIdentifier
        End Get
        Set(ByVal value As String)
            Me._UniqueIdentifier = value
        End Set
    End Property
    ''' <summary>
    ''' The header Tag holds the column name. A repeat click on an ASC column gives DESC, and any
    ''' other click gives ASC: clicking Hint three times gives ASC, DESC, ASC, and switching to
    ''' Logon restarts at ASC.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim ColumnHeader As GridViewColumnHeader = e.OriginalSource
        Dim SortByField As String
        Dim SortDirection As String = ""
        SortByField = ColumnHeader.Tag
        If SortByField = Me.CurrentSortField And Me.CurrentSortDirection = "ASC" Then
            SortDirection = "DESC"
        Else
            SortDirection = "ASC"
        End If
        Me.CurrentSortDirection = SortDirection
        Me.CurrentSortField = SortByField
        Me.DvwPsWds.Sort = SortByField + " " + SortDirection
    End Sub

#Region "IsRowSelected"


    Private _IsRowSelected As Boolean

    ''' <summary>
    ''' The getter always recomputes from SelectedIndex, so a value given to the setter is
    ''' overwritten on the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If Me.LstPsWds.SelectedIndex = -1 Then
                Me._IsRowSelected = False
            Else
                Me._IsRowSelected = True

            End If

            Return Me._IsRowSelected
        End Get
        Set(ByVal value As Boolean)
            Me._IsRowSelected = value
        End Set
    End Property
#End Region
    Private _SelectValue As Guid
    ''' <summary>
    ''' Reads PsWdID from the selected row and caches it; with no selection it returns the cached
    ''' value, so the setter only matters while nothing is selected.
    ''' </summary>
    Public Property SelectValue() As Guid

        Get
            Dim RvSelected As DataRowView = CType(Me.LstPsWds.SelectedItem, DataRowView)
            If Not RvSelected Is Nothing Then
                Me._SelectValue = CType(RvSelected.Item("PsWdID"), Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal value As System.Guid)
            Me._SelectValue = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the selected index, -1 when none; the setter does nothing.
    ''' </summary>
    Property GetSelectedRows()
        Get
            Return Me.LstPsWds.SelectedIndex
        End Get
        Set(ByVal value)

        End Set
    End Property
    Public Function SelectFirstRow() As Boolean
        If Me.DvwPsWds.Count > 0 Then
            Me.SelectRow(0)
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Used after reloads to restore a position by index, and scrolls the chosen row into view.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        Me.LstPsWds.SelectedIndex = Row
        Dim RvSelected As DataRowView = Me.LstPsWds.SelectedItem
        Me.LstPsWds.ScrollIntoView(RvSelected)
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        OpenQueries()
        statusSearchButton()
    End Sub

    ''' <summary>
    ''' Enables or disables the search actions according to whether the selected saved query is
    ''' Editable.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim q As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ColActionFields.statusSearchButton(q.Editable)
    End Sub

    Private _DvwPsWds As DataView
    ''' <summary>
    ''' The setter also sets LstPsWds.DataContext, so every rebinding of the list goes through here.
    ''' </summary>
    Public Property DvwPsWds() As DataView
        Get
            Return _DvwPsWds
        End Get
        Set(ByVal value As DataView)
            _DvwPsWds = value
            LstPsWds.DataContext = _DvwPsWds
        End Set
    End Property

    Public Property PsWds() As ClsPsWds
        Get
            Return _PsWds
        End Get
        Set(ByVal value As ClsPsWds)
            _PsWds = value
        End Set
    End Property


    Private _PsWds As ClsPsWds

    Public Function BindData() As Boolean
        Me.DvwPsWds = Me.PsWds.DvwPsWds

    End Function

    Private _FilerValue As Integer
    Private _Filter As String

    ''' <summary>
    ''' Stores the filter in the same field the Filter property uses, so later reloads after add,
    ''' update, delete or query reset apply it again.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        Me.PsWds.DvwPsWds.RowFilter = Filter


        Me.DvwPsWds = Me.PsWds.DvwPsWds

    End Function

    ''' <summary>
    ''' The dialog sets Tag to "OK" when it saves. The list is then reloaded and the last row of the
    ''' view is selected; with 5 rows after the reload it selects index 4.
    ''' </summary>
    Sub AddNewRecord()
        Dim ScrlFrm As New ScrPsWdsDetail
        ScrlFrm.PsWds = Me.PsWds
        ScrlFrm.DefaulValues = Me.DefaulValues
        ScrlFrm.StatusAddNew()
        ScrlFrm.Owner = Window.GetWindow(Me)
        ScrlFrm.ShowDialog()
        If ScrlFrm.Tag = "OK" Then
            PsWds.ResetList()
            PsWds.DvwPsWds.RowFilter = Me.Filter
            Me.BindData()
            Me.SelectRow(PsWds.DvwPsWds.Count - 1)
            RaiseEvent AddNew(ScrlFrm.PsWdID)
        End If
    End Sub

    Private Sub NewClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Redirect Then RaiseEvent Click_AddNew() Else Me.AddNewRecord()
    End Sub


    ''' <summary>
    ''' Linear scan that selects the first row whose PsWdID matches; with no match the selection
    ''' stays as it was.
    ''' </summary>
    Public Sub SelectRowByID(ByVal PsWdID As System.Guid)
        Dim intRow As Integer
        For intRow = 0 To Me.DvwPsWds.Count - 1
            If CType(Me.DvwPsWds.Item(intRow).Item("PsWdID"), Guid) = PsWdID Then
                Me.LstPsWds.SelectedItem = Me.DvwPsWds.Item(intRow)
                Exit For
            End If
        Next
    End Sub


    ''' <summary>
    ''' sender is a row's icon Image whose Tag holds that row's id. The selection moves only when it
    ''' differs, so the next edit or delete acts on the clicked row. Any exception is swallowed and
    ''' the action goes on with the current selection.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender)
        Try
            Dim ImgIcon As Image = CType(sender, Image)
            Dim rvActualizar As DataRowView = CType(Me.LstPsWds.SelectedItem, DataRowView)

            If rvActualizar Is Nothing Then
                Me.SelectRowByID(ImgIcon.Tag)
            ElseIf Not ClsGuid.ToGuid(rvActualizar("PsWdID")) = ClsGuid.ToGuid(ImgIcon.Tag) Then
                Me.SelectRowByID(ImgIcon.Tag)
            End If
        Catch ex As Exception

        End Try


    End Sub

    Public Sub UpdateRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(sender)
        Me.UpdateRecord()


    End Sub

    Public Sub DeleteRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(sender)
        Me.DeleteRecord()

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
    ''' The index is saved before the dialog opens and reselected afterwards, whether the dialog was
    ''' confirmed or cancelled.
    ''' </summary>
    Public Sub UpdateRecord()

        If Me.Redirect Then
            Dim RvSelected As DataRowView = CType(Me.LstPsWds.SelectedItem, DataRowView)
            RaiseEvent Click_Update(RvSelected)
            Exit Sub
        End If

        If Not Me.IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim intRow As Integer = GetSelectedRows
        Dim PsWdID As Guid = SelectValue
        Dim ScrlFrm As New ScrPsWdsDetail
        ScrlFrm.PsWds = PsWds
        ScrlFrm.StatusUpdate(PsWdID)
        ScrlFrm.Owner = Window.GetWindow(Me)
        ScrlFrm.ShowDialog()
        If ScrlFrm.Tag = "OK" Then
            PsWds.ResetList()
            PsWds.DvwPsWds.RowFilter = Me.Filter
            BindData()

        End If
        Me.SelectRow(intRow)
    End Sub
    ''' <summary>
    ''' Fetch loads the selected record so its PassWordName can appear in the prompt and Delete acts
    ''' on it.
    ''' </summary>
    Public Sub DeleteRecord()
        If Redirect Then
            Dim RvSelected As DataRowView = CType(Me.LstPsWds.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(RvSelected)
            Exit Sub
        End If

        Dim PsWdID As Guid = SelectValue
        PsWds.Fetch(PsWdID)


        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & PsWds.PassWordName & "?", "Albatross Rss", Window.GetWindow(Me)) = True Then
            Dim intRow As Integer = LstPsWds.SelectedIndex
            If PsWds.Delete() = False Then
                MsgBox(PsWds.ErrorMessage)
            Else
                ' After a successful Delete, SaveAll persists the change and Refresh.Refresh_PsWds
                ' is raised before the list is reloaded.
                PsWds.SaveAll()
                Refresh.Refresh_PsWds = True
                PsWds.ResetList()
                PsWds.DvwPsWds.RowFilter = Me.Filter
                Me.BindData()
                ' Selects the row above the deleted one: index 3 gives 2, and index 1 or 0 gives
                ' 0. Nothing is selected when the list is empty.
                If PsWds.DvwPsWds.Count > 0 Then
                    If intRow - 1 > 0 Then
                        Me.SelectRow(intRow - 1)
                    Else
                        Me.SelectRow(0)
                    End If
                End If

            End If
        End If
    End Sub

    Private Sub LstPsWds_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstPsWds.SelectionChanged
        Dim intRow As Integer = GetSelectedRows
        Dim PsWdID As Guid = SelectValue
        RaiseEvent SelectionChanged(PsWdID)


    End Sub
    ''' <summary>
    ''' Leaves fixed margins around the list: a 800 by 600 call gives a list 765 wide and 540 high.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        Me.LstPsWds.Width = width - 35
        Me.LstPsWds.Height = height - 60

    End Sub
    Private _IdealWidth As Integer
    ''' <summary>
    ''' The getter sums the header widths of all GridView columns and ignores any value given to the
    ''' setter; each header must be a GridViewColumnHeader.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get

            Dim gv As GridView = LstPsWds.View
            Dim gvc As GridViewColumn
            Dim total As Integer

            For Each gvc In gv.Columns
                Dim hdrColumn As GridViewColumnHeader = gvc.Header
                total = total + hdrColumn.Width
            Next
            Return total
        End Get
        Set(ByVal value As Integer)
            Me._IdealWidth = value
        End Set
    End Property
    ''' <summary>
    ''' Adds about 13.89 per column plus one more. Four columns totalling 400 give 400 + 5 × 13.89 ≈
    ''' 469. Results under 300 become 350, while 300 to 349 are kept.
    ''' </summary>
    Function GetIdealWidth() As Integer
        Dim gv As GridView = LstPsWds.View
        Dim Width As Integer = IdealWidth + (gv.Columns.Count + 1) * 13.88888889
        If Width < 300 Then
            Width = 350
        End If
        Return Width
    End Function
    Private Sub LstPsWds_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstPsWds.MouseDoubleClick
        UpdateRecord()
    End Sub
    Private Sub GridPsWds_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
    End Sub
    Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub

    ''' <summary>
    ''' Replaces the bound view with the result of ColActionFields.SQL, so Filter is not applied
    ''' here; any error is shown in a message box.
    ''' </summary>
    Sub searchSQl()
        Try
            Me.DvwPsWds = PsWds.GetListPsWds(ColActionFields.SQL)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the criteria panel from scratch, discarding entered criteria.
    ''' </summary>
    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click

        SearchInit()
        statusSearchButton()


    End Sub
    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub

    ''' <summary>
    ''' Ignored before the control has loaded and while OpenQueries runs. Index 0 means no saved
    ''' query: the criteria panel is cleared and the full list reloaded with Filter. Any other item
    ''' rebuilds the fields, loads its stored criteria into ColActionFields and runs the search.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        If (Not Me.IsLoaded) Or IsLoadingQueries Then Exit Sub
        statusSearchButton()

        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            PsWds.ResetList()
            PsWds.DvwPsWds.RowFilter = Me.Filter
            BindData()
            Exit Sub
        End If

        SearchInit()
        Dim MyQueryItem As QueryItem
        MyQueryItem = CmbQueries.SelectedItem

        ClsQueryManiputation.Open(MyQueryItem.Name, NameSelection, ColActionFields)
        searchSQl()

    End Sub
    ''' <summary>
    ''' Runs on the criteria panel's hide action, leaving the combo at index 0 and the panel empty.
    ''' </summary>
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' Going back to index 0 fires CmbQueries_SelectionChanged, which rebuilds the unfiltered
        ' list once the control is loaded.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If CmbQueries.SelectedIndex = 0 Then
            PsWds.ResetList()
            PsWds.DvwPsWds.RowFilter = Me.Filter
            BindData()
        End If
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
    End Sub
    ''' <summary>
    ''' Both clears are needed so no fields or criteria from an earlier search remain. AllFields
    ''' must be assigned before AddCriteria and BuildScreen, which draw the four string fields into
    ''' GrdSelection by column name and caption.
    ''' </summary>
    Public Sub SearchInit()
        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()
        Dim PSearch As New ClsFieldsSearchCollection
        Dim ColSearch As New ClsFieldsSearch
        ColSearch.Name = "PassWordName"
        ColSearch.Caption = "Name"
        ColSearch.TypeField = ETypeField.MfcString
        PSearch.Add(ColSearch)

        ColSearch = New ClsFieldsSearch
        ColSearch.Name = "LogonID"
        ColSearch.Caption = "Logon"
        ColSearch.TypeField = ETypeField.MfcString
        PSearch.Add(ColSearch)



        ColSearch = New ClsFieldsSearch
        ColSearch.Name = "Pswd"
        ColSearch.Caption = "Password"
        ColSearch.TypeField = ETypeField.MfcString
        PSearch.Add(ColSearch)

        ColSearch = New ClsFieldsSearch
        ColSearch.Name = "Hint"
        ColSearch.Caption = "Hint"
        ColSearch.TypeField = ETypeField.MfcString
        PSearch.Add(ColSearch)
        ColActionFields.AllFields = PSearch
        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(GrdSelection)

    End Sub
    ''' <summary>
    ''' Declared WithEvents so its search, hide and view save or delete events reach the handlers
    ''' here; the same instance holds the criteria for searching, loading and saving queries.
    ''' </summary>
    Private WithEvents ColActionFields As New ClsFieldsSearchActionCollection
    ''' <summary>
    ''' Overwrites the saved query that is currently selected, under its own name.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim qq As QueryItem = CmbQueries.SelectedItem

        ClsQueryManiputation.save(qq.Name, NameSelection, ColActionFields)

    End Sub
    ''' <summary>
    ''' InputBox returns an empty string on Cancel, which skips the save; OpenQueries then refills
    ''' the combo so the new query is listed.
    ''' </summary>
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim name As String = InputBox("Name for Query", "Save")
        If name <> "" Then
            ClsQueryManiputation.save(name, NameSelection, ColActionFields)

            OpenQueries()


        End If

    End Sub

    ''' <summary>
    ''' Deletes the selected saved query, clears the criteria panel and refills the combo.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim qq As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.DeleteQuery(qq, NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()
    End Sub
    Public Sub HideButton()
        Me.BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub
End Class
Public Class ListViewItemStyleSelectorPsWds
    Inherits StyleSelector

    Private i As Object = 0

    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As System.Windows.DependencyObject) As System.Windows.Style


    End Function
End Class
