' Provides a WPF control that lists groups from a ClsGroups data view and lets the user sort them,
' select them, add, edit and delete them, search with saved queries, and export them. The
' constructors load the saved queries into CmbQueries and set the search button state. initCtrl
' then creates the ClsGroups object, binds its view and selects the first row. Every add, edit or
' delete reloads through Groups.ResetList, applies the stored Filter again and rebinds. Search
' criteria live in ColActionFields, whose events drive running, saving and clearing queries, so
' Groups must be set before any of these actions run.
Imports System.Collections
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Crm
Imports CommonLib
Imports APControls

Public Class GridGroups

    Public Event SelectionChanged(ByVal GroupID As System.Guid)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As System.Data.DataRowView)
    Public Event Click_Update(ByVal RvSelected As System.Data.DataRowView)
    ''' <summary>
    ''' When True, New, Update and Delete raise Click_AddNew, Click_Update and Click_Delete for the
    ''' host to handle, instead of opening the detail dialog or deleting here.
    ''' </summary>
    Public Redirect As Boolean

    Public Event AddNew(ByVal GroupID As Guid)
    ''' <summary>
    ''' The last sorted column and its direction, kept so that a second click on the same header
    ''' reverses the order.
    ''' </summary>
    Dim CurrentSortField As String
    Dim CurrentSortDirection As String
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' The key passed to ClsQueryManiputation to store and load this screen's saved queries.
    ''' </summary>
    Dim NameSelection As Object = "Groups Screen"
    ''' <summary>
    ''' Set while CmbQueries is refilled, so CmbQueries_SelectionChanged ignores the selection
    ''' changes the refill causes.
    ''' </summary>
    Dim IsLoadingQueries As Boolean

    Private _ConnectionString As String

    ''' <summary>
    ''' ConnectionString must be set before this runs, because it is copied into the new ClsGroups
    ''' before the first bind.
    ''' </summary>
    Public Sub initCtrl()
        Dim grp As New ClsGroups
        Groups = grp
        grp.ConnectionStringDatabase = ConnectionString
        BindData()
        SelectFirstRow()
    End Sub

    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property

    Public Sub New(ByVal ConnectionString As String)
        InitializeComponent()
        _ConnectionString = ConnectionString
        OpenQueries()
        statusSearchButton()
    End Sub


    Private _UniqueIdentifier As String = ""
    Private _Groups As ClsGroups

    Public Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As String)
            _UniqueIdentifier = value
        End Set
    End Property

    ''' <summary>
    ''' Each header's Tag must hold a view column name. Clicking "GroupName" sorts ASC, clicking it
    ''' again sorts DESC, and a third click sorts ASC. Clicking any other column starts at ASC.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim header As GridViewColumnHeader = DirectCast(e.OriginalSource, GridViewColumnHeader)
        Dim field As String
        Dim direction As String = ""
        field = CStr(header.Tag)
        If field = CurrentSortField And CurrentSortDirection = "ASC" Then
            direction = "DESC"
        Else
            direction = "ASC"
        End If
        CurrentSortDirection = direction
        CurrentSortField = field
        DvwGroups.Sort = field & " " & direction
    End Sub

    Private _IsRowSelected As Boolean
    ''' <summary>
    ''' The getter works the value out again from SelectedIndex, so whatever the setter stored is
    ''' replaced on the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If Me.LstGroups.SelectedIndex = -1 Then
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
    ''' With no row selected, this returns the last GroupID it read, or Guid.Empty if it has never
    ''' read one.
    ''' </summary>
    Public Property SelectValue() As Guid
        Get
            Dim drv As System.Data.DataRowView = Me.LstGroups.SelectedItem
            If drv IsNot Nothing Then
                _SelectValue = CType(drv.Item("GroupID"), Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal value As Guid)
            _SelectValue = value
        End Set
    End Property


    ''' <summary>
    ''' Returns the selected index, or -1 when nothing is selected, despite its name. Assignments
    ''' are ignored.
    ''' </summary>
    Public Property GetSelectedRows()
        Get
            Return LstGroups.SelectedIndex
        End Get
        Set(ByVal value)
        End Set
    End Property


    Public Function SelectFirstRow() As Boolean
        If DvwGroups.Count > 0 Then
            SelectRow(0)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Scrolls as well as selects, so a row chosen in code is brought into view.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        Me.LstGroups.SelectedIndex = Row
        Dim drv As System.Data.DataRowView = Me.LstGroups.SelectedItem
        Me.LstGroups.ScrollIntoView(drv)
    End Sub


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        OpenQueries()
        statusSearchButton()

    End Sub
    Public Sub statusSearchButton()
        Dim q As QueryItem = DirectCast(CmbQueries.SelectedItem, QueryItem)

        ColActionFields.statusSearchButton(q.Editable)
    End Sub


    ''' <summary>
    ''' Setting DataContext lets the list's binding pick up the new view at once.
    ''' </summary>
    Public Property DvwGroups() As DataView
        Get
            Return _DvwGroups
        End Get
        Set(ByVal value As DataView)
            _DvwGroups = value
            Me.LstGroups.DataContext = _DvwGroups

        End Set
    End Property

    Public Property Groups() As ClsGroups
        Get
            Return _Groups
        End Get
        Set(ByVal value As ClsGroups)
            _Groups = value
        End Set
    End Property
    Public Function BindData() As Boolean
        Me.DvwGroups = Me.Groups.DvwGroups
    End Function
    ''' <summary>
    ''' Stores the filter, so later reloads after add, edit, delete or clearing a query apply it
    ''' again.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        Me.Groups.DvwGroups.RowFilter = Filter

        Me.DvwGroups = Me.Groups.DvwGroups
    End Function
    ''' <summary>
    ''' The dialog shares this control's Groups object, and its Tag is "OK" only when the user
    ''' saved. After the reload, the last row of the view is selected: with 5 rows that is index 4.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim FrmGroup As New ScrGroupsDetail()
        FrmGroup.Groups = Me.Groups
        FrmGroup.DefaulValues = DefaulValues
        FrmGroup.StatusAddNew()
        FrmGroup.Owner = Window.GetWindow(Me)
        FrmGroup.ShowDialog()
        If FrmGroup.Tag = "OK" Then
            'Refresh the list and set the filter 

            Me.Groups.ResetList()

            Me.Groups.DvwGroups.RowFilter = Me.Filter
            Me.BindData()
            Me.SelectRow(Me.Groups.DvwGroups.Count - 1)


            RaiseEvent AddNew(FrmGroup.GroupID)

        End If
    End Sub
    Private _DvwGroups As System.Data.DataView
    Private _FilerValue As Integer
    Private _Filter As String


    ''' <summary>
    ''' Redirect decides whether the host or this control handles adding.
    ''' </summary>
    Private Sub NewClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Redirect Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If


    End Sub
    ''' <summary>
    ''' Scans the view from the top and selects the first row whose GroupID matches. If no row
    ''' matches, the current selection stays.
    ''' </summary>
    Public Sub SelectRowByID(ByVal GroupID As Guid)
        For ctr As Integer = 0 To DvwGroups.Count - 1
            Dim uid As Guid = DvwGroups(ctr).Item("GroupID")
            If uid = GroupID Then
                Me.LstGroups.SelectedItem = DvwGroups(ctr)
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Row icons carry their group's GroupID in Tag. This selects that row unless it is already
    ''' selected, so the action that follows works on the clicked row. Any exception is swallowed
    ''' and leaves the selection unchanged.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Try
            Dim img As Image = DirectCast(sender, Image)
            Dim drv As System.Data.DataRowView = Me.LstGroups.SelectedItem
            If drv Is Nothing Then
                Me.SelectRowByID(img.Tag)

                Return
            End If

            If clsGuid.ToGuid(drv("GroupID")) = clsGuid.ToGuid(img.Tag) Then Return
            Me.SelectRowByID(img.Tag)
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Selection comes first because UpdateRecord acts on the selected row.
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
    ''' With Redirect set, the selected item goes to the host as it is, even when it is Nothing.
    ''' </summary>
    Public Sub UpdateRecord()
        If Redirect Then

            RaiseEvent Click_Update(Me.LstGroups.SelectedItem)
        Else




            If Not IsRowSelected Then MsgBox("Select first a Row", MsgBoxStyle.Information) : Return
            ' The index is kept so the same position is selected again after the reload, and also
            ' when the dialog is cancelled.
            Dim row As Integer = Me.GetSelectedRows
            Dim id As Guid = Me.SelectValue
            Dim FrmGroup As New ScrGroupsDetail
            FrmGroup.Groups = Me.Groups

            FrmGroup.StatusUpdate(id)
            FrmGroup.Owner = Window.GetWindow(Me)
            FrmGroup.ShowDialog()
            If FrmGroup.Tag = "OK" Then
                'Refresh the list and set the filter 
                Me.Groups.ResetList()

                Me.Groups.DvwGroups.RowFilter = Me.Filter
                Me.BindData()

            End If
            Me.SelectRow(row)

        End If
    End Sub

    ''' <summary>
    ''' Fetch loads the record so its GroupName can appear in the confirmation prompt.
    ''' </summary>
    Public Sub DeleteRecord()

        If Redirect Then
            Dim drv As System.Data.DataRowView = Me.LstGroups.SelectedItem
            RaiseEvent Click_Delete(drv)
        Else

            Dim id As Guid = Me.SelectValue
            Me.Groups.Fetch(id)
            If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " + Groups.GroupName + "?", "Albatross Rss", Window.GetWindow(Me)) Then


                Dim rowDeleted As Integer = Me.LstGroups.SelectedIndex
                ' Delete reports failure through its return value and ErrorMessage. Only after a
                ' successful delete does SaveAll persist it.
                If Not Me.Groups.Delete Then
                    MsgBox(Me.Groups.ErrorMessage)
                    Return
                Else
                    Me.Groups.SaveAll()

                End If

                ' Sets the shared Refresh_Groups flag after a successful delete.
                Refresh.Refresh_Groups = True
                Me.Groups.ResetList()

                Me.Groups.DvwGroups.RowFilter = Me.Filter
                Me.BindData()

                ' The row above the deleted one is selected: deleting index 3 selects 2. Deleting
                ' index 1 or 0 selects 0, because the test needs rowDeleted - 1 to be greater than
                ' 0.
                If Me.Groups.DvwGroups.Count > 0 Then
                    If rowDeleted - 1 > 0 Then
                        Me.SelectRow(rowDeleted - 1)
                    Else
                        Me.SelectRow(0)
                    End If
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' When the selection is cleared, SelectValue gives back the previously read GroupID, so
    ''' listeners receive that ID.
    ''' </summary>
    Private Sub LstGroups_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstGroups.SelectionChanged
        Dim row As Integer = Me.GetSelectedRows
        Dim id As Guid = Me.SelectValue

        RaiseEvent SelectionChanged(id)


    End Sub
    ''' <summary>
    ''' Leaves 35 units of width and 60 of height around the list for the surrounding controls.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        Me.LstGroups.Width = width - 35


        Me.LstGroups.Height = height - 60

    End Sub
    Private _IdealWidth As Integer
    ''' <summary>
    ''' Adds up the header widths. Every column's Header must be a GridViewColumnHeader. The getter
    ''' ignores the value the setter stored.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get

            Dim myView As GridView = Me.LstGroups.View

            Dim mycolumn As GridViewColumn
            Dim myhead As GridViewColumnHeader

            Dim total As Integer
            For Each mycolumn In myView.Columns
                myhead = mycolumn.Header
                total += myhead.Width
            Next

            Return total
        End Get
        Set(ByVal value As Integer)
            _IdealWidth = value
        End Set
    End Property
    ''' <summary>
    ''' Adds about 13.9 per column plus one extra. For example, headers of 100 and 120 give 220 + 3
    ''' × 13.89 = 261.67, which rounds to 262. Any result under 300 becomes 350, so 262 becomes 350,
    ''' while results from 300 to 349 stay as they are.
    ''' </summary>
    Public Function GetIdealWidth() As Integer
        Dim myView As GridView = Me.LstGroups.View
        Dim total As Integer = Me.IdealWidth + (myView.Columns.Count + 1) * 13.88888889
        If total < 300 Then total = 350
        Return total
    End Function

    Private Sub LstGroups_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstGroups.MouseDoubleClick
        UpdateRecord()
    End Sub

    Private Sub GridGroups_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged


    End Sub



    ''' <summary>
    ''' Holds the search fields and criteria. Its SearchClick, HideClick and view events are handled
    ''' below.
    ''' </summary>
    Private WithEvents ColActionFields As New ClsFieldsSearchActionCollection

    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub

    Public Sub searchSQl()

        Dim dv As DataView
        Try
            ' A failing query shows its error message and the current list stays shown.
            dv = Groups.GetListGroups(ColActionFields.SQL)

            DvwGroups = dv
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the criteria panel from scratch, then updates the search button from the selected
    ''' query.
    ''' </summary>
    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        SearchInit()
        statusSearchButton()

    End Sub

    ''' <summary>
    ''' The flag is cleared only after the fill, so the selection changes during the fill do not run
    ''' a search.
    ''' </summary>
    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)


        IsLoadingQueries = False

    End Sub

    ''' <summary>
    ''' The check on IsLoaded skips changes made during construction. Index 0 means no saved query:
    ''' the panel is cleared and the filtered list is reloaded. Any other index rebuilds the fields,
    ''' loads that query's criteria and runs it.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        If Not IsLoaded Or IsLoadingQueries Then Return
        statusSearchButton()
        If CmbQueries.SelectedIndex = 0 Then
            Me.GrdSelection.Children.Clear()
            Me.Groups.ResetList()
            Me.Groups.DvwGroups.RowFilter = Me.Filter
            Me.BindData()
        Else
            SearchInit()
            Dim q As QueryItem = DirectCast(CmbQueries.SelectedItem, QueryItem)


            ClsQueryManiputation.Open(q.Name, NameSelection, ColActionFields)
            searchSQl()
        End If
    End Sub
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' Once the control is loaded, this fires CmbQueries_SelectionChanged, which reloads the
        ' unfiltered list.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If CmbQueries.SelectedIndex = 0 Then
            Me.Groups.ResetList()
            Me.Groups.DvwGroups.RowFilter = Me.Filter
            Me.BindData()
        End If
        CmbQueries.SelectedIndex = 0
        Me.GrdSelection.Children.Clear()

    End Sub
    ''' <summary>
    ''' Clears both the field list and the current criteria first, so repeated calls do not stack
    ''' fields. The two fields defined here are then turned into criteria and drawn into
    ''' GrdSelection.
    ''' </summary>
    Public Sub SearchInit()
        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()
        Dim lista As New ClsFieldsSearchCollection

        Dim q As ClsFieldsSearch
        q = New ClsFieldsSearch
        q.Name = "GroupName"
        q.Caption = "Name"
        q.TypeField = ETypeField.TextBox
        lista.Add(q)


        q = New ClsFieldsSearch

        q.Name = "DefaultValue"
        q.Caption = "Default"
        q.TypeField = ETypeField.checkbox
        lista.Add(q)


        ColActionFields.AllFields = lista


        ColActionFields.AddCriteria()

        ColActionFields.BuildScreen(GrdSelection)

    End Sub

    ''' <summary>
    ''' Overwrites the saved query currently selected in the combo with the current criteria.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim q As QueryItem = DirectCast(CmbQueries.SelectedItem, QueryItem)

        ClsQueryManiputation.save(q.Name, NameSelection, ColActionFields)

    End Sub

    ''' <summary>
    ''' Cancelling or entering an empty name saves nothing. After a save, the combo is reloaded so
    ''' the new query appears in it.
    ''' </summary>
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim Query As String = InputBox("Name for Query", "Save", "")

        If Query <> "" Then
            ClsQueryManiputation.save(Query, NameSelection, ColActionFields)
            OpenQueries()
        End If
    End Sub
    ''' <summary>
    ''' Deletes the selected saved query, clears its criteria panel and reloads the combo.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim q As QueryItem = DirectCast(CmbQueries.SelectedItem, QueryItem)

        ClsQueryManiputation.DeleteQuery(q, NameSelection)
        Me.GrdSelection.Children.Clear()
        OpenQueries()
    End Sub
    ''' <summary>
    ''' Exports only the single selected group, identified by SelectValue.
    ''' </summary>
    Private Sub BtnExport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExport.Click
        If Not IsRowSelected Then MsgBox("Select first a Row", MsgBoxStyle.Information) : Return
        Dim id As Guid = Me.SelectValue
        Dim bdu As New ExportBuisiness
        bdu.ExportGroups(id, True)

    End Sub

    ''' <summary>
    ''' Copies every selected group from the database in options.Database to the connection the user
    ''' picks. If SelectConnection returns an empty string, nothing is exported.
    ''' </summary>
    Private Sub BtnExportDatabase_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExportDatabase.Click
        If Not IsRowSelected Then MsgBox("Select first a Row", MsgBoxStyle.Information) : Return
        Dim lst As New List(Of Guid)
        Dim rv As System.Data.DataRowView
        Dim connString As String = Connection.SelectConnection()
        If connString = "" Then Return
        For ctr As Integer = 0 To LstGroups.SelectedItems.Count - 1
            rv = DirectCast(LstGroups.SelectedItems(ctr), System.Data.DataRowView)
            If rv IsNot Nothing Then lst.Add(rv("GroupID"))
        Next
        Dim bdu As New ExportBuisinessDataBase
        bdu.ExportGroups(lst, ClsGlobal.ToConnectionstring(options.Database), connString)
    End Sub

    ''' <summary>
    ''' Hides only the New button. Adding is still possible through AddNewRecord.
    ''' </summary>
    Public Sub HideButton()
        Me.BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub

End Class
