' A WPF list control that shows contacts from a Crm.ClsContacts view and lets the user sort,
' reorder, add, edit, delete and search them. The constructors load the saved queries into
' CmbQueries. The caller then sets ConnectionString, or passes it to the constructor, and calls
' initCtrl, which creates Contacts, binds the list and selects the first row. Every member that
' touches Contacts needs that setup first. Most edits end the same way: ResetList, reapply the
' stored Filter as RowFilter, BindData (Sequence order), then select a row again. When Redirect is
' True, the add, update and delete actions raise events and open no dialogs.
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Win32
Imports CrmInterface
Imports DataAccess
Imports CommonLib
Imports ControlLibrary
Imports Crm
Imports APControls
Imports Extensions.String

Partial Public Class GridContacts
    Inherits UserControl

#Region "Public Property"
    Private _ConnectionString As String

    ''' <summary>
    ''' Reads ConnectionString, so that value must be set before this call. Each call builds a new
    ''' ClsContacts and rebinds the list to its view.
    ''' </summary>
    Public Sub initCtrl()
        Contacts = New Crm.ClsContacts
        Contacts.ConnectionStringDatabase = ConnectionString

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

    ''' <summary>
    ''' This overload stores the connection string and loads the saved queries. It skips the
    ''' statusButton setup that the parameterless constructor performs.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        InitializeComponent()
        _ConnectionString = ConnectionString
        OpenQueries()
        statusSearchButton()


    End Sub

    ''' <summary>
    ''' These three events are raised only when Redirect is True. Click_Update and Click_Delete pass
    ''' LstContacts.SelectedItem, which is Nothing if no row is selected.
    ''' </summary>
    Public Event Click_AddNew()
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    Public Event Click_Delete(ByVal RvSelected As DataRowView)

    ''' <summary>
    ''' Raised on every list selection change with the SelectValue getter's result. With no row
    ''' selected, that is the last value read or assigned.
    ''' </summary>
    Public Event SelectionChanged(ByVal ContactID As Guid)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Public Event AddNew(ByVal ContactID As System.Guid)

    ''' <summary>
    ''' True sends New, Update, Delete and double-click to the caller through events instead of
    ''' opening ScrContactsDetail.
    ''' </summary>
    Public Redirect As Boolean

    ''' <summary>
    ''' Handed to the detail screen by AddNewRecord. When the table has no "ViewWebCloud" or
    ''' "GroupId" key, AddNewRecord puts a default from the database into the screen's table.
    ''' </summary>
    Public DefaulValues As New Hashtable

    Public Property UniqueIdentifier As String = ""

#End Region

#Region "ListClick"

    ''' <summary>
    ''' Track the toggle state of header-click sorting. BindData and BindDataFilter reset them to
    ''' Sequence ascending.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String


    ''' <summary>
    ''' The header's Tag must hold a column name usable in DataView.Sort. Clicking "Name" gives
    ''' "Name ASC", clicking it again gives "Name DESC", and a third click gives "Name ASC". A click
    ''' on a different column always starts at ASC. Up/down are disabled because the Sequence swap
    ''' they perform only matches the display when the list is in Sequence order; BindData enables
    ''' them again.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)


        Dim gvch As GridViewColumnHeader = e.OriginalSource

        Dim sortDir As String = ""
        Dim strField As String

        strField = gvch.Tag

        If strField = CurrentSortField And CurrentSortDirection = "ASC" Then
            sortDir = "DESC"
        Else
            sortDir = "ASC"
        End If

        CurrentSortDirection = sortDir

        CurrentSortField = strField
        DvwContacts.Sort = strField & " " & sortDir

        BtnUp.IsEnabled = False
        BtnDown.IsEnabled = False
        BtnDown.Opacity = 0.5
        BtnUp.Opacity = 0.5


    End Sub


    'status row
    Private _IsRowSelected As Boolean
    ''' <summary>
    ''' The getter ignores any value that was set and recomputes it from LstContacts.SelectedIndex,
    ''' so the setter has no lasting effect.
    ''' </summary>
    Public Property IsRowSelected As Boolean
        Get

            If LstContacts.SelectedIndex = -1 Then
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

    Private _SelectValue As Guid


    ''' <summary>
    ''' Reads ContactID from the selected DataRowView and caches it. With no selection, the cached
    ''' value from an earlier read or set is returned.
    ''' </summary>
    Public Property SelectValue As Guid
        Get
            Dim ar As DataRowView = LstContacts.SelectedItem
            If Not ar Is Nothing Then
                _SelectValue = CType(ar.Item("ContactID"), Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal value As Guid)
            _SelectValue = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the selected index, which is -1 when nothing is selected. Assigning to the property
    ''' does nothing.
    ''' </summary>
    Public Property GetSelectedRows() As Object
        Get
            Return LstContacts.SelectedIndex
        End Get
        Set(ByVal value As Object)


        End Set
    End Property

    Public Function SelectFirstRow() As Boolean
        If DvwContacts.Count > 0 Then
            SelectRow(0)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' After selecting the index, scrolls that row into view so that a reselection after a reload
    ''' stays visible.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        LstContacts.SelectedIndex = Row
        Dim r As DataRowView
        r = LstContacts.SelectedItem
        LstContacts.ScrollIntoView(r)

    End Sub


    Public Sub New()

        InitializeComponent()
        ' OpenQueries runs first because statusSearchButton reads CmbQueries.SelectedItem; with no
        ' item selected the search buttons are left as they are.
        OpenQueries()
        statusSearchButton()
        ' The Down button is dimmed when SelectedIndex equals Items.Count - 1. For an empty list
        ' both are -1, so Down is dimmed.
        statusButton()
    End Sub

    Public Sub statusSearchButton()
        ' The search buttons are only updated when a query item is selected.
        Dim ar As QueryItem = CmbQueries.SelectedItem
        If ar IsNot Nothing Then
            ColActionFields.statusSearchButton(ar.Editable)
        End If
    End Sub

    Private _DvwContacts As DataView
    ''' <summary>
    ''' The setter rebinds the list through DataContext. searchSQl assigns a separate search-result
    ''' view here, and BindData points it back at Contacts.DvwContacts.
    ''' </summary>
    Public Property DvwContacts As DataView
        Get
            Return _DvwContacts
        End Get
        Set(ByVal value As DataView)
            _DvwContacts = value
            LstContacts.DataContext = _DvwContacts
        End Set
    End Property

    Private _Contacts As Crm.ClsContacts
    Public Property Contacts As ClsContacts
        Get
            Return _Contacts
        End Get
        Set(ByVal value As ClsContacts)
            _Contacts = value
        End Set
    End Property

    ''' <summary>
    ''' Does not set RowFilter itself. Callers set Contacts.DvwContacts.RowFilter to Filter first,
    ''' so the stored filter survives reloads.
    ''' </summary>
    Public Function BindData() As Boolean
        CurrentSortField = "Sequence"
        CurrentSortDirection = "ASC"
        Contacts.DvwContacts.Sort = "Sequence"
        DvwContacts = Contacts.DvwContacts
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True

    End Function

    ''' <summary>
    ''' Stores the filter in _Filter so that later reloads after an add, edit, delete, reorder or
    ''' query reset apply it again.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        CurrentSortField = "Sequence"
        CurrentSortDirection = "ASC"
        Contacts.DvwContacts.RowFilter = Filter
        Contacts.DvwContacts.Sort = "Sequence"
        DvwContacts = Contacts.DvwContacts
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True

    End Function

    Private _FilerValue As Integer
    Public Property FilterValue As Integer
        Get
            Return _FilerValue
        End Get
        Set(ByVal value As Integer)
            _FilerValue = value
        End Set
    End Property
    Private _Filter As String
    Public Property Filter As String
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property



    ''' <summary>
    ''' Opens ScrContactsDetail modally in add mode. The dialog reports a save by setting its Tag to
    ''' "OK". On a save, the list is reloaded in Sequence order, the last row is selected, and
    ''' AddNew is raised with the new ContactID.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim scr As New ScrContactsDetail
        scr.Contacts = Contacts
        scr.DefaulValues = DefaulValues

        If Not DefaulValues.ContainsKey("ViewWebCloud") Then
            Dim ClsVieWCloud As New CRM.ClsContactView

            ' Remove comes before Add so that Hashtable.Add cannot throw on a key already present
            ' in the screen's table.
            scr.DefaulValues.Remove("ViewWebCloud")
            scr.DefaulValues.Add("ViewWebCloud", ClsVieWCloud.GetDefaultID)
        End If


        If Not DefaulValues.ContainsKey("GroupId") Then
            Dim ClsGroups As New CRM.ClsGroups

            scr.DefaulValues.Remove("GroupId")
            scr.DefaulValues.Add("GroupId", ClsGroups.GetDefaultID)
        End If

        scr.StatusAddNew()
        scr.Owner = Window.GetWindow(Me)

        scr.ShowDialog()

        If scr.Tag = "OK" Then
            Contacts.ResetList()
            Contacts.DvwContacts.RowFilter = Filter
            BindData()

            SelectRow(Contacts.DvwContacts.Count - 1)
            RaiseEvent AddNew(scr.ContactID)
        End If
    End Sub

    Private Sub NewClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click

        If Redirect = True Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If

    End Sub
    ''' <summary>
    ''' Linear scan of the bound view. When no row matches, the selection is unchanged. This method
    ''' does not scroll the row into view.
    ''' </summary>
    Public Sub SelectRowByID(ByVal ContactID As Guid)
        'find row
        Dim i As Integer
        For i = 0 To DvwContacts.Count - 1
            If CType(DvwContacts.Item(i)("ContactID"), Guid) = ContactID Then
                LstContacts.SelectedItem = DvwContacts.Item(i)
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' The sender must be an Image whose Tag holds the row's ContactID. Clicking an icon can leave
    ''' a different row selected, so this selects the icon's row first. Any exception is caught and
    ''' the selection is left as it was.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)

        Try
            Dim img As Image = sender
            Dim obj1 As DataRowView = LstContacts.SelectedItem

            If obj1 Is Nothing Then
                SelectRowByID(img.Tag)
                Exit Sub
            End If

            If Crm.ClsGuid.ToGuid(obj1("ContactID")) <> Crm.ClsGuid.ToGuid(img.Tag) Then
                SelectRowByID(img.Tag)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Updates the up/down opacity for the new position before notifying listeners.
    ''' </summary>
    Private Sub LstContacts_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstContacts.SelectionChanged
        statusButton()
        Dim rowindex As Integer = GetSelectedRows
        Dim ID As Guid = SelectValue
        RaiseEvent SelectionChanged(ID)

    End Sub

    ''' <summary>
    ''' Sizes the list 35 units narrower and 60 units shorter than the given area.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)

        LstContacts.Width = width - 35
        LstContacts.Height = height - 60

    End Sub

    Private _IdealWidth As Integer
    ''' <summary>
    ''' The getter ignores _IdealWidth and sums the Width of each column header. Every column's
    ''' Header must be a GridViewColumnHeader for the cast to succeed.
    ''' </summary>
    Public Overloads Property IdealWidth() As Integer
        Set(ByVal value As Integer)
            _IdealWidth = value
        End Set
        Get
            Dim MyGridView As GridView = LstContacts.View
            Dim Ciclo As GridViewColumn
            Dim Iw As Integer
            Dim h As GridViewColumnHeader
            For Each Ciclo In MyGridView.Columns
                h = Ciclo.Header
                Iw = Iw + h.Width
            Next
            Return Iw
        End Get
    End Property

    ''' <summary>
    ''' Example: headers summing to 400 with 4 columns give 400 + 5 × 13.88888889 = 469.44, stored
    ''' as 469. Headers summing to 200 with 3 columns give 255.6, stored as 256; that is below 300,
    ''' so 350 is returned.
    ''' </summary>
    Function GetIdealWidth() As Integer
        Dim Iw As Integer

        Dim MyGridView As GridView = LstContacts.View
        Iw = IdealWidth + ((MyGridView.Columns.Count + 1) * 13.88888889)

        If Iw < 300 Then
            Iw = 350
        End If

        Return Iw
    End Function


    ''' <summary>
    ''' Goes through UpdateRecord, so Redirect decides between the event and the dialog.
    ''' </summary>
    Private Sub LstContacts_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstContacts.MouseDoubleClick
        UpdateRecord()
    End Sub

    Private Sub GridContacts_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub


    ''' <summary>
    ''' The icon's row is selected before acting, so that the update and delete below use the
    ''' clicked contact.
    ''' </summary>
    Public Sub UpdateRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(sender)
        UpdateRecord()
    End Sub
    Public Sub DeleteRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        SelectRecordPicture(sender)
        DeleteRecord()
    End Sub

    ''' <summary>
    ''' In redirect mode the selected row is passed on unchecked. Otherwise a selection is required,
    ''' and the detail screen is opened in update mode for SelectValue.
    ''' </summary>
    Public Sub UpdateRecord()
        If Redirect = True Then
            Dim ar As DataRowView = LstContacts.SelectedItem
            RaiseEvent Click_Update(ar)
        Else

            If IsRowSelected = False Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
                Exit Sub
            End If

            Dim rowindex As Integer = GetSelectedRows
            Dim ID As Guid = SelectValue

            Dim Scontactsdetail As New ScrContactsDetail

            Scontactsdetail.Contacts = Contacts

            Scontactsdetail.StatusUpdate(ID)
            Scontactsdetail.Owner = Window.GetWindow(Me)
            Scontactsdetail.ShowDialog()

            If Scontactsdetail.Tag = "OK" Then
                Contacts.ResetList()
                Contacts.DvwContacts.RowFilter = Filter
                BindData()
            End If
            ' Runs whether or not the dialog saved. After a reload it restores the user's position
            ' by index, not by ContactID.
            SelectRow(rowindex)

        End If
    End Sub

    ''' <summary>
    ''' Fetch loads the record so that its Name can appear in the confirmation. With no row
    ''' selected, SelectValue returns the last cached ID. After a delete, the row above the deleted
    ''' one is selected: deleting index 3 selects 2, and deleting index 0 or 1 selects 0.
    ''' </summary>
    Public Sub DeleteRecord()
        If Redirect = True Then
            Dim ar As DataRowView = LstContacts.SelectedItem
            RaiseEvent Click_Delete(ar)
        Else
            Dim id As Guid = SelectValue
            Contacts.Fetch(id)

            If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & Contacts.Name & "?", "Albatross Rss", Window.GetWindow(Me)) = True Then
                Dim Index As Integer = LstContacts.SelectedIndex


                ' SaveAll and the reload run only when Delete returns True; otherwise ErrorMessage
                ' is shown and the list stays as it is.
                If Contacts.Delete Then
                    Contacts.SaveAll()
                    Refresh.Refresh_Contacts = True

                    Contacts.ResetList()
                    Contacts.DvwContacts.RowFilter = Filter

                    BindData()

                    If Contacts.DvwContacts.Count > 0 Then
                        If Index - 1 > 0 Then
                            SelectRow(Index - 1)
                        Else
                            SelectRow(0)
                        End If
                    End If

                Else
                    MsgBox(Contacts.ErrorMessage)
                End If

            End If
        End If


    End Sub

