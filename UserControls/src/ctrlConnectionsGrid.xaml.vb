' Shows connection records from a clsConnections data view in a sortable list and lets the user
' add, edit or delete them. Editing goes through a ScrConnectionsDetail dialog, or through events
' for the host when Redirect is set. The constructors load the saved queries into the query combo
' and set the search button state. initCtrl must then run to create the clsConnections object,
' bind its view and select the first row. After each add, update or delete, the list is reset, the
' stored Filter is reapplied as RowFilter and the view is bound again. The search regions build
' criteria fields, run SQL searches through ColActionFields, and save or delete named queries
' under NameSelection.
Imports System.Data
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input
Imports CommonLib
Imports Crm
Imports CRM.Controls

Partial Public Class GridConnections
    Inherits UserControl
    ''' <summary>
    ''' Carries the ConnectionID taken from SelectValue. When no row is selected, this is the last
    ''' remembered ID, or an empty Guid if none was ever read.
    ''' </summary>
    Public Event SelectionChanged(ByVal ConnectionID As System.Guid)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    ''' <summary>
    ''' These three events replace the detail dialog when Redirect is True. Delete and update pass
    ''' the selected row view, which is Nothing when no row is selected.
    ''' </summary>
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)

    ''' <summary>
    ''' When True, the New, update and delete actions are handed to the host through events instead
    ''' of being handled here.
    ''' </summary>
    Public Redirect As Boolean

    ''' <summary>
    ''' Raised after a record is saved from the add dialog, with the ID of the new record.
    ''' </summary>
    Public Event AddNew(ByVal ConnectionID As System.Guid)
    ''' <summary>
    ''' Remember the last header clicked, so a second click on the same column flips the sort from
    ''' ascending to descending.
    ''' </summary>
    Dim CurrentSortField As String
    Dim CurrentSortDirection As String

    ''' <summary>
    ''' Handed to the detail dialog only when adding a record.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Key under which this screen's saved queries are stored and loaded.
    ''' </summary>
    Dim NameSelection As Object = "Connections Screen"

    ''' <summary>
    ''' Must run after construction and before any action that uses Connections. Neither constructor
    ''' creates that object.
    ''' </summary>
    Public Sub initCtrl()
        Dim Connections As New clsConnections

        Me.Connections = Connections
        Connections.ConnectionStringDatabase = Me.ConnectionString
        BindData()
        SelectFirstRow()
    End Sub

    Property ConnectionString As String


    Public Sub New(ByVal ConnectionString As String)
        MyBase.New()
        InitializeComponent()
        _ConnectionString = ConnectionString
        OpenQueries()
        ' statusSearchButton reads the combo's selected QueryItem, so OpenQueries must have filled
        ' and selected the combo first.
        statusSearchButton()
    End Sub

    Dim _UniqueIdentifier As String = ""
    Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal Value As String)
            _UniqueIdentifier = Value
        End Set
    End Property

    ''' <summary>
    ''' The header's Tag holds the DataView column name. Clicking Name three times sorts "Name ASC",
    ''' then "Name DESC", then "Name ASC". Clicking a different column always starts with ASC.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim headerClicked As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)
        Dim field, direction As String
        direction = ""
        field = CStr(headerClicked.Tag)

        If field = CurrentSortField And CurrentSortDirection = "ASC" Then
            direction = "DESC"
        Else
            direction = "ASC"
        End If
        CurrentSortDirection = direction
        CurrentSortField = field

        DvwConnections.Sort = field + " " + direction
    End Sub

    Dim _IsRowSelected As Boolean

    ''' <summary>
    ''' The getter always recomputes the value from the list's SelectedIndex, so a value that was
    ''' set only lasts until the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If LstConnections.SelectedIndex = -1 Then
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
    ''' Reads ConnectionID from the selected row. With no selection, it returns whatever was last
    ''' read or set.
    ''' </summary>
    Public Property SelectValue() As Guid
        Get
            Dim RvSelected As DataRowView = CType(LstConnections.SelectedItem, DataRowView)
            If Not RvSelected Is Nothing Then
                _SelectValue = CType(RvSelected.Item("ConnectionID"), Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal value As Guid)
            _SelectValue = value
        End Set
    End Property


    ''' <summary>
    ''' Returns the list's SelectedIndex, -1 when nothing is selected, boxed as Object. Callers
    ''' convert it back to Integer.
    ''' </summary>
    Property GetSelectedRows() As Object

        Set(ByVal value)

        End Set
        Get
            Return (LstConnections.SelectedIndex)
        End Get
    End Property

    ''' <summary>
    ''' Returns False and leaves the selection alone when the view is empty.
    ''' </summary>
    Function SelectFirstRow() As Boolean

        If DvwConnections.Count > 0 Then
            SelectRow(0)

            Return True
        End If

        Return False

    End Function
    ''' <summary>
    ''' Scrolling brings the newly selected row into sight, for example the last row after an add.
    ''' </summary>
    Sub SelectRow(ByVal Row As Integer)
        LstConnections.SelectedIndex = Row
        Dim rvCurrent As DataRowView = LstConnections.SelectedItem
        LstConnections.ScrollIntoView(rvCurrent)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()
        OpenQueries()

        statusSearchButton()


        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Enables or disables searching depending on whether the selected query is editable. Requires
    ''' a selected QueryItem in CmbQueries.
    ''' </summary>
    Sub statusSearchButton()

        Dim QyItem As QueryItem
        QyItem = CmbQueries.SelectedItem
        ColActionFields.statusSearchButton(QyItem.Editable)
    End Sub
    Dim _DvwConnections As DataView
    ''' <summary>
    ''' The setter also sets the list's DataContext, so assigning a view is what changes the visible
    ''' rows. Header sorting acts on this same view.
    ''' </summary>
    Property DvwConnections() As DataView
        Get
            Return _DvwConnections
        End Get
        Set(ByVal Value As DataView)
            _DvwConnections = Value

            Me.LstConnections.DataContext = Me._DvwConnections


        End Set
    End Property
    Dim _Connections As Crm.clsConnections

    Property Connections() As Crm.clsConnections
        Get
            Return _Connections
        End Get
        Set(ByVal Value As Crm.clsConnections)
            _Connections = Value
        End Set
    End Property
    Dim _FilerValue As Integer
    Property FilterValue() As Integer
        Get
            Return _FilerValue
        End Get
        Set(ByVal Value As Integer)
            _FilerValue = Value
        End Set
    End Property
    Dim _Filter As String
    ''' <summary>
    ''' Row filter expression set by BindDataFilter. It is reapplied to the fresh view after every
    ''' reload.
    ''' </summary>
    Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal Value As String)
            _Filter = Value
        End Set
    End Property

    ''' <summary>
    ''' Points the list at the Connections object's current view without changing its filter.
    ''' </summary>
    Function BindData() As Boolean
        DvwConnections = Connections.DvwConnections

    End Function
    ''' <summary>
    ''' Stores the filter first, so later reloads after add, update or delete reuse it.
    ''' </summary>
    Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        Connections.DvwConnections.RowFilter = Filter
        DvwConnections = Connections.DvwConnections


    End Function
    ''' <summary>
    ''' Opens the detail dialog in add mode, owned by the host window. The dialog reports success by
    ''' setting Tag to "OK".
    ''' </summary>
    Sub AddNewRecord()

        Dim ConnectionsDetail As New ScrConnectionsDetail
        ConnectionsDetail.Connections = Connections
        ConnectionsDetail.DefaulValues = DefaulValues
        ConnectionsDetail.StatusAddNew()

        ConnectionsDetail.Owner = Window.GetWindow(Me)
        ConnectionsDetail.ShowDialog()
        If ConnectionsDetail.Tag = "OK" Then
            Connections.ResetList()
            Connections.DvwConnections.RowFilter = Filter
            BindData()
            ' Assumes the new record is last in the view. With 5 rows after the reload, row 4 is
            ' selected.
            SelectRow(Connections.DvwConnections.Count - 1)

            RaiseEvent AddNew(ConnectionsDetail.ConnectionID)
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
    ''' Scans the current, possibly sorted or filtered, view and selects the first row with a
    ''' matching ID. If no row matches, the selection is unchanged.
    ''' </summary>
    Public Sub SelectRowByID(ByVal ConnectionID As Guid)
        Dim RecCount As Integer
        For RecCount = 0 To Me.DvwConnections.Count - 1
            If CType(DvwConnections.Item(RecCount).Item("ConnectionID"), Guid) = ConnectionID Then
                Me.LstConnections.SelectedItem = DvwConnections.Item(RecCount)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Row icons carry their ConnectionID in Tag, and clicking an icon need not select its row.
    ''' This selects the icon's row before acting on it. Any exception, such as a sender that is not
    ''' an Image or a Tag that is not a Guid, is swallowed and the selection is kept.
    ''' </summary>
    Sub SelectRecordPicture(ByVal sender As Object)
        Dim img As Image
        Dim SelectedRowDataView As DataRowView


        Try

            img = CType(sender, Image)
            SelectedRowDataView = CType(Me.LstConnections.SelectedItem, DataRowView)

            If SelectedRowDataView Is Nothing Then
                SelectRowByID(img.Tag)
            Else

                ' Reselects only when the icon belongs to a different row, so no extra
                ' SelectionChanged is raised.
                If ClsGuid.ToGuid(CType(SelectedRowDataView("ConnectionID"), Guid)) <> ClsGuid.ToGuid(CType(img.Tag, Guid)) Then

                    SelectRowByID(img.Tag)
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
    ''' In dialog mode, the current position is remembered and reselected afterwards whether or not
    ''' the dialog saved. The row at that position can be a different record if the reload changes
    ''' the order.
    ''' </summary>
    Sub UpdateRecord()
        If Redirect Then
            Dim RvSelected As DataRowView
            RvSelected = CType(LstConnections.SelectedItem, DataRowView)
            RaiseEvent Click_Update(RvSelected)

        Else

            If Not IsRowSelected() Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
                Exit Sub
            End If
            Dim IndexSelected As Integer
            IndexSelected = GetSelectedRows()

            Dim ID As Guid
            ID = SelectValue()

            Dim ConnectionsDetail As New ScrConnectionsDetail
            ConnectionsDetail.Connections = Connections
            ConnectionsDetail.StatusUpdate(ID)
            ConnectionsDetail.Owner = Window.GetWindow(Me)
            ConnectionsDetail.ShowDialog()
            If ConnectionsDetail.Tag = "OK" Then
                Connections.ResetList()
                Connections.DvwConnections.RowFilter = Filter

                BindData()
            End If
            SelectRow(IndexSelected)

        End If
    End Sub

    ''' <summary>
    ''' Fetch loads the record so its Name can appear in the confirmation. The ID comes from
    ''' SelectValue, so it can be a remembered value when no row is selected.
    ''' </summary>
    Sub DeleteRecord()

        If Redirect Then
            Dim RvSelected As DataRowView
            RvSelected = CType(LstConnections.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(RvSelected)
        Else

            Dim ID As Guid
            ID = SelectValue()

            Connections.Fetch(ID)

            If APControls.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & Connections.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then

                Dim RecordNumber As Integer

                RecordNumber = Me.LstConnections.SelectedIndex


                ' On failure, the error is shown and the list keeps its current state.
                If Not Connections.Delete() Then
                    MsgBox(Connections.ErrorMessage)
                    Exit Sub
                Else
                    Connections.SaveAll()
                    ' Flags the connections list for reloading in other parts of the program.
                    Refresh.Refresh_Connections = True
                    Connections.ResetList()
                    Connections.DvwConnections.RowFilter = Filter
                    BindData()

                    If Connections.DvwConnections.Count > 0 Then
                        ' Selects the row before the deleted one. Deleting index 3 selects 2,
                        ' while deleting index 1 or 0 selects 0.
                        If RecordNumber - 1 > 0 Then

                            SelectRow(RecordNumber - 1)
                        Else
                            SelectRow(0)
                        End If
                    End If
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Forwards every list selection change to the host as a ConnectionID.
    ''' </summary>
    Private Sub LstConnections_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstConnections.SelectionChanged

        Dim IndexSelected As Integer
        IndexSelected = GetSelectedRows()

        Dim ID As Guid
        ID = SelectValue()
        RaiseEvent SelectionChanged(ID)
    End Sub
    ''' <summary>
    ''' Subtracts fixed margins: an outer size of 800 wide and 600 high gives a list 765 wide and
    ''' 540 high.
    ''' </summary>
    Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)

        LstConnections.Width = width - 35
        LstConnections.Height = height - 60


    End Sub
    Dim _IdealWidth As Integer

    ''' <summary>
    ''' Inside Get, the property name is the implicit return variable starting at 0, so this sums
    ''' the header widths. Each column's Header must be a GridViewColumnHeader.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get


            Dim gridView As GridView = CType(LstConnections.View, GridView)


            Dim column As GridViewColumn

            Dim columnheader As GridViewColumnHeader
            For Each column In gridView.Columns
                columnheader = CType(column.Header, GridViewColumnHeader)
                IdealWidth = IdealWidth + columnheader.Width
            Next

            Return IdealWidth

        End Get
        Set(ByVal Value As Integer)
            _IdealWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Adds about 13.9 per column plus one for padding. Four headers of 100 give 400 + 5 × 13.89 =
    ''' 469.4, rounded to 469. Results under 300 become 350, while 300 to 349 are kept.
    ''' </summary>
    Function GetIdealWidth() As Integer

        Dim w As Integer


        Dim gridView As GridView = CType(LstConnections.View, GridView)

        w = CInt(IdealWidth + ((gridView.Columns.Count + 1) * 13.88888889))
        If w < 300 Then
            w = 350
        End If
        Return w
    End Function

    ''' <summary>
    ''' Double-clicking a row acts like the update icon, including the redirect behaviour.
    ''' </summary>
    Private Sub LstConnections_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstConnections.MouseDoubleClick
        UpdateRecord()
    End Sub

    Private Sub GridConnections_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
    End Sub

