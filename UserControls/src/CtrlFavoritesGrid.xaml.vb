' A user control that lists favorites from a ClsFavorites data view, lets the user sort, reorder,
' add, edit, delete and export them, and runs saved or ad hoc search queries. Rows come from
' Favorites.DvwFavorites; assigning that view to DvwFavorites binds it to LstFavorites. After each
' change the same four steps run: ResetList, reapply the stored Filter, BindData (sort by
' Sequence), then reselect a row by index. The query combo and the ColActionFields criteria panel
' share NameSelection as their storage key, and index 0 of the combo stands for the plain list.
' Favorites must be set, for example by initCtrl, before any member that reads Favorites or
' DvwFavorites runs.
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports APControls
Imports Crm
Imports CommonLib
Partial Public Class GridFavorites
    Inherits UserControl

    ''' <summary>
    ''' Raised from LstFavorites_SelectionChanged with SelectValue, so when nothing is selected it
    ''' carries the last ID that was read or set rather than an empty one.
    ''' </summary>
    Public Event SelectionChanged(ByVal FavoriteID As Guid)
    ''' <summary>
    ''' Raised only by Link_Url, with the hyperlink's Tag as url, empty name and unique identifier,
    ''' the control's UniqueIdentifier as Parent, and confirmation False.
    ''' </summary>
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    ''' <summary>
    ''' When True, NewClick, UpdateRecord and DeleteRecord raise Click_AddNew, Click_Update or
    ''' Click_Delete instead of opening dialogs or deleting; the row passed may be Nothing if no row
    ''' is selected.
    ''' </summary>
    Public Redirect As Boolean
    ''' <summary>
    ''' Raised after the add dialog returns "OK", with the ID of the record the dialog created.
    ''' </summary>
    Public Event AddNew(ByVal FavoriteID As Guid)

    ''' <summary>
    ''' Remembers the last header sort, so a second click on the same header flips it to DESC;
    ''' BindData resets the field to Sequence but leaves the direction as it was.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String

    ''' <summary>
    ''' Passed by reference to the add dialog; AddNewRecord writes a default GroupID into this same
    ''' table when it is missing, so later adds reuse that value.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Builds a fresh ClsFavorites, gives it the connection string, binds the Sequence-sorted view
    ''' and selects the first row if there is one.
    ''' </summary>
    Sub initCtrl()
        Dim TemFavorites As New ClsFavorites
        Favorites = TemFavorites
        TemFavorites.ConnectionStringDatabase = ConnectionString
        BindData()
        SelectFirstRow()
    End Sub

    ''' <summary>
    '''  Connection to SQL server
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal Value As String)
            _ConnectionString = Value
        End Set
    End Property
    ''' <summary>
    ''' Key under which ClsQueryManiputation saves, loads and deletes the queries of this screen.
    ''' </summary>
    Dim NameSelection As Object = "Favorites Screen"
    ''' <summary>
    ''' Unlike New(), this does not set the Up and Down button state.
    ''' </summary>
    Sub New(ByVal ConnectionString As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The field is set before OpenQueries, and statusSearchButton reads the combo's selected
        ' item, so it has to run after OpenQueries fills the combo.
        _ConnectionString = ConnectionString
        OpenQueries()
        statusSearchButton()


    End Sub
    ''' <summary>
    ''' True only while OpenQueries refills the combo, so CmbQueries_SelectionChanged ignores the
    ''' selection changes that the refill itself causes.
    ''' </summary>
    Dim IsLoadingQueries As Boolean
#Region " Declarations General "
    Dim _ConnectionString As String
    Private _UniqueIdentifier As String = ""
    Private _IsRowSelected As Boolean
    Private _SelectValue As Guid
    Private _DvwFavorites As DataView
    Private _Favorites As ClsFavorites
    Private _FilerValue As Integer
    ''' <summary>
    ''' Row filter expression that is put back on the reloaded view after every add, edit, delete,
    ''' move or query reset.
    ''' </summary>
    Private _Filter As String
    Private _IdealWidth As Integer
    ''' <summary>
    ''' Search criteria collection; declared WithEvents so its SearchClick, HideClick and view save
    ''' or delete events reach the handlers below.
    ''' </summary>
    Private WithEvents ColActionFields As New CommonLib.ClsFieldsSearchActionCollection
#End Region


    Public Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal Value As String)
            _UniqueIdentifier = Value
        End Set
    End Property


    ''' <summary>
    ''' The header's Tag holds the view column to sort on. Example: first click on Name gives "Name
    ''' ASC", the second gives "Name DESC", the third "Name ASC" again, and clicking a different
    ''' header always starts at ASC.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim header As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)
        Dim field As String
        Dim Direction As String = ""
        field = header.Tag

        ' Before any header click CurrentSortDirection is Nothing, so the test fails and the first
        ' sort is ascending.
        If field = CurrentSortField And CurrentSortDirection = "ASC" Then
            ' show column in descending order
            Direction = "DESC"
        Else
            Direction = "ASC"
            ' Else defaults to ascending
        End If
        CurrentSortDirection = Direction
        CurrentSortField = field
        Dim strFieldAndDirection As String = field & " " & Direction
        DvwFavorites.Sort = strFieldAndDirection
        ' Up/Down swap Sequence with neighbours in view order, so they are switched off under any
        ' other sort. BindData switches them on again.
        BtnUp.IsEnabled = False
        BtnDown.IsEnabled = False
        BtnDown.Opacity = 0.5
        BtnUp.Opacity = 0.5
    End Sub

    Private Sub Link_Url(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        ' The hyperlink's Tag carries the address handed on in NavigateClick.
        Dim YHyperlink As Documents.Hyperlink = CType(sender, Documents.Hyperlink)
        Dim comm As String = YHyperlink.Tag
        RaiseEvent NavigateClick(comm, "", "", UniqueIdentifier, False)
    End Sub
    Public Property IsRowSelected() As Boolean
        Get

            ' The getter recomputes the flag from SelectedIndex on every read, so a value stored
            ' through the setter is replaced on the next get.
            If LstFavorites.SelectedIndex = -1 Then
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
    Public Property SelectValue() As Guid
        Get
            ' With no selection the row is Nothing and the previous _SelectValue is returned,
            ' which starts as Guid.Empty.
            Dim row As DataRowView = CType(LstFavorites.SelectedItem, DataRowView)
            If Not row Is Nothing Then
                _SelectValue = CType(row.Item("FavoriteID"), Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal Value As Guid)
            _SelectValue = Value
        End Set

    End Property
    Public Property GetSelectedRows() As Object
        Get
            ' Returns SelectedIndex boxed as Object, -1 when no row is selected; the setter
            ' discards its value.
            Return LstFavorites.SelectedIndex
        End Get
        Set(ByVal Value As Object)

        End Set
    End Property

    Public Function SelectFirstRow() As Boolean

        ' Returns True only when the view has at least one row to select.
        If DvwFavorites.Count > 0 Then
            SelectRow(0)
            Return True
        End If
        Return False

    End Function

    Public Sub SelectRow(ByVal Row As Integer)
        ' Row is an index in the current view order, so the same index can point to a different
        ' favorite after a re-sort or reload.
        LstFavorites.SelectedIndex = Row
        Dim t As DataRowView = CType(LstFavorites.SelectedItem, DataRowView)
        LstFavorites.ScrollIntoView(t)
    End Sub
    ''' <summary>
    ''' Unlike the constructor that takes a connection string, this one also sets the Up and Down
    ''' opacity through statusButton.
    ''' </summary>
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        OpenQueries()
        statusSearchButton()
        statusButton()

    End Sub
    Public Sub statusSearchButton()
        ' Requires the combo to have a selected QueryItem; its Editable flag decides which search
        ' and query buttons ColActionFields enables.
        Dim qi As QueryItem = DirectCast(Me.CmbQueries.SelectedItem, QueryItem)
        ColActionFields.statusSearchButton(qi.Editable)
    End Sub
    Public Property DvwFavorites() As DataView
        Get
            Return _DvwFavorites
        End Get
        Set(ByVal Value As DataView)
            _DvwFavorites = Value
            ' Setting DataContext is what makes the list show the new view, so every reload goes
            ' through this setter.
            LstFavorites.DataContext = _DvwFavorites
        End Set
    End Property

    Public Property Favorites() As ClsFavorites
        Get
            Return _Favorites
        End Get
        Set(ByVal Value As ClsFavorites)
            _Favorites = Value
        End Set
    End Property

    Public Function BindData() As Boolean
        ' Resets the remembered sort field so a later header click starts fresh, sorts the shared
        ' view by Sequence and binds it.
        CurrentSortField = "Sequence"
        Favorites.DvwFavorites.Sort = "Sequence"
        DvwFavorites = Favorites.DvwFavorites
        ' Up and Down are enabled again because a header sort disables them; their opacity is left
        ' to statusButton on the next selection change.
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True

    End Function
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        ' The filter is stored so the reloads after add, edit, delete and move can reapply it.
        _Filter = Filter
        Favorites.DvwFavorites.RowFilter = Filter
        Favorites.DvwFavorites.Sort = "Sequence"
        DvwFavorites = Favorites.DvwFavorites
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True

    End Function

    Public Sub AddNewRecord()
        ' The detail window shares this control's Favorites object and is shown modally; a Tag of
        ' "OK" means the record was saved.
        Dim frm As New ScrFavoritesDetail
        frm.Favorites = Favorites
        frm.DefaulValues = DefaulValues
        ' When the caller gave no group, the default group ID from ClsGroups is used.
        If DefaulValues.ContainsKey("GroupID") = False Then
            Dim CltGroup As New ClsGroups
            frm.DefaulValues.Remove("GroupID")
            frm.DefaulValues.Add("GroupID", CltGroup.GetDefaultID)
        End If
        frm.StatusAddNew()
        frm.Owner = Window.GetWindow(Me)
        frm.ShowDialog()
        If frm.Tag = "OK" Then


            ' Reload, refilter and rebind, then select the last row in Sequence order.
            Me.Favorites.ResetList()
            Me.Favorites.DvwFavorites.RowFilter = Filter
            Me.BindData()
            Me.SelectRow(Me.Favorites.DvwFavorites.Count - 1)

            RaiseEvent AddNew(frm.FavoriteID)
        End If
    End Sub


#Region "Add New"
    Private Sub NewClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        ' With Redirect set the host window handles adding; otherwise the built-in dialog opens.
        If Redirect Then
            RaiseEvent Click_AddNew()
            Exit Sub
        End If

        AddNewRecord()

    End Sub
#End Region


    ''' <summary>
    ''' Linear scan of the view in display order; the first row with a matching ID is selected,
    ''' which fires LstFavorites_SelectionChanged, and no match leaves the selection as it was.
    ''' </summary>
    Public Sub SelectRowByID(ByVal FavoriteID As Guid)
        Dim i As Integer
        For i = 0 To DvwFavorites.Count - 1
            If CType(DvwFavorites.Item(i)("FavoriteID"), Guid) = FavoriteID Then
                LstFavorites.SelectedItem = DvwFavorites.Item(i)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Row icons carry their FavoriteID in Tag, and clicking an icon need not select its row, so
    ''' the row is selected here before the edit or delete runs. Any exception, such as a sender
    ''' that is not an Image, is swallowed and nothing is selected.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)


        Try
            Dim img As Controls.Image = CType(sender, Controls.Image)
            Dim row As DataRowView = CType(LstFavorites.SelectedItem, DataRowView)
            If row Is Nothing Then
                SelectRowByID(img.Tag)
                Exit Sub
            End If
            ' Select the appropriate row in the list view
            If ClsGuid.ToGuid(row.Item("FavoriteID")) <> ClsGuid.ToGuid(img.Tag) Then
                SelectRowByID(img.Tag)
            End If

        Catch

        End Try
    End Sub
    Public Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        ' Select the appropriate row in the list view
        SelectRecordPicture(sender)
        ' Runs against whatever row is selected after SelectRecordPicture, even if it could not
        ' select the icon's row.
        UpdateRecord()

    End Sub
    Public Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        ' Select the appropriate row in the list view
        SelectRecordPicture(sender)
        ' Same order as the edit icon: select the icon's row first, then delete the selected
        ' record.
        DeleteRecord()


    End Sub

    Public Property FilterValue() As Integer
        Get
            Return _FilerValue
        End Get
        Set(ByVal Value As Integer)
            _FilerValue = Value
        End Set
    End Property
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal Value As String)
            _Filter = Value
        End Set
    End Property
    Public Sub UpdateRecord()
        ' The selected row, possibly Nothing, goes to the host through Click_Update and nothing
        ' else happens here.
        If Redirect Then
            Dim RvSelected As DataRowView = DirectCast(LstFavorites.SelectedItem, DataRowView)
            RaiseEvent Click_Update(RvSelected)
            Exit Sub
        End If

        If IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        ' The index is captured before the dialog so the same position can be selected after the
        ' reload. Example: editing the third row stores 2, and row 2 is selected again afterwards,
        ' even if the edit moved that favorite.
        Dim RowSelect As Integer = CType(Me.GetSelectedRows, Integer)
        Dim SelectedID As Guid = Me.SelectValue
        Dim scr As New ScrFavoritesDetail
        scr.Favorites = Me.Favorites
        scr.StatusUpdate(SelectedID)
        scr.Owner = Window.GetWindow(Me)
        scr.ShowDialog()
        If scr.Tag = "OK" Then


            Me.Favorites.ResetList()
            Me.Favorites.DvwFavorites.RowFilter = Filter
            Me.BindData()
        End If
        ' Runs whether the dialog was saved or cancelled.
        Me.SelectRow(RowSelect)
    End Sub
    Public Sub DeleteRecord()

        If Redirect = True Then
            Dim RvSelected As DataRowView = DirectCast(LstFavorites.SelectedItem, DataRowView)

            RaiseEvent Click_Delete(RvSelected)
            Exit Sub
        End If

        ' Fetch loads the record into the shared Favorites object, so its Name can be shown in the
        ' prompt and Delete acts on it. This path has no IsRowSelected check, so with no selection
        ' SelectValue returns the last ID.
        Dim SelectedID As Guid = Me.SelectValue
        Me.Favorites.Fetch(SelectedID)

        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & Me.Favorites.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then
            ' The old position is kept so a nearby row can be selected after the reload.
            Dim i As Integer = LstFavorites.SelectedIndex
            ' When Delete returns False its ErrorMessage is shown and the list is left unchanged;
            ' SaveAll runs only after a successful Delete.
            If Me.Favorites.Delete() = False Then
                MsgBox(Me.Favorites.ErrorMessage)
                Exit Sub
            End If
            Me.Favorites.SaveAll()
            ' Sets the shared Refresh_Favorites flag so other parts that read it know favorites
            ' changed.
            Refresh.Refresh_Favorites = True
            Me.Favorites.ResetList()
            Me.Favorites.DvwFavorites.RowFilter = Filter
            Me.BindData()
            ' Example: deleting row 3 selects row 2, deleting row 1 or 0 selects row 0, and an
            ' empty list selects nothing.
            If Me.Favorites.DvwFavorites.Count > 0 Then
                If i - 1 > 0 Then
                    Me.SelectRow(i - 1)
                Else
                    Me.SelectRow(0)
                End If
            End If
        End If
    End Sub

    Private Sub LstFavorites_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstFavorites.SelectionChanged
        ' Updates the Up and Down opacity first, then reports the new selection's ID to listeners.
        statusButton()
        Dim RowSelect As Integer = CType(Me.GetSelectedRows, Integer)

        Dim SelectedID As Guid = Me.SelectValue


        RaiseEvent SelectionChanged(SelectedID)


    End Sub

    ''' <summary>
    ''' The list is the given size minus fixed margins. Example: 400 wide and 300 high gives a list
    ''' 365 wide and 240 high.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        Me.LstFavorites.Width = width - 35
        Me.LstFavorites.Height = height - 60

    End Sub
    Public Property IdealWidth() As Integer
        Get
            ' Sums the Width of every column header, so each header must be a GridViewColumnHeader
            ' object. The getter never reads the stored field, so a value given to the setter is
            ' not returned.
            Dim gv As GridView = CType(LstFavorites.View, GridView)
            Dim _IdealWidth As Integer
            For Each col As GridViewColumn In gv.Columns
                Dim header As GridViewColumnHeader = CType(col.Header, GridViewColumnHeader)
                _IdealWidth += header.Width

            Next
            Return _IdealWidth

        End Get
        Set(ByVal Value As Integer)
            _IdealWidth = Value
        End Set
    End Property
    Public Function GetIdealWidth() As Integer
        Dim gv As GridView = CType(LstFavorites.View, GridView)
        ' Adds 13.88888889 for each column plus one and converts the total to Integer. Example: 4
        ' columns whose widths sum to 200 give 200 + 5 × 13.89 ≈ 269; since that is under 300 the
        ' method returns 350.
        Dim _IdealWidth As Integer = IdealWidth + (gv.Columns.Count + 1) * 13.88888889

        If _IdealWidth < 300 Then
            _IdealWidth = 350
        End If
        Return _IdealWidth

    End Function


    Private Sub LstFavorites_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstFavorites.MouseDoubleClick
        ' Double-clicking anywhere in the list edits the selected row, or raises Click_Update when
        ' Redirect is set.
        UpdateRecord()
    End Sub

    Private Sub GridFavorites_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub

#Region "getSQL"
    ''' <summary>
    ''' Runs when the criteria panel's search button is clicked.
    ''' </summary>
    Public Sub DoitSql() Handles ColActionFields.SearchClick

        searchSQl()


    End Sub

    Public Sub searchSQl()
        Try

            ' Replaces the view with the query result, without the Sequence sort or Filter. Any
            ' failure shows its error message and leaves the previous list shown.
            DvwFavorites = Favorites.GetListFavorites(ColActionFields.SQL)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region

