' A WPF user control that lists users from a ClsUsers object in the LstUsers list, bound to a
' DataView, and handles sorting, selection, adding, editing and deleting. The host creates the
' control, sets the connection string and calls initCtrl to load and bind the data. New, update
' and delete either open a modal ScrUsersDetail window, or, when Redirect is set, raise events so
' the host can handle them. After each change the list is reloaded, the Filter is applied again
' and a row is selected again. A criteria panel built through ColActionFields, together with the
' saved queries in CmbQueries, produces SQL that ClsUsers runs to replace the bound view.
#Region "using"
Imports system.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports system.Xml
Imports System.Xml.XPath
Imports CRM
Imports CommonLib
Imports APControls

Imports System.ComponentModel
#End Region

Public Class GridUsers
  Inherits System.Windows.Controls.UserControl

#Region " Windows Form Designer generated code "
  ''' <summary>
  ''' Loads the data, so it must run after ConnectionString is set. The parameterless constructor
  ''' leaves the connection string unset until the property is assigned. The ClsUsers object is
  ''' replaced on each call, and the first row is selected if any rows exist.
  ''' </summary>
  Public Sub initCtrl()
      Me.Users = New CRM.ClsUsers
      Me.Users.ConnectionStringDatabase = Me.ConnectionString
      Me.BindData()
      Me.SelectFirstRow()
  End Sub
     Private _ConnectionString As String
     Property ConnectionString() As String
                Get
                    Return Me._ConnectionString
                End Get
                Set(ByVal Value As String)
                    Me._ConnectionString = Value
                End Set
            End Property

  ''' <summary>
  ''' This overload loads the saved queries; call initCtrl to load the data.
  ''' </summary>
  Public Sub New(ByVal ConnectionString As String)
      MyBase.New()
      Me.InitializeComponent()
      Me._ConnectionString = ConnectionString
      Me.OpenQueries()
      Me.statusSearchButton()
  End Sub
