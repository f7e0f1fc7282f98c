' Shows user groups in a sortable list, and lets the user add, edit, delete and search them. The
' data comes from a ClsUserGroups object that initCtrl creates from ConnectionString. Its DataView
' is pushed into the list through DvwUserGroups. Each reload calls ResetList, reapplies the stored
' Filter as RowFilter and rebinds. Edits open ScrUserGroupsDetail as a modal dialog, unless
' Redirect is set, in which case the host gets Click_AddNew, Click_Update or Click_Delete instead.
' Saved searches are listed in CmbQueries, and ColActionFields builds the criteria panel in
' GrdSelection and supplies the SQL whose result replaces the list's view.
Imports System.Data.SqlClient
Imports System.Windows.Automation.Peers
Imports Crm
Imports APControls
Imports System.Windows
Imports System.Windows.Controls
Imports CommonLib
Imports CommonLib.ClsPublic
Imports UserControls.ClsQueryManiputation
Imports System.Data
Public Class GridUserGroups
    Inherits Windows.Controls.UserControl
    ''' <summary>
    ''' Raised on every change of the list selection, carrying the value SelectValue returns at that
    ''' moment.
    ''' </summary>
    Public Event SelectionChanged(ByVal UserGroupID As Guid)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    'this Properties Redirect used only when grdmain is used (for magement), in other case must be false
    Public Redirect As Boolean
    ''' <summary>
    ''' Raised only after the detail dialog for a new record closes with Tag "OK", carrying the ID
    ''' the dialog reports.
    ''' </summary>
    Public Event AddNew(ByVal UserGroupID As Guid)
    ''' <summary>
    ''' Remembered across header clicks so that a second click on the same column can flip the
    ''' direction.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String
    ''' <summary>
    ''' Handed to the detail dialog in AddNewRecord, and only there, so update dialogs never receive
    ''' it.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Key under which this screen's saved queries are stored; every ClsQueryManiputation call here
    ''' passes it.
    ''' </summary>
    Private NameSelection As Object = "UserGroups Screen"
    ''' <summary>
    ''' True while OpenQueries repopulates CmbQueries, so that CmbQueries_SelectionChanged ignores
    ''' the changes this causes.
    ''' </summary>
    Private IsLoadingQueries As Boolean
    ''' <summary>
    ''' Must run after ConnectionString is set, because the parameterless constructor leaves it
    ''' unset. Every member that touches UserGroups depends on this call having created the object.
    ''' </summary>
    Public Sub initCtrl()
        UserGroups = New ClsUserGroups
        UserGroups.ConnectionStringDatabase = ConnectionString
        BindData()
        Me.SelectFirstRow()
    End Sub
    Dim _ConnectionString As String
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal Value As String)
            _ConnectionString = Value
        End Set
    End Property
    Public Sub New(ByVal ConnectionString As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        _ConnectionString = ConnectionString
        OpenQueries()
        statusSearchButton()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Dim _UniqueIdentifier As String = ""
    Public Property UniqueIdentifier() As String
        Set(ByVal value As String)
            _UniqueIdentifier = value
        End Set
        Get
            Return _UniqueIdentifier
        End Get
    End Property

    ''' <summary>
    ''' The column's Tag holds the DataView column name. For example, a first click on a header
    ''' tagged GroupName sorts "GroupName ASC", a second click gives "GroupName DESC" and a third
    ''' gives ASC again. Clicking a different column always starts at ASC.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim column As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)
        Dim sortField As String
        Dim sortDirection As String = ""
        sortField = column.Tag
        If sortField = CurrentSortField And CurrentSortDirection = "ASC" Then
            sortDirection = "DESC"
        Else
            sortDirection = "ASC"
        End If

        CurrentSortDirection = sortDirection
        CurrentSortField = sortField
        DvwUserGroups.Sort = sortField & " " & sortDirection
    End Sub

    Dim _IsRowSelected As Boolean
    ''' <summary>
    ''' The getter ignores any stored value and derives the answer from SelectedIndex alone, so the
    ''' setter has no lasting effect.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If LstUserGroups.SelectedIndex = -1 Then
                _IsRowSelected = False
            Else : _IsRowSelected = True
            End If
            Return _IsRowSelected
        End Get
        Set(ByVal value As Boolean)
            _IsRowSelected = value
        End Set
    End Property

    Dim _SelectValue As Guid
    ''' <summary>
    ''' With no row selected, the getter returns whatever value was last read or set, not a fresh
    ''' one.
    ''' </summary>
    Public Property SelectValue() As Guid
        Get
            Dim rv As DataRowView = CType(Me.LstUserGroups.SelectedItem, DataRowView)
            If Not rv Is Nothing Then
                _SelectValue = CType(rv.Item("UserGroupID"), Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal value As Guid)
            _SelectValue = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the selected index (-1 when nothing is selected); the setter discards its value.
    ''' </summary>
    Public Property GetSelectedRows() As Object
        Get
            Return LstUserGroups.SelectedIndex
        End Get
        Set(ByVal value As Object)
        End Set
    End Property
    Public Function SelectFirstRow() As Boolean
        If DvwUserGroups.Count > 0 Then
            SelectRow(0)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Assumes Row is within the view; ScrollIntoView keeps the chosen row visible after a reload.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        LstUserGroups.SelectedIndex = Row
        Dim Rv As DataRowView
        Rv = LstUserGroups.SelectedItem
        LstUserGroups.ScrollIntoView(Rv)
    End Sub
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        OpenQueries()
        statusSearchButton()

    End Sub
    ''' <summary>
    ''' Enables or disables the search button according to whether the query selected in CmbQueries
    ''' is editable.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim NewItem As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ColActionFields.statusSearchButton(NewItem.Editable)
    End Sub

    Dim _DvwUserGroups As DataView
    Public Property DvwUserGroups() As DataView
        Get
            Return _DvwUserGroups
        End Get
        Set(ByVal value As DataView)
            _DvwUserGroups = value
            LstUserGroups.DataContext = _DvwUserGroups
        End Set
    End Property
    Dim _UserGroups As ClsUserGroups
    Public Property UserGroups() As ClsUserGroups
        Get
            Return _UserGroups
        End Get
        Set(ByVal Value As ClsUserGroups)
            _UserGroups = Value
        End Set
    End Property
    Public Function BindData() As Boolean
        Me.DvwUserGroups = UserGroups.DvwUserGroups
    End Function
    ''' <summary>
    ''' Stores the filter as well as applying it, so that later reloads after add, update, delete or
    ''' query reset reapply the same RowFilter.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        Me.UserGroups.DvwUserGroups.RowFilter = Filter
        Me.DvwUserGroups = Me.UserGroups.DvwUserGroups
    End Function

    ''' <summary>
    ''' After a successful save, the list is reloaded and the last row of the view is selected, on
    ''' the expectation that the new group appears there.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim f As New ScrUserGroupsDetail
        f.UserGroups = Me.UserGroups
        f.DefaulValues = Me.DefaulValues
        f.StatusAddNew()
        f.Owner = Window.GetWindow(Me)
        Call f.ShowDialog()
        If f.Tag = "OK" Then
            Me.UserGroups.ResetList()
            Me.UserGroups.DvwUserGroups.RowFilter = Filter
            Me.BindData()
            Me.SelectRow(Me.UserGroups.DvwUserGroups.Count - 1)
            RaiseEvent AddNew(f.UserGroupID)
        End If

    End Sub

    Private Sub NewClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Redirect Then
            RaiseEvent Click_AddNew()
        Else
            Me.AddNewRecord()
        End If


    End Sub
    ''' <summary>
    ''' Linear search of the current view; if no row matches, the selection stays unchanged.
    ''' </summary>
    Public Sub SelectRowByID(ByVal UserGroupID As Guid)
        For k As Integer = 0 To DvwUserGroups.Count - 1
            If CType(DvwUserGroups(k)("UserGroupID"), Guid) = UserGroupID Then
                LstUserGroups.SelectedItem = DvwUserGroups(k)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Row icons carry their record's ID in Tag, and clicking one selects that row first so the
    ''' following update or delete acts on it. Any exception, such as a sender that is not an Image,
    ''' is swallowed and the selection is left as it was.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        'select the current record with the same tag in the picture
        Dim myPicture As Image
        Dim rv As System.Data.DataRowView
        Try
            myPicture = CType(sender, Image)
            rv = CType(Me.LstUserGroups.SelectedItem, DataRowView)

            If rv Is Nothing Then
                Me.SelectRowByID(myPicture.Tag)
                Exit Sub
            End If

            Dim idrecord As String
            idrecord = ClsGuid.ToGuid(rv("UserGroupID"))
            If idrecord <> ClsGuid.ToGuid(myPicture.Tag) Then
                Me.SelectRowByID(myPicture.Tag)
            End If
        Catch

        End Try
    End Sub
    Public Sub UpdateRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Me.SelectRecordPicture(sender)
        Call UpdateRecord()
    End Sub
    Public Sub DeleteRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Me.SelectRecordPicture(sender)
        Call DeleteRecord()
    End Sub
    Dim _FilerValue As Integer
    Public Property FilterValue() As Integer
        Get
            Return _FilerValue
        End Get
        Set(ByVal value As Integer)
            _FilerValue = value
        End Set
    End Property
    Dim _Filter As String
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property

    ''' <summary>
    ''' Captures the selected index before the dialog opens and reselects by that index afterwards,
    ''' so after a reload the same position, not necessarily the same group, ends up selected.
    ''' </summary>
    Public Sub UpdateRecord()
        If Redirect Then
            Dim rv As System.Data.DataRowView
            rv = Me.LstUserGroups.SelectedItem
            RaiseEvent Click_Update(rv)
            Exit Sub
        End If
        If Not Me.IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim selectedrow As Integer = Me.GetSelectedRows
        Dim RowSelected As Guid

        RowSelected = Me.SelectValue

        Dim f As New ScrUserGroupsDetail
        f.UserGroups = Me.UserGroups

        f.StatusUpdate(RowSelected)
        f.Owner = Window.GetWindow(Me)
        Call f.ShowDialog()
        If f.Tag = "OK" Then
            Me.UserGroups.ResetList()
            Me.UserGroups.DvwUserGroups.RowFilter = Filter
            Me.BindData()
        End If
        Me.SelectRow(selectedrow)
    End Sub
    ''' <summary>
    ''' Fetch loads the record so that its GroupName can be shown in the confirmation prompt.
    ''' </summary>
    Public Sub DeleteRecord()
        If Redirect Then
            Dim rv As System.Data.DataRowView
            rv = Me.LstUserGroups.SelectedItem
            RaiseEvent Click_Delete(rv)
            Exit Sub
        End If
        Dim RowSelected As Guid
        RowSelected = Me.SelectValue
        Me.UserGroups.Fetch(RowSelected)
        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & Me.UserGroups.GroupName & "?", "Albatross Rss", Window.GetWindow(Me)) Then
            Dim index As Integer = LstUserGroups.SelectedIndex
            ' A failed Delete shows the class's ErrorMessage and stops before SaveAll, so nothing
            ' is saved and the list is not reloaded.
            If Not Me.UserGroups.Delete() Then
                MsgBox(Me.UserGroups.ErrorMessage)
                Exit Sub
            End If
            Me.UserGroups.SaveAll()
            Refresh.Refresh_UserGroups = True
            Me.UserGroups.ResetList()
            Me.UserGroups.DvwUserGroups.RowFilter = Filter
            Me.BindData()
            ' Selects the row above the deleted one, or the first row. For example, index 3
            ' selects 2, while index 1 and index 0 both select 0.
            If UserGroups.DvwUserGroups.Count > 0 Then
                If index - 1 > 0 Then
                    SelectRow(index - 1)
                Else
                    SelectRow(0)
                End If

            End If

        End If
    End Sub
    Private Sub LstUserGroups_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstUserGroups.SelectionChanged
        Dim selectedrow As Integer = Me.GetSelectedRows
        Dim RowSelected As Guid
        RowSelected = Me.SelectValue
        RaiseEvent SelectionChanged(RowSelected)
    End Sub
    ''' <summary>
    ''' Subtracts fixed margins; for example, 400 by 300 gives a list 365 wide and 240 high.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        LstUserGroups.Width = width - 35
        LstUserGroups.Height = height - 60
    End Sub
    Dim _IdealWidth As Integer
    ''' <summary>
    ''' Inside the getter, the property name acts as its return variable, starting at zero on each
    ''' read. So it sums the header widths of all columns and never reads _IdealWidth.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get
            Dim gvc As GridViewColumn
            Dim Head As GridViewColumnHeader
            Dim gv As GridView = CType(LstUserGroups.View, GridView)
            For Each gvc In gv.Columns
                Head = gvc.Header
                IdealWidth = IdealWidth + Head.Width
            Next
            Return IdealWidth
        End Get
        Set(ByVal Value As Integer)
            _IdealWidth = Value
        End Set
    End Property
    ''' <summary>
    ''' Adds about 13.9 per column plus one for padding. For example, three columns whose headers
    ''' total 200 give 200 + 4 × 13.89 ≈ 256, which is under 300 and so becomes 350.
    ''' </summary>
    Public Function GetIdealWidth() As Integer
        Dim gv As GridView = CType(LstUserGroups.View, GridView)
        Dim myIdealWidth As Integer
        myIdealWidth = Me.IdealWidth + (gv.Columns.Count + 1) * 13.88888889
        If myIdealWidth < 300 Then myIdealWidth = 350
        Return myIdealWidth
    End Function

    Private Sub LstUserGroups_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstUserGroups.MouseDoubleClick
        Me.UpdateRecord()
    End Sub
    Private Sub GridUserGroups_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub

    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub

    ''' <summary>
    ''' The view returned by the query replaces the list without the stored Filter being applied.
    ''' </summary>
    Public Sub searchSQl()
        Try
            ' On any error the message is shown and the previous view stays in place.
            Me.DvwUserGroups = Me.UserGroups.GetListUserGroups(Me.ColActionFields.SQL)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        Me.SearchInit()
        statusSearchButton()
    End Sub

    Public Sub OpenQueries()

        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(Me.CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub
    ''' <summary>
    ''' Ignores changes before the control is loaded and while OpenQueries is refilling the combo.
    ''' Index 0 means no saved query: the criteria panel is cleared and the full filtered list is
    ''' reloaded.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        If (Not Me.IsLoaded) Or IsLoadingQueries Then
            Exit Sub
        End If
        statusSearchButton()
        If Me.CmbQueries.SelectedIndex = 0 Then
            Me.GrdSelection.Children.Clear()
            Me.UserGroups.ResetList()
            Me.UserGroups.DvwUserGroups.RowFilter = Filter
            Me.BindData()
            Exit Sub

        End If
        ' The search fields must be rebuilt before Open loads the saved query's criteria into
        ' ColActionFields, and searchSQl then runs the resulting SQL.
        Me.SearchInit()
        Dim NewItem As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.Open(NewItem.Name, NameSelection, ColActionFields)
        searchSQl()

    End Sub
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' Setting index 0 raises CmbQueries_SelectionChanged, which reloads the unqueried list
        ' once the control is loaded.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If Me.CmbQueries.SelectedIndex = 0 Then
            Me.UserGroups.ResetList()
            Me.UserGroups.DvwUserGroups.RowFilter = Filter
            Me.BindData()
        End If
        Me.CmbQueries.SelectedIndex = 0
        Me.GrdSelection.Children.Clear()
    End Sub
    ''' <summary>
    ''' Clears the old criteria, then defines the four searchable columns by name, caption and type.
    ''' allfields must be assigned before AddCriteria and BuildScreen, which draw the panel into
    ''' GrdSelection.
    ''' </summary>
    Public Sub SearchInit()
        ColActionFields.AllFields.ClearAll()
        Me.ColActionFields.clearAll()
        Dim Colfields As New ClsFieldsSearchCollection
        Dim NewField2 As New ClsFieldsSearch

        NewField2.Name = "GroupName"
        NewField2.Caption = "Group Name"
        NewField2.TypeField = ETypeField.TFText
        Colfields.Add(NewField2)

        NewField2 = New ClsFieldsSearch
        NewField2.Name = "Administrator"
        NewField2.Caption = "Administrator"
        NewField2.TypeField = ETypeField.TFBoolean
        Colfields.Add(NewField2)


        NewField2 = New ClsFieldsSearch
        NewField2.Name = "UserCanAddPrivateLinks"
        NewField2.Caption = "User can Add Private Favorites"
        NewField2.TypeField = ETypeField.TFBoolean
        Colfields.Add(NewField2)

        NewField2 = New ClsFieldsSearch
        NewField2.Name = "EveryThingExceptThis"
        NewField2.Caption = "Group can see everything except the selected Items"
        NewField2.TypeField = ETypeField.TFBoolean
        Colfields.Add(NewField2)

        Me.ColActionFields.allfields = Colfields
        Me.ColActionFields.AddCriteria()
        Me.ColActionFields.BuildScreen(GrdSelection)

    End Sub

    ''' <summary>
    ''' Declared WithEvents so its search, hide and view-save buttons reach the handlers in this
    ''' class.
    ''' </summary>
    WithEvents ColActionFields As New ClsFieldsSearchActionCollection

    ''' <summary>
    ''' Overwrites the query currently selected in CmbQueries with the present criteria.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim NewItem As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.save(NewItem.Name, NameSelection, ColActionFields)

    End Sub
    ''' <summary>
    ''' An empty name, as from a cancelled InputBox, saves nothing; after a save the combo is
    ''' reloaded so the new entry appears.
    ''' </summary>
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim name As String = InputBox("Name for Query", "Save")
        If name <> "" Then
            ClsQueryManiputation.save(name, NameSelection, ColActionFields)
            OpenQueries()
        End If
    End Sub
    ''' <summary>
    ''' Deletes the selected query, clears the criteria panel and reloads the combo list.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim NewItem As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.DeleteQuery(NewItem, NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()
    End Sub
    Public Sub HideButton()
        Me.BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub

End Class
''' <summary>
''' Style selector for the list items; SelectStyle returns Nothing for every item, so items keep
''' their default style.
''' </summary>
Public Class ListViewItemStyleSelectorUserGroups
    Inherits StyleSelector

    Private itemIndex As Object
    Public Sub New()
        itemIndex = 0
    End Sub

    Public Overloads Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style


    End Function

End Class