#Region "Querie"

    ''' <summary>
    ''' Rebuilds the criteria panel from scratch, which clears any values already entered.
    ''' </summary>
    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        SearchInit()
        statusSearchButton()

    End Sub

    Public Sub OpenQueries()
        ' The flag stays set while the combo is refilled so its selection events are ignored.
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(Me.CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub

    Private Sub CmbQueries_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        ' Selection changes during XAML loading or a combo refill are ignored.
        If Me.IsLoaded = False Then Exit Sub
        If IsLoadingQueries Then Exit Sub
        statusSearchButton()
        ' Index 0 returns to the plain list: the criteria panel is cleared and the full filtered
        ' list is reloaded.
        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            Favorites.ResetList()
            Favorites.DvwFavorites.RowFilter = Filter
            BindData()
            Exit Sub
        End If
        ' For a saved query, the fields are rebuilt, the saved criteria are loaded under the
        ' query's name, and the query runs.
        SearchInit()
        Dim qi As QueryItem = DirectCast(CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.Open(qi.Name, NameSelection, ColActionFields)
        searchSQl()
    End Sub
    Private Sub SaveQuery() Handles ColActionFields.HideClick

        ' If loaded, this also triggers CmbQueries_SelectionChanged, which reloads the full list.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If CmbQueries.SelectedIndex = 0 Then
            Favorites.ResetList()
            Favorites.DvwFavorites.RowFilter = Filter
            BindData()
        End If
        CmbQueries.SelectedIndex = 0
        ' Empties the criteria panel whether or not the list was reloaded.
        GrdSelection.Children.Clear()

    End Sub
    ''' <summary>
    ''' Defines the searchable fields, each with a caption and editor type, and hands them to
    ''' ColActionFields, which builds the editors and the SQL. Only the group field carries a table
    ''' prefix.
    ''' </summary>
    Public Sub SearchInit()

        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()
        Dim ColFieldsSearch As New CommonLib.ClsFieldsSearchCollection
        Dim fieldssearch As New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "Name"
        fieldssearch.Caption = "Name"
        fieldssearch.TypeField = CommonLib.ETypeField.TextBox
        ColFieldsSearch.Add(fieldssearch)
        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "Url"
        fieldssearch.Caption = "Url"
        fieldssearch.TypeField = CommonLib.ETypeField.TextBox
        ColFieldsSearch.Add(fieldssearch)


        Dim lstGroup As New ArrayList
        Dim ClsGroup As New ClsGroups


        ' Builds the group dropdown from ClsGroups, skipping rows with a null GroupName; each
        ' entry shows the name and keeps the GroupID as a string.
        For i As Integer = 0 To ClsGroup.DvwGroups.Count - 1
            If IsDBNull(ClsGroup.DvwGroups.Item(i)("GroupName")) = False Then
                Dim valuekey As New CommonLib.ClsTextID
                valuekey.text = ClsGroup.DvwGroups.Item(i)("GroupName")
                valuekey.ID = ClsGroup.DvwGroups.Item(i)("GroupID").ToString
                lstGroup.Add(valuekey)
            End If

        Next


        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "Favorites.GroupID"
        fieldssearch.Caption = "Group"
        fieldssearch.TypeField = CommonLib.ETypeField.Combobox
        fieldssearch.CmbValueList = lstGroup
        ColFieldsSearch.Add(fieldssearch)

        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "Logon"
        fieldssearch.Caption = "Logon"
        fieldssearch.TypeField = CommonLib.ETypeField.TextBox
        ColFieldsSearch.Add(fieldssearch)

        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "PassWord"
        fieldssearch.Caption = "PassWord"
        fieldssearch.TypeField = CommonLib.ETypeField.TextBox
        ColFieldsSearch.Add(fieldssearch)

        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "Hint"
        fieldssearch.Caption = "Hint"
        fieldssearch.TypeField = CommonLib.ETypeField.TextBox
        ColFieldsSearch.Add(fieldssearch)

        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "LogonHTMLFiekd"
        fieldssearch.Caption = "Logon Name"
        fieldssearch.TypeField = CommonLib.ETypeField.TextBox
        ColFieldsSearch.Add(fieldssearch)


        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "PasswordHTMLFiekd"
        fieldssearch.Caption = "Password Name"
        fieldssearch.TypeField = CommonLib.ETypeField.TextBox
        ColFieldsSearch.Add(fieldssearch)

        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "PopupBlocker"
        fieldssearch.Caption = "Pop-up Block"
        fieldssearch.TypeField = CommonLib.ETypeField.CheckBox
        ColFieldsSearch.Add(fieldssearch)

        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "PopupInNewTab"
        fieldssearch.Caption = "Popup in new Tab"
        fieldssearch.TypeField = CommonLib.ETypeField.CheckBox
        ColFieldsSearch.Add(fieldssearch)

        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "ConfirmationBeforeClose"
        fieldssearch.Caption = "Confirmation before closing this tab"
        fieldssearch.TypeField = CommonLib.ETypeField.CheckBox
        ColFieldsSearch.Add(fieldssearch)

        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "NavigationHide"
        fieldssearch.Caption = "Hide navigation bar"
        fieldssearch.TypeField = CommonLib.ETypeField.CheckBox
        ColFieldsSearch.Add(fieldssearch)

        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "ShowLogonScreen"
        fieldssearch.Caption = "Show Logon Box"
        fieldssearch.TypeField = CommonLib.ETypeField.CheckBox
        ColFieldsSearch.Add(fieldssearch)

        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "SecuredConnection"
        fieldssearch.Caption = "Secured Connection"
        fieldssearch.TypeField = CommonLib.ETypeField.CheckBox
        ColFieldsSearch.Add(fieldssearch)

        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "DefaultBrowser"
        fieldssearch.Caption = "Default Browser"
        fieldssearch.TypeField = CommonLib.ETypeField.CheckBox
        ColFieldsSearch.Add(fieldssearch)


        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "ExcludeCloudWeb"
        fieldssearch.Caption = "Exclude Cloud Website"
        fieldssearch.TypeField = CommonLib.ETypeField.CheckBox
        ColFieldsSearch.Add(fieldssearch)


        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "ImageBlock"
        fieldssearch.Caption = "Image"
        fieldssearch.TypeField = CommonLib.ETypeField.TextBox
        ColFieldsSearch.Add(fieldssearch)

        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "CloudNewWindow"
        fieldssearch.Caption = "Link Cloud Website New Window"
        fieldssearch.TypeField = CommonLib.ETypeField.CheckBox
        ColFieldsSearch.Add(fieldssearch)

        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "WidthTab"
        fieldssearch.Caption = "Width Multiview"
        fieldssearch.TypeField = CommonLib.ETypeField.Numeric
        ColFieldsSearch.Add(fieldssearch)



        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "Hidden"
        fieldssearch.Caption = "Hidden"
        fieldssearch.TypeField = CommonLib.ETypeField.CheckBox
        ColFieldsSearch.Add(fieldssearch)

        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "SearchInSite"
        fieldssearch.Caption = "Url Search in Site"
        fieldssearch.TypeField = CommonLib.ETypeField.TextBox
        ColFieldsSearch.Add(fieldssearch)

        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "NewWindowSametab"
        fieldssearch.Caption = "New Same Tab"
        fieldssearch.TypeField = CommonLib.ETypeField.CheckBox
        ColFieldsSearch.Add(fieldssearch)

        fieldssearch = New CommonLib.ClsFieldsSearch
        fieldssearch.Name = "OpenRssFeeds"
        fieldssearch.Caption = "Open RSS Feeds "
        fieldssearch.TypeField = CommonLib.ETypeField.CheckBox
        ColFieldsSearch.Add(fieldssearch)


        ' The full field list must be set before AddCriteria and BuildScreen, which draw the
        ' editors into GrdSelection.
        ColActionFields.AllFields = ColFieldsSearch
        ColActionFields.AddCriteria()

        ColActionFields.BuildScreen(Me.GrdSelection)


    End Sub

    ''' <summary>
    ''' Overwrites the currently selected query under its own name.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick

        Dim qi As QueryItem = DirectCast(CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.save(qi.Name, NameSelection, ColActionFields)
    End Sub


    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        ' Cancel or an empty name returns an empty string and nothing is saved; otherwise the
        ' query is saved and the combo is refilled.
        Dim NewQuery As String = InputBox("Name for Query", "Save", "")

        If NewQuery <> "" Then

            ClsQueryManiputation.save(NewQuery, NameSelection, ColActionFields)
            OpenQueries()

        End If



    End Sub

    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick

        ' Deletes the selected query, clears the criteria panel and refills the combo.
        Dim qi As QueryItem = DirectCast(CmbQueries.SelectedItem, QueryItem)
        ClsQueryManiputation.DeleteQuery(qi, NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()
    End Sub
#End Region

    Private Sub BtnDown_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
        CommandDown()


    End Sub

    Private Sub BtnUp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click
        CommandUp()


    End Sub


    ''' <summary>
    ''' Finds the selected row by ID in view order and swaps its Sequence with the row above. Both
    ''' changes are saved through a separate ClsFavorites, then the list is reloaded and the
    ''' selection moves up one. The first row does not move. Any exception, such as having no
    ''' selection, is swallowed and statusButton is skipped. The refresh flag is set even when
    ''' nothing moves.
    ''' </summary>
    Public Sub CommandUp()
        Try

            Dim row As DataRowView = CType(Me.LstFavorites.SelectedItem, DataRowView)
            Dim iSelected As Integer = LstFavorites.SelectedIndex
            Refresh.Refresh_Favorites = True
            For i As Integer = 0 To DvwFavorites.Count - 1
                If DvwFavorites.Item(i)("FavoriteID") = row("FavoriteID") Then
                    If i <> 0 Then
                        Dim seq As Long = DvwFavorites.Item(i)("Sequence")
                        Dim seqNext As Long = DvwFavorites.Item(i - 1)("Sequence")
                        ' Equal sequences would leave the order as it was. Example: both 5 gives
                        ' the selected row 4 and the row above 5.
                        If seq = seqNext Then
                            seqNext -= 1
                        End If
                        Dim FavoriteID As Guid = DvwFavorites.Item(i)("FavoriteID")
                        Dim FavoriteNextID As Guid = DvwFavorites.Item(i - 1)("FavoriteID")
                        Dim objFav As New ClsFavorites
                        objFav.Fetch(FavoriteID)
                        objFav.Sequence = seqNext
                        objFav.Update()
                        objFav.Fetch(FavoriteNextID)
                        objFav.Sequence = seq
                        objFav.Update()
                        Me.Favorites.ResetList()
                        Me.Favorites.DvwFavorites.RowFilter = Filter
                        Me.BindData()
                        Me.SelectRow(iSelected - 1)
                        Exit For

                    End If
                End If
            Next
            statusButton()
        Catch ex As Exception

        End Try


    End Sub


    ''' <summary>
    ''' Mirror of CommandUp: swaps Sequence with the row below and moves the selection down one; the
    ''' last row does not move.
    ''' </summary>
    Public Sub CommandDown()
        Try

            Dim row As DataRowView = CType(Me.LstFavorites.SelectedItem, DataRowView)
            Dim iSelected As Integer = LstFavorites.SelectedIndex
            Refresh.Refresh_Favorites = True
            For i As Integer = 0 To DvwFavorites.Count - 1
                If DvwFavorites.Item(i)("FavoriteID") = row("FavoriteID") Then
                    If i <> (DvwFavorites.Count - 1) Then
                        Dim seq As Long = DvwFavorites.Item(i)("Sequence")
                        Dim seqNext As Long = DvwFavorites.Item(i + 1)("Sequence")
                        ' Example: both 5 gives the selected row 6 and the row below 5, so the
                        ' order really changes.
                        If seq = seqNext Then
                            seqNext += 1
                        End If
                        Dim FavoriteID As Guid = DvwFavorites.Item(i)("FavoriteID")
                        Dim FavoriteNextID As Guid = DvwFavorites.Item(i + 1)("FavoriteID")
                        Dim objFav As New ClsFavorites
                        objFav.Fetch(FavoriteID)
                        objFav.Sequence = seqNext
                        objFav.Update()
                        objFav.Fetch(FavoriteNextID)
                        objFav.Sequence = seq
                        objFav.Update()
                        Me.Favorites.ResetList()
                        Me.Favorites.DvwFavorites.RowFilter = Filter
                        Me.BindData()
                        Me.SelectRow(iSelected + 1)
                        Exit For
                    End If
                End If
            Next
            statusButton()
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Dims the buttons at the ends of the list without disabling them. Example: with 3 items,
    ''' index 2 dims Down and index 0 dims Up; with an empty list, SelectedIndex -1 equals Count -
    ''' 1, so Down is dimmed.
    ''' </summary>
    Public Sub statusButton()

        If LstFavorites.SelectedIndex = LstFavorites.Items.Count - 1 Then

            BtnDown.Opacity = 0.5
        Else
            BtnDown.Opacity = 1
        End If
        If LstFavorites.SelectedIndex = 0 Then
            BtnUp.Opacity = 0.5
        Else
            BtnUp.Opacity = 1
        End If

    End Sub

    Private Sub BtnExport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExport.Click
        ' Exports only the single favorite given by SelectValue, with the second argument True.
        If IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim SelectedID As Guid = Me.SelectValue
        Dim clsImport As New Crm.ExportBuisiness
        clsImport.ExportFavorites(SelectedID, True)
    End Sub
    Private Sub BtnExportDatabase_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExportDatabase.Click
        If IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If

        Dim lstFavoriteIDs As New List(Of Guid)
        ' An empty string from SelectConnection means no target was chosen and nothing is
        ' exported.
        Dim strConnection As String = Connection.SelectConnection()
        Dim clsImportDataBase As Crm.ExportBuisinessDataBase
        If strConnection <> "" Then
            Dim row As DataRowView
            ' Collects the IDs of every selected row, so a multi-row selection is exported
            ' together, reading from the application database given by options.Database.
            For i As Integer = 0 To LstFavorites.SelectedItems.Count - 1
                row = CType(LstFavorites.SelectedItems.Item(i), DataRowView)
                If row IsNot Nothing Then
                    lstFavoriteIDs.Add(row("FavoriteID"))
                End If

            Next


            clsImportDataBase = New Crm.ExportBuisinessDataBase
            clsImportDataBase.ExportFavorites(lstFavoriteIDs, ClsGlobal.ToConnectionstring(options.Database), strConnection)
        End If

    End Sub
    Public Sub HideButton()
        ' Only hides the button; AddNewRecord can still be called from code.
        BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub
End Class
