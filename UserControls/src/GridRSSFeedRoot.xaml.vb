' A WPF user control that lists RSS feed root records in a ListView and manages them. It lets the
' user sort by column header, move a record up or down by swapping Sequence values, add, edit and
' delete through a detail dialog (or hand those actions to the host through events when Redirect
' is True), and run ad-hoc or saved searches. The Crm.ClsRssFeedRoot held in RssFeedRoot owns the
' list, and after each change the code calls ResetList, reapplies Filter as RowFilter and calls
' BindData, which re-sorts by Sequence and rebinds the list. initCtrl, or assigning RssFeedRoot,
' has to happen before any of this, because BindData and every reload read RssFeedRoot. The
' control can also write the selected root out as an XML feed file and import a remote feed
' asynchronously as a new root with its items.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports CommonLib


Public Class GridRssFeedRoot
    Inherits UserControl
    ''' <summary>
    ''' Creates the business object, gives it the connection string, then binds the Sequence-sorted
    ''' list and selects its first row. ConnectionString is read only here, so set it first, for
    ''' example through the New(ConnectionString) constructor; a later change does not reach the
    ''' existing business object.
    ''' </summary>
    Public Sub initCtrl()
        Dim clc As New Crm.ClsRssFeedRoot
        RssFeedRoot = clc
        clc.ConnectionStringDatabase = ConnectionString
        BindData()
        SelectFirstRow()
    End Sub

    ''' <summary>
    ''' The parameterized constructor fills this through its backing field _ConnectionString.
    ''' initCtrl then copies it into the business object.
    ''' </summary>
    Public Property ConnectionString As String

    ''' <summary>
    ''' InitializeComponent must run first so that CmbQueries exists. OpenQueries then fills the
    ''' combo, and statusSearchButton reads its SelectedItem, so it expects the combo to hold a
    ''' selected QueryItem afterwards.
    ''' </summary>
    Public Sub New(ConnectionString As String)
        MyBase.New()
        InitializeComponent()
        _ConnectionString = ConnectionString
        OpenQueries()
        statusSearchButton()
    End Sub
    ''' <summary>
    ''' Handed unchanged to the detail dialog in AddNewRecord before it opens in add mode.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Key under which this screen's saved queries are opened, saved and deleted through
    ''' ClsQueryManiputation.
    ''' </summary>
    Dim NameSelection = "RssFeedRoot Screen"
    Public Property UniqueIdentifier As String = ""

    ''' <summary>
    ''' Raised on every ListView selection change. When nothing is selected, the ID is the one
    ''' SelectValue last remembered, which starts at 0.
    ''' </summary>
    Public Event SelectionChanged(RssFeedRootID As Long)
    Public Event NavigateClick(url As String, name As String, uniqueIdentifier As String, Parent As String, confirmation As Boolean)


    ''' <summary>
    ''' These three events replace the built-in dialogs when Redirect is True. Click_Delete and
    ''' Click_Update pass the selected row, which is Nothing if no row is selected.
    ''' </summary>
    Public Event Click_AddNew()
    Public Event Click_Delete(RvSelected As DataRowView)
    Public Event Click_Update(RvSelected As DataRowView)

    ''' <summary>
    ''' Raised after a successful add through the dialog, with the ID the dialog reports.
    ''' </summary>
    Public Event AddNew(ByVal RssFeedRootID As Long)

    ''' <summary>
    ''' Remembers the last header sort so that a second click on the same column flips its
    ''' direction. BindData resets the field to Sequence but leaves the direction as it is.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String

    ''' <summary>
    ''' The header's Tag holds the DataView column to sort on. For example, the first click on a
    ''' header tagged title gives "title ASC", a second click gives "title DESC" and a third gives
    ''' ASC again; a click on a different column always starts with ASC. Up and Down swap a record
    ''' with its neighbour in view order, which only matches Sequence order when the view is sorted
    ''' by Sequence, so they are disabled here until BindData runs again.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim NewColCol As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)

        Dim SortField As String
        Dim NewDirection As String = ""

        SortField = NewColCol.Tag

        ' Until a direction has been stored, CurrentSortDirection is Nothing, so the very first
        ' header click always gives ASC.
        If SortField = CurrentSortField And CurrentSortDirection = "ASC" Then
            NewDirection = "DESC"
        Else
            NewDirection = "ASC"
        End If

        CurrentSortDirection = NewDirection
        CurrentSortField = SortField

        ' DataView.Sort takes "column direction". The Tag therefore has to name a column that
        ' exists in the bound view.
        DvwRssFeedRoot.Sort = SortField & " " & NewDirection

        BtnUp.IsEnabled = False
        BtnDown.IsEnabled = False
        BtnDown.Opacity = 0.5
        BtnUp.Opacity = 0.5
    End Sub
    ''' <summary>
    ''' The getter ignores the stored value and recomputes it from SelectedIndex on every read, so a
    ''' value written through the setter lasts only until the next read.
    ''' </summary>
    Private _IsRowSelected As Boolean
    Public Property IsRowSelected As Boolean
        Get
            If LstRssFeedRoot.SelectedIndex = -1 Then
                _IsRowSelected = False
            Else
                _IsRowSelected = True
            End If
            Return _IsRowSelected
        End Get
        Set(value As Boolean)
            _IsRowSelected = value
        End Set
    End Property
    Private _SelectValue As Long
    ''' <summary>
    ''' Returns the RssFeedRootID of the selected row and caches it. With no selection it returns
    ''' the cached value, meaning the last ID read or set, or 0 if none has been.
    ''' </summary>
    Public Property SelectValue As Long
        Get
            Dim RvSelect As DataRowView = CType(LstRssFeedRoot.SelectedItem, DataRowView)

            If Not RvSelect Is Nothing Then
                _SelectValue = CType(RvSelect.Item("RssFeedRootID"), Long)
            End If
            Return _SelectValue
        End Get
        Set(value As Long)
            _SelectValue = value
        End Set
    End Property
    ''' <summary>
    ''' Exposes SelectedIndex, which is -1 when no row is selected; callers convert it to Integer.
    ''' Assigning to it has no effect.
    ''' </summary>
    Public Property GetSelectedRows As Object
        Get
            Return LstRssFeedRoot.SelectedIndex
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' Returns True and selects row 0 when the view has rows. Returns False and leaves the
    ''' selection alone when the view is empty.
    ''' </summary>
    Public Function SelectFirstRow() As Boolean
        If DvwRssFeedRoot.Count > 0 Then
            SelectRow(0)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Selects by position in the current view order, not by ID, and scrolls that row into view.
    ''' Reloads use it to put the cursor back where it was.
    ''' </summary>
    Public Sub SelectRow(Row As Integer)
        LstRssFeedRoot.SelectedIndex = Row

        Dim RvSelect As DataRowView = CType(LstRssFeedRoot.SelectedItem, DataRowView)
        LstRssFeedRoot.ScrollIntoView(RvSelect)
    End Sub
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        OpenQueries()
        statusSearchButton()
        statusButton()
    End Sub
    ''' <summary>
    ''' Enables or disables the search panel's buttons according to whether the selected saved query
    ''' is editable. It needs CmbQueries to have a selected QueryItem.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim qi As QueryItem = CmbQueries.SelectedItem
        ColActionFields.statusSearchButton(qi.Editable)
    End Sub
    Private _DvwRssFeedRoot As System.Data.DataView
    ''' <summary>
    ''' Assigning a view also makes it the ListView's DataContext. Every rebind, whether from
    ''' BindData, BindDataFilter or searchSQl, goes through this setter.
    ''' </summary>
    Public Property DvwRssFeedRoot As System.Data.DataView
        Get
            Return _DvwRssFeedRoot
        End Get
        Set(Value As System.Data.DataView)

            _DvwRssFeedRoot = Value
            LstRssFeedRoot.DataContext = _DvwRssFeedRoot

        End Set
    End Property
    Private _RssFeedRoot As Crm.ClsRssFeedRoot
    Public Property RssFeedRoot As Crm.ClsRssFeedRoot
        Get
            Return _RssFeedRoot
        End Get
        Set(value As Crm.ClsRssFeedRoot)
            _RssFeedRoot = value
        End Set
    End Property

    ''' <summary>
    ''' Sorts the business object's view by Sequence, binds it and re-enables Up and Down after a
    ''' header sort disabled them. Their opacity is restored separately by statusButton on the next
    ''' selection change.
    ''' </summary>
    Public Function BindData() As Boolean

        CurrentSortField = "Sequence"
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True

        ' The sort is set on the business object's own view, so it stays in place for the next
        ' reload as well.
        RssFeedRoot.DvwRssFeedRoot.Sort = "Sequence"

        DvwRssFeedRoot = RssFeedRoot.DvwRssFeedRoot

    End Function

    ''' <summary>
    ''' Stores the filter so that every later reload can reapply it, for example after an add, edit,
    ''' delete or move. It then applies the filter and binds the Sequence-sorted view. The string is
    ''' a DataView RowFilter expression such as "RssFeedRootID = 5".
    ''' </summary>
    Public Function BindDataFilter(Filter As String) As Boolean
        _Filter = Filter
        RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter

        RssFeedRoot.DvwRssFeedRoot.Sort = "Sequence"

        DvwRssFeedRoot = RssFeedRoot.DvwRssFeedRoot
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True


    End Function

    ''' <summary>
    ''' Opens the detail dialog in add mode on the same business object. The dialog reports success
    ''' by setting its Tag to "OK"; in that case the list is reloaded with Filter, sorted by
    ''' Sequence, the last row is selected and AddNew is raised. If the dialog is cancelled, nothing
    ''' changes.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim scr As New ScrRssFeedRootDetail

        scr.RssFeedRoot = RssFeedRoot
        scr.DefaulValues = DefaulValues

        scr.StatusAddNew()
        ' Setting Owner makes the dialog belong to the window that hosts this control.
        scr.Owner = Window.GetWindow(Me)
        scr.ShowDialog()
        If scr.Tag = "OK" Then
            RssFeedRoot.ResetList()
            RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
            BindData()
            SelectRow(RssFeedRoot.DvwRssFeedRoot.Count - 1)

            RaiseEvent AddNew(scr.RssFeedRootID)

        End If
    End Sub

    ''' <summary>
    ''' With Redirect True the host handles the New button through Click_AddNew. Otherwise the
    ''' built-in dialog opens.
    ''' </summary>
    Private Sub NewClick(sender As Object, e As RoutedEventArgs) Handles BtnNew.Click
        If Redirect Then

            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If
    End Sub

    ''' <summary>
    ''' A linear scan of the current view order that selects the first row whose ID matches. If no
    ''' row matches, the selection stays unchanged. The comparison is late-bound because Item
    ''' returns Object.
    ''' </summary>
    Public Sub SelectRowByID(RssFeedRootID As Long)
        For i = 0 To DvwRssFeedRoot.Count - 1
            If DvwRssFeedRoot(i).Item("RssFeedRootID") = RssFeedRootID Then
                LstRssFeedRoot.SelectedItem = DvwRssFeedRoot(i)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Row icons carry their record's ID in Tag. A click on an icon in a row that is not selected
    ''' first selects that row, so that UpdateRecord and DeleteRecord act on it. Any exception, for
    ''' example a sender that is not an Image or a non-numeric Tag, is swallowed and the selection
    ''' stays as it was.
    ''' </summary>
    Public Sub SelectRecordPicture(sender As Object)
        Try
            Dim ISender = CType(sender, Image)
            Dim RvSelect As DataRowView = CType(LstRssFeedRoot.SelectedItem, DataRowView)

            If RvSelect Is Nothing Then
                SelectRowByID(CInt(ISender.Tag))
            Else
                If CType(RvSelect.Item("RssFeedRootID"), Integer) <> CType(ISender.Tag, Integer) Then
                    SelectRowByID(CInt(ISender.Tag))
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Icon handler: selects the icon's row, then edits it.
    ''' </summary>
    Public Sub UpdateRecordIcon(Sender As Object, e As System.Windows.Input.MouseButtonEventArgs)

        SelectRecordPicture(Sender)
        UpdateRecord()
    End Sub
    ''' <summary>
    ''' Icon handler: selects the icon's row, then deletes it.
    ''' </summary>
    Public Sub DeleteRecordIcon(Sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(Sender)
        DeleteRecord()
    End Sub

    Public Property FilterValue As Integer
    Private _Filter As String
    ''' <summary>
    ''' RowFilter expression that is reapplied after every reload. When it is Nothing or empty, the
    ''' DataView shows all rows.
    ''' </summary>
    Public Property Filter As String
        Get
            Return _Filter
        End Get
        Set(value As String)
            _Filter = value
        End Set
    End Property
    ''' <summary>
    ''' Without Redirect, the position is captured before the dialog opens and restored afterwards
    ''' even if the dialog is cancelled. The row is found again by index, not by ID, so a reload
    ''' that reorders rows can leave a different record selected.
    ''' </summary>
    Public Sub UpdateRecord()
        If Redirect Then
            Dim RvSelect As DataRowView = CType(LstRssFeedRoot.SelectedItem, DataRowView)
            RaiseEvent Click_Update(RvSelect)
        Else

            If Not IsRowSelected Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
                Return
            End If
            ' GetSelectedRows returns Object, and this assignment converts it to the row index.
            Dim Record As Integer = GetSelectedRows
            Dim RssFeedRootID As Long = SelectValue


            Dim scr As New ScrRssFeedRootDetail
            scr.RssFeedRoot = RssFeedRoot
            scr.StatusUpdate(RssFeedRootID)
            scr.Owner = Window.GetWindow(Me)
            scr.ShowDialog()

            If scr.Tag = "OK" Then
                RssFeedRoot.ResetList()
                RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
                BindData()

            End If
            SelectRow(Record)
        End If
    End Sub

    ''' <summary>
    ''' Without Redirect, Fetch loads the record so that its title can appear in the confirmation.
    ''' If Delete returns False, its ErrorMessage is shown and the list is left untouched. After a
    ''' successful delete the row above is selected. For example, deleting index 3 selects 2, while
    ''' deleting index 1 or 0 selects 0, the row that moved into the top position. With Redirect
    ''' True, no confirmation is asked here.
    ''' </summary>
    Public Sub DeleteRecord()
        If Redirect Then
            Dim RvSelect As DataRowView = CType(LstRssFeedRoot.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(RvSelect)
        Else

            Dim RssFeedRootID As Long = SelectValue
            RssFeedRoot.Fetch(RssFeedRootID)
            If APControls.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " + CType(RssFeedRoot.title, String) + "?", "Albatross Rss", Window.GetWindow(Me)) Then

                Dim i = LstRssFeedRoot.SelectedIndex

                If Not RssFeedRoot.Delete() Then
                    MsgBox(RssFeedRoot.ErrorMessage)
                    Return
                End If

                ' SaveAll runs after Delete and before the list is rebuilt. ResetList and BindData
                ' then show the state after the delete.
                RssFeedRoot.SaveAll()
                ' Shared flag that is also set by CommandUp and CommandDown whenever the root list
                ' changes.
                Refresh.Refresh_RssFeedRoot = True
                RssFeedRoot.ResetList()
                RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
                BindData()
                If RssFeedRoot.DvwRssFeedRoot.Count > 0 Then
                    ' Because i - 1 = 0 fails this test, index 1 falls through to SelectRow(0).
                    ' That is the same row the other branch would pick.
                    If i - 1 > 0 Then
                        SelectRow(i - 1)
                    Else
                        SelectRow(0)
                    End If
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the dimming of Up and Down first, then reports the selected ID to the host.
    ''' </summary>
    Private Sub LstRssFeedRoot_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstRssFeedRoot.SelectionChanged

        statusButton()
        Dim Record As Integer = GetSelectedRows
        Dim RssFeedRootID As Long = SelectValue
        RaiseEvent SelectionChanged(RssFeedRootID)

    End Sub
    ''' <summary>
    ''' Sizes the list from the host's dimensions. For example, 800 by 600 gives a list 765 wide and
    ''' 540 high.
    ''' </summary>
    Public Sub setHeigtWidth(height As Integer, width As Integer)
        LstRssFeedRoot.Width = width - 35
        LstRssFeedRoot.Height = height - 60
    End Sub
    Private _IdealWidth As Integer
    ''' <summary>
    ''' The getter sums the Width of every column header, and each header must be a
    ''' GridViewColumnHeader object. The value given to the setter is stored but never read back.
    ''' </summary>
    Public Property IdealWidth As Integer
        Get
            Dim gv As GridView = CType(LstRssFeedRoot.View, GridView)
            Dim tWidth As Integer
            Dim columnHeader As GridViewColumnHeader
            For Each column As GridViewColumn In gv.Columns
                columnHeader = CType(column.Header, GridViewColumnHeader)
                tWidth = tWidth + columnHeader.Width
            Next
            Return tWidth

        End Get
        Set(value As Integer)
            _IdealWidth = value
        End Set
    End Property
    ''' <summary>
    ''' Adds about 13.89 for each column plus one more to the header total. For example, 4 columns
    ''' totalling 400 give 400 + 5 × 13.888… = 469.44, which becomes 469 in the Integer result. Any
    ''' total below 300 is replaced by 350, while results from 300 to 349 are kept as they are.
    ''' </summary>
    Public Function GetIdealWidth() As Integer
        Dim gv As GridView = CType(LstRssFeedRoot.View, GridView)
        GetIdealWidth = Me.IdealWidth + ((gv.Columns.Count + 1) * 13.88888889)

        If GetIdealWidth < 300 Then
            GetIdealWidth = 350
        End If

    End Function


    ''' <summary>
    ''' A double-click on a row behaves like the edit icon, including the redirect to Click_Update.
    ''' </summary>
    Private Sub LstRssFeedRoot_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles LstRssFeedRoot.MouseDoubleClick
        UpdateRecord()
    End Sub

    Private Sub GridRssFeedRoot_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub
    ''' <summary>
    ''' The search panel's SearchClick runs the current criteria.
    ''' </summary>
    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub

    Public Sub searchSQl()
        Try

            ' The query result is bound directly; neither Filter nor the Sequence sort from
            ' BindData is applied to it. If the query throws, the error is shown and the previous
            ' view stays bound.
            DvwRssFeedRoot = RssFeedRoot.GetListRssFeedRoot(ColActionFields.SQL)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds an empty search panel and refreshes the state of its buttons.
    ''' </summary>
    Private Sub BtnSearch_Click(sender As Object, e As RoutedEventArgs) Handles BtnSearch.Click
        SearchInit()
        statusSearchButton()
    End Sub
    ''' <summary>
    ''' The flag tells CmbQueries_SelectionChanged to ignore the selection changes that refilling
    ''' the combo causes.
    ''' </summary>
    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(Me.CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub
    Dim IsLoadingQueries As Boolean
    ''' <summary>
    ''' Changes are ignored before the control is loaded and while the combo is being refilled.
    ''' Index 0 means no saved query, so the criteria panel is cleared and the full list is reloaded
    ''' with Filter. Any other index rebuilds the field set, loads the saved criteria by name into
    ''' ColActionFields and runs the search. SearchInit has to come before Open, because it clears
    ''' and recreates the fields that Open fills.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        If Not IsLoaded Or IsLoadingQueries Then Return
        statusSearchButton()

        If CmbQueries.SelectedIndex = 0 Then
            Me.GrdSelection.Children.Clear()
            RssFeedRoot.ResetList()
            RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
            BindData()
            Return
        End If
        SearchInit()
        Dim qi As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.Open(qi.Name, NameSelection, ColActionFields)
        searchSQl()
    End Sub

    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' Setting index 0 also raises SelectionChanged, which reloads the list without a query
        ' once the control is loaded.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If CmbQueries.SelectedIndex = 0 Then
            RssFeedRoot.ResetList()
            RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
            BindData()
        End If
        CmbQueries.SelectedIndex = 0
        ' Empties the criteria panel that buildScreen placed in GrdSelection.
        GrdSelection.Children.Clear()
    End Sub
    ''' <summary>
    ''' Rebuilds the search definition from scratch on every call. Both the old field set and the
    ''' old criteria are cleared, then 22 fields are added, each typed String, including the date
    ''' fields and ttl. The captions are not all unique; title and image_title both show "Title".
    ''' </summary>
    Public Sub SearchInit()
        'initialize all fields

        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()
        ' A new collection is built on each call and replaces AllFields below, so no fields carry
        ' over from an earlier search.
        Dim allfields As New ClsFieldsSearchCollection
        Dim FS As ClsFieldsSearch

        'Build collection of fields

        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "title"
        FS.Caption = "Title"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "link"
        FS.Caption = "Link"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "description"
        FS.Caption = "description"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "language"
        FS.Caption = "language"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "managingEditor"
        FS.Caption = "Editor"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "webMaster"
        FS.Caption = "Web Master"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "pubDate"
        FS.Caption = "Pub Date"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "lastBuildDate"
        FS.Caption = "Last Build"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "category"
        FS.Caption = "category"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "generator"
        FS.Caption = "generator"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "docs"
        FS.Caption = "docs"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "cloud"
        FS.Caption = "cloud"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "ttl"
        FS.Caption = "ttl"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "image_url"
        FS.Caption = "image_url"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "image_link"
        FS.Caption = "image_link"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "image_description"
        FS.Caption = "Description"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "image_title"
        FS.Caption = "Title"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "rating"
        FS.Caption = "rating"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "textInput"
        FS.Caption = "textInput"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "skipHours"
        FS.Caption = "Skip Hours"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "skipDays"
        FS.Caption = "Skip Days"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        FS = New CommonLib.ClsFieldsSearch
        FS.Name = "Encoding"
        FS.Caption = "Encoding"

        FS.TypeField = ETypeField.String

        allfields.add(FS)
        ' AllFields has to be assigned before AddCriteria and buildScreen, which both work from
        ' it.
        ColActionFields.AllFields = allfields

        ColActionFields.AddCriteria()

        ' Draws the criteria controls into GrdSelection, which the hide, reset and delete paths
        ' clear again.
        Call ColActionFields.buildScreen(GrdSelection)


    End Sub
    ''' <summary>
    ''' WithEvents lets the Handles clauses on its search and query events bind. As a field
    ''' initializer it exists before the constructor body runs, which statusSearchButton relies on.
    ''' </summary>
    Dim WithEvents ColActionFields As New CommonLib.ClsFieldsSearchActionCollection
    ''' <summary>
    ''' Overwrites the currently selected query under its own name with the current criteria.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim qi As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.save(qi.Name, NameSelection, ColActionFields)

    End Sub
    ''' <summary>
    ''' InputBox returns an empty string on Cancel, so Cancel or an empty name saves nothing. After
    ''' a save the combo is refilled so the new query appears, and IsLoadingQueries keeps that
    ''' refill from running a search.
    ''' </summary>
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim name As String
        name = InputBox("Name for Query", "Save")

        If Not name = "" Then
            ClsQueryManiputation.save(name, NameSelection, ColActionFields)
            OpenQueries()
        End If

    End Sub
    ''' <summary>
    ''' Deletes the selected query, removes its criteria panel and refills the combo.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick

        Dim qi As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.DeleteQuery(qi, NameSelection)
        Me.GrdSelection.Children.Clear()
        OpenQueries()

    End Sub
    Private Sub BtnDown_Click(sender As Object, e As RoutedEventArgs) Handles BtnDown.Click
        CommandDown()
    End Sub
    Private Sub BtnUp_Click(sender As Object, e As RoutedEventArgs) Handles BtnUp.Click
        CommandUp()
    End Sub

    ''' <summary>
    ''' Finds the selected row by ID in view order and, unless it is the first row, swaps its
    ''' Sequence with the row above. For example, 7 under 3 becomes 3 and 7. When the two values are
    ''' equal, say both 5, the moved row gets 4 and the other keeps 5, so the order still changes. A
    ''' separate ClsRssFeedRoot does the updates so that the bound object is not disturbed. The list
    ''' is then reloaded and the selection follows the row to Record - 1. Any exception, such as
    ''' having no selection, is swallowed.
    ''' </summary>
    Public Sub CommandUp()
        Try

            Dim RvSelect As DataRowView = CType(LstRssFeedRoot.SelectedItem, DataRowView)
            Dim Record As Integer = LstRssFeedRoot.SelectedIndex

            ' Set before the search, so it is raised even when the row is already first and
            ' nothing moves.
            Refresh.Refresh_RssFeedRoot = True

            For t = 0 To DvwRssFeedRoot.Count - 1
                If DvwRssFeedRoot(t).Item("RssFeedRootID") = RvSelect.Item("RssFeedRootID") AndAlso t <> 0 Then
                    Dim SequenceCurrent, SequencePlus As Long
                    SequenceCurrent = DvwRssFeedRoot(t).Item("Sequence")
                    SequencePlus = DvwRssFeedRoot(t - 1).Item("Sequence")
                    If SequenceCurrent = SequencePlus Then
                        SequencePlus = SequencePlus - 1
                    End If

                    Dim RssFeedRootIDUp = CType(DvwRssFeedRoot(t).Item("RssFeedRootID"), Long)
                    Dim RssFeedRootIDDown = CType(DvwRssFeedRoot(t - 1).Item("RssFeedRootID"), Long)
                    Dim Obj As Crm.ClsRssFeedRoot = New Crm.ClsRssFeedRoot
                    Obj.Fetch(RssFeedRootIDUp)
                    Obj.Sequence = SequencePlus
                    Obj.Update()
                    Obj.Fetch(RssFeedRootIDDown)
                    Obj.Sequence = SequenceCurrent
                    Obj.Update()

                    RssFeedRoot.ResetList()
                    RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
                    BindData()
                    SelectRow(Record - 1)
                    Exit For
                End If
            Next
            statusButton()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Mirror of CommandUp. Unless the row is last, its Sequence is swapped with the row below;
    ''' when both are 5, the moved row gets 6 and the other keeps 5. The selection then follows to
    ''' Record + 1, and exceptions are swallowed in the same way.
    ''' </summary>
    Public Sub CommandDown()
        Try

            Dim RvSelect As DataRowView = CType(LstRssFeedRoot.SelectedItem, DataRowView)
            Dim Record As Integer = LstRssFeedRoot.SelectedIndex

            Refresh.Refresh_RssFeedRoot = True

            For t = 0 To DvwRssFeedRoot.Count - 1
                If DvwRssFeedRoot(t).Item("RssFeedRootID") = RvSelect.Item("RssFeedRootID") AndAlso t <> DvwRssFeedRoot.Count - 1 Then
                    Dim SequenceCurrent, SequencePlus As Long
                    SequenceCurrent = DvwRssFeedRoot(t).Item("Sequence")
                    SequencePlus = DvwRssFeedRoot(t + 1).Item("Sequence")
                    If SequenceCurrent = SequencePlus Then
                        SequencePlus = SequencePlus + 1
                    End If

                    Dim RssFeedRootIDUp = CType(DvwRssFeedRoot(t).Item("RssFeedRootID"), Long)
                    Dim RssFeedRootIDDown = CType(DvwRssFeedRoot(t + 1).Item("RssFeedRootID"), Long)
                    Dim Obj As Crm.ClsRssFeedRoot = New Crm.ClsRssFeedRoot
                    Obj.Fetch(RssFeedRootIDUp)
                    Obj.Sequence = SequencePlus
                    Obj.Update()
                    Obj.Fetch(RssFeedRootIDDown)
                    Obj.Sequence = SequenceCurrent
                    Obj.Update()

                    RssFeedRoot.ResetList()
                    RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
                    BindData()
                    SelectRow(Record + 1)
                    Exit For
                End If
            Next
            statusButton()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only dims the buttons and does not disable them, so a click on the first or last row reaches
    ''' CommandUp or CommandDown, which then do nothing. For example, with 5 rows, index 4 dims Down
    ''' and index 0 dims Up. With no selection (-1) both stay bright, except in an empty list, where
    ''' -1 equals Count - 1 and Down is dimmed.
    ''' </summary>
    Public Sub statusButton()
        If LstRssFeedRoot.SelectedIndex = LstRssFeedRoot.Items.Count - 1 Then
            BtnDown.Opacity = 0.5
        Else
            BtnDown.Opacity = 1
        End If
        If LstRssFeedRoot.SelectedIndex = 0 Then
            BtnUp.Opacity = 0.5
        Else
            BtnUp.Opacity = 1
        End If
    End Sub
    Public Sub HideButton()
        BtnNew.Visibility = Visibility.Collapsed
    End Sub
    ''' <summary>
    ''' Public switch: True routes New, Update and Delete, including icon and double-click actions,
    ''' to the Click_ events instead of the built-in dialogs.
    ''' </summary>
    Public Redirect As Boolean
    ''' <summary>
    ''' Without an FTP address, the user is told so and the feed file is still created locally, but
    ''' not published.
    ''' </summary>
    Private Sub HpCreateXMLFeedAndPublisch_Click(sender As Object, e As RoutedEventArgs) Handles HpCreateXMLAndPublish.Click
        If options.FTPAddress = "" Then
            APControls.clsMessageBox.MessageBoxOK("Define in the Albatross setting an ftp server to upload the Rss Feed ", "Albatross Rss", Window.GetWindow(Me))
            Create(False)
            Return
        End If
        Create(True)

    End Sub

    Private Sub HpCreateXMLFeed_Click(sender As Object, e As RoutedEventArgs) Handles HpCreateXMLFeed.Click
        Create(False)
    End Sub

    ''' <summary>
    ''' Runs before feed generation and fills in what each item of the given root is missing. An
    ''' empty guid gets a new GUID, and an empty pubDate gets the value of getGTMDateTime. Only
    ''' items that changed are written back. One item object is reused for every Fetch, and an item
    ''' whose Fetch fails is skipped.
    ''' </summary>
    Public Function CorrectionFeed(RsfeedRootid As Long)
        Dim MustUpdate As Boolean
        Dim Dv As System.Data.DataView
        Dim RssFeedItem As New Crm.ClsRssFeedItem
        Dv = RssFeedItem.GetListRssFeedItem(" RssFeedRootID = " & RsfeedRootid.ToString)
        For a = 0 To Dv.Count - 1
            MustUpdate = False
            If RssFeedItem.Fetch(Dv(a).Item("RssFeedItemID")) Then
                If RssFeedItem.guid = "" Then
                    RssFeedItem.guid = System.Guid.NewGuid.ToString
                    MustUpdate = True
                End If
                If RssFeedItem.pubDate = "" Then
                    RssFeedItem.pubDate = CommonLib.CommonFunctions.getGTMDateTime()
                    MustUpdate = True
                End If

                If MustUpdate Then
                    RssFeedItem.Update()
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' Needs a selected row; otherwise it only shows a message. It repairs the items, reloads the
    ''' root by ID and writes the XML file to the documents folder, publishing it when publisch is
    ''' True. For a local-only create, and only when no feed named "&lt;title&gt; local" exists yet,
    ''' it offers to add two feed entries: one pointing at the local file and one at the file name
    ''' under the root's link.
    ''' </summary>
    Public Function Create(publisch As Boolean)

        Dim RvSelect As DataRowView = CType(LstRssFeedRoot.SelectedItem, DataRowView)
        If Not RvSelect Is Nothing Then
            Dim ScrRssFeed As New CreateRssFeed
            Dim rootid As Long = RvSelect.Item("RssFeedRootID")

            CorrectionFeed(rootid)

            ' This local variable hides the RssFeedRoot property inside this method, so the grid's
            ' business object and view are not touched.
            Dim RssFeedRoot As New Crm.ClsRssFeedRoot
            RssFeedRoot.Fetch(rootid)
            ' Spaces are removed from the title for the file name, so "My Feed" becomes MyFeed.xml
            ' in the documents folder; characters not allowed in a file name become _.
            Dim Name As String = String.Join("_", RssFeedRoot.title.Replace(" ", "").Split(System.IO.Path.GetInvalidFileNameChars()))

            ScrRssFeed.Create(rootid, CommonLib.CommonFunctions.plusbar(options.MapDocuments) & Name & ".xml", publisch)

            Dim Rfc As New Crm.ClsRssFeed
            ' Single quotes in the title are doubled for the RowFilter-style expression. For
            ' example, a title of Tech's News gives Name = 'Tech''s News local'.
            Dim dv = Rfc.GetListRssFeed("Name = '" & RssFeedRoot.title.Replace("'", "''") & " local" & "'")

            If Not publisch Then APControls.clsMessageBox.MessageBoxOK("Rss Feed " & CommonLib.CommonFunctions.plusbar(options.MapDocuments) & Name & ".xml" & " created ", "Albatross Rss", Window.GetWindow(Me))
            If dv.Count = 0 And Not publisch Then
                If APControls.clsMessageBox.MessageBoxYesNo("Do you want create the item " & RssFeedRoot.title & " in Rss Feeds Selection menu to test the Rss Feed", "Albatross Rss", Window.GetWindow(Me)) Then
                    Rfc.Name = RssFeedRoot.title & " local"
                    Rfc.Url = CommonLib.CommonFunctions.plusbar(options.MapDocuments) & Name & ".xml"
                    Rfc.RefreshByOpen = True
                    Rfc.AddNew()
                    ' The same Rfc object is reused for the second entry; only Name and Url are
                    ' changed before the second AddNew.
                    Rfc.Name = RssFeedRoot.title & " website"

                    Rfc.Url = CommonLib.CommonFunctions.plusbarWeb(RssFeedRoot.link) & Name & ".xml"
                    Rfc.RefreshByOpen = True
                    Rfc.AddNew()
                    Rfc.RefreshByOpen = True
                    Refresh.Refresh_RssFeed = True
                End If
            End If
        Else
            APControls.clsMessageBox.MessageBoxOK("Select first a rss feed ", "Albatross Rss", Window.GetWindow(Me))
        End If
    End Function
    ''' <summary>
    ''' The user picks a stored feed in a dialog with grid editing hidden. If the user confirms and
    ''' the feed can be fetched, its URL is downloaded and imported.
    ''' </summary>
    Private Sub HpImportRssFeed_Click(sender As Object, e As RoutedEventArgs) Handles HpImportRssFeed.Click

        Dim Scr As New ScrRssFeedSelection
        Scr.RssFeed.GridEditInvisible()
        Scr.Owner = Window.GetWindow(Me)
        Scr.ShowDialog()

        If Scr.ReturnOk Then
            Dim RssFeed As New Crm.ClsRssFeed
            If RssFeed.Fetch(Scr.RssFeedID) Then
                DownloadLocal(RssFeed.Url)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns as soon as the download has started. The import itself happens in
    ''' DownloadCompleteLocal.
    ''' </summary>
    Public Function DownloadLocal(FileNameDownload As String)
        Try
            Dim FileNameDownloadLocal = FileNameDownload

            Dim WSC As New System.Net.WebClient
            AddHandler WSC.DownloadStringCompleted, AddressOf DownloadCompleteLocal
            ' The download runs asynchronously, and WebClient raises the completion event on the
            ' context that started it. An invalid address throws in the Uri constructor, and the
            ' catch ends the import with its message.
            WSC.DownloadStringAsync(New Uri(FileNameDownloadLocal))

        Catch ex As Exception
            APControls.clsMessageBox.MessageBoxOK(ex.Message, "Albatross Rss", Window.GetWindow(Me))
        End Try
    End Function
    ''' <summary>
    ''' Reading e.Result throws if the download failed or was cancelled, so those cases end in the
    ''' catch with a message. Otherwise the XML text is parsed, the channel fields are copied to a
    ''' new root, and after AddNew each parsed item is stored under that root. Finally the grid is
    ''' reloaded with Filter.
    ''' </summary>
    Public Sub DownloadCompleteLocal(sender As Object, e As System.Net.DownloadStringCompletedEventArgs)

        Try

            Dim FeedRoot As New Crm.ClsRssFeedRoot

            Dim RssFeed As New Global.RssFeed.ClsRssFeed(e.Result, Global.RssFeed.SourceXML.XMLString)
            FeedRoot.title = RssFeed.title
            FeedRoot.link = RssFeed.link
            FeedRoot.description = RssFeed.description
            FeedRoot.language = RssFeed.language
            FeedRoot.managingEditor = RssFeed.managingEditor
            FeedRoot.webMaster = RssFeed.webMaster
            FeedRoot.pubDate = RssFeed.pubDate
            FeedRoot.lastBuildDate = RssFeed.lastBuildDate
            FeedRoot.category = RssFeed.category
            FeedRoot.generator = RssFeed.generator
            FeedRoot.docs = RssFeed.docs
            FeedRoot.cloud = RssFeed.cloud
            FeedRoot.ttl = RssFeed.ttl
            FeedRoot.image_url = RssFeed.image_url
            FeedRoot.image_link = RssFeed.image_link
            FeedRoot.image_description = RssFeed.image_description
            FeedRoot.image_title = RssFeed.image_title
            FeedRoot.rating = RssFeed.rating
            FeedRoot.textInput = RssFeed.textInput
            FeedRoot.skipHours = RssFeed.skipHours
            FeedRoot.skipDays = RssFeed.skipDays
            FeedRoot.AddNew()


            Dim RssFeedItem As New Crm.ClsRssFeedItem
            For t = 0 To RssFeed.ColRssFeed.Count - 1
                ' FeedRoot.RssFeedRootID, read after AddNew, links every imported item to the new
                ' root. One item object is reused, and each AddNew stores its current values.
                RssFeedItem.RssFeedRootID = FeedRoot.RssFeedRootID
                RssFeedItem.title = RssFeed.ColRssFeed.Item(t).i_title
                RssFeedItem.Read = RssFeed.ColRssFeed.Item(t).Read
                RssFeedItem.title = RssFeed.ColRssFeed.Item(t).i_title
                RssFeedItem.link = RssFeed.ColRssFeed.Item(t).i_link
                RssFeedItem.description = RssFeed.ColRssFeed.Item(t).i_description
                RssFeedItem.author = RssFeed.ColRssFeed.Item(t).author
                RssFeedItem.category = RssFeed.ColRssFeed.Item(t).i_category
                RssFeedItem.comments = RssFeed.ColRssFeed.Item(t).comments
                RssFeedItem.enclosure = RssFeed.ColRssFeed.Item(t).enclosure
                RssFeedItem.guid = RssFeed.ColRssFeed.Item(t).guid
                RssFeedItem.pubDate = RssFeed.ColRssFeed.Item(t).i_pubDate
                RssFeedItem.source = RssFeed.ColRssFeed.Item(t).source
                RssFeedItem.exists = RssFeed.ColRssFeed.Item(t).exists
                RssFeedItem.Keep = RssFeed.ColRssFeed.Item(t).Keep
                ' Every imported item is stored as visible, whatever the source contained.
                RssFeedItem.ItemVisible = True
                RssFeedItem.AddNew()
            Next

            ' Unlike in Create, no local variable hides the property here, so the reload acts on
            ' the grid's own business object.
            RssFeedRoot.ResetList()
            RssFeedRoot.DvwRssFeedRoot.RowFilter = Filter
            BindData()

        Catch ex As Exception
            APControls.clsMessageBox.MessageBoxOK(ex.Message, "Albatross Rss", Window.GetWindow(Me))
        End Try
    End Sub


End Class