#Region "Filter"
    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub
    ''' <summary>
    ''' Replaces only this control's view with the search result. Connections.DvwConnections is
    ''' untouched, so a later BindData returns to the full filtered list. On error, the message is
    ''' shown and the previous view stays.
    ''' </summary>
    Public Sub searchSQl()

        Try
            DvwConnections = Connections.GetListConnections(ColActionFields.SQL)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)


        End Try

    End Sub
#End Region
#Region "search fields"
    ''' <summary>
    ''' Rebuilds empty criteria fields for a new search.
    ''' </summary>
    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click

        SearchInit()
        statusSearchButton()
    End Sub
#Region "Queries"

    ''' <summary>
    ''' The flag makes CmbQueries_SelectionChanged ignore the selection changes caused by refilling
    ''' the combo.
    ''' </summary>
    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub
    Dim IsLoadingQueries As Boolean
    ''' <summary>
    ''' Index 0 means no query: the criteria panel is cleared and the full filtered list is
    ''' reloaded. Any other entry rebuilds the criteria fields, loads the saved query's values into
    ''' them and runs the search.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged

        If Not IsLoaded Or IsLoadingQueries Then
            Return

        End If
        statusSearchButton()
        If CmbQueries.SelectedIndex = 0 Then

            GrdSelection.Children.Clear()
            Connections.ResetList()

            Connections.DvwConnections.RowFilter = Filter
            BindData()

            Exit Sub
        End If
        SearchInit()
        Dim Query As QueryItem
        Query = CmbQueries.SelectedItem
        ClsQueryManiputation.Open(Query.Name, NameSelection, ColActionFields)
        searchSql()

    End Sub
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' Setting index 0 fires CmbQueries_SelectionChanged, which reloads the list without the
        ' query.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If CmbQueries.SelectedIndex = 0 Then
            Connections.ResetList()
            Connections.DvwConnections.RowFilter = Filter
            BindData()
        End If
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
    End Sub