#End Region

#Region "Search"

    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()

    End Sub

    ''' <summary>
    ''' The search view replaces only the bound DvwContacts. Filter and the Sequence sort are not
    ''' applied to it, and the sort-tracking fields keep their values.
    ''' </summary>
    Public Sub searchSQl()

        Try

            ' The search result replaces the bound view. If it fails, the error message is shown
            ' and the previous view stays shown.
            DvwContacts = Contacts.GetListContacts(ColActionFields.SQL)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Rebuilds an empty criteria panel, then sets the search buttons for the query currently
    ''' selected.
    ''' </summary>
    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        SearchInit()
        statusSearchButton()
    End Sub

    ''' <summary>
    ''' Key under which ClsQueryManiputation saves and loads this screen's queries.
    ''' </summary>
    Private NameSelection As Object = "Contacts Screen"
    ''' <summary>
    ''' True while CmbQueries is being refilled, so that the selection changes this causes do not
    ''' start a search or a reload.
    ''' </summary>
    Private IsLoadingQueries As Boolean
    Public Sub OpenQueries()
        IsLoadingQueries = True

        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)

        IsLoadingQueries = False

    End Sub

    ''' <summary>
    ''' Skipped before the control is loaded, which covers the OpenQueries call in the constructors,
    ''' and during refills. Index 0 means no saved query: the criteria are cleared and the filtered
    ''' list is reloaded. Any other index rebuilds the criteria, loads the saved query into
    ''' ColActionFields and runs it.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        If Not Me.IsLoaded Or IsLoadingQueries Then
            Exit Sub
        End If

        statusSearchButton()

        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            Contacts.ResetList()
            Contacts.DvwContacts.RowFilter = Filter
            BindData()
        Else
            SearchInit()

            Dim ar As QueryItem = CmbQueries.SelectedItem
            ClsQueryManiputation.Open(ar.Name, NameSelection, ColActionFields)
            searchSQl()

        End If
    End Sub

    Private Sub SaveQuery() Handles ColActionFields.HideClick
        ' This can raise CmbQueries_SelectionChanged, which resets the list when the index
        ' actually changes.
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If CmbQueries.SelectedIndex = 0 Then
            Contacts.ResetList()
            Contacts.DvwContacts.RowFilter = Filter
            BindData()
        End If
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
    End Sub

    ''' <summary>
    ''' Both clears run before the new field list is assigned, so criteria from an earlier query do
    ''' not carry over. The fields are added in display order. The two combo fields get their
    ''' choices from the contact view and group tables. AddCriteria and BuildScreen then draw the
    ''' panel into GrdSelection.
    ''' </summary>
    Public Sub SearchInit()

        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()

        Dim ClsFieldsSearch As New ClsFieldsSearchCollection

        Dim itemgrid As ClsFieldsSearch

        itemgrid = New ClsFieldsSearch
        itemgrid.Name = "Name"
        itemgrid.Caption = "Name"
        itemgrid.TypeField = ETypeField.text
        ClsFieldsSearch.Add(itemgrid)

        Dim i As Integer

        Dim ArValueView As New ArrayList
        Dim ClsView As New CRM.ClsContactView
        For i = 0 To ClsView.DvwContactView.Count - 1
            ' Rows with a null TitleView are skipped, so only titled views appear in the combo.
            ' Each choice's ID is the row's Number as a string.
            If Not IsDBNull(ClsView.DvwContactView.Item(i)("TitleView")) Then
                Dim TextId As New ClsTextID

                TextId.text = ClsView.DvwContactView.Item(i)("TitleView")
                TextId.ID = ClsView.DvwContactView.Item(i)("Number").tostring
                ArValueView.Add(TextId)
            End If
        Next

        itemgrid = New ClsFieldsSearch
        itemgrid.Name = "Contacts.ViewWebCloud"
        itemgrid.Caption = "View"
        itemgrid.TypeField = ETypeField.Combo
        itemgrid.CmbValueList = ArValueView
        ClsFieldsSearch.Add(itemgrid)

        itemgrid = New ClsFieldsSearch
        itemgrid.Name = "Startpage"
        itemgrid.Caption = "Start Page"
        itemgrid.TypeField = ETypeField.text
        ClsFieldsSearch.Add(itemgrid)


        Dim ArValueGroup As New ArrayList
        Dim ClsGroup As New ClsGroups
        For i = 0 To ClsGroup.DvwGroups.Count - 1
            ' Groups without a name are skipped in the same way, and each choice's ID is the
            ' GroupID as a string.
            If Not IsDBNull(ClsGroup.DvwGroups.Item(i)("GroupName")) Then
                Dim TextId As New ClsTextID

                TextId.text = ClsGroup.DvwGroups.Item(i)("GroupName")
                TextId.ID = ClsGroup.DvwGroups.Item(i)("GroupID").ToString
                ArValueGroup.Add(TextId)
            End If
        Next

        itemgrid = New ClsFieldsSearch
        itemgrid.Name = "Contacts.GroupId"
        itemgrid.Caption = "Group"
        itemgrid.TypeField = ETypeField.Combo
        itemgrid.CmbValueList = ArValueGroup
        ClsFieldsSearch.Add(itemgrid)

        itemgrid = New ClsFieldsSearch
        itemgrid.Name = "ExcludeCloudWebsite"
        itemgrid.Caption = "Exclude Cloud Website"
        itemgrid.TypeField = ETypeField.yesno
        ClsFieldsSearch.Add(itemgrid)

        itemgrid = New ClsFieldsSearch
        itemgrid.Name = "ImageBlock"
        itemgrid.Caption = "Image "
        itemgrid.TypeField = ETypeField.text
        ClsFieldsSearch.Add(itemgrid)


        ColActionFields.AllFields = ClsFieldsSearch
        ColActionFields.AddCriteria()

        ColActionFields.BuildScreen(GrdSelection)
    End Sub

    ''' <summary>
    ''' WithEvents routes the collection's search, hide, save, save-as and delete events to the
    ''' Handles methods in this control.
    ''' </summary>
    Private WithEvents ColActionFields As New ClsFieldsSearchActionCollection

    ''' <summary>
    ''' Saves the current criteria under the name of the query selected in CmbQueries.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim ar As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.save(ar.Name, Me.NameSelection, ColActionFields)
    End Sub

    ''' <summary>
    ''' InputBox returns an empty string on Cancel, so nothing is saved. After a save the combo is
    ''' refilled so the new query is listed.
    ''' </summary>
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim queryName As String
        queryName = InputBox("Name for Query", "Save", "")
        If queryName <> "" Then
            ClsQueryManiputation.save(queryName, Me.NameSelection, ColActionFields)
            OpenQueries()
        End If

    End Sub

    ''' <summary>
    ''' Removes the selected query, clears the criteria panel, and refills the combo under the
    ''' IsLoadingQueries guard.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim ar As QueryItem = CmbQueries.SelectedItem

        ClsQueryManiputation.DeleteQuery(ar, Me.NameSelection)
        GrdSelection.Children.Clear()

        OpenQueries()
    End Sub

#End Region

#Region "UpDown"

    Private Sub BtnDown_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
        CommandDown()

    End Sub

    Private Sub BtnUp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click
        CommandUp()
    End Sub

    ''' <summary>
    ''' Swaps the Sequence values of the selected row and the row above it through a separate
    ''' ClsContacts instance, so the record held by Contacts is not changed. With a = 5 and b = 3,
    ''' the selected row gets 3 and the upper row gets 5. With equal values of 4, b becomes 3 first,
    ''' so the selected row gets 3 and the other keeps 4. The first row is left alone. Any
    ''' exception, such as when no row is selected, is caught and nothing moves.
    ''' </summary>
    Public Sub CommandUp()
        Try
            Dim rv As DataRowView = LstContacts.SelectedItem
            Dim rowindex As Integer = LstContacts.SelectedIndex
            Refresh.Refresh_Contacts = True

            For i As Integer = 0 To DvwContacts.Count - 1
                If DvwContacts.Item(i)("ContactID") = rv("ContactID") Then
                    If i <> 0 Then
                        Dim a, b As Long
                        Dim t1, t2 As Guid

                        a = DvwContacts.Item(i)("Sequence")
                        b = DvwContacts.Item(i - 1)("Sequence")

                        If a = b Then
                            b -= 1
                        End If

                        t1 = DvwContacts.Item(i)("ContactID")
                        t2 = DvwContacts.Item(i - 1)("ContactID")

                        Dim ClsTmpContacts As New ClsContacts
                        ClsTmpContacts.ConnectionStringDatabase = Contacts.ConnectionStringDatabase

                        ClsTmpContacts.Fetch(t1)
                        ClsTmpContacts.Sequence = b
                        ClsTmpContacts.Update()

                        ClsTmpContacts.Fetch(t2)
                        ClsTmpContacts.Sequence = a
                        ClsTmpContacts.Update()

                        Contacts.ResetList()
                        Contacts.DvwContacts.RowFilter = Filter
                        BindData()
                        SelectRow(rowindex - 1)


                        Exit For

                    End If
                End If

            Next
            statusButton()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Mirror of CommandUp using the row below. Equal sequences raise b by one, so the selected row
    ''' ends up strictly after its neighbour. The last row is left alone.
    ''' </summary>
    Public Sub CommandDown()
        Try
            Dim rv As DataRowView = LstContacts.SelectedItem
            Dim rowindex As Integer = LstContacts.SelectedIndex
            Refresh.Refresh_Contacts = True

            For i As Integer = 0 To DvwContacts.Count - 1
                If DvwContacts.Item(i)("ContactID") = rv("ContactID") Then
                    If i <> DvwContacts.Count - 1 Then
                        Dim a, b As Long
                        Dim t1, t2 As Guid

                        a = DvwContacts.Item(i)("Sequence")
                        b = DvwContacts.Item(i + 1)("Sequence")

                        If a = b Then
                            b += 1
                        End If

                        t1 = DvwContacts.Item(i)("ContactID")
                        t2 = DvwContacts.Item(i + 1)("ContactID")

                        Dim ClsTmpContacts As New ClsContacts
                        ClsTmpContacts.ConnectionStringDatabase = Contacts.ConnectionStringDatabase

                        ClsTmpContacts.Fetch(t1)
                        ClsTmpContacts.Sequence = b
                        ClsTmpContacts.Update()

                        ClsTmpContacts.Fetch(t2)
                        ClsTmpContacts.Sequence = a
                        ClsTmpContacts.Update()

                        Contacts.ResetList()
                        Contacts.DvwContacts.RowFilter = Filter
                        BindData()
                        SelectRow(rowindex + 1)

                        Exit For

                    End If
                End If
            Next
            statusButton()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only the opacity changes here; IsEnabled is left alone. Example with 5 rows: index 4 dims
    ''' Down, index 0 dims Up, and index 2 shows both at full opacity.
    ''' </summary>
    Public Sub statusButton()
        If LstContacts.SelectedIndex = LstContacts.Items.Count - 1 Then
            BtnDown.Opacity = 0.5
        Else
            BtnDown.Opacity = 1
        End If

        If LstContacts.SelectedIndex = 0 Then
            BtnUp.Opacity = 0.5
        Else
            BtnUp.Opacity = 1
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Collapses only the New button. Double-click and the row icons still reach UpdateRecord and
    ''' DeleteRecord.
    ''' </summary>
    Public Sub HideButton()
        BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub

End Class
