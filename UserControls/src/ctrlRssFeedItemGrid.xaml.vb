' A WPF user control that lists RSS feed items from a DataView bound to LstRssFeedItem and lets
' the user add, edit, delete, copy or move items to another root, reorder them by swapping
' Sequence values, sort by column header and search with saved queries. The ClsRssFeedItem held in
' RssFeedItem owns the list view; BindData sorts that view by Sequence and assigns it to
' DvwRssFeedItem, whose setter rebinds the grid. ConnectionString must be set before initCtrl, and
' initCtrl must run before any action that touches RssFeedItem, which stays Nothing until then.
' After each successful change the list is reset, the stored _Filter is reapplied and BindData
' rebinds. When Redirect is True, New, Update and Delete raise events for the host instead of
' opening dialogs.
Imports System.Windows
Imports System.Windows.Controls
Imports CommonLib
Imports Crm
Imports System.Data
Imports Settings
Imports System.Collections
Imports System.Windows.Media
Imports System.Windows.Documents
Imports APControls

Partial Public Class GridRssFeedItem
    Inherits UserControl

#Region "Method SupportWizard"
    Private Sub HpMove_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HpMove.Click
        ActionMoveCopy(True)
    End Sub

    ''' <summary>
    ''' Copies the selected item into a root picked in a dialog: it fetches the record, changes its
    ''' RssFeedRootID and saves it as a new record with AddNew. When Move is True, the source is
    ''' then removed through DeleteRecord, which asks for confirmation, or raises Click_Delete when
    ''' Redirect is set. If the dialog is cancelled, nothing changes.
    ''' </summary>
    Public Sub ActionMoveCopy(ByVal Move As Boolean)
        Dim RssFeedItemIDSelected As Int32
        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        RssFeedItemIDSelected = Me.SelectValue
        Dim Scr As New ScrRssFeedRootSelection
        Scr.RssFeedRoot.GridEditInvisible() ' hide edit button
        Scr.Owner = Window.GetWindow(Me)
        Scr.ShowDialog()
        If Scr.ReturnOk Then
            Dim oRssFeedItem As New Crm.ClsRssFeedItem
            oRssFeedItem.Fetch(RssFeedItemIDSelected)
            oRssFeedItem.RssFeedRootID = Scr.RssFeedRootID
            ' The source is deleted only after AddNew reports success, so a failed copy never
            ' removes the original during a move.
            If oRssFeedItem.AddNew Then
                If Move Then
                    ' DeleteRecord reads the current selection again rather than using
                    ' RssFeedItemIDSelected.
                    Me.DeleteRecord()
                End If
            End If

        End If
    End Sub

    Private Sub HpCopy_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HpCopy.Click
        Me.ActionMoveCopy(False)
    End Sub
#End Region

#Region "Event change row selected"
    ''' <summary>
    ''' Raised on every grid selection change with the RssFeedItemID returned by SelectValue.
    ''' </summary>
    Public Event SelectionChanged(ByVal RssFeedItemID As Int64)
#End Region

#Region "Event Click Toolbar"
    ''' <summary>
    ''' Raised by row hyperlinks; Link_link passes the link's Tag as url and this control's
    ''' UniqueIdentifier as Parent.
    ''' </summary>
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Public Event Click_AddNew()
    ''' <summary>
    ''' Click_Delete and Click_Update replace the built-in dialogs when Redirect is True; the row
    ''' argument is Nothing when no row is selected.
    ''' </summary>
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    ''' <summary>
    ''' Raised after the detail dialog has added a record, with the ID the dialog reports.
    ''' </summary>
    Public Event AddNew(ByVal RssFeedItemID As Int64)
#End Region


    ''' <summary>
    ''' This constructor loads the saved queries but does not set the Up and Down button states as the
    ''' parameterless one does.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        ' This call is required by the designer.
        InitializeComponent()
        ' Only the connection string is stored here; no ClsRssFeedItem is created, so initCtrl
        ' must still be called before the grid has data.
        Me._ConnectionString = ConnectionString
        OpenQueries()
        ' statusSearchButton reads CmbQueries.SelectedItem, so it depends on OpenQueries leaving
        ' an item selected.
        statusSearchButton()
    End Sub

    ''' <summary>
    ''' Sent as the Parent argument of NavigateClick so the host can tell which grid raised it.
    ''' </summary>
    Public Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As String)
            _UniqueIdentifier = value
        End Set
    End Property

