' Shows forbidden words from a ClsForbiddenWords object in a sortable WPF list, with add, edit and
' delete, and with a search panel that can be saved as named queries. Data flows from
' ClsForbiddenWords.DvwForbiddenWords into the DvwForbiddenWords property, whose setter rebinds
' LstForbiddenWords. After each successful add, edit or delete, the list is rebuilt by ResetList,
' the Filter row filter is reapplied, and BindData runs. Search criteria live in ColActionFields,
' which builds its controls into GrdSelection and supplies the SQL for searchSQl. CmbQueries holds
' the saved queries. statusSearchButton needs CmbQueries to have a selected QueryItem, which is
' why both constructors call OpenQueries first.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Crm
Imports CommonLib
Imports System.Windows.Markup
Imports APControls

Partial Public Class GridForbiddenWords
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Raised whenever the list selection changes, carrying the value of SelectValue at that
    ''' moment.
    ''' </summary>
    Public Event SelectionChanged(ByVal ForbiddenWordID As Guid)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)

    ''' <summary>
    ''' Raised instead of opening the detail dialogs when Redirect is True, so the host handles add,
    ''' update and delete itself; the update and delete events pass the selected row, which may be
    ''' Nothing.
    ''' </summary>
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As System.Data.DataRowView)
    Public Event Click_Update(ByVal RvSelected As System.Data.DataRowView)

    ''' <summary>
    ''' When True, New, update and delete only raise the Click_ events; when False, this control
    ''' opens ScrForbiddenWordsDetail or deletes the record itself.
    ''' </summary>
    Public Redirect As Boolean

    ''' <summary>
    ''' Raised after the add dialog closes with Tag "OK", with the ID reported by that dialog.
    ''' </summary>
    Public Event AddNew(ByVal ForbiddenWordID As Guid)
    ''' <summary>
    ''' Remember the last sorted column and direction so a second click on the same header can
    ''' reverse the order.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String
    ''' <summary>
    ''' Handed to the detail dialog in AddNewRecord to supply default values for a new record.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Passed to every ClsQueryManiputation call, so opening, saving and deleting queries all use
    ''' the same key for this screen.
    ''' </summary>
    Dim NameSelection As Object = "ForbiddenWords Screen"
    ''' <summary>
    ''' True only while OpenQueries refills CmbQueries, so CmbQueries_SelectionChanged ignores the
    ''' selection changes caused by the refill.
    ''' </summary>
    Private IsLoadingQueries As Boolean


    ''' <summary>
    ''' ConnectionString must be set before this call, because it is copied into the new
    ''' ClsForbiddenWords before BindData reads that object's view.
    ''' </summary>
    Public Sub initCtrl()
        Dim fieldclass As New ClsForbiddenWords
        Me.ForbiddenWords = fieldclass
        fieldclass.ConnectionStringDatabase = Me.ConnectionString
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
        MyBase.New()
        InitializeComponent()
        _ConnectionString = ConnectionString
        OpenQueries()
        statusSearchButton()

    End Sub

    Public Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal Value As String)
            _UniqueIdentifier = Value
        End Set
    End Property

    Private _UniqueIdentifier As String = ""

    ''' <summary>
    ''' The clicked header's Tag holds the sort column. Clicking "Word" three times sorts ASC, then
    ''' DESC, then ASC again, because only an ASC sort on the same field switches to DESC; clicking
    ''' any other header starts at ASC.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim header As System.Windows.Controls.GridViewColumnHeader = e.OriginalSource
        Dim SortField As String
        Dim SortDirection As String = ""

        SortField = CType(header.Tag, String)
        If SortField = CurrentSortField And CurrentSortDirection = "ASC" Then
            SortDirection = "DESC"
        Else
            SortDirection = "ASC"
        End If
        CurrentSortDirection = SortDirection
        CurrentSortField = SortField
        Me.DvwForbiddenWords.Sort = SortField & " " & SortDirection
    End Sub

    Private _IsRowSelected As Boolean

    ''' <summary>
    ''' The getter recomputes the value from SelectedIndex on every read, so a value assigned
    ''' through the setter is replaced the next time it is read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If LstForbiddenWords.SelectedIndex = -1 Then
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
    ''' Reads ForbiddenWordID from the selected row; with no selection it returns the last value
    ''' read or set.
    ''' </summary>
    Public Property SelectValue() As Guid
        Get
            Dim rowSelected As System.Data.DataRowView = CType(LstForbiddenWords.SelectedItem, DataRowView)
            If Not rowSelected Is Nothing Then
                _SelectValue = CType(rowSelected.Item("ForbiddenWordID"), Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal Value As Guid)
            _SelectValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns SelectedIndex boxed as Object, which is -1 when nothing is selected; assignments are
    ''' ignored.
    ''' </summary>
    Public Property GetSelectedRows() As [Object]
        Get
            Return LstForbiddenWords.SelectedIndex
        End Get
        Set(ByVal Value As [Object])
        End Set
    End Property

    ''' <summary>
    ''' Returns whether the view had any row to select.
    ''' </summary>
    Public Function SelectFirstRow() As Boolean
        If DvwForbiddenWords.Count > 0 Then
            SelectRow(0)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Scrolls the chosen row into view as well, so selections made from code are visible.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        LstForbiddenWords.SelectedIndex = Row
        Dim rowSelected As System.Data.DataRowView = CType(LstForbiddenWords.SelectedItem, DataRowView)
        LstForbiddenWords.ScrollIntoView(rowSelected)
    End Sub

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        OpenQueries()
        statusSearchButton()
    End Sub
    ''' <summary>
    ''' Enables or disables the search button from the Editable flag of the QueryItem selected in
    ''' CmbQueries.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim DrvQuery As QueryItem
        DrvQuery = CType(CmbQueries.SelectedItem, QueryItem)
        ColActionFields.statusSearchButton(DrvQuery.Editable)

    End Sub


    Dim _DvwForbiddenWords As System.Data.DataView
    ''' <summary>
    ''' Setting the view also makes it the list's DataContext, so every assignment rebinds the list.
    ''' </summary>
    Public Property DvwForbiddenWords() As System.Data.DataView
        Get
            Return _DvwForbiddenWords
        End Get
        Set(ByVal Value As System.Data.DataView)
            _DvwForbiddenWords = Value
            LstForbiddenWords.DataContext = _DvwForbiddenWords
        End Set
    End Property

    Dim _ForbiddenWords As ClsForbiddenWords
    Public Property ForbiddenWords() As ClsForbiddenWords
        Get
            Return _ForbiddenWords
        End Get
        Set(ByVal Value As ClsForbiddenWords)
            _ForbiddenWords = Value
        End Set
    End Property

    Public Function BindData() As [Boolean]
        DvwForbiddenWords = ForbiddenWords.DvwForbiddenWords
    End Function

    Dim _Filter As String
    ''' <summary>
    ''' Stores the filter so later reloads reapply it, then sets it as the RowFilter on the data
    ''' object's view before rebinding.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As [Boolean]
        _Filter = Filter
        ForbiddenWords.DvwForbiddenWords.RowFilter = Filter
        DvwForbiddenWords = ForbiddenWords.DvwForbiddenWords
    End Function

    ''' <summary>
    ''' The dialog shares this control's ForbiddenWords object. After "OK", the list is reloaded and
    ''' filtered again, and the last row of the view is selected before AddNew is raised.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim FrmForbiddenWordsDetail As New ScrForbiddenWordsDetail
        FrmForbiddenWordsDetail.ForbiddenWords = ForbiddenWords
        FrmForbiddenWordsDetail.DefaulValues = DefaulValues
        FrmForbiddenWordsDetail.StatusAddNew()
        FrmForbiddenWordsDetail.Owner = Window.GetWindow(Me)
        FrmForbiddenWordsDetail.ShowDialog()
        If FrmForbiddenWordsDetail.Tag = "OK" Then
            ForbiddenWords.ResetList()
            ForbiddenWords.DvwForbiddenWords.RowFilter = Filter
            BindData()
            SelectRow(ForbiddenWords.DvwForbiddenWords.Count - 1)
            RaiseEvent AddNew(FrmForbiddenWordsDetail.ForbiddenWordID)
        End If
    End Sub

    Private Sub NewClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click

        If Me.Redirect Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If
    End Sub

    ''' <summary>
    ''' Linear scan of the current view; the first matching row is selected and, without a match,
    ''' the selection stays as it was.
    ''' </summary>
    Public Sub SelectRowByID(ByVal ForbiddenWordID As Guid)
        For CountRow As Integer = 0 To Me.DvwForbiddenWords.Count - 1
            If CType(Me.DvwForbiddenWords.Item(CountRow)("ForbiddenWordID"), Guid) = ForbiddenWordID Then
                LstForbiddenWords.SelectedItem = DvwForbiddenWords(CountRow)
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Clicking an icon in a row does not by itself select that row, so the row whose
    ''' ForbiddenWordID equals the image Tag is selected first and the following update or delete
    ''' acts on it. Any exception here is ignored and the selection is left unchanged.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As [Object])
        Try
            Dim ImgSender As System.Windows.Controls.Image
            ImgSender = CType(sender, Image)
            Dim rowSelected As System.Data.DataRowView = CType(LstForbiddenWords.SelectedItem, DataRowView)
            If rowSelected Is Nothing Then
                SelectRowByID(CType(ImgSender.Tag, Guid))
                Exit Sub
            End If

            If ClsGuid.ToGuid(CType(rowSelected("ForbiddenWordID"), Guid)) <> ClsGuid.ToGuid(CType(ImgSender.Tag, Guid)) Then
                SelectRowByID(CType(ImgSender.Tag, Guid))
            End If
        Catch
        End Try
    End Sub
    Public Sub UpdateRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(sender)
        UpdateRecord()
    End Sub

    Public Sub DeleteRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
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
    Dim _IdealWidth As Integer
    ''' <summary>
    ''' Row filter reapplied to the reloaded view after add, update, delete and query reset.
    ''' </summary>
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal Value As String)
            _Filter = Value
        End Set
    End Property

    ''' <summary>
    ''' With Redirect off, the selected index is kept before the dialog opens and reselected
    ''' afterwards even on cancel. If row 4 was edited and saved, the list is reloaded and row 4 is
    ''' selected again.
    ''' </summary>
    Public Sub UpdateRecord()


        If Redirect Then
            Dim rowSelected As System.Data.DataRowView = CType(LstForbiddenWords.SelectedItem, DataRowView)
            RaiseEvent Click_Update(rowSelected)
        Else
            If Me.IsRowSelected = False Then
                MsgBox("Select first a Row", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            Dim SelectedRows As Integer = CType(Me.GetSelectedRows, Integer)
            Dim ID As Guid = Me.SelectValue
            Dim frmForbiddenWordsDetail As New ScrForbiddenWordsDetail
            frmForbiddenWordsDetail.ForbiddenWords = Me.ForbiddenWords
            frmForbiddenWordsDetail.StatusUpdate(ID)

            frmForbiddenWordsDetail.Owner = Window.GetWindow(Me)
            frmForbiddenWordsDetail.ShowDialog()

            If frmForbiddenWordsDetail.Tag = "OK" Then
                ForbiddenWords.ResetList()
                ForbiddenWords.DvwForbiddenWords.RowFilter = Filter
                BindData()
            End If
            SelectRow(SelectedRows)

        End If
    End Sub

    ''' <summary>
    ''' Fetch loads the selected record so its Word can appear in the confirmation message.
    ''' </summary>
    Public Sub DeleteRecord()
        If Redirect Then
            Dim rowSelected As System.Data.DataRowView = CType(LstForbiddenWords.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(rowSelected)
        Else
            Dim ID As Guid = Me.SelectValue
            Me.ForbiddenWords.Fetch(ID)

            If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " + Me.ForbiddenWords.Word + "?", "Albatross Rss", Window.GetWindow(Me)) = True Then
                Dim IntSelectedIndex As Integer

                IntSelectedIndex = LstForbiddenWords.SelectedIndex
                ' A failed Delete shows ErrorMessage and returns before SaveAll, so nothing is
                ' persisted and the list is not reloaded.
                If Not ForbiddenWords.Delete Then
                    MsgBox(ForbiddenWords.ErrorMessage)
                    Exit Sub
                End If
                ForbiddenWords.SaveAll()
                Refresh.Refresh_ForbiddenWords = True
                ForbiddenWords.ResetList()
                ForbiddenWords.DvwForbiddenWords.RowFilter = Filter
                BindData()
                ' Selects the row above the deleted one. Deleting at index 3 selects 2, while
                ' deleting at index 1 or 0 selects 0 because 1 - 1 = 0 fails the test. An empty
                ' view gets no selection.
                If ForbiddenWords.DvwForbiddenWords.Count > 0 Then
                    If IntSelectedIndex - 1 > 0 Then
                        SelectRow(IntSelectedIndex - 1)
                    Else
                        SelectRow(0)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub LstForbiddenWords_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstForbiddenWords.SelectionChanged
        Dim SelectedRows As Integer = CType(Me.GetSelectedRows, Integer)
        Dim ID As Guid = Me.SelectValue
        RaiseEvent SelectionChanged(ID)
    End Sub


    ''' <summary>
    ''' The list is sized 35 smaller than the given width and 60 smaller than the given height.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        LstForbiddenWords.Width = width - 35
        LstForbiddenWords.Height = height - 60
    End Sub

    ''' <summary>
    ''' Sums the header widths of all GridView columns on each read.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get
            Dim gridView As GridView = CType(LstForbiddenWords.View, GridView)
            Dim IntIdealWidth As Integer
            For Each column As GridViewColumn In gridView.Columns
                Dim header As GridViewColumnHeader = CType(column.Header, GridViewColumnHeader)
                IntIdealWidth = IntIdealWidth + header.Width
            Next
            Return IntIdealWidth
        End Get
        Set(ByVal Value As Integer)
            _IdealWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Adds 13.88888889 per column plus one to the summed header width. For 200 across 3 columns:
    ''' 200 + 4 × 13.89 ≈ 255.6, stored as 256, which is below 300 and becomes 350. A result from
    ''' 300 to 349 is kept.
    ''' </summary>
    Public Function GetIdealWidth() As Integer
        Dim gridView As GridView = CType(LstForbiddenWords.View, GridView)
        Dim IntIdealWith As Integer
        IntIdealWith = IdealWidth + (gridView.Columns.Count + 1) * 13.88888889
        If IntIdealWith < 300 Then
            IntIdealWith = 350
        End If
        Return IntIdealWith

    End Function

    Private Sub LstForbiddenWords_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstForbiddenWords.MouseDoubleClick
        UpdateRecord()
    End Sub

    Private Sub GridForbiddenWords_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub

    ''' <summary>
    ''' Runs the search when ColActionFields raises SearchClick.
    ''' </summary>
    Public Sub DoitSql() Handles ColActionFields.SearchClick

        searchSQl()
    End Sub
    Public Sub searchSQl()
        Try
            ' Replaces the view with the result of the SQL built from the search criteria. On an
            ' exception the error is shown and the previous view stays.
            Me.DvwForbiddenWords = Me.ForbiddenWords.GetListForbiddenWords(Me.ColActionFields.SQL)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds an empty criteria panel, then refreshes the search button state from the selected
    ''' query.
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
    ''' Ignored before the control is loaded and during OpenQueries. Index 0 clears the criteria
    ''' panel and shows the whole list with Filter. Any other entry rebuilds the panel, loads that
    ''' query's saved criteria into ColActionFields and runs the search.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        If Not Me.IsLoaded Or IsLoadingQueries = True Then
            Exit Sub
        End If
        statusSearchButton()
        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            ForbiddenWords.ResetList()
            ForbiddenWords.DvwForbiddenWords.RowFilter = Filter
            BindData()
            Exit Sub
        End If
        SearchInit()
        Dim DrvQuery As QueryItem
        DrvQuery = CType(CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.Open(DrvQuery.Name, NameSelection, ColActionFields)
        searchSQl()

    End Sub

    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' Setting index 0 also raises CmbQueries_SelectionChanged, which reloads the full list
        ' once the control is loaded.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If CmbQueries.SelectedIndex = 0 Then
            ForbiddenWords.ResetList()
            ForbiddenWords.DvwForbiddenWords.RowFilter = Filter
            BindData()
        End If
        CmbQueries.SelectedIndex = 0
        ' Removes the criteria controls that BuildScreen placed in the grid.
        GrdSelection.Children.Clear()
    End Sub

    ''' <summary>
    ''' Both field lists are cleared first so criteria from an earlier search or query are dropped.
    ''' AllFields must be assigned before AddCriteria and BuildScreen, which build the criteria and
    ''' controls from it. "Word" is the only searchable field, as text.
    ''' </summary>
    Public Sub SearchInit()
        Me.ColActionFields.AllFields.ClearAll()
        Me.ColActionFields.ClearAll()
        Dim ColClsFieldsSearchCollection As New ClsFieldsSearchCollection
        Dim FieldsSearchCustomer As CommonLib.ClsFieldsSearch

        FieldsSearchCustomer = New ClsFieldsSearch
        With FieldsSearchCustomer
            .Name = "Word"
            .Caption = "Word"
            .TypeField = ETypeField.Text
        End With
        ColClsFieldsSearchCollection.Add(FieldsSearchCustomer)
        Me.ColActionFields.AllFields = ColClsFieldsSearchCollection
        Me.ColActionFields.AddCriteria()
        Me.ColActionFields.BuildScreen(Me.GrdSelection)
    End Sub

    ''' <summary>
    ''' WithEvents lets the Handles clauses above and below respond to the search, hide and
    ''' query-save buttons that this collection raises.
    ''' </summary>
    Private WithEvents ColActionFields As New ClsFieldsSearchActionCollection

    ''' <summary>
    ''' Overwrites the currently selected query under its existing name with the current criteria.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim DrvQuery As QueryItem
        DrvQuery = CType(CmbQueries.SelectedItem, QueryItem)

        ClsQueryManiputation.save(DrvQuery.Name, NameSelection, ColActionFields)
    End Sub

    ''' <summary>
    ''' InputBox returns an empty string on Cancel, so cancelling saves nothing; after a save
    ''' CmbQueries is refilled so the new name is listed.
    ''' </summary>
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim Txt As String
        Txt = InputBox("Name for Query", "Save")
        If Txt = "" Then
            Exit Sub
        End If
        ClsQueryManiputation.save(Txt, NameSelection, ColActionFields)
        OpenQueries()
    End Sub

    ''' <summary>
    ''' After the delete, the criteria panel is cleared and CmbQueries refilled, which
    ''' CmbQueries_SelectionChanged ignores thanks to IsLoadingQueries.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim DrvQuery As QueryItem
        DrvQuery = CType(CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.DeleteQuery(DrvQuery, NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()
    End Sub

    ''' <summary>
    ''' Collapsed rather than Hidden, so the button also gives up its layout space.
    ''' </summary>
    Public Sub HideButton()
        Me.BtnNew.Visibility = System.Windows.Visibility.Collapsed
    End Sub
End Class

Public Class ListViewItemStyleSelectorForbiddenWords
    Inherits System.Windows.Controls.StyleSelector

    Private Counter As Object = 0

    ''' <summary>
    ''' WPF calls this once for each item container in the list to choose the style it gets.
    ''' </summary>
    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As System.Windows.DependencyObject) As System.Windows.Style
        Dim ItemStyle As Style

        Return ItemStyle
    End Function

End Class
