' Shows map records in a WPF ListView bound to a DataView taken from a Crm.ClsMap, with add, edit,
' delete, reorder, export and saved-query search. initCtrl creates the ClsMap, binds its view
' sorted by Sequence and selects the first row. After each edit, delete or move, the list is
' rebuilt in a fixed order: ResetList, then Filter is reapplied as the RowFilter, then BindData
' runs, then a row is reselected by index. When Redirect is True, new, update and delete raise
' events for the host instead of opening the detail dialog. SearchInit builds the criteria into
' ColActionFields, and that object's events run, save and delete the queries listed in CmbQueries.
Imports System.Windows
Imports System.Windows.Controls


Public Class GridMap

    Public Event SelectionChanged(ByVal MapID As Guid)
    ''' <summary>
    ''' Raised by Link_Map with the hyperlink's Tag as url, empty name and identifier,
    ''' UniqueIdentifier as Parent and confirmation set to False.
    ''' </summary>
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    ''' <summary>
    ''' When True, NewClick, UpdateRecord and DeleteRecord only raise Click_AddNew, Click_Update or
    ''' Click_Delete and leave the record handling to the host.
    ''' </summary>
    Public Redirect As Boolean
    Public Event AddNew(ByVal MapID As Guid)
    ''' <summary>
    ''' Holds the last header sort so a second click on the same column can toggle it. BindData
    ''' resets the field to "Sequence" but leaves the direction as it was.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String
    ''' <summary>
    ''' Passed to the detail screen on add. AddNewRecord supplies a "GroupID" entry from
    ''' ClsGroups.GetDefaultID when this table has none.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Key under which ClsQueryManiputation loads, saves and deletes this screen's queries.
    ''' </summary>
    Private NameSelection As Object = "Map Screen"

    ''' <summary>
    ''' Must run after ConnectionString is set and before any method that reads Map. Until it runs,
    ''' Map is Nothing and BindData would throw a NullReferenceException.
    ''' </summary>
    Public Sub initCtrl()
        Dim NewMap As New Crm.ClsMap
        Map = NewMap
        Map.ConnectionStringDatabase = ConnectionString
        BindData()
        SelectFirstRow()
    End Sub

    Private _ConnectionString As String

    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal Value As String)
            _ConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores the connection string and fills CmbQueries, but binds no data. initCtrl does the
    ''' binding.
    ''' </summary>
    Sub New(ByVal ConnectionString As String)


        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _ConnectionString = ConnectionString
        OpenQueries()
        ' statusSearchButton casts CmbQueries.SelectedItem to QueryItem and reads Editable, so
        ' OpenQueries must leave an item selected before this call.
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

    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim currentColumnHeader As GridViewColumnHeader = e.OriginalSource 'Get the clicked column's header 
        Dim newSortField As String = "" 'Specify a sort field parameter 
        Dim newSortDirection As String = "" 'Specify a sort direction parameter 
        ' The header's Tag holds the column name used in the DataView sort expression.
        newSortField = currentColumnHeader.Tag

        'If the same field is clicked twice within the listview, toggle the sort direction (ASC/DESC) 
        If newSortField = CurrentSortField And CurrentSortDirection = "ASC" Then
            newSortDirection = "DESC"
        Else
            newSortDirection = "ASC"
        End If

        CurrentSortDirection = newSortDirection
        CurrentSortField = newSortField
        DvwMap.Sort = newSortField & " " & newSortDirection
        ' Moving a row swaps Sequence with its neighbour in the view, which only matches what the
        ' user sees in Sequence order. The buttons stay off until BindData or BindDataFilter
        ' re-enables them.
        BtnUp.IsEnabled = False
        BtnDown.IsEnabled = False
        BtnDown.Opacity = 0.5
        BtnUp.Opacity = 0.5
    End Sub

    Private Sub Link_Map(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim hlb As Documents.Hyperlink = CType(sender, Documents.Hyperlink)
        RaiseEvent NavigateClick(hlb.Tag, "", "", UniqueIdentifier, False)
    End Sub

    Private _IsRowSelected As Boolean
    Public Property IsRowSelected() As Boolean
        Get
            ' The getter ignores the stored value and derives the result from SelectedIndex each
            ' time.
            If LstMap.SelectedIndex = -1 Then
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
    Public Property SelectValue() As Guid
        Get
            ' Reads MapID from the selected row. With no selection it returns whatever was last
            ' read or set, which is Guid.Empty at first.
            Dim OLine As DataRowView = CType(LstMap.SelectedItem, DataRowView)
            If OLine IsNot Nothing Then
                _SelectValue = CType(OLine.Item("MapID"), Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal Value As Guid)
            _SelectValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns SelectedIndex (-1 when nothing is selected) as Object. The setter discards the
    ''' value.
    ''' </summary>
    Public Property GetSelectedRows As Object
        Get
            Return LstMap.SelectedIndex
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    Public Function SelectFirstRow() As Boolean
        If DvwMap.Count > 0 Then
            SelectRow(0)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Selects by position in the current view order and scrolls that row into view.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        LstMap.SelectedIndex = Row
        Dim O As DataRowView = CType(LstMap.SelectedItem, DataRowView)
        LstMap.ScrollIntoView(O)
    End Sub

    ''' <summary>
    ''' Leaves ConnectionString unset and also sets the up/down opacity from the current selection.
    ''' </summary>
    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        OpenQueries()
        statusSearchButton()
        statusButton()
    End Sub


    ''' <summary>
    ''' Passes the selected query's Editable flag so the criteria collection can set its search
    ''' buttons.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim Line As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ColActionFields.statusSearchButton(Line.Editable)
    End Sub

    Private _DvwMap As DataView
    Public Property DvwMap() As DataView
        Get
            Return _DvwMap
        End Get
        Set(ByVal Value As DataView)
            ' Setting DataContext rebinds the ListView, so each assignment here, from BindData,
            ' BindDataFilter or searchSQl, refreshes the grid.
            _DvwMap = Value
            LstMap.DataContext = _DvwMap
        End Set
    End Property

    Private _Map As Crm.ClsMap
    Public Property Map() As Crm.ClsMap
        Get
            Return _Map
        End Get
        Set(ByVal Value As Crm.ClsMap)
            _Map = Value
        End Set
    End Property

    ''' <summary>
    ''' Sorts the ClsMap view by Sequence and exposes it. The RowFilter already on Map.DvwMap is
    ''' kept, so callers set it to Filter before calling.
    ''' </summary>
    Public Function BindData() As Boolean
        CurrentSortField = "Sequence"
        Map.DvwMap.Sort = "Sequence"
        DvwMap = Map.DvwMap
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True
    End Function

    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        ' Stored so later reloads after add, update, delete or move reapply the same filter.
        _Filter = Filter
        Map.DvwMap.RowFilter = Filter
        Map.DvwMap.Sort = "Sequence"
        DvwMap = Map.DvwMap
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True
    End Function

    Public Sub AddNewRecord()
        Dim ScrMapDetail As New ScrMapDetail

        ScrMapDetail.Map = Map
        ScrMapDetail.DefaulValues = DefaulValues
        ' The dialog needs a group. When none is given, the default group's ID is supplied.
        If Not DefaulValues.ContainsKey("GroupID") Then
            Dim GroupDefault As New Crm.ClsGroups
            ' Hashtable.Add throws ArgumentException on a duplicate key, so any existing entry in
            ' the dialog's table is removed first.
            ScrMapDetail.DefaulValues.Remove("GroupID")
            ScrMapDetail.DefaulValues.Add("GroupID", GroupDefault.GetDefaultID)
        End If

        ScrMapDetail.StatusAddNew()
        ScrMapDetail.Owner = Window.GetWindow(Me)
        ScrMapDetail.ShowDialog()
        ' The dialog sets Tag to "OK" on success. The list is then reloaded, the last row of the
        ' Sequence-sorted view is selected, and AddNew reports the dialog's MapID.
        If ScrMapDetail.Tag = "OK" Then
            Map.ResetList()
            Map.DvwMap.RowFilter = Filter
            BindData()
            SelectRow(Map.DvwMap.Count - 1)
            RaiseEvent AddNew(ScrMapDetail.MapID)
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
    ''' Linear scan of the current view. When no row matches, the selection is left unchanged.
    ''' </summary>
    Public Sub SelectRowByID(ByVal MapID As Guid)
        Dim i As Integer
        For i = 0 To DvwMap.Count - 1
            If CType(DvwMap(i)("MapID"), Guid) = MapID Then
                LstMap.SelectedItem = DvwMap(i)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Row icons carry their record's MapID in Tag. Clicking an icon may not select its row, so the
    ''' row is selected here before an update or delete acts on the selection. Any exception, such
    ''' as a Tag that is not a Guid, is swallowed and the selection stays as it was.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Try

            Dim Img As Controls.Image = CType(sender, Controls.Image)
            Dim OLineView As DataRowView = CType(LstMap.SelectedItem, DataRowView)
            If OLineView Is Nothing Then
                SelectRowByID(CType(Img.Tag, Guid))
            Else
                If Crm.ClsGuid.ToGuid(CType(OLineView("MapID"), Guid)) <> Crm.ClsGuid.ToGuid(CType(Img.Tag, Guid)) Then
                    SelectRowByID(CType(Img.Tag, Guid))
                End If
            End If
        Catch ex As Exception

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
    ''' Stored only. Nothing in this class reads it.
    ''' </summary>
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

    Public Sub UpdateRecord()
        If Redirect Then
            ' OLine is Nothing when no row is selected, and it is passed to the host as is.
            Dim OLine As DataRowView = CType(LstMap.SelectedItem, DataRowView)
            RaiseEvent Click_Update(OLine)
        Else
            If Not IsRowSelected Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
            Else
                ' The position is captured before the dialog so the same index is reselected after
                ' the reload. This is by index, not by ID.
                Dim RowIndex As Integer = GetSelectedRows
                Dim CurrentID As Guid = SelectValue
                Dim ScrMapDetail As New ScrMapDetail
                ScrMapDetail.Map = Map
                ScrMapDetail.StatusUpdate(CurrentID)
                ScrMapDetail.Owner = Window.GetWindow(Me)
                ScrMapDetail.ShowDialog()
                If ScrMapDetail.Tag = "OK" Then
                    Map.ResetList()
                    Map.DvwMap.RowFilter = Filter
                    BindData()
                End If
                SelectRow(RowIndex)
            End If
        End If
    End Sub

    Public Sub DeleteRecord()
        If Redirect Then
            Dim OLine As DataRowView = CType(LstMap.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(OLine)
        Else
            Dim CurrentID As Guid = SelectValue
            ' Loads the record so its Name can appear in the confirmation text.
            Map.Fetch(CurrentID)
            If APControls.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & Map.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then
                Dim IndexSelected As Integer = LstMap.SelectedIndex
                ' Delete returns False on failure and exposes the reason in ErrorMessage. On
                ' success SaveAll commits the change and Refresh.Refresh_Map is flagged.
                If Not Map.Delete Then
                    MsgBox(Map.ErrorMessage)
                Else
                    Map.SaveAll()
                    Refresh.Refresh_Map = True
                    Map.ResetList()
                    Map.DvwMap.RowFilter = Filter
                    BindData()
                    If Map.DvwMap.Count > 0 Then
                        ' Example: deleting the row at index 3 selects index 2, while deleting
                        ' index 1 or 0 selects index 0, since 1 - 1 is not greater than 0.
                        If IndexSelected - 1 > 0 Then
                            SelectRow(IndexSelected - 1)
                        Else
                            SelectRow(0)
                        End If
                    End If
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Updates the up/down opacity and reports SelectValue. When the selection is cleared, that is
    ''' the previously held ID.
    ''' </summary>
    Private Sub LstMap_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstMap.SelectionChanged
        statusButton()
        Dim rowindex As Integer = GetSelectedRows
        Dim CurrentID As Guid = SelectValue
        RaiseEvent SelectionChanged(CurrentID)
    End Sub

    ''' <summary>
    ''' Fixed margins of 35 and 60 leave room around the list inside the given size.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        LstMap.Width = width - 35
        LstMap.Height = height - 60
    End Sub

    Private _IdealWidth As Integer

    ''' <summary>
    ''' Sums the widths of the column headers. The stored _IdealWidth is not used by the getter.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get
            Dim GridView As GridView = LstMap.View
            Dim myGridViewColumn As GridViewColumn
            Dim ColWidth As Integer
            For Each myGridViewColumn In GridView.Columns
                Dim trHeader As GridViewColumnHeader = myGridViewColumn.Header
                ColWidth += trHeader.Width
            Next
            Return ColWidth
        End Get
        Set(ByVal Value As Integer)
            _IdealWidth = Value
        End Set
    End Property

    Public Function GetIdealWidth() As Integer
        Dim GridView As GridView = LstMap.View
        Dim newWidth As Integer
        ' Adds about 13.9 per column plus one. Example: headers totalling 400 across 4 columns
        ' give 400 + 5 × 13.89 ≈ 469.4, stored as 469. A total of 200 across 2 columns gives about
        ' 242, which is under 300 and is replaced by 350. Results from 300 to 349 pass through
        ' unchanged.
        newWidth = IdealWidth + ((GridView.Columns.Count + 1) * 13.88888889)
        If newWidth < 300 Then
            newWidth = 350
        End If
        Return newWidth
    End Function

    Private Sub LstMap_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstMap.MouseDoubleClick
        UpdateRecord()
    End Sub

    Private Sub GridMap_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub

    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub

    Public Sub searchSQl()
        Try
            ' Replaces the grid's view with the result of the SQL built from the criteria.
            ' Map.DvwMap itself is not touched. On error the message is shown and the previous
            ' view stays bound.
            DvwMap = Map.GetListMap(ColActionFields.SQL)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        SearchInit()
        statusSearchButton()
    End Sub

    ''' <summary>
    ''' Set while OpenQueries refills CmbQueries so CmbQueries_SelectionChanged ignores the change
    ''' events that the refill raises.
    ''' </summary>
    Dim IsLoadingQueries As Boolean
    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub

    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        ' Changes before the control is loaded or during a refill are ignored, so a search is
        ' never run against a Map that is not yet set up.
        If (Me.IsLoaded = False) Or IsLoadingQueries Then
            Return
        End If

        statusSearchButton()
        ' Index 0 stands for no saved query. It clears the criteria panel and reloads the filtered
        ' list. Any other entry rebuilds the criteria fields, loads the saved values into
        ' ColActionFields and runs the search.
        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            Map.ResetList()
            Map.DvwMap.RowFilter = Filter
            BindData()
        Else
            SearchInit()
            Dim ql As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
            ClsQueryManiputation.Open(ql.Name, NameSelection, ColActionFields)
            searchSQl()
        End If
    End Sub
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' Setting index 0 fires CmbQueries_SelectionChanged, which reloads the unsearched list
        ' once the control is loaded.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If CmbQueries.SelectedIndex = 0 Then
            Map.ResetList()
            Map.DvwMap.RowFilter = Filter
            BindData()
        End If
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
    End Sub

    ''' <summary>
    ''' Each search field has a Name used in the query, a Caption shown to the user and a TypeField
    ''' that picks the editor. Both collections are cleared first so repeated calls do not duplicate
    ''' criteria.
    ''' </summary>
    Public Sub SearchInit()
        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()
        Dim ColSearch As New CommonLib.ClsFieldsSearchCollection

        Dim RFS As New CommonLib.ClsFieldsSearch
        RFS.Name = "Name"
        RFS.Caption = "Name"
        RFS.TypeField = CommonLib.ETypeField.CharField
        ColSearch.Add(RFS)

        RFS = New CommonLib.ClsFieldsSearch
        RFS.Name = "Map"
        RFS.Caption = "Map"
        RFS.TypeField = CommonLib.ETypeField.CharField
        ColSearch.Add(RFS)

        Dim ColCmb As New ArrayList
        Dim SMap As New Crm.ClsMapSpecial
        Dim fmcmb As CommonLib.ClsTextID
        Dim i As Integer
        ' Combobox choices are text/ID pairs with the ID as a string. Rows whose name is null are
        ' skipped.
        For i = 0 To SMap.DvwMapSpecial.Count - 1
            If Not IsDBNull(SMap.DvwMapSpecial(i)("NameSpecialMap")) Then
                fmcmb = New CommonLib.ClsTextID
                fmcmb.text = SMap.DvwMapSpecial(i)("NameSpecialMap")
                fmcmb.ID = SMap.DvwMapSpecial(i)("MapSpecialID").ToString
                ColCmb.Add(fmcmb)
            End If
        Next

        RFS = New CommonLib.ClsFieldsSearch
        RFS.Name = "Map.SpecialMapID"
        RFS.Caption = "Special Map"
        RFS.TypeField = CommonLib.ETypeField.Combobox
        RFS.CmbValueList = ColCmb
        ColSearch.Add(RFS)

        RFS = New CommonLib.ClsFieldsSearch
        RFS.Name = "UseSpecialMap"
        RFS.Caption = "Special Map"
        RFS.TypeField = CommonLib.ETypeField.YesNoField
        ColSearch.Add(RFS)


        ColCmb = New ArrayList
        Dim Group As New Crm.ClsGroups
        For i = 0 To Group.DvwGroups.Count - 1
            If Not IsDBNull(Group.DvwGroups(i)("GroupName")) Then
                fmcmb = New CommonLib.ClsTextID
                fmcmb.text = Group.DvwGroups(i)("GroupName")
                fmcmb.ID = Group.DvwGroups(i)("GroupID").ToString
                ColCmb.Add(fmcmb)
            End If
        Next

        RFS = New CommonLib.ClsFieldsSearch
        RFS.Name = "Map.GroupID"
        RFS.Caption = "Group"
        RFS.TypeField = CommonLib.ETypeField.Combobox
        RFS.CmbValueList = ColCmb
        ColSearch.Add(RFS)


        RFS = New CommonLib.ClsFieldsSearch
        RFS.Name = "NeverClose"
        RFS.Caption = "Never close automatically"
        RFS.TypeField = CommonLib.ETypeField.YesNoField
        ColSearch.Add(RFS)

        RFS = New CommonLib.ClsFieldsSearch
        RFS.Name = "WidthTab"
        RFS.Caption = "Width Multiview"
        RFS.TypeField = CommonLib.ETypeField.Number
        ColSearch.Add(RFS)

        RFS = New CommonLib.ClsFieldsSearch
        RFS.Name = "ImageBlock"
        RFS.Caption = "Image Block"
        RFS.TypeField = CommonLib.ETypeField.CharField
        ColSearch.Add(RFS)


        RFS = New CommonLib.ClsFieldsSearch
        RFS.Name = "Hidden"
        RFS.Caption = "Hidden"
        RFS.TypeField = CommonLib.ETypeField.YesNoField
        ColSearch.Add(RFS)

        ' The order matters: the fields are assigned, then criteria are added from them, then the
        ' editors are built into GrdSelection.
        ColActionFields.AllFields = ColSearch
        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(GrdSelection)
    End Sub

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses route its search, hide and view-save/delete
    ''' events to this control.
    ''' </summary>
    Dim WithEvents ColActionFields As New CommonLib.ClsFieldsSearchActionCollection

    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim Line As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ' Overwrites the query currently selected in CmbQueries with the current criteria.
        ClsQueryManiputation.save(Line.Name, NameSelection, ColActionFields)
    End Sub

    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim newName As String = InputBox("Name for Query", "Save", "")
        ' InputBox returns an empty string on Cancel as well as on empty input, and both skip the
        ' save. After a save, OpenQueries refills the combobox so the new name appears.
        If newName <> "" Then
            ClsQueryManiputation.save(newName, NameSelection, ColActionFields)
            OpenQueries()
        End If
    End Sub

    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim Line As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
        ' After deleting, the criteria panel is cleared and the query list is reloaded.
        ClsQueryManiputation.DeleteQuery(Line, NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()
    End Sub

    Private Sub BtnDown_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
        CommandDown()
    End Sub

    Private Sub BtnUp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click
        CommandUp()
    End Sub

    ''' <summary>
    ''' Swaps the Sequence values of the selected row and the row above it in the current view.
    ''' Example: Sequence 5 below 3 becomes 3, and the other row becomes 5. With equal values 4 and
    ''' 4, the selected row gets 3 and the other keeps 4, so the order still changes. At the top row
    ''' nothing moves. Any exception, such as having no selection, is swallowed.
    ''' </summary>
    Public Sub CommandUp()
        Try
            Dim MyMap As DataRowView = CType(LstMap.SelectedItem, DataRowView)
            Dim Position As Integer = LstMap.SelectedIndex
            ' The flag is set before the loop, so it is raised even when no move takes place.
            Refresh.Refresh_Map = True
            Dim i As Integer
            Dim MapID1, MapID2 As Guid
            Dim Seq1, Seq2 As Long

            For i = 0 To DvwMap.Count - 1
                If DvwMap(i)("MapID") = MyMap("MapID") Then
                    If i <> 0 Then
                        Seq1 = CType(DvwMap(i)("Sequence"), Long)
                        Seq2 = CType(DvwMap(i - 1)("Sequence"), Long)

                        If Seq1 = Seq2 Then
                            Seq2 = Seq2 - 1
                        End If
                        MapID1 = DvwMap(i)("MapID")
                        MapID2 = DvwMap(i - 1)("MapID")
                        ' A single ClsMap is reused: it is fetched and updated for the first
                        ' record, then refetched and updated for the second.
                        Dim Myline1 As New Crm.ClsMap
                        Myline1.Fetch(MapID1)
                        Myline1.Sequence = Seq2
                        Myline1.Update()
                        Myline1.Fetch(MapID2)
                        Myline1.Sequence = Seq1
                        Myline1.Update()
                        Map.ResetList()
                        Map.DvwMap.RowFilter = Filter
                        BindData()
                        ' Position - 1 follows the moved row only because the reload sorts by
                        ' Sequence. The same holds for Position + 1 in CommandDown.
                        SelectRow(Position - 1)
                        Exit For
                    End If
                End If
            Next
            statusButton()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Mirror of CommandUp against the row below. Example: 5 above 7 become 7 and 5. With equal
    ''' values 6 and 6, the selected row gets 7 and the other keeps 6. At the last row nothing
    ''' moves.
    ''' </summary>
    Public Sub CommandDown()
        Try
            Dim myLine As DataRowView = CType(LstMap.SelectedItem, DataRowView)
            Dim Position As Integer = LstMap.SelectedIndex
            Refresh.Refresh_Map = True
            Dim i As Integer
            Dim MapID1, MapID2 As Guid
            Dim Seq1, Seq2 As Long

            For i = 0 To DvwMap.Count - 1
                If DvwMap(i)("MapID") = myLine("MapID") Then
                    If i <> DvwMap.Count - 1 Then
                        Seq1 = CType(DvwMap(i)("Sequence"), Long)
                        Seq2 = CType(DvwMap(i + 1)("Sequence"), Long)

                        If Seq1 = Seq2 Then
                            Seq2 = Seq2 + 1
                        End If
                        MapID1 = DvwMap(i)("MapID")
                        MapID2 = DvwMap(i + 1)("MapID")
                        Dim Myline1 As New Crm.ClsMap
                        Myline1.Fetch(MapID1)
                        Myline1.Sequence = Seq2
                        Myline1.Update()
                        Myline1.Fetch(MapID2)
                        Myline1.Sequence = Seq1
                        Myline1.Update()
                        Map.ResetList()
                        Map.DvwMap.RowFilter = Filter
                        BindData()
                        SelectRow(Position + 1)
                        Exit For
                    End If
                End If
            Next
            statusButton()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only opacity is changed here, not IsEnabled. With an empty list, SelectedIndex -1 equals
    ''' Count - 1, so Down is dimmed.
    ''' </summary>
    Public Sub statusButton()
        If LstMap.SelectedIndex = LstMap.Items.Count - 1 Then
            BtnDown.Opacity = 0.5
        Else
            BtnDown.Opacity = 1
        End If

        If LstMap.SelectedIndex = 0 Then
            BtnUp.Opacity = 0.5
        Else
            BtnUp.Opacity = 1
        End If
    End Sub

    Private Sub BtnExport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExport.Click

        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Return
        End If

        Dim CurrentID As Guid = SelectValue
        ' Exports the selected record, with True passed as the second argument.
        Dim exportBuisiness As New Crm.ExportBuisiness
        exportBuisiness.ExportMap(CurrentID, True)

    End Sub

    Private Sub BtnExportDatabase_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExportDatabase.Click

        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Return
        End If

        Dim Table As New List(Of Guid)
        ' An empty string means no target connection was chosen, and nothing is exported.
        Dim selectedConnection As String = Connection.SelectConnection
        If selectedConnection <> "" Then

            Dim LineView As DataRowView
            Dim i As Integer
            ' Collects the MapID of every selected row and exports them from the options.Database
            ' connection to the chosen connection.
            For i = 0 To LstMap.SelectedItems.Count - 1
                LineView = CType(LstMap.SelectedItems(i), DataRowView)
                If Not LineView Is Nothing Then
                    Table.Add(CType(LineView("MapID"), Guid))

                End If
            Next

            Dim exportBuisinessDB As New Crm.ExportBuisinessDataBase
            exportBuisinessDB.ExportMap(Table, CType(Crm.ClsGlobal.ToConnectionstring(options.Database), String), selectedConnection)
        End If

    End Sub

    Public Sub HideButton()
        ' Collapsed rather than Hidden, so the button also gives up its layout space.
        BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub
End Class
