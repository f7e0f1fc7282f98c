' A WPF user control that lists window-program records in a DataView-bound list. It lets the user
' sort by column, move rows up or down by their Sequence value, and add, edit or delete records
' through a detail window. When Redirect is set, those actions are passed to the host through
' events instead. After every local change the same reload path runs: ResetList, then the stored
' Filter is set as RowFilter, then BindData rebinds the list in Sequence order. Searching goes
' through the shared ColActionFields panel and the saved-query combo box. initCtrl must run before
' any data action, because WindowsProgram stays Nothing until then.
Imports CommonLib
Imports Crm
Imports System.Data
Imports ControlLibrary
Imports System.Windows
Imports System.Windows.Controls

Public Class GridWindowsProgram

    ''' <summary>
    ''' Raised from LstWindowsProgram_SelectionChanged with the ID that SelectValue returns, which
    ''' is the last ID read when no row is selected.
    ''' </summary>
    Event SelectionChanged(ByVal WindowProgramID As Guid)
    Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Event Click_AddNew()
    ''' <summary>
    ''' This event and Click_Update are raised instead of the local dialogs when Redirect is True;
    ''' their argument is Nothing if no row is selected.
    ''' </summary>
    Event Click_Delete(ByVal RvSelected As DataRowView)
    Event Click_Update(ByVal RvSelected As DataRowView)
    ''' <summary>
    ''' When True, New, update and delete requests go to the host through Click_AddNew, Click_Update
    ''' and Click_Delete rather than opening ScrWindowsProgramDetail here.
    ''' </summary>
    Public Redirect As Boolean
    ''' <summary>
    ''' Raised only after a record is saved through the local detail window, carrying the ID the
    ''' window reports.
    ''' </summary>
    Event AddNew(ByVal WindowProgramID As Guid)
    ''' <summary>
    ''' The last header sort is remembered so that a second click on the same header flips ASC to
    ''' DESC. BindData resets the field to "Sequence" but leaves the direction as it was.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String
    ''' <summary>
    ''' Handed to the detail window when adding. If it lacks GroupID, the default group's ID is
    ''' added through the window's DefaulValues.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' The key under which ClsQueryManiputation loads, saves and deletes the stored queries of this
    ''' screen.
    ''' </summary>
    Private NameSelection As Object = "WindowsProgram Screen"
    ''' <summary>
    ''' True while the combo box is being refilled, so CmbQueries_SelectionChanged ignores the
    ''' selection changes that the refill causes.
    ''' </summary>
    Private IsLoadingQueries As Boolean
    ''' <summary>
    ''' The connection string must be set first; the parameterless constructor leaves it Nothing.
    ''' The new ClsWindowsProgram gets the string before BindData reads its view, and the first row
    ''' is then selected if there is one.
    ''' </summary>
    Public Sub initCtrl()
        WindowsProgram = New ClsWindowsProgram
        WindowsProgram.ConnectionStringDatabase = ConnectionString
        BindData()
        SelectFirstRow()
    End Sub
    Private _ConnectionString As String
    Property ConnectionString() As String
        'Property is used to put the ConnectionStringDatabase from the Grid down
        ' to the Class of the Grid in order to make the local database(s) work.
        Get
            Return _ConnectionString
        End Get
        Set(ByVal Value As String)
            _ConnectionString = Value
        End Set
    End Property
    ''' <summary>
    ''' Stores the connection string without loading any data, so initCtrl is still needed. Unlike
    ''' the parameterless constructor, this one does not call statusButton.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me._ConnectionString = ConnectionString
        OpenQueries()
        statusSearchButton()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private _UniqueIdentifier As String = ""
    Public Property UniqueIdentifier As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As String)
            _UniqueIdentifier = value
        End Set
    End Property
    ''' <summary>
    ''' The header's Tag holds the DataView column name. For example, a first click on "Name" sorts
    ''' "Name ASC", a second gives "Name DESC", and a third gives ASC again. Up and Down are
    ''' disabled and dimmed because they swap neighbouring rows by Sequence. BindData enables them
    ''' again.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(sender As Object, e As RoutedEventArgs)
        ' The Sender is GridViewColumnHeader
        ' use e.OriginalSource or e.Source to find the Column
        Dim column As GridViewColumnHeader
        column = e.OriginalSource

        ' Get the field to sort by from the Tag parameter
        Dim Sort As String
        Sort = column.Tag

        ' Determine the sort direction
        Dim direction As String = ""

        If Sort = CurrentSortField And CurrentSortDirection = "ASC" Then
            direction = "DESC"
        Else
            direction = "ASC"
        End If
        CurrentSortDirection = direction
        CurrentSortField = Sort

        ' Set the Sort.  The Column headers takes care of showing 
        ' the up and down arrows.        
        DvwWindowsProgram.Sort = Sort & " " & direction
        BtnUp.IsEnabled = False
        BtnDown.IsEnabled = False
        BtnDown.Opacity = 0.5
        BtnUp.Opacity = 0.5

    End Sub
    Private _IsRowSelected As Boolean
    ''' <summary>
    ''' The getter works out the value from SelectedIndex on every read, so a value given to the
    ''' setter lasts only until the next read.
    ''' </summary>
    Property IsRowSelected() As Boolean
        Get
            If LstWindowsProgram.SelectedIndex = -1 Then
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
    ''' Returns the selected row's WindowProgramID. With no selection it returns the last ID read or
    ''' set, or Guid.Empty if there was none.
    ''' </summary>
    Property SelectValue() As Guid
        'Property is used to return the ID from the Class of the Grid
        Get
            Dim Rv As DataRowView = LstWindowsProgram.SelectedItem
            If Not Rv Is Nothing Then
                _SelectValue = CType(Rv.Item("WindowProgramID"), Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal Value As Guid)
            _SelectValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the selected index, which is -1 when nothing is selected, rather than rows. The
    ''' setter discards its value.
    ''' </summary>
    Property GetSelectedRows() As Object
        ' Property is used to return a Row from the Grid
        Get
            Return LstWindowsProgram.SelectedIndex
        End Get
        Set(ByVal Value As Object)
        End Set
    End Property
    ''' <summary>
    ''' Returns False and selects nothing when the view is empty.
    ''' </summary>
    Function SelectFirstRow() As Boolean
        'Select the First Row from the Grid
        If DvwWindowsProgram.Count > 0 Then
            SelectRow(0)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Selects by position in the current sorted and filtered view, then scrolls that row into
    ''' sight.
    ''' </summary>
    Sub SelectRow(ByVal Row As Integer)
        'Procedure is used to Select a Row from the Grid
        LstWindowsProgram.SelectedIndex = Row

        Dim Rv As DataRowView
        Rv = LstWindowsProgram.SelectedItem
        LstWindowsProgram.ScrollIntoView(Rv)
    End Sub


    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        OpenQueries()
        statusSearchButton()
        statusButton()

    End Sub

    ''' <summary>
    ''' Reads CmbQueries.SelectedItem as a QueryItem and passes its Editable flag to the search
    ''' panel. Both constructors call OpenQueries first so that the combo box is filled before this
    ''' runs.
    ''' </summary>
    Sub statusSearchButton()
        ' set the search button status (color)
        Dim Quer As QueryItem = CmbQueries.SelectedItem
        ColActionFields.statusSearchButton(Quer.Editable)
    End Sub
    Private _DvwWindowsProgram As DataView
    ''' <summary>
    ''' The setter also sets the list's DataContext, so assigning a new view rebinds the list;
    ''' searchSQl relies on this.
    ''' </summary>
    Property DvwWindowsProgram() As DataView
        'Property is DataView of the Grid
        Get
            Return _DvwWindowsProgram
        End Get
        Set(ByVal Value As DataView)
            _DvwWindowsProgram = Value
            LstWindowsProgram.DataContext = _DvwWindowsProgram

        End Set
    End Property

    Private _WindowsProgram As ClsWindowsProgram
    Property WindowsProgram() As ClsWindowsProgram
        'Property that is used for to create the Grid
        Get
            Return _WindowsProgram
        End Get
        Set(ByVal Value As ClsWindowsProgram)
            _WindowsProgram = Value
        End Set
    End Property
    ''' <summary>
    ''' Sorts the class's view by Sequence, binds it, and turns Up and Down back on. Because
    ''' CurrentSortDirection is kept, after a "Name ASC" header sort followed by BindData, the next
    ''' click on the Sequence header matches both the field and ASC and sorts "Sequence DESC".
    ''' </summary>
    Function BindData() As Boolean
        ' Fill the Grid with Data
        CurrentSortField = "Sequence"
        WindowsProgram.DvwWindowsProgram.Sort = "Sequence"
        DvwWindowsProgram = WindowsProgram.DvwWindowsProgram
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True
    End Function
    ''' <summary>
    ''' Also stores the filter in _Filter, so the later reloads that set RowFilter = Filter keep it.
    ''' </summary>
    Function BindDataFilter(ByVal Filter As String) As Boolean
        ' Fill the Grid with Data
        _Filter = Filter
        WindowsProgram.DvwWindowsProgram.RowFilter = Filter
        WindowsProgram.DvwWindowsProgram.Sort = "Sequence"
        DvwWindowsProgram = WindowsProgram.DvwWindowsProgram
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True
    End Function

    ''' <summary>
    ''' Opens the detail window in add mode, owned by the window that hosts this control. After an
    ''' "OK" result the list is reloaded with the filter, the last row in Sequence order is
    ''' selected, and AddNew is raised with the window's WindowProgramID.
    ''' </summary>
    Sub AddNewRecord()
        Dim MyF As ScrWindowsProgramDetail
        MyF = New ScrWindowsProgramDetail
        MyF.WindowsProgram = WindowsProgram

        MyF.DefaulValues = DefaulValues

        ' Hashtable.Add throws on an existing key, so any GroupID in the window's table is removed
        ' before the default group's ID is added.
        If Not DefaulValues.ContainsKey("GroupID") Then
            Dim Group As New ClsGroups
            MyF.DefaulValues.Remove("GroupID")
            MyF.DefaulValues.Add("GroupID", Group.GetDefaultID)
        End If
        MyF.StatusAddNew()
        MyF.Owner = Window.GetWindow(Me)
        MyF.ShowDialog()
        ' The detail window signals a save through Tag = "OK"; any other value leaves the list as
        ' it was.
        If MyF.Tag = "OK" Then
            WindowsProgram.ResetList()
            WindowsProgram.DvwWindowsProgram.RowFilter = Filter

            BindData()
            SelectRow(WindowsProgram.DvwWindowsProgram.Count - 1)
            RaiseEvent AddNew(MyF.WindowProgramID)
        End If
    End Sub

    Private Sub NewClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnNew.Click
        'Click to create a New Record
        If Redirect = True Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If
    End Sub

    ''' <summary>
    ''' Scans the current view in its present order and stops at the first match. An unknown ID
    ''' leaves the selection unchanged, and nothing is scrolled.
    ''' </summary>
    Public Sub SelectRowByID(ByVal WindowProgramID As Guid)
        For i As Integer = 0 To DvwWindowsProgram.Count - 1
            Dim TmpID As Guid = CType(DvwWindowsProgram.Item(i)("WindowProgramID"), Guid)
            If TmpID = WindowProgramID Then
                LstWindowsProgram.SelectedItem = DvwWindowsProgram.Item(i)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Each row's icons carry that row's ID in their Tag. Clicking an icon does not necessarily
    ''' select its row, so the row is selected by ID when nothing is selected or a different row is.
    ''' Any exception is swallowed, and the caller then acts on whatever row is selected.
    ''' </summary>
    Sub SelectRecordPicture(ByVal sender As Object)
        'Procedure is used to hanle all Record Icon Clicks
        'Procdure selects the right row if the user clicked on the Icon but 
        'the Grid isn't in focus
        Try
            Dim Pic As Image = sender
            Dim rv As DataRowView = LstWindowsProgram.SelectedItem
            If rv Is Nothing Then
                SelectRowByID(CType(Pic.Tag, Guid))
            Else
                If Crm.ClsGuid.ToGuid(CType(rv("WindowProgramID"), Guid)) <> Crm.ClsGuid.ToGuid(CType(Pic.Tag, Guid)) Then
                    SelectRowByID(CType(Pic.Tag, Guid))
                End If
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Selecting the clicked icon's row must come first, because UpdateRecord works on the selected
    ''' row. DeleteRecordIcon below follows the same order.
    ''' </summary>
    Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        'Update record Icon Clicked
        SelectRecordPicture(sender)
        UpdateRecord()
    End Sub
    Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        'Delete record Icon Clicked
        SelectRecordPicture(sender)
        DeleteRecord()
    End Sub
    Private _FilerValue As Integer
    Property FilterValue As Integer
        Set(ByVal Value As Integer)
            _FilerValue = Value
        End Set
        Get
            Return _FilerValue
        End Get

    End Property
    Private _Filter As String
    ''' <summary>
    ''' This value is set again as RowFilter after every ResetList, so the filter survives adds,
    ''' edits, deletes, reorders and the "all records" query.
    ''' </summary>
    Property Filter As String
        'Filter on the DataView
        Set(ByVal value As String)
            _Filter = value
        End Set
        Get
            Return _Filter
        End Get
    End Property
    ''' <summary>
    ''' In the local path, the index and ID are captured before the dialog opens, and the list is
    ''' reloaded only after "OK".
    ''' </summary>
    Sub UpdateRecord()
        'Update record, if the Grid is used for a Window or to Update a UserControl Directly
        If Redirect = True Then
            Dim Rv As DataRowView = LstWindowsProgram.SelectedItem
            RaiseEvent Click_Update(Rv)
        Else
            If Not IsRowSelected Then
                MsgBox("Select first a Row", MsgBoxStyle.Information)
            Else
                Dim MyF As ScrWindowsProgramDetail
                Dim Selection As Integer = GetSelectedRows
                Dim Selection2 As Guid = SelectValue

                MyF = New ScrWindowsProgramDetail
                MyF.WindowsProgram = WindowsProgram

                MyF.StatusUpdate(Selection2)
                MyF.Owner = Window.GetWindow(Me)
                MyF.ShowDialog()

                If MyF.Tag = "OK" Then
                    WindowsProgram.ResetList()
                    WindowsProgram.DvwWindowsProgram.RowFilter = Filter
                    BindData()

                End If
                ' This runs on cancel as well, and it reselects by position, not by ID. Editing
                ' the row at index 4 leaves index 4 selected afterwards.
                SelectRow(Selection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The record is fetched first so that its Name can appear in the confirmation. On a successful
    ''' Delete, the changes are saved, the shared refresh flag is set and the list is reloaded;
    ''' otherwise the class's ErrorMessage is shown.
    ''' </summary>
    Sub DeleteRecord()
        'Delete record, if the Grid is used for a Window or to Delete a UserControl Directly
        If Redirect = True Then
            Dim Rv As DataRowView = LstWindowsProgram.SelectedItem
            RaiseEvent Click_Delete(Rv)
        Else

            Dim Selection As Guid = SelectValue
            WindowsProgram.Fetch(Selection)
            If APControls.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & WindowsProgram.Name & "?", "Albatross Rss", Window.GetWindow(Me)) Then
                Dim Index As Integer = LstWindowsProgram.SelectedIndex
                If WindowsProgram.Delete Then
                    WindowsProgram.SaveAll()
                    Refresh.Refresh_WindowsProgram = True
                    WindowsProgram.ResetList()
                    WindowsProgram.DvwWindowsProgram.RowFilter = Filter
                    BindData()

                    If WindowsProgram.DvwWindowsProgram.Count > 0 Then

                        ' A neighbour of the deleted row is selected. Deleting index 3 selects 2,
                        ' while deleting index 1 or 0 selects 0. Nothing is selected when the list
                        ' is now empty.
                        If Index - 1 > 0 Then
                            SelectRow(Index - 1)
                        Else
                            SelectRow(0)
                        End If
                    End If

                Else
                    MsgBox(WindowsProgram.ErrorMessage)
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the dimming of Up and Down before telling the host which record is now selected.
    ''' </summary>
    Private Sub LstWindowsProgram_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstWindowsProgram.SelectionChanged
        'Internal Event, used to say to user control which row is selected
        statusButton()
        Dim Selection As Integer = GetSelectedRows
        Dim Selection2 As Guid = SelectValue
        RaiseEvent SelectionChanged(Selection2)

    End Sub

    ''' <summary>
    ''' Leaves fixed margins around the list. A 400 by 300 call gives a list 365 wide and 240 high.
    ''' </summary>
    Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        'Set Heigt and width from the Grid
        LstWindowsProgram.Width = width - 35
        LstWindowsProgram.Height = height - 60

    End Sub
    Private _IdealWidth As Integer
    ''' <summary>
    ''' The getter adds up each column header's Width. The value given to the setter is stored but
    ''' never returned.
    ''' </summary>
    Property IdealWidth() As Integer
        'Get the Width from the Grid
        Get
            Dim column As GridViewColumn
            ' Get the width by adding the column header widths.
            Dim gv As GridView = LstWindowsProgram.View
            Dim Width As Integer
            For Each column In gv.Columns
                Dim ColumnHeader As GridViewColumnHeader = column.Header

                Width = Width + ColumnHeader.Width

            Next
            Return Width
        End Get
        Set(ByVal Value As Integer)
            _IdealWidth = Value
        End Set
    End Property
    ''' <summary>
    ''' Adds padding for each column plus one. For headers totalling 500 across 5 columns, 500 + 6 ×
    ''' 13.889 ≈ 583.3 is stored as 583. Any result below 300 becomes 350, while results from 300 to
    ''' 349 are kept.
    ''' </summary>
    Function GetIdealWidth() As Integer
        'Get the Width from the Grid
        ' Get the width by adding the column header widths.
        Dim gv As GridView = LstWindowsProgram.View
        ' You will have to adjust some value of padding up or down based on how you want the width of each column to constraint its content or header.
        Dim ColPadding As Double = 13.88888889

        Dim Width As Integer = Me.IdealWidth + (gv.Columns.Count + 1) * ColPadding

        If Width < 300 Then Width = 350

        Return Width
    End Function

    ''' <summary>
    ''' Double-clicking a row follows the same path as the update icon, including the Redirect
    ''' hand-off.
    ''' </summary>
    Private Sub LstWindowsProgram_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstWindowsProgram.MouseDoubleClick
        UpdateRecord()
    End Sub
    Private Sub GridWindowsProgram_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        'The Size from window changed

    End Sub
    ''' <summary>
    ''' Raised by the criteria panel when its search is run.
    ''' </summary>
    Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()

    End Sub

    ''' <summary>
    ''' Neither the stored Filter nor BindData's Sequence sort is set on the view that replaces the
    ''' list here, and Up and Down are left as they were.
    ''' </summary>
    Sub searchSQl()
        ' Search Sql when button button search is clicked
        Try
            ' Replaces the grid's view with the query result; if the query fails its error message
            ' is shown and the previous view stays.
            DvwWindowsProgram = WindowsProgram.GetListWindowsProgram(ColActionFields.SQL)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a fresh criteria panel and then refreshes the search button's state from the selected
    ''' query.
    ''' </summary>
    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click

        SearchInit()
        statusSearchButton()

    End Sub

    Sub OpenQueries()
        ' load stored queries in the combobox
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub

    ''' <summary>
    ''' Changes are ignored before the control is loaded, which covers the fill done in the
    ''' constructor, and during a refill. Index 0 stands for all records: the criteria panel is
    ''' cleared and the filtered full list is reloaded. Any other index rebuilds the fields, loads
    ''' that query's saved criteria into ColActionFields and runs the search.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        'Selected Query changed

        If IsLoaded = False Or IsLoadingQueries Then
            Exit Sub
        End If
        statusSearchButton()
        If CmbQueries.SelectedIndex = 0 Then
            'All records Selected
            GrdSelection.Children.Clear()
            WindowsProgram.ResetList()
            WindowsProgram.DvwWindowsProgram.RowFilter = Filter
            BindData()
        Else

            'One Query selected 
            SearchInit()
            Dim Quer As QueryItem = CmbQueries.SelectedItem

            ClsQueryManiputation.Open(Quer.Name, NameSelection, ColActionFields)
            searchSQl()

        End If
    End Sub
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        'Hide the Underhood screen
        ' Already at index 0 no change event comes, so the list is reloaded here.
        If CmbQueries.SelectedIndex = 0 Then
            WindowsProgram.ResetList()
            WindowsProgram.DvwWindowsProgram.RowFilter = Filter
            BindData()
        End If
        ' When another query was selected, this assignment raises CmbQueries_SelectionChanged,
        ' whose index-0 branch clears the panel and reloads the list.
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()
    End Sub
    ''' <summary>
    ''' ColActionFields is shared, so both its AllFields and its own criteria are cleared before a
    ''' new field list is built. The fields are added in a fixed order, and AllFields must be
    ''' assigned before AddCriteria and BuildScreen draw the panel into GrdSelection.
    ''' </summary>
    Sub SearchInit()
        'Selection Critaria
        ' Make clear the object because it is a share object
        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()
        ' Build a new AllFields object
        Dim LCF As New ClsFieldsSearchCollection
        Dim CF As ClsFieldsSearch

        CF = New ClsFieldsSearch
        CF.Name = "Name"
        CF.Caption = "Name"
        CF.TypeField = ETypeField.String
        LCF.Add(CF)
        CF = New ClsFieldsSearch
        CF.Name = "FileName"
        CF.Caption = "FileName"
        CF.TypeField = ETypeField.String
        LCF.Add(CF)
        CF = New ClsFieldsSearch
        CF.Name = "StartUpMap"
        CF.Caption = "Map Startup"
        CF.TypeField = ETypeField.String
        LCF.Add(CF)
        CF = New ClsFieldsSearch
        CF.Name = "Arguments"
        CF.Caption = "Arguments"
        CF.TypeField = ETypeField.String
        LCF.Add(CF)
        CF = New ClsFieldsSearch
        CF.Name = "Action"
        CF.Caption = "Action"
        CF.TypeField = ETypeField.String
        LCF.Add(CF)
        CF = New ClsFieldsSearch
        CF.Name = "InstallationFile"
        CF.Caption = "Instal file or Site"
        CF.TypeField = ETypeField.String
        LCF.Add(CF)
        CF = New ClsFieldsSearch
        CF.Name = "InstallationKey"
        CF.Caption = "Installation Key"
        CF.TypeField = ETypeField.String
        LCF.Add(CF)
        Dim al As New ArrayList
        Dim Data As New ClsGroups
        Dim vText As ClsTextID
        ' The Group field offers one entry per group with a non-null GroupName, pairing the name
        ' with the GroupID as a string. Groups without a name are left out of the choices.
        For Count As Integer = 0 To Data.DvwGroups.Count - 1
            If Not IsDBNull(Data.DvwGroups(Count)("GroupName")) Then
                vText = New ClsTextID

                vText.text = Data.DvwGroups(Count)("GroupName")

                vText.ID = Data.DvwGroups(Count)("GroupID").ToString
                al.Add(vText)
            End If
        Next
        CF = New ClsFieldsSearch
        CF.Name = "WindowsProgram.GroupID"
        CF.Caption = "Group"
        CF.TypeField = ETypeField.CategoryText
        CF.CmbValueList = al

        LCF.Add(CF)
        CF = New ClsFieldsSearch
        CF.Name = "ImageBlock"
        CF.Caption = "Image Block"
        CF.TypeField = ETypeField.String
        LCF.Add(CF)
        CF = New ClsFieldsSearch
        CF.Name = "Hidden"
        CF.Caption = "Hidden"
        CF.TypeField = ETypeField.Bool
        LCF.Add(CF)

        ColActionFields.AllFields = LCF
        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(GrdSelection)
    End Sub

    ''' <summary>
    ''' The search panel whose events (search, hide, save, save as, delete) are handled by the
    ''' methods in this control.
    ''' </summary>
    Private WithEvents ColActionFields As New ClsFieldsSearchActionCollection
    ''' <summary>
    ''' Saves the current criteria under the name of the selected query.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim Quer As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.save(Quer.Name, NameSelection, ColActionFields)
    End Sub
    ''' <summary>
    ''' Nothing is saved when the input box returns an empty name. Otherwise the combo box is
    ''' reloaded so that the new name appears, and IsLoadingQueries keeps that reload from running a
    ''' search.
    ''' </summary>
    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim Query As String
        Query = InputBox("Name for Query", "Save")
        If Query <> "" Then

            ClsQueryManiputation.save(Query, NameSelection, ColActionFields)
            OpenQueries()
        End If
    End Sub
    ''' <summary>
    ''' After deleting the stored query, the criteria panel is cleared and the combo box is
    ''' refilled.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick

        Dim Quer As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.DeleteQuery(Quer, NameSelection)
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
    ''' Finds the selected row in the view by ID and swaps its Sequence with the row above. If both
    ''' hold 5, the moved row gets 4 and the row above gets 5, so the order still changes. The list
    ''' is then reloaded and the row one position up is selected. On the first row nothing moves.
    ''' The refresh flag is set before the loop either way, and any exception, such as having no
    ''' selection, is swallowed.
    ''' </summary>
    Sub CommandUp()
        ' Command from button up is clicked
        Try
            Dim Rv As DataRowView = LstWindowsProgram.SelectedItem
            Dim Index As Integer = LstWindowsProgram.SelectedIndex

            Dim firstid, secondid As Guid
            Dim item As ClsWindowsProgram
            Dim firstSeq, SecondSeq As Long
            Refresh.Refresh_WindowsProgram = True
            For intcount As Integer = 0 To DvwWindowsProgram.Count - 1
                If DvwWindowsProgram.Item(intcount)("WindowProgramID") = Rv("WindowProgramID") Then
                    If intcount <> 0 Then
                        firstSeq = DvwWindowsProgram.Item(intcount)("Sequence")
                        SecondSeq = DvwWindowsProgram.Item(CInt(intcount) - 1)("Sequence")
                        If firstSeq = SecondSeq Then
                            SecondSeq = SecondSeq - 1
                        End If
                        firstid = DvwWindowsProgram.Item(intcount)("WindowProgramID")

                        secondid = DvwWindowsProgram.Item(intcount - 1)("WindowProgramID")
                        item = New ClsWindowsProgram
                        item.Fetch(firstid)
                        item.Sequence = SecondSeq
                        item.Update()
                        item.Fetch(secondid)
                        item.Sequence = firstSeq
                        item.Update()
                        WindowsProgram.ResetList()
                        WindowsProgram.DvwWindowsProgram.RowFilter = Filter
                        BindData()
                        SelectRow(Index - 1)
                        Exit For

                    End If
                End If


            Next

            statusButton()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Mirrors CommandUp, swapping with the row below. If both Sequence values are 7, the moved row
    ''' gets 8 and the row below gets 7. On the last row nothing moves.
    ''' </summary>
    Sub CommandDown()
        ' command from button down is clicked
        Try
            Dim Rv As DataRowView = LstWindowsProgram.SelectedItem
            Dim Index As Integer = LstWindowsProgram.SelectedIndex

            Dim firstid, secondid As Guid
            Dim Item As ClsWindowsProgram
            Dim firstSeq, SecondSeq As Long
            Refresh.Refresh_WindowsProgram = True
            For intcount As Integer = 0 To DvwWindowsProgram.Count - 1
                If DvwWindowsProgram.Item(intcount)("WindowProgramID") = Rv("WindowProgramID") Then
                    If intcount <> DvwWindowsProgram.Count - 1 Then
                        firstSeq = DvwWindowsProgram.Item(intcount)("Sequence")
                        SecondSeq = DvwWindowsProgram.Item(CInt(intcount) + 1)("Sequence")
                        If firstSeq = SecondSeq Then
                            SecondSeq = SecondSeq + 1
                        End If
                        firstid = DvwWindowsProgram.Item(intcount)("WindowProgramID")

                        secondid = DvwWindowsProgram.Item(intcount + 1)("WindowProgramID")
                        Item = New ClsWindowsProgram
                        Item.Fetch(firstid)
                        Item.Sequence = SecondSeq
                        Item.Update()
                        Item.Fetch(secondid)
                        Item.Sequence = firstSeq
                        Item.Update()
                        WindowsProgram.ResetList()
                        WindowsProgram.DvwWindowsProgram.RowFilter = Filter
                        BindData()
                        SelectRow(Index + 1)
                        Exit For

                    End If
                End If


            Next

            statusButton()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Changes only the opacity, not IsEnabled. With 5 items, index 4 dims Down and index 0 dims
    ''' Up. With an empty list, both SelectedIndex and Count - 1 are -1, so Down is dimmed while Up
    ''' stays at full opacity.
    ''' </summary>
    Sub statusButton()
        ' Set the Status from the button up and down
        If LstWindowsProgram.SelectedIndex = LstWindowsProgram.Items.Count - 1 Then
            BtnDown.Opacity = 0.5
        Else
            BtnDown.Opacity = 1
        End If

        If LstWindowsProgram.SelectedIndex = 0 Then
            BtnUp.Opacity = 0.5
        Else
            BtnUp.Opacity = 1
        End If
    End Sub

    ''' <summary>
    ''' Exports only the single record that SelectValue returns, even if several rows are selected.
    ''' </summary>
    Private Sub BtnExport_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExport.Click
        ' export the Window and make a zip file
        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
        Else
            Dim Selection As Guid = SelectValue
            Dim Expo As New ExportBuisiness
            Expo.ExportWindowsProgram(Selection, True)
        End If
    End Sub

    ''' <summary>
    ''' Unlike BtnExport, this collects the IDs of every selected row. It exports them only when
    ''' Connection.SelectConnection returns a non-empty target, passing the connection string built
    ''' from options.Database as the source.
    ''' </summary>
    Private Sub BtnExportDatabase_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExportDatabase.Click
        If Not IsRowSelected Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        ' export the database file
        Dim s As String

        Dim Windows As New List(Of Guid)

        s = Connection.SelectConnection()
        If s <> "" Then
            'seller database

            For Count As Integer = 0 To LstWindowsProgram.SelectedItems.Count - 1
                Dim Rv As DataRowView = LstWindowsProgram.SelectedItems(Count)
                If Not Rv Is Nothing Then
                    Windows.Add(Rv("WindowProgramID"))
                End If
            Next
            Dim Expo As New ExportBuisinessDataBase
            Expo.ExportWindowsProgram(Windows, ClsGlobal.ToConnectionstring(options.Database), s)
        End If
    End Sub

    ''' <summary>
    ''' Only the New button is collapsed; editing, deleting and reordering stay available.
    ''' </summary>
    Public Sub HideButton()
        BtnNew.Visibility = Visibility.Collapsed
    End Sub
End Class