#End Region
#Region " My Code "
  ''' <summary>
  ''' SelectionChanged passes the UserID of the selected row. The Click_ events are raised instead
  ''' of the built-in dialogs when Redirect is True.
  ''' </summary>
  Public Event SelectionChanged(ByVal UserID As System.Guid)
  Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
  Public Event Click_AddNew()
  Public Event Click_Delete(ByVal RvSelected As System.Data.DataRowView)
  Public Event Click_Update(ByVal RvSelected As System.Data.DataRowView)
  ''' <summary>
  ''' When True, New, Update and Delete only raise Click_AddNew, Click_Update or Click_Delete, and
  ''' the host does the work.
  ''' </summary>
  Public Redirect As Boolean
  Private _UniqueIdentifier As String = ""
  Public Property UniqueIdentifier() As String
    Get
      Return Me._UniqueIdentifier
    End Get
    Set(ByVal Value As String)
      Me._UniqueIdentifier = Value
    End Set
  End Property

  Public Event AddNew(ByVal UserID As System.Guid)
  ''' <summary>
  ''' Remembers the last sorted column and direction between header clicks, so that a second click
  ''' on the same column can reverse the order.
  ''' </summary>
  Private CurrentSortField As String
  Private CurrentSortDirection As String


  ''' <summary>
  ''' The header Tag holds the column name used in DataView.Sort. Clicking Logon once sorts "Logon
  ''' ASC", again gives "Logon DESC", and a third time gives "Logon ASC". Clicking any other column
  ''' starts with ASC.
  ''' </summary>
  Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
    Dim header As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)
    Dim sortBy As String = header.Tag


    Dim direction As String = ""
    If sortBy = Me.CurrentSortField And Me.CurrentSortDirection = "ASC" Then
      direction = "DESC"
    Else
      direction = "ASC"
    End If

    Me.CurrentSortDirection = direction
    Me.CurrentSortField = sortBy


    Me.DvwUsers.Sort = sortBy + " " + direction
  End Sub

  Private _IsRowSelected As Boolean
  ''' <summary>
  ''' The getter always recomputes the value from SelectedIndex, so a value given to the setter is
  ''' replaced on the next read.
  ''' </summary>
  Public Property IsRowSelected() As Boolean
    Get
      If Me.LstUsers.SelectedIndex = -1 Then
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
  ''' With no row selected, the getter returns the last value it read or was given, not the ID of a
  ''' current row.
  ''' </summary>
  Public Property SelectValue() As Guid
    Get
      Dim rvSelected As DataRowView = Me.LstUsers.SelectedItem
      If Not rvSelected Is Nothing Then
        _SelectValue = CType(rvSelected.Item("UserID"), Guid)
      End If
      Return _SelectValue
    End Get
    Set(ByVal Value As Guid)
      _SelectValue = Value

    End Set
  End Property
  ''' <summary>
  ''' Returns the selected index (-1 when nothing is selected). The setter ignores its value.
  ''' </summary>
  Public Property GetSelectedRows() As Object
    Get
      Return Me.LstUsers.SelectedIndex
    End Get
    Set(ByVal Value As Object)
    End Set
  End Property


  Public Function SelectFirstRow() As Boolean
    If Me.DvwUsers.Count > 0 Then
      Me.SelectRow(0)
      Return True
    End If
    Return False
  End Function
  ''' <summary>
  ''' Setting SelectedIndex raises LstUsers_SelectionChanged, and so the SelectionChanged event. The
  ''' row is then scrolled into view.
  ''' </summary>
  Public Sub SelectRow(ByVal Row As Integer)

    Me.LstUsers.SelectedIndex = Row
    Dim aSelected As DataRowView
    aSelected = Me.LstUsers.SelectedItem

    Me.LstUsers.ScrollIntoView(aSelected)
  End Sub

  ''' <summary>
  ''' The key under which this screen's saved queries are stored, opened and deleted.
  ''' </summary>
  Private NameSelection As Object = "Users Screen"

  Public Sub New()
    MyBase.New()
    Me.InitializeComponent()
    Me.OpenQueries()
    Me.statusSearchButton()
  End Sub
  ''' <summary>
  ''' Reads Editable from the selected query, so an item must be selected. This is why both
  ''' constructors fill CmbQueries through OpenQueries first.
  ''' </summary>
  Public Sub statusSearchButton()
    Dim q As QueryItem
    q = Me.CmbQueries.SelectedItem
    Me.ColActionFields.statusSearchButton(q.Editable)
  End Sub

  Private _DvwUsers As DataView
  ''' <summary>
  ''' Setting the view also makes it the list's DataContext, so every assignment rebinds LstUsers.
  ''' </summary>
  Public Property DvwUsers() As DataView
    Get
      Return Me._DvwUsers
    End Get
    Set(ByVal Value As DataView)
      Me._DvwUsers = Value
      Me.LstUsers.DataContext = Me._DvwUsers
    End Set
  End Property
  Private _Users As ClsUsers
  Public Property Users() As ClsUsers
    Get
      Return Me._Users
    End Get
    Set(ByVal Value As ClsUsers)
      Me._Users = Value

    End Set
  End Property
  Public Function BindData() As Boolean
    Me.DvwUsers = Me.Users.DvwUsers
  End Function
  ''' <summary>
  ''' Stores the filter in _Filter, so that every later reload (after add, update, delete or
  ''' choosing query index 0) applies it again.
  ''' </summary>
  Public Function BindDataFilter(ByVal Filter As String) As Boolean
    Me._Filter = Filter
    Me.Users.DvwUsers.RowFilter = Filter
    Me.DvwUsers = Me.Users.DvwUsers
  End Function
  ''' <summary>
  ''' The detail window is modal, and a Tag of "OK" means the record was saved. The list is then
  ''' reloaded, the filter applied again, and the last row in view order is selected before AddNew
  ''' reports the new UserID.
  ''' </summary>
  Public Sub AddNewRecord()
    Dim aScrUsersDetail As New ScrUsersDetail
    aScrUsersDetail.Users = Me.Users
    aScrUsersDetail.DefaulValues = Me.DefaulValues
    aScrUsersDetail.StatusAddNew()

    aScrUsersDetail.Owner = Window.GetWindow(Me)
    aScrUsersDetail.ShowDialog()



    If aScrUsersDetail.Tag = "OK" Then
      Me.Users.ResetList()
      Me.Users.DvwUsers.RowFilter = Me.Filter
      Me.BindData()
      Me.SelectRow(Me.Users.DvwUsers.Count - 1)
      RaiseEvent AddNew(aScrUsersDetail.UserID)

    End If
  End Sub


  Private Sub NewClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
    If Redirect Then
      RaiseEvent Click_AddNew()
    Else
      Me.AddNewRecord()
    End If
  End Sub
  ''' <summary>
  ''' Default field values handed to the detail window for new records.
  ''' </summary>
  Public DefaulValues As New Hashtable
  ''' <summary>
  ''' A linear scan over the current view order. If no row matches, the selection stays as it is.
  ''' </summary>
  Public Sub SelectRowByID(ByVal UserID As Guid)
    Dim i As Integer
    For i = 0 To DvwUsers.Count - 1
      If CType(Me.DvwUsers(i)("UserID"), Guid) = UserID Then
        Me.LstUsers.SelectedItem = (Me.DvwUsers(i))
        Exit For
      End If
    Next
  End Sub


  ''' <summary>
  ''' Each row's icon Image carries that row's UserID in its Tag. If no row is selected, or a
  ''' different one is, that row is selected, so that a following update or delete acts on the
  ''' clicked row. Any exception is caught and ignored, and the selection stays as it was.
  ''' </summary>
  Public Sub SelectRecordPicture(ByVal sender As Object)
    Try

      Dim img As Image
      Dim rvSelected As DataRowView
      img = CType(sender, Image)
      rvSelected = Me.LstUsers.SelectedItem
      If rvSelected Is Nothing Then
        Me.SelectRowByID(img.Tag)
        Exit Sub
      End If
      If ClsGuid.ToGuid(CType(rvSelected("UserID"), Guid)) <> ClsGuid.ToGuid(CType(img.Tag, Guid)) Then
        Me.SelectRowByID(img.Tag)
        Exit Sub
      End If

    Catch
    End Try
  End Sub

  ''' <summary>
  ''' The icon first selects its own row, because UpdateRecord and DeleteRecord act only on the
  ''' current selection.
  ''' </summary>
  Public Sub UpdateRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
    SelectRecordPicture(sender)
    Me.UpdateRecord()
  End Sub

  Public Sub DeleteRecordIcon(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

    SelectRecordPicture(sender)
    Me.DeleteRecord()
  End Sub

  Private _FilerValue As Integer
  Public Property FilterValue() As Integer
    Get
      Return Me._FilerValue
    End Get
    Set(ByVal Value As Integer)
      Me._FilerValue = Value
    End Set
  End Property
  Private _Filter As String
  Public Property Filter() As String
    Get
      Return Me._Filter
    End Get
    Set(ByVal Value As String)
      Me._Filter = Value
    End Set
  End Property
  ''' <summary>
  ''' In Redirect mode the selected row, which may be Nothing, goes to the host. Otherwise the row
  ''' index is captured before the dialog and selected again afterwards, whether or not the edit was
  ''' saved. After a reload with a changed sort, that index may point to a different user.
  ''' </summary>
  Public Sub UpdateRecord()
    If Redirect Then
      Dim rvSelected As DataRowView = Me.LstUsers.SelectedItem
      RaiseEvent Click_Update(rvSelected)
      Exit Sub
    End If

    If Not Me.IsRowSelected Then
      MsgBox("Select first a Row", MsgBoxStyle.Information)
      Exit Sub
    End If
    Dim RowNumber As Integer = Me.GetSelectedRows
    Dim Value As Guid = Me.SelectValue
    Dim aScrUsersDetail As New ScrUsersDetail
    aScrUsersDetail.Users = Me.Users
    aScrUsersDetail.StatusUpdate(Value)

    aScrUsersDetail.Owner = Window.GetWindow(Me)
    aScrUsersDetail.ShowDialog()
    If aScrUsersDetail.Tag = "OK" Then
      Me.Users.ResetList()
      Me.Users.DvwUsers.RowFilter = Me.Filter
      Me.BindData()

    End If
    Me.SelectRow(RowNumber)
  End Sub
  ''' <summary>
  ''' Fetch loads the selected user so that its Logon can appear in the confirmation prompt.
  ''' </summary>
  Public Sub DeleteRecord()
    If Redirect Then
      Dim rvSelected As DataRowView = Me.LstUsers.SelectedItem
      RaiseEvent Click_Delete(rvSelected)
      Exit Sub
    End If

    Dim ID As Guid = Me.SelectValue
    Me.Users.Fetch(ID)

    If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & Me.Users.Logon & "?", "Albatross Rss", Window.GetWindow(Me)) Then
      ' The index is captured before the delete so that a nearby row can be selected once the list
      ' is reloaded.
      Dim Row As Integer = Me.LstUsers.SelectedIndex
      ' If Delete reports failure, its ErrorMessage is shown and SaveAll is never called.
      If Not Me.Users.Delete Then
        MsgBox(Me.Users.ErrorMessage)
        Exit Sub
      End If
      Me.Users.SaveAll()
      Refresh.Refresh_Users = True

      Me.Users.ResetList()
      Me.Users.DvwUsers.RowFilter = Me.Filter
      Me.BindData()

      If Me.Users.DvwUsers.Count > 0 Then
        ' The previous row is chosen only when the old index is 2 or more. Deleting row 3 selects
        ' row 2, while deleting row 1 or row 0 selects row 0.
        If Row - 1 > 0 Then
          Me.SelectRow(Row - 1)
        Else
          Me.SelectRow(0)
        End If
      End If
    End If
  End Sub
#End Region

  ''' <summary>
  ''' When the selection is cleared, SelectValue gives the last cached ID, so listeners can receive
  ''' the previous user's ID.
  ''' </summary>
  Private Sub LstUsers_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstUsers.SelectionChanged
    Dim RowNumber As Integer = Me.GetSelectedRows
    Dim Value As Guid = Me.SelectValue
    RaiseEvent SelectionChanged(Value)

  End Sub

  ''' <summary>
  ''' Sizes the list to fit the host minus fixed margins. For 600 high and 800 wide, the list
  ''' becomes 540 by 765.
  ''' </summary>
  Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
    Me.LstUsers.Width = width - 35
    Me.LstUsers.Height = height - 60

  End Sub

  Private _IdealWidth As Integer
  ''' <summary>
  ''' Adds up the widths of all header objects. Each column header must be a GridViewColumnHeader
  ''' with a set width. The setter stores a field that the getter never reads.
  ''' </summary>
  Public Property IdealWidth() As Integer
    Get
      Dim grid As GridView = LstUsers.View
      Dim ideal As Integer
      For Each column As GridViewColumn In grid.Columns
        Dim header As GridViewColumnHeader = column.Header
        ideal += header.Width

      Next
      Return ideal
    End Get
    Set(ByVal Value As Integer)
      _IdealWidth = Value
    End Set
  End Property

  ''' <summary>
  ''' Adds a fixed width per column plus one extra to the header total. With 5 columns whose headers
  ''' sum to 400, the result is 400 + 6 × 13.89 ≈ 483 after conversion to Integer. Any result below
  ''' 300 becomes 350.
  ''' </summary>
  Public Function GetIdealWidth() As Integer
    Dim Grid As GridView = Me.LstUsers.View
    Dim ret As Integer = Me.IdealWidth + (Grid.Columns.Count + 1) * (500 / 36)
    If ret < 300 Then ret = 350
    Return ret
  End Function

  Private Sub LstUsers_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstUsers.MouseDoubleClick
    Me.UpdateRecord()

  End Sub