#End Region
    ''' <summary>
    ''' Clears previous criteria and defines the five searchable columns. Name is the data column
    ''' and Caption the label shown. AddCriteria and BuildScreen then render the fields into
    ''' GrdSelection, which must happen before a saved query is loaded.
    ''' </summary>
    Sub SearchInit()

        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()

        Dim fieldSearch As ClsFieldsSearch
        Dim fieldsSearchCollection As New CommonLib.ClsFieldsSearchCollection

        fieldSearch = New ClsFieldsSearch
        fieldSearch.Name = "Name"
        fieldSearch.Caption = "Name"
        fieldSearch.TypeField = CommonLib.ETypeField.String
        fieldsSearchCollection.Add(fieldSearch)

        fieldSearch = New ClsFieldsSearch
        fieldSearch.Name = "ConnectionString"
        fieldSearch.Caption = "SQLServer(Azure)"
        fieldSearch.TypeField = CommonLib.ETypeField.String
        fieldsSearchCollection.Add(fieldSearch)

        fieldSearch = New ClsFieldsSearch
        fieldSearch.Name = "AccesDatabase"
        fieldSearch.Caption = "Access Database"
        fieldSearch.TypeField = CommonLib.ETypeField.String
        fieldsSearchCollection.Add(fieldSearch)


        fieldSearch = New ClsFieldsSearch
        fieldSearch.Name = "DefaultValue"
        fieldSearch.Caption = "Default"
        fieldSearch.TypeField = CommonLib.ETypeField.MultiListTable
        fieldsSearchCollection.Add(fieldSearch)

        fieldSearch = New ClsFieldsSearch
        fieldSearch.Name = "Encryption"
        fieldSearch.Caption = "Encryption"
        fieldSearch.TypeField = CommonLib.ETypeField.String
        fieldsSearchCollection.Add(fieldSearch)


        ColActionFields.AllFields = fieldsSearchCollection
        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(GrdSelection)

    End Sub


    ''' <summary>
    ''' Declared WithEvents so its search, hide and query buttons reach the handlers in this class.
    ''' It is shared by searching and query saving.
    ''' </summary>
    Private WithEvents ColActionFields As New ClsFieldsSearchActionCollection
    ''' <summary>
    ''' Overwrites the currently selected query under its existing name.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick

        Dim Query As QueryItem
        Query = CmbQueries.SelectedItem

        ClsQueryManiputation.save(Query.Name, NameSelection, ColActionFields)

    End Sub

    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick

        Dim Name = InputBox("Name for Query", "Save", "")
        ' A cancelled or empty InputBox gives "", which skips saving. Otherwise the combo is
        ' reloaded so the new query appears.
        If Name <> "" Then
            ClsQueryManiputation.save(Name, NameSelection, ColActionFields)
            OpenQueries()
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected query, clears the criteria panel and refills the combo.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick

        Dim Query As QueryItem
        Query = CmbQueries.SelectedItem
        ClsQueryManiputation.DeleteQuery(Query, NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()

    End Sub

#End Region
#Region "Apply Style"
    Public Sub HideButton()
        ' Collapsed, unlike Hidden, also frees the button's layout space.
        Me.BtnNew.Visibility = Visibility.Collapsed
    End Sub
#End Region

End Class
''' <summary>
''' WPF calls SelectStyle for each item when this selector is assigned as an ItemsControl's
''' ItemContainerStyleSelector.
''' </summary>
Public Class ListViewItemStyleSelectorConnections
    Inherits StyleSelector
    Private Count As [Object] = 0

    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As System.Windows.Style

    End Function
End Class