#Region "Sort Functions"
    ''' Handles the Click event for the GridViewColumnHeader
    ''' control, forcing the items in the bound GridView to refresh

    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' The header's Tag holds the DataView column name used in the Sort expression. Clicking
        ' the same header toggles the order: Title gives ASC, Title again gives DESC, and a third
        ' click gives ASC. A different header always starts at ASC.
        Dim headerClicked As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)
        Dim direction As String = ""
        Dim sortField As String

        sortField = headerClicked.Tag

        'If the current sort field is clicked again, reverse the sort direction
        If sortField = Me.CurrentSortField And Me.CurrentSortDirection = "ASC" Then
            direction = "DESC"
        Else
            direction = "ASC"
        End If

        ' Set the new sort direction and sort field
        Me.CurrentSortDirection = direction
        Me.CurrentSortField = sortField

        'Redraw the grid
        Me.DvwRssFeedItem.Sort = sortField & " " & direction

        ' Up and Down swap Sequence values with the neighbouring row in view order. Under any
        ' other sort those neighbours are not Sequence neighbours, so the buttons stay disabled
        ' until BindData enables them again.
        BtnUp.IsEnabled = False
        BtnDown.IsEnabled = False
        BtnDown.Opacity = 0.5
        BtnUp.Opacity = 0.5
    End Sub

#End Region