#Region "SearchCriteria"

  Private Sub GridUsers_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

  End Sub
  ''' <summary>
  ''' Runs when the criteria panel's search action is clicked.
  ''' </summary>
  Public Sub DoitSql() Handles ColActionFields.SearchClick
    Me.searchSQl()
  End Sub
  ''' <summary>
  ''' Replaces the bound view with the rows returned for the SQL that ColActionFields builds from
  ''' the current criteria.
  ''' </summary>
  Public Sub searchSQl()
    Try
      ' A failed search shows its error and leaves the current list in place.
      Me.DvwUsers = Me.Users.GetListUsers(Me.ColActionFields.SQL)
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Exclamation)
    End Try


  End Sub

  ''' <summary>
  ''' Rebuilds the empty criteria panel, then refreshes the search button state for the selected
  ''' query.
  ''' </summary>
  Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
    searchInit()
    Me.statusSearchButton()
  End Sub

  ''' <summary>
  ''' The flag suppresses CmbQueries_SelectionChanged while the combo is being refilled, so that
  ''' loading the list does not open or run a query.
  ''' </summary>
  Public Sub OpenQueries()
    IsLoadingQueries = True
    ClsQueryManiputation.OpenQueries(Me.CmbQueries, Me.NameSelection)
    IsLoadingQueries = False
  End Sub
  Dim IsLoadingQueries As Boolean
  ''' <summary>
  ''' Ignored before the control is loaded and while the queries are being refilled. Index 0 stands
  ''' for no query: the criteria panel is cleared and the full list is reloaded with the Filter.
  ''' </summary>
  Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
    If Not Me.IsLoaded Or Me.IsLoadingQueries Then Exit Sub

    Me.statusSearchButton()
    If Me.CmbQueries.SelectedIndex = 0 Then

      Me.GrdSelection.Children.Clear()
      Me.Users.ResetList()
      Me.Users.DvwUsers.RowFilter = Me.Filter
      Me.BindData()
      Exit Sub
    End If
    ' Builds the field definitions first, so that Open can fill the saved query's criteria into
    ' them before the search runs.
    Me.searchInit()

    Dim q As QueryItem
    q = Me.CmbQueries.SelectedItem

    ClsQueryManiputation.Open(q.Name, NameSelection, Me.ColActionFields)

    searchSQl()


  End Sub
  Private Sub SaveQuery() Handles ColActionFields.HideClick
    ' Setting index 0 raises CmbQueries_SelectionChanged, which reloads the unsearched list once
    ' the control is loaded.
    ' Already at index 0 no change event comes, so the list is reloaded here.
    If Me.CmbQueries.SelectedIndex = 0 Then
      Me.Users.ResetList()
      Me.Users.DvwUsers.RowFilter = Me.Filter
      Me.BindData()
    End If
    Me.CmbQueries.SelectedIndex = 0

    ' Removes the criteria controls that BuildScreen placed in GrdSelection.
    GrdSelection.Children.Clear()
  End Sub


  ''' <summary>
  ''' Both collections are cleared before the field list is rebuilt, so repeated calls do not pile
  ''' up criteria. Each Name is a column used in the generated SQL. The group field is qualified as
  ''' Users.UserGroupID and offers a combo of groups.
  ''' </summary>
  Public Sub SearchInit()
    Me.ColActionFields.AllFields.ClearAll()
    Me.ColActionFields.ClearAll()
    Dim fields As New CommonLib.ClsFieldsSearchCollection
    Dim field As CommonLib.ClsFieldsSearch

    field = New CommonLib.ClsFieldsSearch
    field.Name = "Logon" : field.Caption = "Logon" : field.TypeField = ETypeField.Text
    fields.Add(field)
    field = New CommonLib.ClsFieldsSearch
    field.Name = "Name" : field.Caption = "Name" : field.TypeField = ETypeField.Text
    fields.Add(field)
    field = New CommonLib.ClsFieldsSearch
    field.Name = "FirstName" : field.Caption = "Fiirst Name" : field.TypeField = ETypeField.Text
    fields.Add(field)
    field = New CommonLib.ClsFieldsSearch
    field.Name = "PassWord" : field.Caption = "PassWord" : field.TypeField = ETypeField.Text
    fields.Add(field)
    Dim List As New ArrayList
    Dim i As Integer
    Dim u As New ClsUserGroups
    For i = 0 To u.DvwUserGroups.Count - 1
      ' Groups with a null GroupName are skipped, and the ID is stored as text for the combo.
      If Not IsDBNull(u.DvwUserGroups(i)("GroupName")) Then
        Dim aclstext As New CommonLib.ClsTextID
        aclstext.text = u.DvwUserGroups(i)("GroupName")
        aclstext.ID = u.DvwUserGroups(i)("UserGroupID").ToString()
        List.Add(aclstext)
      End If
    Next
    field = New CommonLib.ClsFieldsSearch

    field.Name = "Users.UserGroupID" : field.Caption = "User Group" : field.TypeField = ETypeField.Combo : field.CmbValueList = List
    fields.Add(field)
    field = New CommonLib.ClsFieldsSearch
    field.Name = "Email" : field.Caption = "Email Home" : field.TypeField = ETypeField.Text
    fields.Add(field)
    field = New CommonLib.ClsFieldsSearch
    field.Name = "SecondEmail" : field.Caption = "Email Business" : field.TypeField = ETypeField.Text
    fields.Add(field)
    field = New CommonLib.ClsFieldsSearch
    field.Name = "Street" : field.Caption = "Street" : field.TypeField = ETypeField.Text
    fields.Add(field)
    field = New CommonLib.ClsFieldsSearch
    field.Name = "Zip" : field.Caption = "Zip" : field.TypeField = ETypeField.Text
    fields.Add(field)
    field = New CommonLib.ClsFieldsSearch
    field.Name = "City" : field.Caption = "City" : field.TypeField = ETypeField.Text
    fields.Add(field)
    field = New CommonLib.ClsFieldsSearch
    field.Name = "State" : field.Caption = "State" : field.TypeField = ETypeField.Text
    fields.Add(field)

    field = New CommonLib.ClsFieldsSearch
    field.Name = "Country" : field.Caption = "Country" : field.TypeField = ETypeField.Text
    fields.Add(field)
    field = New CommonLib.ClsFieldsSearch
    field.Name = "MobilePhone" : field.Caption = "Mobile Phone" : field.TypeField = ETypeField.Text
    fields.Add(field)

    field = New CommonLib.ClsFieldsSearch
    field.Name = "PhoneWork" : field.Caption = "Phone Work" : field.TypeField = ETypeField.Text
    fields.Add(field)
    field = New CommonLib.ClsFieldsSearch
    field.Name = "PhoneHome" : field.Caption = "Phone Home" : field.TypeField = ETypeField.Text
    fields.Add(field)
    field = New CommonLib.ClsFieldsSearch
    field.Name = "Fax" : field.Caption = "Fax" : field.TypeField = ETypeField.Text
    fields.Add(field)

    field = New CommonLib.ClsFieldsSearch
    field.Name = "Free1" : field.Caption = "Free1" : field.TypeField = ETypeField.Text
    fields.Add(field)
    field = New CommonLib.ClsFieldsSearch
    field.Name = "Free2" : field.Caption = "Free2" : field.TypeField = ETypeField.Text
    fields.Add(field)
    field = New CommonLib.ClsFieldsSearch
    field.Name = "Free3" : field.Caption = "Free3" : field.TypeField = ETypeField.Text
    fields.Add(field)
    field = New CommonLib.ClsFieldsSearch
    field.Name = "Free4" : field.Caption = "Free4" : field.TypeField = ETypeField.Text
    fields.Add(field)
    field = New CommonLib.ClsFieldsSearch
    field.Name = "Free5" : field.Caption = "Free5" : field.TypeField = ETypeField.Text
    fields.Add(field)

    field = New CommonLib.ClsFieldsSearch
    field.Name = "WebsiteProf" : field.Caption = "Website Work" : field.TypeField = ETypeField.Text
    fields.Add(field)

    field = New CommonLib.ClsFieldsSearch
    field.Name = "WebsiteHome" : field.Caption = "Website Home" : field.TypeField = ETypeField.Text
    fields.Add(field)

    field = New CommonLib.ClsFieldsSearch
    field.Name = "CompanyName" : field.Caption = "Company" : field.TypeField = ETypeField.Text
    fields.Add(field)
    field = New CommonLib.ClsFieldsSearch
    field.Name = "JobTitle" : field.Caption = "Job Title" : field.TypeField = ETypeField.Text
    fields.Add(field)

    field = New CommonLib.ClsFieldsSearch
    field.Name = "DefaultValue" : field.Caption = "Default User" : field.TypeField = ETypeField.CheckBox
    fields.Add(field)
    ' AllFields must be assigned before AddCriteria and BuildScreen, which draw the criteria
    ' controls into GrdSelection.
    Me.ColActionFields.AllFields = fields

    Me.ColActionFields.AddCriteria()
    Me.ColActionFields.BuildScreen(GrdSelection)

  End Sub
  ''' <summary>
  ''' Holds the criteria shared by search, save and open. WithEvents lets the Handles clauses in
  ''' this class receive its search, hide and query events.
  ''' </summary>
  WithEvents ColActionFields As New CommonLib.ClsFieldsSearchActionCollection
  ''' <summary>
  ''' Overwrites the selected query under its existing name with the current criteria.
  ''' </summary>
  Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
    Dim q As QueryItem
    q = Me.CmbQueries.SelectedItem
    ClsQueryManiputation.save(q.Name, Me.NameSelection, Me.ColActionFields)
  End Sub
  ''' <summary>
  ''' A blank answer, which includes Cancel, saves nothing. After a save the combo is refilled so
  ''' that the new query is listed.
  ''' </summary>
  Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
    Dim str As String = InputBox("Name for Query", "Save", "")
    If str <> "" Then
      ClsQueryManiputation.save(str, Me.NameSelection, Me.ColActionFields)
      Me.OpenQueries()
    End If
  End Sub
  ''' <summary>
  ''' Deletes the selected query, clears the criteria panel and refills the combo.
  ''' </summary>
  Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
    ClsQueryManiputation.DeleteQuery(Me.CmbQueries.SelectedItem, Me.NameSelection)
    Me.GrdSelection.Children.Clear()
    Me.OpenQueries()

  End Sub

#End Region
  ''' <summary>
  ''' Collapsed, so the New button also gives up its layout space.
  ''' </summary>
  Public Sub HideButton()
    Me.BtnNew.Visibility = Windows.Visibility.Collapsed

  End Sub

End Class
