' Lists cloud records from a ClsClouds data view in a sortable list and lets the user add, edit,
' delete, reorder, search and export them. After a host sets ConnectionString and calls initCtrl,
' BindData binds Clouds.DvwClouds sorted by Sequence. Each edit, delete or move then reloads the
' list through ResetList, reapplies Filter and rebinds. With Redirect set, add, update and delete
' raise events for the host instead of opening the ScrCloudsDetail dialog. Saved queries in
' CmbQueries and the criteria that SearchInit builds in ColActionFields drive searches that
' replace the bound view with a query result.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Data
Imports CommonLib
Imports Crm
Imports APControls

Public Class GridClouds
    Inherits UserControl

    ''' <summary>
    ''' Raised from LstClouds_SelectionChanged with SelectValue, so a cleared selection still
    ''' reports the last known CloudID.
    ''' </summary>
    Public Event SelectionChanged(ByVal CloudID As Guid)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    ''' <summary>
    ''' Click_AddNew, Click_Delete and Click_Update are raised only when Redirect is True; the
    ''' delete and update events pass the selected row, which can be Nothing.
    ''' </summary>
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    Public Redirect As Boolean 'Redirecto to another screen for update
    ''' <summary>
    ''' Raised after the add dialog closes with "OK", carrying the new record's CloudID.
    ''' </summary>
    Public Event AddNew(ByVal CloudID As Guid)

    ''' <summary>
    ''' Remembers the last header sort so a second click on the same column flips it; BindData and
    ''' BindDataFilter reset it to Sequence ascending.
    ''' </summary>
    Dim CurrentSortField As String
    Dim CurrentSortDirection As String
    Public DefaulValues As Hashtable = New Hashtable
    ''' <summary>
    ''' Passed as the screen key to every ClsQueryManiputation call, so saved queries are loaded,
    ''' saved and deleted under this one key.
    ''' </summary>
    Private NameSelection As Object = "Clouds Screen"
    ''' <summary>
    ''' True while OpenQueries fills CmbQueries, so the selection changes it causes do not run a
    ''' search or reload.
    ''' </summary>
    Dim IsLoadingQueries As Boolean

    ''' <summary>
    ''' Neither constructor creates Clouds, so initCtrl (or the Clouds setter) must run before any
    ''' method that uses it. ConnectionString must be set first, because it is copied into the new
    ''' ClsClouds here.
    ''' </summary>
    Public Sub initCtrl()
        Clouds = New ClsClouds
        Clouds.ConnectionStringDatabase = ConnectionString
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


    Public Sub New(ByVal ConnectionString As String)

        InitializeComponent()

        ' OpenQueries runs before statusSearchButton because statusSearchButton reads the combo's
        ' selected QueryItem.
        _ConnectionString = ConnectionString
        OpenQueries()
        statusSearchButton()

    End Sub


    Dim _UniqueIdentifier As String = ""
    Public Property UniqueIdentifier() As String
        Get


            Return _UniqueIdentifier
        End Get
        Set(ByVal Value As String)
            _UniqueIdentifier = Value
        End Set
    End Property


    ''' <summary>
    ''' Clicking the same column toggles ASC and DESC; a new column always starts at ASC. For
    ''' example, Name gives ASC, Name again gives DESC, and Url then gives ASC.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim headerClicked As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)

        Dim field As String
        Dim Direction As String = ""
        field = CStr(headerClicked.Tag)


        If field = CurrentSortField And CurrentSortDirection = "ASC" Then
            Direction = "DESC"
        Else
            Direction = "ASC"
        End If
        CurrentSortDirection = Direction
        CurrentSortField = field
        DvwClouds.Sort = field & " " & Direction

        ' Up and Down swap a row with its neighbour in view order, so they are enabled only while
        ' the view shows Sequence ascending.
        BtnUp.IsEnabled = (field = "Sequence" And Direction = "ASC")
        BtnDown.IsEnabled = (field = "Sequence" And Direction = "ASC")

        If BtnUp.IsEnabled Then
            statusButton()
        Else
            BtnDown.Opacity = 0.5
            BtnUp.Opacity = 0.5
        End If

    End Sub

    Private Sub Link_Url(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim lnk As Documents.Hyperlink = CType(sender, Documents.Hyperlink)
        ' The hyperlink's Tag carries the URL; name and identifier go out empty, this control's
        ' UniqueIdentifier is the parent, and confirmation is False.
        RaiseEvent NavigateClick(CStr(lnk.Tag), "", "", UniqueIdentifier, False)
    End Sub


    Private _IsRowSelected As Boolean
    ''' <summary>
    ''' The getter recomputes the value from LstClouds.SelectedIndex, so a value assigned through
    ''' the setter is replaced on the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If LstClouds.SelectedIndex = -1 Then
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
    ''' The CloudID of the selected row; with no row selected, the last ID read or set.
    ''' </summary>
    Public Property SelectValue() As Guid
        Get
            Dim rv As DataRowView = CType(LstClouds.SelectedItem, DataRowView)
            If Not rv Is Nothing Then
                _SelectValue = CType(rv.Item("CloudID"), Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal Value As Guid)
            _SelectValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the selected index (-1 when none) typed as Object; assignments are ignored.
    ''' </summary>
    Public Property GetSelectedRows() As Object
        Get
            Return LstClouds.SelectedIndex
        End Get
        Set(ByVal Value As Object)

        End Set
    End Property

    ''' <summary>
    ''' Returns False and selects nothing when the view is empty.
    ''' </summary>
    Public Function SelectFirstRow() As Boolean
        If DvwClouds.Count > 0 Then
            SelectRow(0)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Setting SelectedIndex raises LstClouds_SelectionChanged, which refreshes the Up/Down buttons
    ''' and raises SelectionChanged before the row is scrolled into view.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        LstClouds.SelectedIndex = Row
        Dim rv As DataRowView

        rv = CType(LstClouds.SelectedItem, DataRowView)
        LstClouds.ScrollIntoView(rv)
    End Sub


    ''' <summary>
    ''' ColActionFields is created by its field initializer, which runs before this body, so
    ''' statusSearchButton can use it here.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
        OpenQueries()
        statusSearchButton()
        statusButton()

    End Sub

    ''' <summary>
    ''' Requires CmbQueries to have a selected QueryItem; its Editable flag is handed to
    ''' ColActionFields to set the search buttons.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim row As QueryItem
        row = CType(CmbQueries.SelectedItem, QueryItem)
        ColActionFields.statusSearchButton(row.Editable)

    End Sub

    Dim _DvwClouds As DataView
    Public Property DvwClouds() As DataView


        Get
            Return _DvwClouds
        End Get
        Set(ByVal Value As DataView)
            _DvwClouds = Value
            LstClouds.DataContext = _DvwClouds
        End Set
    End Property

    Private _Clouds As ClsClouds
    Public Property Clouds() As ClsClouds

        Get
            Return _Clouds
        End Get
        Set(ByVal Value As ClsClouds)
            _Clouds = Value
        End Set
    End Property

    ''' <summary>
    ''' Resets the sort state to Sequence ascending to match the view and re-enables Up/Down.
    ''' RowFilter is left unchanged, so callers set Clouds.DvwClouds.RowFilter = Filter before
    ''' calling it.
    ''' </summary>
    Public Function BindData() As Boolean
        CurrentSortField = "Sequence"
        CurrentSortDirection = "ASC"
        Clouds.DvwClouds.Sort = "Sequence"
        DvwClouds = Clouds.DvwClouds
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True
        statusButton()

    End Function

    ''' <summary>
    ''' Unlike BindData, this stores the filter in Filter, so later reloads through ResetList
    ''' reapply it.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        CurrentSortField = "Sequence"
        CurrentSortDirection = "ASC"
        Clouds.DvwClouds.RowFilter = Filter
        Clouds.DvwClouds.Sort = "Sequence"
        DvwClouds = Clouds.DvwClouds
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True
        statusButton()

    End Function

    ''' <summary>
    ''' Opens ScrCloudsDetail in add mode with the default values, and supplies a default GroupID
    ''' from ClsGroups when none is given.
    ''' </summary>
    Public Sub AddNewRecord()

        Dim NewCloud As New ScrCloudsDetail
        NewCloud.Clouds = Clouds

        NewCloud.DefaulValues = DefaulValues

        If Not DefaulValues.ContainsKey("GroupID") Then
            Dim Groups As New ClsGroups

            ' Removing the key first keeps Hashtable.Add from throwing on a duplicate GroupID in
            ' the dialog's table; removing a missing key does nothing.
            NewCloud.DefaulValues.Remove("GroupID")

            NewCloud.DefaulValues.Add("GroupID", Groups.GetDefaultID)
        End If

        NewCloud.StatusAddNew()
        ' Owner ties the modal dialog to the window that hosts this control.
        NewCloud.Owner = Window.GetWindow(Me)

        NewCloud.ShowDialog()

        ' The dialog reports success through its Tag; on "OK" the list is reloaded and the last
        ' row of the Sequence-sorted view is selected.
        If NewCloud.Tag = "OK" Then
            Clouds.ResetList()
            Clouds.DvwClouds.RowFilter = Filter
            BindData()
            SelectRow(Clouds.DvwClouds.Count - 1)
            RaiseEvent AddNew(NewCloud.CloudID)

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
    ''' A linear scan of the view; when no row has the ID, the selection stays as it was.
    ''' </summary>
    Public Sub SelectRowByID(ByVal CloudID As Guid)
        Dim i As Integer

        For i = 0 To DvwClouds.Count - 1
            If CType(DvwClouds(i)("CloudID"), Guid) = CloudID Then

                LstClouds.SelectedItem = DvwClouds(i)

                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Icons carry their row's CloudID in Tag. This selects that row, unless it is already
    ''' selected, so the following update or delete acts on the clicked row rather than the earlier
    ''' selection. Any exception, for example a sender that is not an Image, is swallowed.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Try
            Dim picture As Image = CType(sender, Image)
            Dim row As DataRowView
            row = CType(LstClouds.SelectedItem, DataRowView)

            If row Is Nothing Then

                SelectRowByID(picture.Tag)
                Exit Sub

            End If
            If ClsGuid.ToGuid(row("CloudID")) <> ClsGuid.ToGuid(picture.Tag) Then
                SelectRowByID(picture.Tag)

            End If
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' The selection must change before UpdateRecord or DeleteRecord runs, because both read the
    ''' selected row.
    ''' </summary>
    Public Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(sender)
        UpdateRecord()
    End Sub
    Public Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(sender)

        DeleteRecord()
    End Sub

    Dim _FilerValue As Integer
    Public Property FilterValue() As Integer
        Get
            Return _FilerValue
        End Get
        Set(ByVal Value As Integer)
            _FilerValue = Value
        End Set
    End Property
    Dim _Filter As String
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal Value As String)
            _Filter = Value
        End Set
    End Property

    ''' <summary>
    ''' In dialog mode, the index is read before the dialog opens, so the same position is
    ''' reselected after the list is rebuilt. This happens whether or not the dialog returned "OK".
    ''' </summary>
    Public Sub UpdateRecord()

        If Redirect Then
            Dim rv As DataRowView

            rv = CType(LstClouds.SelectedItem, DataRowView)
            RaiseEvent Click_Update(rv)

        Else

            If Not IsRowSelected Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
                Exit Sub
            End If

            Dim iRow As Integer
            iRow = GetSelectedRows
            Dim CloudID As Guid
            CloudID = SelectValue
            Dim Cloud As New ScrCloudsDetail
            Cloud.Clouds = Clouds
            Cloud.StatusUpdate(CloudID)
            Cloud.Owner = Window.GetWindow(Me)
            Cloud.ShowDialog()

            If Cloud.Tag = "OK" Then
                Clouds.ResetList()
                Clouds.DvwClouds.RowFilter = Filter
                BindData()
            End If

            SelectRow(iRow)

        End If

    End Sub

    Public Sub DeleteRecord()
        Dim CloudID As Guid
        Dim rv As DataRowView

        If Redirect Then
            rv = CType(LstClouds.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(rv)

        Else

            ' Fetch loads the record so its Name can appear in the confirmation text.
            CloudID = SelectValue
            Clouds.Fetch(CloudID)
            If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & Clouds.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then
                Dim iRow As Integer
                iRow = LstClouds.SelectedIndex
                If Not Clouds.Delete() Then
                    MsgBox(Clouds.ErrorMessage)

                Else
                    ' SaveAll runs only after Delete reports success; otherwise
                    ' Clouds.ErrorMessage is shown and the list is left alone.
                    Clouds.SaveAll()
                    ' The global Refresh_Clouds flag is raised after a delete, as it is after a
                    ' move.
                    Refresh.Refresh_Clouds = True
                    Clouds.ResetList()
                    Clouds.DvwClouds.RowFilter = Filter

                    BindData()

                    ' Selects the row above the deleted one, clamped at 0: a deleted row 3 selects
                    ' row 2, while a deleted row 0 or 1 selects row 0.
                    If Clouds.DvwClouds.Count > 0 Then
                        If iRow - 1 > 0 Then
                            SelectRow(iRow - 1)
                        Else
                            SelectRow(0)
                        End If
                    End If

                End If
            End If
        End If

    End Sub
    Private Sub LstClouds_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstClouds.SelectionChanged

        statusButton()


        Dim WorkerID As Guid
        Dim iRow As Integer

        ' SelectValue keeps its last value when nothing is selected, so the event can repeat a
        ' previous ID.
        iRow = GetSelectedRows
        WorkerID = SelectValue
        RaiseEvent SelectionChanged(WorkerID)

    End Sub

    ''' <summary>
    ''' Leaves 35 units of width and 60 of height for the surrounding buttons and margins.
    ''' </summary>
    Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)

        LstClouds.Width = width - 35
        LstClouds.Height = height - 60

    End Sub

    Dim _IdealWidth As Integer
    ''' <summary>
    ''' The getter sums the widths of the column headers and ignores _IdealWidth; each column's
    ''' Header must be a GridViewColumnHeader.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get


            Dim total As Integer


            Dim gv As GridView
            gv = CType(LstClouds.View, GridView)
            Dim gd As GridViewColumnHeader
            For Each g As GridViewColumn In gv.Columns
                gd = CType(g.Header, GridViewColumnHeader)
                total += gd.Width

            Next

            Return total

        End Get
        Set(ByVal Value As Integer)
            _IdealWidth = Value

        End Set
    End Property

    ''' <summary>
    ''' Adds about 13.9 units for each column plus one. For example, five columns whose headers
    ''' total 400 give 400 + 6 × 13.89 ≈ 483. A result under 300 becomes 350, while a result from
    ''' 300 to 349 is kept.
    ''' </summary>
    Public Function GetIdealWidth() As Integer
        Dim Width As Integer

        Dim gv As GridView
        gv = CType(LstClouds.View, GridView)




        Width = IdealWidth + ((gv.Columns.Count + 1) * 13.88888889)
        If Width < 300 Then
            Width = 350

        End If

        Return Width

    End Function
    Private Sub LstClouds_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstClouds.MouseDoubleClick
        UpdateRecord()
    End Sub


    Private Sub GridClouds_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub
    Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub
    Sub searchSQl()



        Try

            ' This replaces the view with the query result, without applying Filter or the
            ' Sequence sort. On failure, the error message is shown and the current view stays.
            DvwClouds = Clouds.GetListClouds(ColActionFields.SQL)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' SearchInit rebuilds the criteria fields before statusSearchButton updates the search buttons
    ''' from the selected query.
    ''' </summary>
    Private Sub BtnSearch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click

        SearchInit()
        statusSearchButton()

    End Sub

    Public Sub OpenQueries()
        IsLoadingQueries = True

        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)
        IsLoadingQueries = False

    End Sub

    ''' <summary>
    ''' Index 0 of CmbQueries stands for the full list, so it clears the criteria grid and reloads
    ''' all rows under Filter. Any other index rebuilds the field definitions, loads that saved
    ''' query's criteria into ColActionFields and runs it.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged

        If Not Me.IsLoaded Or IsLoadingQueries Then
            Exit Sub
        End If
        statusSearchButton()
        If CmbQueries.SelectedIndex = 0 Then

            GrdSelection.Children.Clear()
            Clouds.ResetList()
            Clouds.DvwClouds.RowFilter = Filter

            BindData()
        Else


            ' SearchInit must run before ClsQueryManiputation.Open so that the field list the
            ' saved criteria refer to exists.
            SearchInit()
            Dim row As QueryItem
            row = CType(CmbQueries.SelectedItem, QueryItem)

            ClsQueryManiputation.Open(row.Name, NameSelection, ColActionFields)
            searchSQl()

        End If


    End Sub

    Private Sub SaveQuery() Handles ColActionFields.HideClick


        ' Setting index 0 raises CmbQueries_SelectionChanged, which reloads the full list once the
        ' control is loaded.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If CmbQueries.SelectedIndex = 0 Then
            Clouds.ResetList()
            Clouds.DvwClouds.RowFilter = Filter
            BindData()
        End If
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
    End Sub


    ''' <summary>
    ''' Defines the searchable columns, each with a column name, caption and input type, then hands
    ''' them to ColActionFields and draws the criteria editor into GrdSelection. The clears at the
    ''' start drop criteria left from an earlier search.
    ''' </summary>
    Public Sub SearchInit()


        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()
        Dim colfields As New ClsFieldsSearchCollection
        Dim o As ClsFieldsSearch
        o = New ClsFieldsSearch
        o.Name = "Name"
        o.Caption = "Name"
        o.TypeField = ETypeField.Chart
        colfields.Add(o)
        o = New ClsFieldsSearch
        o.Name = "Url"
        o.Caption = "Url"
        o.TypeField = ETypeField.Chart
        colfields.Add(o)



        Dim listValue As New System.Collections.ArrayList

        Dim v As ClsTextID

        Dim Groups As New ClsGroups

        ' Builds the Group choices from ClsGroups, with GroupID as text; groups with a null
        ' GroupName are skipped.
        For i As Integer = 0 To Groups.DvwGroups.Count - 1
            If Not IsDBNull(Groups.DvwGroups(i)("GroupName")) Then
                v = New ClsTextID
                v.text = CType(Groups.DvwGroups(i)("GroupName"), String)
                v.ID = Groups.DvwGroups(i)("GroupID").ToString
                listValue.Add(v)
            End If
        Next
        o = New ClsFieldsSearch
        ' Unlike the other fields, the group column is prefixed with Clouds.
        o.Name = "Clouds.GroupID"
        o.Caption = "Group"
        o.TypeField = ETypeField.List
        o.CmbValueList = listValue
        colfields.Add(o)

        o = New ClsFieldsSearch
        o.Name = "Logon"
        o.Caption = "Logon"
        o.TypeField = ETypeField.Chart
        colfields.Add(o)

        o = New ClsFieldsSearch
        o.Name = "PassWord"
        o.Caption = "PassWord"
        o.TypeField = ETypeField.Chart
        colfields.Add(o)

        o = New ClsFieldsSearch
        o.Name = "Hint"
        o.Caption = "Hint"
        o.TypeField = ETypeField.Chart
        colfields.Add(o)
        o = New ClsFieldsSearch
        o.Name = "LogonHTMLFiekd"
        o.Caption = "Logon Name"
        o.TypeField = ETypeField.Chart
        colfields.Add(o)

        o = New ClsFieldsSearch
        o.Name = "PasswordHTMLFiekd"
        o.Caption = "Password Name"
        o.TypeField = ETypeField.Chart
        colfields.Add(o)

        o = New ClsFieldsSearch
        o.Name = "PopupBlocker"
        o.Caption = "Pop-up Block"
        o.TypeField = ETypeField.Yes_No_
        colfields.Add(o)

        o = New ClsFieldsSearch
        o.Name = "PopupInNewTab"
        o.Caption = "Popup in new Tab"
        o.TypeField = ETypeField.Yes_No_
        colfields.Add(o)

        o = New ClsFieldsSearch
        o.Name = "ConfirmationBeforeClose"
        o.Caption = "Confirmation before closing this tab"
        o.TypeField = ETypeField.Yes_No_
        colfields.Add(o)

        o = New ClsFieldsSearch
        o.Name = "NavigationHide"
        o.Caption = "Hide navigation bar"
        o.TypeField = ETypeField.Yes_No_
        colfields.Add(o)

        o = New ClsFieldsSearch
        o.Name = "ShowLogonScreen"
        o.Caption = "Show Logon Box"
        o.TypeField = ETypeField.Yes_No_
        colfields.Add(o)

        o = New ClsFieldsSearch
        o.Name = "SecuredConnection"
        o.Caption = "Secured Connection"
        o.TypeField = ETypeField.Yes_No_
        colfields.Add(o)

        o = New ClsFieldsSearch
        o.Name = "DefaultBrowser"
        o.Caption = "Default Browser"
        o.TypeField = ETypeField.Yes_No_
        colfields.Add(o)


        o = New ClsFieldsSearch
        o.Name = "WidthTab"
        o.Caption = "Width Multiview"
        o.TypeField = ETypeField.Number
        colfields.Add(o)

        o = New ClsFieldsSearch
        o.Name = "ImageBlock"
        o.Caption = "Image Block"
        o.TypeField = ETypeField.Chart
        colfields.Add(o)

        o = New ClsFieldsSearch
        o.Name = "Hidden"
        o.Caption = "Hidden"
        o.TypeField = ETypeField.Yes_No_
        colfields.Add(o)

        o = New ClsFieldsSearch
        o.Name = "NewWindowSametab"
        o.Caption = "New Same Tab"
        o.TypeField = ETypeField.Yes_No_
        colfields.Add(o)

        ' Fields must be assigned before AddCriteria and BuildScreen, which use them.
        ColActionFields.AllFields = colfields
        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(GrdSelection)
    End Sub
    ''' <summary>
    ''' Its events drive searching (SearchClick), closing the criteria panel (HideClick) and the
    ''' saving and deleting of queries.
    ''' </summary>
    Dim WithEvents ColActionFields As New ClsFieldsSearchActionCollection

    ''' <summary>
    ''' Overwrites the currently selected saved query with the criteria now in ColActionFields.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim row As QueryItem
        row = CType(CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.save(row.Name, NameSelection, ColActionFields)

    End Sub
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim n As String
        ' InputBox returns an empty string on Cancel, so nothing is saved and the query list is
        ' left as it is.
        n = InputBox("Name for Query", "Save")
        If Not n = "" Then
            ClsQueryManiputation.save(n, NameSelection, ColActionFields)
            OpenQueries()
        End If
    End Sub
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim row As QueryItem
        row = CType(CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.DeleteQuery(row, NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()
    End Sub


    Private Sub BtnDown_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
        CommandDown()

    End Sub
    Private Sub BtnUp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click
        CommandUp()

    End Sub

    ''' <summary>
    ''' Swaps the Sequence values of the selected row and the row above it, using a separate
    ''' ClsClouds on the same connection, then reloads and selects index - 1. The first row is not
    ''' moved. Any exception, including the one from a missing selection, ends the move silently.
    ''' </summary>
    Sub CommandUp()
        Try

            Dim row As DataRowView
            row = CType(LstClouds.SelectedItem, DataRowView)
            Dim index As Integer

            index = LstClouds.SelectedIndex

            Refresh.Refresh_Clouds = True

            For i As Integer = 0 To DvwClouds.Count - 1
                If DvwClouds(i)("CloudID") = row("CloudID") AndAlso i <> 0 Then

                    Dim TagCurrent As Long
                    Dim TagBefore As Long
                    TagCurrent = CType(DvwClouds(i)("Sequence"), Long)
                    TagBefore = CType(DvwClouds(i - 1)("Sequence"), Long)


                    ' With equal sequences a plain swap would change nothing, so the upper value
                    ' is lowered by one first. Both at 5, for example, give the moved row 4 and
                    ' the other row 5.
                    If TagCurrent = TagBefore Then
                        TagBefore = TagBefore - 1
                    End If



                    Dim CloudCurrentID As Guid
                    Dim CloudBeforeID As Guid
                    CloudCurrentID = CType(DvwClouds(i)("CloudID"), Guid)
                    CloudBeforeID = CType(DvwClouds(i - 1)("CloudID"), Guid)

                    Dim C As ClsClouds

                    C = New ClsClouds
                    C.ConnectionStringDatabase = Clouds.ConnectionStringDatabase

                    C.Fetch(CloudCurrentID)
                    C.Sequence = TagBefore
                    C.Update()

                    C.Fetch(CloudBeforeID)
                    C.Sequence = TagCurrent
                    C.Update()


                    Clouds.ResetList()
                    Clouds.DvwClouds.RowFilter = Filter

                    BindData()


                    SelectRow(index - 1)

                    Exit For
                End If
            Next

            statusButton()

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Mirror of CommandUp: swaps with the row below and selects index + 1; the last row is not
    ''' moved.
    ''' </summary>
    Sub CommandDown()
        Try

            Dim row As DataRowView
            row = CType(LstClouds.SelectedItem, DataRowView)
            Dim index As Integer

            index = LstClouds.SelectedIndex

            Refresh.Refresh_Clouds = True

            For i As Integer = 0 To DvwClouds.Count - 1
                If DvwClouds(i)("CloudID") = row("CloudID") AndAlso i <> (DvwClouds.Count - 1) Then

                    Dim TagCurrent As Long
                    Dim TagBefore As Long
                    TagCurrent = CType(DvwClouds(i)("Sequence"), Long)
                    TagBefore = CType(DvwClouds(i + 1)("Sequence"), Long)

                    ' With equal sequences the lower value is raised by one first. Both at 5, for
                    ' example, give the moved row 6 and the other row 5.
                    If TagCurrent = TagBefore Then
                        TagBefore = TagBefore + 1
                    End If



                    Dim CloudCurrentID As Guid
                    Dim CloudBeforeID As Guid
                    CloudCurrentID = CType(DvwClouds(i)("CloudID"), Guid)
                    CloudBeforeID = CType(DvwClouds(i + 1)("CloudID"), Guid)

                    Dim C As ClsClouds

                    C = New ClsClouds
                    C.ConnectionStringDatabase = Clouds.ConnectionStringDatabase

                    C.Fetch(CloudCurrentID)
                    C.Sequence = TagBefore
                    C.Update()

                    C.Fetch(CloudBeforeID)
                    C.Sequence = TagCurrent
                    C.Update()


                    Clouds.ResetList()
                    Clouds.DvwClouds.RowFilter = Filter

                    BindData()

                    SelectRow(index + 1)

                    Exit For
                End If
            Next



            statusButton()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Dims a button at the end of the list it cannot move past. With an empty list SelectedIndex
    ''' -1 equals Items.Count - 1, so Down is dimmed while Up stays at full opacity.
    ''' </summary>
    Public Sub statusButton()


        If LstClouds.SelectedIndex = LstClouds.Items.Count - 1 Then
            BtnDown.Opacity = 0.5

        Else
            BtnDown.Opacity = 1

        End If


        If LstClouds.SelectedIndex = 0 Then
            BtnUp.Opacity = 0.5
        Else
            BtnUp.Opacity = 1
        End If

    End Sub

    ''' <summary>
    ''' Exports only the record given by SelectValue, even when more rows are selected.
    ''' </summary>
    Private Sub BtnExport_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExport.Click

        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim SelectedValue As Guid
        SelectedValue = SelectValue
        Dim exportbl As New ExportBuisiness
        exportbl.ExportClouds(SelectedValue, True)

    End Sub
    ''' <summary>
    ''' Exports every selected row to the connection picked by Connection.SelectConnection, reading
    ''' from options.Database; an empty result from the picker exports nothing.
    ''' </summary>
    Private Sub BtnExportDatabase_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExportDatabase.Click

        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If

        Dim List As New List(Of Guid)
        Dim TargetConnection As String
        TargetConnection = Connection.SelectConnection()

        If Not TargetConnection = "" Then

            For i As Integer = 0 To Me.LstClouds.SelectedItems.Count - 1
                Dim row As DataRowView
                row = CType(LstClouds.SelectedItems(i), DataRowView)
                If Not row Is Nothing Then


                    List.Add(CType(row("CloudID"), Guid))

                End If


            Next

            Dim exportbl As New ExportBuisinessDataBase
            exportbl.ExportClouds(List, ClsGlobal.ToConnectionstring(options.Database), TargetConnection)
        End If
    End Sub
    ''' <summary>
    ''' Collapsed, unlike Hidden, also frees the button's space in the layout.
    ''' </summary>
    Public Sub HideButton()
        BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub

End Class