#Region "Events Grid"

    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property

    Private Sub Link_link(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim lnk As Hyperlink = CType(sender, Hyperlink)
        ' The link's Tag is the URL; name and identifier are sent empty and confirmation is False.
        RaiseEvent NavigateClick(lnk.Tag, "", "", Me.UniqueIdentifier, False)
    End Sub

    ''' <summary>
    ''' Keeps a fixed margin around the list. For example, 800 by 600 gives a list 765 wide and 540
    ''' high.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        Me.LstRssFeedItem.Width = width - 35
        Me.LstRssFeedItem.Height = height - 60
    End Sub

    Private _IdealWidth As Int32
    Public Property IdealWidth As Int32
        Get
            ' The getter ignores _IdealWidth and adds up the header widths of every column, so
            ' each column's Header must be a GridViewColumnHeader.
            Dim myGridView As GridView = CType(LstRssFeedItem.View, GridView)

            Dim TotalWidth As Integer
            For Each column As GridViewColumn In myGridView.Columns
                Dim myHeader As GridViewColumnHeader = column.Header
                TotalWidth = TotalWidth + myHeader.Width
            Next
            Return TotalWidth
        End Get
        Set(ByVal value As Int32)
            _IdealWidth = value
        End Set
    End Property

    Public Function GetIdealWidth() As Integer
        Dim TotalWidth As Integer
        Dim myGridView As GridView = CType(LstRssFeedItem.View, GridView)
        ' Adds about 13.89 per column plus one more to the header total, and the result is rounded
        ' into an Integer. Five columns totalling 400 give 400 + 6 × 13.89 = 483.33, returned as
        ' 483. Two columns totalling 200 give 241.67, which is under 300 and so becomes 350. A
        ' result from 300 to 349 is returned unchanged.
        TotalWidth = Me.IdealWidth + ((myGridView.Columns.Count + 1) * 13.88888889)
        If TotalWidth < 300 Then
            TotalWidth = 350
        End If
        Return TotalWidth
    End Function

    ''' <summary>
    ''' A double-click goes through UpdateRecord, so it also honours Redirect.
    ''' </summary>
    Private Sub LstRssFeedItem_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstRssFeedItem.MouseDoubleClick
        Me.UpdateRecord()
    End Sub

#End Region

#Region "Private Variables"

    Private _ConnectionString As String
    Private _UniqueIdentifier As String = ""
    ''' <summary>
    ''' Handles SearchClick from ColActionFields and runs the criteria built there.
    ''' </summary>
    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub

    ''' <summary>
    ''' On failure the error is shown and the grid stays bound to the previous view.
    ''' </summary>
    Public Sub searchSQl()
        Try
            ' The returned view is bound directly and RssFeedItem.DvwRssFeedItem is left alone, so
            ' the next BindData shows the unsearched list again.
            Me.DvwRssFeedItem = Me.RssFeedItem.GetListRssFeedItem(Me.ColActionFields.SQL)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

#End Region

#Region "Public Function/sub of screen"

    Private _IsRowSelected As Boolean
    Public Property IsRowSelected As Boolean
        Get
            ' Recomputed from SelectedIndex on every read, so a value written through the setter
            ' lasts only until the next read.
            If LstRssFeedItem.SelectedIndex = -1 Then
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


    Private _SelectValue As Int64
    Public Property SelectValue As Int64
        Get
            ' When no row is selected, the last cached ID is returned (0 before any selection).
            ' Callers should check IsRowSelected first.
            Dim RvSelect As DataRowView
            RvSelect = LstRssFeedItem.SelectedItem
            If Not RvSelect Is Nothing Then
                _SelectValue = RvSelect!RssFeedItemID
            End If

            Return _SelectValue
        End Get
        Set(ByVal value As Int64)
            _SelectValue = value
        End Set
    End Property

    ''' <summary>
    ''' Untyped, so it returns SelectedIndex as Object, or -1 with no selection; the setter discards
    ''' its value.
    ''' </summary>
    Public Property GetSelectedRows()
        Get
            Return LstRssFeedItem.SelectedIndex
        End Get
        Set(ByVal value)

        End Set
    End Property

    Public Function SelectFirstRow() As Boolean
        ' DvwRssFeedItem must already be bound. Returns False for an empty view, and the selection
        ' is left unchanged.
        If DvwRssFeedItem.Count > 0 Then
            SelectRow(0)
            Return True
        End If
        Return False
    End Function


    Public Sub SelectRow(ByVal Row As Integer)
        Me.LstRssFeedItem.SelectedIndex = Row
        Dim RvSelect As DataRowView
        RvSelect = Me.LstRssFeedItem.SelectedItem
        ' Scrolls so that a row chosen in code is visible as well as selected.
        Me.LstRssFeedItem.ScrollIntoView(RvSelect)

    End Sub

    ''' <summary>
    ''' Unlike the constructor that takes a connection string, this one also sets the Up and Down
    ''' button states; ConnectionString must be assigned through the property before initCtrl.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        Me.OpenQueries()
        Me.statusSearchButton()
        statusButton()
    End Sub

    Public Sub statusSearchButton()
        Dim RvQuery As QueryItem
        RvQuery = Me.CmbQueries.SelectedItem
        ' The search controls follow the Editable flag of the saved query chosen in CmbQueries.
        ColActionFields.statusSearchButton(RvQuery.Editable)
    End Sub

#End Region

#Region "Create Grid Object"

    Private _DvwRssFeedItem As DataView
    Public Property DvwRssFeedItem() As DataView
        Get
            Return _DvwRssFeedItem
        End Get
        Set(ByVal value As DataView)
            _DvwRssFeedItem = value
            ' Setting DataContext is what rebinds the grid, so every reload passes through this
            ' setter.
            LstRssFeedItem.DataContext = _DvwRssFeedItem
        End Set
    End Property

#End Region

#Region "Grid"

    Private _RssFeedItem As ClsRssFeedItem
    Public Property RssFeedItem As ClsRssFeedItem
        Get
            Return _RssFeedItem
        End Get
        Set(ByVal value As ClsRssFeedItem)
            _RssFeedItem = value
        End Set
    End Property


    ''' <summary>
    ''' Creates the business object that all later reloads, deletes and dialogs share, gives it the
    ''' connection string, binds the list sorted by Sequence and selects its first row.
    ''' </summary>
    Public Sub initCtrl()
        Dim clsRssFeedItem As New ClsRssFeedItem
        Me.RssFeedItem = clsRssFeedItem
        clsRssFeedItem.ConnectionStringDatabase = Me.ConnectionString
        Me.BindData()
        Me.SelectFirstRow()

    End Sub

    Public Function BindData() As Boolean

        ' Any header sort is dropped here, but CurrentSortDirection is kept. If it was "ASC", the
        ' next click on the Sequence header sorts DESC.
        CurrentSortField = "Sequence"
        Me.RssFeedItem.DvwRssFeedItem.Sort = "Sequence"
        Me.DvwRssFeedItem = Me.RssFeedItem.DvwRssFeedItem
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True
        ' Refreshes the Up and Down opacity for the new selection position.
        Me.statusButton()

    End Function

    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        ' Stored in _Filter so that every later reload after an add, update, delete, reorder or
        ' query reset applies it again.
        _Filter = Filter
        CurrentSortField = "Sequence"
        Me.RssFeedItem.DvwRssFeedItem.RowFilter = Filter
        Me.RssFeedItem.DvwRssFeedItem.Sort = "Sequence"
        Me.DvwRssFeedItem = Me.RssFeedItem.DvwRssFeedItem
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True

    End Function

    Public Sub AddNewRecord()

        ' The dialog works on the shared RssFeedItem and receives DefaulValues for the new record;
        ' it marks success by setting its Tag to "OK".
        Dim Scr As New ScrRssFeedItemDetail
        Scr.RssFeedItem = Me.RssFeedItem
        Scr.DefaulValues = Me.DefaulValues
        Scr.StatusAddNew()
        Scr.Owner = Window.GetWindow(Me)
        Scr.ShowDialog()
        If Scr.Tag = "OK" Then
            ' The filter is set after ResetList and before BindData, because BindData only sorts
            ' and binds the view without filtering it.
            Me.RssFeedItem.ResetList()
            Me.RssFeedItem.DvwRssFeedItem.RowFilter = _Filter

            Me.BindData()
            ' Selects the last row of the view, which is sorted by Sequence.
            Me.SelectRow(Me.RssFeedItem.DvwRssFeedItem.Count - 1)
            RaiseEvent AddNew(Scr.RssFeedItemID)
        End If
    End Sub

    Private Sub NewClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        ' With Redirect set, the host handles adding through Click_AddNew.
        If Me.Redirect Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If
    End Sub

#End Region

#Region "Select Object"
    ''' <summary>
    ''' Scans the current view in order and selects the first row with a matching ID. With no match
    ''' the selection is unchanged, and the row is not scrolled into view.
    ''' </summary>
    Public Sub SelectRowByID(ByVal RssFeedItemID As Int64)
        Dim I As Integer

        For I = 0 To Me.DvwRssFeedItem.Count - 1
            If Me.DvwRssFeedItem(I)("RssFeedItemID") = RssFeedItemID Then
                LstRssFeedItem.SelectedItem = Me.DvwRssFeedItem(I)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Row icons carry their RssFeedItemID in Tag, so clicking an icon in an unselected row selects
    ''' that row before Update or Delete act on it. Any exception, such as a sender that is not an
    ''' Image or a Tag that cannot convert to Integer, is caught and the selection is left as it
    ''' was.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Try
            Dim Img As Image = sender

            Dim RvSelect As DataRowView
            RvSelect = LstRssFeedItem.SelectedItem
            If RvSelect Is Nothing Then
                Me.SelectRowByID(CInt(Img.Tag))
                Exit Sub

            End If

            If CInt(RvSelect!RssFeedItemID) <> CInt(Img.Tag) Then
                Me.SelectRowByID(CInt(Img.Tag))
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Handler for a row's edit icon: selects the icon's row, then opens it.
    ''' </summary>
    Public Sub UpdateRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Me.SelectRecordPicture(sender)
        Me.UpdateRecord()
    End Sub


    ''' <summary>
    ''' Handler for a row's delete icon: selects the icon's row, then deletes it after confirmation.
    ''' </summary>
    Public Sub DeleteRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Me.SelectRecordPicture(sender)
        Me.DeleteRecord()
    End Sub
#End Region

#Region "Update Record"
    Private _FilerValue As Int32
    Public Property FilterValue As Int32
        Get
            Return _FilerValue
        End Get
        Set(ByVal value As Int32)
            _FilerValue = value
        End Set
    End Property


    Private _Filter As String
    ''' <summary>
    ''' Shares _Filter with BindDataFilter. Setting it does not refilter the grid until the next
    ''' reload.
    ''' </summary>
    Public Property Filter As String
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property


    Public Sub UpdateRecord()
        ' The redirected path skips the selection check, so Click_Update can receive Nothing.
        If Me.Redirect Then
            Dim RvSelected As DataRowView
            RvSelected = LstRssFeedItem.SelectedItem
            RaiseEvent Click_Update(RvSelected)
            Exit Sub
        End If

        If Not Me.IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim aIndex As Integer
        ' The position is saved before the dialog opens, because the reload replaces the view.
        aIndex = Me.GetSelectedRows
        Dim RssFeedItemID As Int64
        RssFeedItemID = Me.SelectValue

        Dim Scr As New ScrRssFeedItemDetail
        Scr.RssFeedItem = Me.RssFeedItem
        Scr.StatusUpdate(RssFeedItemID)
        Scr.Owner = Window.GetWindow(Me)
        Scr.ShowDialog()
        If Scr.Tag = "OK" Then
            Me.RssFeedItem.ResetList()
            Me.RssFeedItem.DvwRssFeedItem.RowFilter = _Filter

            Me.BindData()
        End If
        ' Selection is restored by position, not by ID, and also runs after Cancel. If an edit
        ' changes Sequence, a different item may end up at that position.
        Me.SelectRow(aIndex)
    End Sub

#End Region

#Region "Delete Record"
    Public Sub DeleteRecord()
        Dim RssFeedItemID As Int64
        Dim RvSelected As DataRowView
        Dim index As Int32

        If Me.Redirect Then
            RvSelected = LstRssFeedItem.SelectedItem
            RaiseEvent Click_Delete(RvSelected)
            Exit Sub
        End If
        ' The record is fetched first so its title can appear in the confirmation question.
        RssFeedItemID = Me.SelectValue
        Me.RssFeedItem.Fetch(RssFeedItemID)
        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & Me.RssFeedItem.title & "?", "Albatross Rss", Window.GetWindow(Me)) Then
            ' Captured before the reload, which rebuilds the view and clears the selection.
            index = LstRssFeedItem.SelectedIndex
            If Not Me.RssFeedItem.Delete() Then
                MsgBox(Me.RssFeedItem.ErrorMessage)
            Else
                ' SaveAll follows Delete, and then the shared Refresh_RssFeedItem flag is set, as
                ' the Up and Down moves also do.
                Me.RssFeedItem.SaveAll()
                Refresh.Refresh_RssFeedItem = True
                Me.RssFeedItem.ResetList()
                Me.RssFeedItem.DvwRssFeedItem.RowFilter = _Filter

                Me.BindData()
                If Me.RssFeedItem.DvwRssFeedItem.Count > 0 Then
                    ' Selects the row above the deleted one. Deleting row 3 selects row 2;
                    ' deleting row 1 or row 0 selects row 0. An empty list leaves nothing
                    ' selected.
                    If index - 1 > 0 Then
                        Me.SelectRow(index - 1)
                    Else
                        Me.SelectRow(0)
                    End If
                End If

            End If
        End If

    End Sub
#End Region

#Region "event change grid selection"

    Private Sub LstRssFeedItem_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstRssFeedItem.SelectionChanged
        Dim index As Integer
        ' statusButton runs first so the arrows match the new position before the host hears about
        ' the change.
        Me.statusButton()
        index = Me.GetSelectedRows
        Dim RssFeedItemID As Int64
        ' When the selection was cleared, SelectValue returns the previous ID, so the event still
        ' carries a value.
        RssFeedItemID = Me.SelectValue

        RaiseEvent SelectionChanged(RssFeedItemID)

    End Sub

#End Region

#Region "Properties Column Actions"
    ''' <summary>
    ''' Holds the search fields, criteria and generated SQL. Declared WithEvents so its SearchClick,
    ''' HideClick and ViewSave, ViewSaveAs and ViewDelete events reach the handlers in this class.
    ''' </summary>
    Private WithEvents ColActionFields As New ClsFieldsSearchActionCollection

#End Region

#Region "Methods for Search Query"

    Private Sub GridRssFeedItem_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub

    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        ' Rebuilds an empty criteria panel, then updates the search button state for the chosen
        ' query.
        Me.SearchInit()
        Me.statusSearchButton()
    End Sub

    ''' <summary>
    ''' Filling CmbQueries raises its SelectionChanged event; this flag makes the handler ignore
    ''' those events while OpenQueries runs.
    ''' </summary>
    Private IsLoadingQueries As Boolean
    Public Sub OpenQueries()
        Me.IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(Me.CmbQueries, Me.NameSelection)
        Me.IsLoadingQueries = False
    End Sub

    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        ' Changes made before the control is loaded, or while the query list is being refilled,
        ' are ignored.
        If Not Me.IsLoaded Or Me.IsLoadingQueries Then
            Exit Sub
        End If
        Me.statusSearchButton()
        ' Index 0 means no saved query: the criteria panel is cleared and the filtered list is
        ' reloaded.
        If Me.CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            Me.RssFeedItem.ResetList()
            Me.RssFeedItem.DvwRssFeedItem.RowFilter = Filter

            Me.BindData()
        Else
            ' Builds the field list first, so the saved criteria loaded by name have fields to
            ' attach to, then runs the resulting SQL.
            Me.SearchInit()
            Dim RvQuery As QueryItem
            RvQuery = CmbQueries.SelectedItem

            ClsQueryManiputation.Open(RvQuery.Name, Me.NameSelection, Me.ColActionFields)
            Me.searchSQl()
        End If
    End Sub

    ''' <summary>
    ''' Setting index 0 raises CmbQueries_SelectionChanged, which reloads the list. If index 0 is
    ''' already selected, the list is reloaded here.
    ''' </summary>
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If Me.CmbQueries.SelectedIndex = 0 Then
            Me.RssFeedItem.ResetList()
            Me.RssFeedItem.DvwRssFeedItem.RowFilter = Filter
            Me.BindData()
        End If
        Me.CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
    End Sub

    ''' <summary>
    ''' Clears earlier fields and criteria, then declares each searchable column: Name identifies
    ''' the column, Caption is the label and TypeField is text, bool or number. Only after all
    ''' fields are added does AddCriteria run, and BuildScreen then draws the criteria into
    ''' GrdSelection.
    ''' </summary>
    Public Sub SearchInit()
        Me.ColActionFields.AllFields.ClearAll()
        Me.ColActionFields.ClearAll()
        Dim ColFields As New ClsFieldsSearchCollection
        Dim Field As New ClsFieldsSearch
        Field.Name = "title"
        Field.Caption = "Title"
        Field.TypeField = ETypeField.Text
        ColFields.Add(Field)
        Field = New ClsFieldsSearch
        Field.Name = "link"
        Field.Caption = "Link"
        Field.TypeField = ETypeField.Text
        ColFields.Add(Field)
        Field = New ClsFieldsSearch
        Field.Name = "author"
        Field.Caption = "author"
        Field.TypeField = ETypeField.Text
        ColFields.Add(Field)
        Field = New ClsFieldsSearch
        Field.Name = "category"
        Field.Caption = "category"
        Field.TypeField = ETypeField.Text
        ColFields.Add(Field)
        Field = New ClsFieldsSearch
        Field.Name = "enclosure"
        Field.Caption = "enclosure"
        Field.TypeField = ETypeField.Text
        ColFields.Add(Field)
        Field = New ClsFieldsSearch
        Field.Name = "pubDate"
        Field.Caption = "Pub Date"
        Field.TypeField = ETypeField.Text
        ColFields.Add(Field)
        Field = New ClsFieldsSearch
        Field.Name = "source"
        Field.Caption = "source"
        Field.TypeField = ETypeField.Text
        ColFields.Add(Field)
        Field = New ClsFieldsSearch
        Field.Name = "Keep"
        Field.Caption = "Keep"
        Field.TypeField = ETypeField.Bool
        ColFields.Add(Field)
        Field = New ClsFieldsSearch
        Field.Name = "FontColor"
        Field.Caption = "Font Color"
        Field.TypeField = ETypeField.Text
        ColFields.Add(Field)
        Field = New ClsFieldsSearch
        Field.Name = "FontSizeText"
        Field.Caption = "Size Text"
        Field.TypeField = ETypeField.Number
        ColFields.Add(Field)
        Field = New ClsFieldsSearch
        Field.Name = "ItemVisible"
        Field.Caption = "Item Visible"
        Field.TypeField = ETypeField.Bool
        ColFields.Add(Field)
        Field = New ClsFieldsSearch
        Field.Name = "ItemBorder"
        Field.Caption = "Width Border"
        Field.TypeField = ETypeField.Number
        ColFields.Add(Field)
        Field = New ClsFieldsSearch
        Field.Name = "ItemBorderColor"
        Field.Caption = "Border Color"
        Field.TypeField = ETypeField.Text
        ColFields.Add(Field)
        Field = New ClsFieldsSearch
        Field.Name = "ItemBorderBackground"
        Field.Caption = "Background "
        Field.TypeField = ETypeField.Text
        ColFields.Add(Field)
        Field = New ClsFieldsSearch
        Field.Name = "ItemImage"
        Field.Caption = "Image Item"
        Field.TypeField = ETypeField.Text
        ColFields.Add(Field)
        Field = New ClsFieldsSearch
        Field.Name = "TargetLink"
        Field.Caption = "Target Link"
        Field.TypeField = ETypeField.Text
        ColFields.Add(Field)
        Field = New ClsFieldsSearch
        Field.Name = "ImageSource"
        Field.Caption = "Image"
        Field.TypeField = ETypeField.Text
        ColFields.Add(Field)
        Field = New ClsFieldsSearch
        Field.Name = "FillUniform"
        Field.Caption = "FillUniform"
        Field.TypeField = ETypeField.Bool
        ColFields.Add(Field)
        ' The whole collection is assigned only after every field has been added.
        Me.ColActionFields.AllFields = ColFields
        Me.ColActionFields.AddCriteria()
        Me.ColActionFields.BuildScreen(Me.GrdSelection)
    End Sub

    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim rvQuery As QueryItem
        rvQuery = Me.CmbQueries.SelectedItem
        ' Overwrites the selected saved query with the current criteria under that query's name.
        ClsQueryManiputation.save(rvQuery.Name, Me.NameSelection, Me.ColActionFields)
    End Sub

    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim Name As String
        Name = InputBox("Name for Query", "Save")
        ' InputBox returns an empty string on Cancel, so both Cancel and a blank name save
        ' nothing.
        If Name = "" Then
            Exit Sub
        End If
        ClsQueryManiputation.save(Name, Me.NameSelection, Me.ColActionFields)
        ' Reloads the combo so the new query is listed; IsLoadingQueries suppresses the change
        ' events this causes.
        OpenQueries()
    End Sub

    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim rvQuery As QueryItem
        rvQuery = Me.CmbQueries.SelectedItem
        ' Removes the selected query, clears its criteria panel and refills the combo.
        ClsQueryManiputation.DeleteQuery(rvQuery, Me.NameSelection)
        Me.GrdSelection.Children.Clear()
        OpenQueries()

    End Sub

#Region "Default value when add new record"
    ''' <summary>
    ''' Handed to the detail dialog on each add; the host can fill it before the user clicks New.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Key under which ClsQueryManiputation saves and loads this screen's queries.
    ''' </summary>
    Private NameSelection As Object = "RssFeedItem Screen"

#End Region

#End Region

    Private Sub BtnDown_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
        CommandDown()

    End Sub

    Private Sub BtnUp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click
        Me.CommandUp()
    End Sub

    ''' <summary>
    ''' Moves the selected item one place up by swapping its Sequence with the row above it in the
    ''' current view, saving both records, reloading and selecting the new position. If both values
    ''' are equal, the selected row gets one less: 5 and 5 become 4 for the selected row and 5 for
    ''' the row above. If they differ, such as 7 below 3, the values are simply swapped.
    ''' </summary>
    Public Sub CommandUp()
        Try
            Dim rwSelected As DataRowView
            rwSelected = Me.LstRssFeedItem.SelectedItem
            If rwSelected Is Nothing Then Exit Sub
            Dim IndexRow As Integer
            IndexRow = Me.LstRssFeedItem.SelectedIndex
            Dim rssfeeditemid As Int64
            Dim rssfeeditemid2 As Int64
            Dim I As Integer
            Dim oRssFeedItem As ClsRssFeedItem
            Dim Sequence As Int64
            Dim Sequence2 As Int64
            ' The flag is set before the search, so it is set even when the first row is selected
            ' and nothing moves.
            Refresh.Refresh_RssFeedItem = True

            ' The row is found by ID in view order. Row 0 has no row above it, so nothing is
            ' saved.
            For I = 0 To DvwRssFeedItem.Count - 1
                If DvwRssFeedItem(I)("RssFeedItemID") = rwSelected("RssFeedItemID") Then
                    If I <> 0 Then
                        Sequence = DvwRssFeedItem(I)("Sequence")
                        Sequence2 = DvwRssFeedItem(I - 1)("Sequence")
                        If Sequence = Sequence2 Then
                            Sequence2 = Sequence2 - 1
                        End If
                        rssfeeditemid = DvwRssFeedItem(I)("RssFeedItemID")
                        rssfeeditemid2 = DvwRssFeedItem(I - 1)("RssFeedItemID")
                        oRssFeedItem = New ClsRssFeedItem
                        oRssFeedItem.Fetch(rssfeeditemid)
                        oRssFeedItem.Sequence = Sequence2
                        ' Each Update is checked. A failure shows the error and returns before any
                        ' reload, so the grid keeps its old view.
                        If Not oRssFeedItem.Update() Then MsgBox(oRssFeedItem.ErrorMessage, MsgBoxStyle.Exclamation) : Exit Sub
                        oRssFeedItem.Fetch(rssfeeditemid2)
                        oRssFeedItem.Sequence = Sequence
                        If Not oRssFeedItem.Update() Then MsgBox(oRssFeedItem.ErrorMessage, MsgBoxStyle.Exclamation) : Exit Sub
                        Me.RssFeedItem.ResetList()
                        Me.RssFeedItem.DvwRssFeedItem.RowFilter = _Filter

                        Me.BindData()

                        ' BindData sorts by Sequence again, so the moved item now sits one
                        ' position higher.
                        Me.SelectRow(IndexRow - 1)

                        Exit For
                    End If

                End If
            Next
            Me.statusButton()


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub


    ''' <summary>
    ''' Mirror of CommandUp for the row below. When the Sequence values are equal, the selected row
    ''' gets one more: 5 and 5 become 6 for the selected row and 5 for the row below.
    ''' </summary>
    Public Sub CommandDown()
        Try
            Dim rwSelected As DataRowView
            rwSelected = Me.LstRssFeedItem.SelectedItem
            If rwSelected Is Nothing Then Exit Sub
            Dim IndexRow As Integer
            IndexRow = Me.LstRssFeedItem.SelectedIndex
            Dim rssfeeditemid As Int64
            Dim rssfeeditemid2 As Int64
            Dim I As Integer
            Dim oRssFeedItem As ClsRssFeedItem
            Dim Sequence As Int64
            Dim Sequence2 As Int64

            Refresh.Refresh_RssFeedItem = True

            For I = 0 To DvwRssFeedItem.Count - 1
                If DvwRssFeedItem(I)("RssFeedItemID") = rwSelected("RssFeedItemID") Then
                    ' The last row has no row below it, so nothing is saved.
                    If Not I = DvwRssFeedItem.Count - 1 Then
                        Sequence = DvwRssFeedItem(I)("Sequence")
                        Sequence2 = DvwRssFeedItem(I + 1)("Sequence")
                        If Sequence = Sequence2 Then
                            Sequence2 = Sequence2 + 1
                        End If
                        rssfeeditemid = DvwRssFeedItem(I)("RssFeedItemID")
                        rssfeeditemid2 = DvwRssFeedItem(I + 1)("RssFeedItemID")
                        oRssFeedItem = New ClsRssFeedItem
                        oRssFeedItem.Fetch(rssfeeditemid)
                        oRssFeedItem.Sequence = Sequence2
                        If Not oRssFeedItem.Update() Then MsgBox(oRssFeedItem.ErrorMessage, MsgBoxStyle.Exclamation) : Exit Sub
                        oRssFeedItem.Fetch(rssfeeditemid2)
                        oRssFeedItem.Sequence = Sequence
                        If Not oRssFeedItem.Update() Then MsgBox(oRssFeedItem.ErrorMessage, MsgBoxStyle.Exclamation) : Exit Sub
                        Me.RssFeedItem.ResetList()
                        Me.RssFeedItem.DvwRssFeedItem.RowFilter = _Filter
                        Me.BindData()

                        Me.SelectRow(IndexRow + 1)
                        Exit For
                    End If
                End If
            Next
            Me.statusButton()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub


    ''' <summary>
    ''' Changes only opacity, never IsEnabled: row 0 dims Up and the last row dims Down. With an
    ''' empty list, SelectedIndex -1 equals Items.Count - 1, so Down is dimmed and Up stays at full
    ''' opacity.
    ''' </summary>
    Public Sub statusButton()
        If LstRssFeedItem.SelectedIndex = LstRssFeedItem.Items.Count - 1 Then
            BtnDown.Opacity = 0.5
        Else
            BtnDown.Opacity = 1
        End If
        If LstRssFeedItem.SelectedIndex = 0 Then
            BtnUp.Opacity = 0.5
        Else
            BtnUp.Opacity = 1
        End If
    End Sub

    ''' <summary>
    ''' Hides the New button, which also removes it from the layout.
    ''' </summary>
    Public Sub HideButton()
        Me.BtnNew.Visibility = Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' When True, New, Update and Delete raise Click_AddNew, Click_Update and Click_Delete instead
    ''' of opening dialogs or deleting.
    ''' </summary>
    Public Redirect As Boolean
#Region "Column Actions"
    ''' <summary>
    ''' Remembered so that a second click on the same header reverses the order; BindData resets the
    ''' field to Sequence.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String
#End Region
End Class
