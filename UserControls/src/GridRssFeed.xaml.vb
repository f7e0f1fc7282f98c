' A WPF user control that shows RSS feed records from a DataView in a ListView and lets the user
' add, edit, delete, reorder, search and export them. initCtrl creates the ClsRssFeed data object,
' and its DvwRssFeed becomes the list's DataContext through the DvwRssFeed property setter. After
' each change the code calls ResetList, reapplies Filter, calls BindData to sort by Sequence and
' rebind, then selects a row again. When Redirect is True, new, update and delete are raised as
' events for the host instead of opening ScrRssFeedDetail. Search criteria are built into
' ColActionFields, and saved queries are kept under NameSelection and picked from CmbQueries.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports Microsoft.Win32
Imports Crm
Imports Crm.ClsGuid
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Controls.Primitives
Imports System.Text.RegularExpressions
Imports RssToolbox
Imports RssToolbox.RssFeed
Imports CommonLib
Imports APControls
Imports CommonLib.ClsEnumeration


Partial Public Class GridRssFeed
    Inherits UserControl


#Region "Event"
    ''' <summary>
    ''' Raised from LstRssFeed_SelectionChanged with SelectValue, so it carries the last cached ID
    ''' when no row is selected.
    ''' </summary>
    Public Event SelectionChanged(ByVal RssFeedID As System.Guid)
    ''' <summary>
    ''' Both hyperlink handlers raise this with the hyperlink's Tag as url, empty name and
    ''' identifier, this control's UniqueIdentifier as Parent, and confirmation False.
    ''' </summary>
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    ''' <summary>
    ''' Raised by NewClick instead of AddNewRecord when Redirect is True.
    ''' </summary>
    Public Event Click_AddNew()
    ''' <summary>
    ''' Raised by DeleteRecord when Redirect is True; the row is the ListView's SelectedItem and is
    ''' Nothing when no row is selected.
    ''' </summary>
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    ''' <summary>
    ''' Raised by UpdateRecord when Redirect is True; no selection check is made first, so the row
    ''' can be Nothing.
    ''' </summary>
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    ''' <summary>
    ''' Raised only after the detail dialog closed with Tag "OK", carrying the ID the dialog reports
    ''' for the new record.
    ''' </summary>
    Public Event AddNew(ByVal RssFeedID As System.Guid)
    ''' <summary>
    ''' True hands new, update and delete to the host through the Click_ events; False makes the
    ''' control open ScrRssFeedDetail itself.
    ''' </summary>
    Public Redirect As Boolean
#End Region
#Region "Variables"
	''' <summary>
	''' Together with CurrentSortDirection, remembers the last header sort so that a second click on
	''' the same column reverses it.
	''' </summary>
	Dim CurrentSortField As String
	Dim CurrentSortDirection As String
	''' <summary>
	''' Handed to the detail dialog by AddNewRecord to prefill a new record; a GroupID is supplied
	''' there when this table has none.
	''' </summary>
	Public DefaulValues As New System.Collections.Hashtable
	''' <summary>
	''' Key under which the queries of this screen are loaded, saved and deleted through
	''' ClsQueryManiputation.
	''' </summary>
	Dim NameSelection As Object = "RssFeed Screen"

	''' <summary>
	''' Set while OpenQueries fills CmbQueries so CmbQueries_SelectionChanged ignores the selection
	''' changes caused by the fill.
	''' </summary>
	Dim IsLoadingQueries As Boolean
#End Region
#Region "Property"

	Private _ConnectionString As String
	Private _UniqueIdentifier As String = ""


	''' <summary>
	''' ConnectionString
	''' </summary>
	''' <value>Retrieves the property of Private member.</value>
	''' <returns>Return the current value of the property.</returns>
	''' <remarks>
	''' </remarks>
	Public Property [ConnectionString]() As String
		Get
			Return _ConnectionString
		End Get
		Set(ByVal value As String)
			_ConnectionString = value
		End Set
	End Property


	''' <summary>
	''' Must run after ConnectionString is set and before any member that touches RssFeed, because
	''' neither constructor creates RssFeed.
	''' </summary>
	Public Overloads Sub initCtrl()
		RssFeed = New Crm.ClsRssFeed
		RssFeed.ConnectionStringDatabase = ConnectionString
		BindData()
		SelectFirstRow()

	End Sub
#End Region
#Region "Property Specific"
	''' <summary>
	''' Rssfeed
	''' </summary>
	''' <param name="ConnectionString"></param>
	''' <remarks></remarks>
	Sub New(ByVal ConnectionString As String)


		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		_ConnectionString = ConnectionString
		' OpenQueries must come first: statusSearchButton reads CmbQueries.SelectedItem, which the
		' query fill provides.
		OpenQueries()
		statusSearchButton()
	End Sub

	''' <summary>
	''' UniqueIdentifier
	''' </summary>
	''' <value>Retrieves the property of Private member.</value>
	''' <returns>Return the current value of the property.</returns>
	''' <remarks>
	''' </remarks>
	Public Property UniqueIdentifier() As String
		Get
			Return _UniqueIdentifier
		End Get
		Set(ByVal value As String)
			_UniqueIdentifier = value
		End Set
	End Property

#End Region
#Region "Sort"
	''' <summary>
	''' Clicking the same column while it is ascending gives DESC, any other click gives ASC:
	''' clicking Name three times sorts "Name ASC", "Name DESC", "Name ASC".
	''' </summary>
	Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
		Dim header As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)
		Dim direction As String = ""
		Dim columnName As String = CType(header.Tag, String)


		If columnName = CurrentSortField And CurrentSortDirection = "ASC" Then
			direction = "DESC"
		Else
			direction = "ASC"
		End If
		CurrentSortDirection = direction
		CurrentSortField = columnName


		' The header's Tag must hold a column name the DataView can sort on. Up and Down are
		' disabled because the display no longer follows Sequence, which the swaps need; BindData
		' enables them again.
		DvwRssFeed.Sort = (columnName & " ") + direction
		BtnUp.IsEnabled = False
		BtnDown.IsEnabled = False
		BtnDown.Opacity = 0.5
		BtnUp.Opacity = 0.5

	End Sub

#End Region
#Region "Link"
	''' <summary>
	''' The hyperlink's Tag holds the address that is passed on to the host.
	''' </summary>
	Private Sub Link_Url(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
		Dim h As Hyperlink = CType(sender, Hyperlink)
		RaiseEvent NavigateClick(CType(h.Tag, String), "", "", UniqueIdentifier, False)
	End Sub
	Private Sub Link_Website(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
		Dim h As Hyperlink = CType(sender, Hyperlink)
		RaiseEvent NavigateClick(CType(h.Tag, String), "", "", UniqueIdentifier, False)
	End Sub

#End Region
#Region "Select"
	''' <summary>
	''' Returns True if the current Row is selected.
	''' </summary>
	''' <value>Retrieves the property of Private member.</value>
	''' <returns>Returns True if the current Row is selected.</returns>
	''' <remarks>
	''' </remarks>
	Private _IsRowSelected As Boolean
	''' <summary>
	''' The getter always recomputes from SelectedIndex, so a value given to the setter is replaced
	''' on the next read.
	''' </summary>
	Public Property IsRowSelected() As Boolean
		Get
			If Me.LstRssFeed.SelectedIndex = -1 Then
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
	''' Select a Row
	''' </summary>
	''' <value>Retrieves the property of Private member.</value>
	''' <returns>Returns the value of Selected Row.</returns>
	''' <remarks>
	''' </remarks>

	Public Property SelectValue() As Guid
		Get
			' Returns the RssFeedID of the selected row. With no selection it returns the cached
			' value, which is Guid.Empty until a row was read or a value was set.
			Dim r As DataRowView = CType(Me.LstRssFeed.SelectedItem, DataRowView)
			If Not r Is Nothing Then
				_SelectValue = CType(r.Item("RssFeedID"), Guid)
			End If
			Return _SelectValue
		End Get
		Set(ByVal value As Guid)
			_SelectValue = value
		End Set
	End Property

	''' <summary>
	''' Retrieves the Index of selected Row.
	''' </summary>
	''' <value>Retrieves the property of Private member.</value>
	''' <returns></returns>
	''' <remarks>
	''' </remarks>

	Public Property GetSelectedRows() As Object

		Get
			' Returns SelectedIndex boxed as Object, -1 when nothing is selected; callers cast it
			' to Integer. The setter does nothing.
			Return Me.LstRssFeed.SelectedIndex
		End Get
		Set(ByVal value As Object)
		End Set
	End Property


	''' <summary>
	''' Select the First Row
	''' </summary>
	''' <remarks></remarks>
	Public Function SelectFirstRow() As Boolean
		' Returns True only when the view has at least one row to select.
		If DvwRssFeed.Count > 0 Then
			SelectRow(0)
			Return True
		End If
		Return False
	End Function
	''' <summary>
	''' Select a Row
	''' </summary>
	''' <param name="Row"></param>
	''' <remarks></remarks>
	Public Sub SelectRow(ByVal Row As Integer)

		' Scrolling the selected row into view keeps it visible after a reload or a reorder.
		Me.LstRssFeed.SelectedIndex = Row
		Dim Select1 As DataRowView = CType(Me.LstRssFeed.SelectedItem, DataRowView)
		Me.LstRssFeed.ScrollIntoView(Select1)

	End Sub
#End Region
#Region "property"
	''' <summary>
	''' Constructor
	'''
	''' </summary>
	''' <remarks></remarks>
#Region "property"
	''' <summary>
	''' This constructor leaves ConnectionString unset, so ConnectionString must be assigned before
	''' initCtrl is called.
	''' </summary>
	Public Sub New()


		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		OpenQueries()
		statusSearchButton()

		' Sets the opacity of Up and Down for the list as it is before any data is bound.
		statusButton()
	End Sub

	''' <summary>
	''' Set Status of Button of Search
	''' </summary>
	''' <remarks></remarks>
	Sub statusSearchButton()
		' Needs a selected query in CmbQueries; its Editable flag decides how ColActionFields sets
		' the search buttons.
		Dim qry As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
		ColActionFields.statusSearchButton(qry.Editable)
	End Sub
	'Property
	Private _DvwRssFeed As DataView
	Public Property DvwRssFeed() As DataView
		Get
			Return _DvwRssFeed
		End Get
		Set(ByVal value As DataView)
			_DvwRssFeed = value
			' Rebinding the DataContext here refreshes the list, and every reload path goes
			' through this setter.
			Me.LstRssFeed.DataContext = _DvwRssFeed

		End Set
	End Property



	Private _RssFeed As Crm.ClsRssFeed

	Public Property RssFeed() As Crm.ClsRssFeed
		Get
			Return _RssFeed
		End Get
		Set(ByVal value As Crm.ClsRssFeed)
			_RssFeed = value

		End Set
	End Property

#End Region

#End Region

#Region "DataBind"

	''' <summary>
	''' Bind All Data to Controls
	''' </summary>
	''' <remarks></remarks>
	Public Function BindData() As Boolean
		' Sorting the underlying view by Sequence makes the display order the Sequence order,
		' which CommandUp and CommandDown rely on when they swap neighbours. Up and Down are
		' enabled again after a header sort disabled them.
		CurrentSortField = "Sequence"
		RssFeed.DvwRssFeed.Sort = "Sequence"
		DvwRssFeed = RssFeed.DvwRssFeed
		BtnUp.IsEnabled = True
		BtnDown.IsEnabled = True
		statusButton()

	End Function

	''' <summary>
	''' Bind Data with Filter
	''' </summary>
	''' <param name="Filter"></param>
	''' <remarks></remarks>
	Public Function BindDataFilter(ByVal Filter As String) As Boolean
		' Storing the filter in _Filter lets later reloads (ResetList followed by RowFilter =
		' Filter) apply it again.
		_Filter = Filter


		RssFeed.DvwRssFeed.RowFilter = Filter

		RssFeed.DvwRssFeed.Sort = "Sequence"

		DvwRssFeed = RssFeed.DvwRssFeed
		BtnUp.IsEnabled = True
		BtnDown.IsEnabled = True
		statusButton()

	End Function

#End Region
#Region "Command"
#Region "AddNew"
	''' <summary>
	''' if DefaultValues Defined is used to initialize new Record
	''' </summary>
	''' <remarks></remarks>
	Public Sub AddNewRecord()
		Dim fdetail As New ScrRssFeedDetail
		fdetail.RssFeed = RssFeed
		fdetail.DefaulValues = DefaulValues
		' When no GroupID was given, the default group ID from ClsGroups is used; removing the key
		' first means Hashtable.Add cannot fail on a duplicate key.
		If DefaulValues.ContainsKey("GroupID") = False Then
			Dim gr As New ClsGroups

			fdetail.DefaulValues.Remove("GroupID")
			fdetail.DefaulValues.Add("GroupID", gr.GetDefaultID)
		End If

		fdetail.StatusAddNew()


		fdetail.Owner = Window.GetWindow(Me)
		fdetail.ShowDialog()
		' The dialog's Tag is "OK" only after a save. The list is then reloaded and the last row
		' of the view is selected.
		If fdetail.Tag = "OK" Then
			RssFeed.ResetList()
			RssFeed.DvwRssFeed.RowFilter = Filter
			BindData()
			SelectRow(RssFeed.DvwRssFeed.Count - 1)

			RaiseEvent AddNew(fdetail.RssFeedID)
		End If
	End Sub

	''' <summary>
	''' Handles the New button; Redirect decides between raising Click_AddNew and adding the record
	''' here.
	''' </summary>
	Private Sub NewClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
		If Redirect Then
			RaiseEvent Click_AddNew()
		Else
			AddNewRecord()
		End If
	End Sub

#End Region
#Region "Update,Delete"
	''' <summary>
	''' Select the Row with ID 
	''' </summary>
	''' <param name="RssFeedID"></param>
	''' <remarks></remarks>
	Public Sub SelectRowByID(ByVal RssFeedID As System.Guid)
		' Linear scan of the current, possibly filtered view; if the ID is not found the selection
		' stays as it was.
		Dim i As Integer

		For i = 0 To DvwRssFeed.Count - 1
			If CType(DvwRssFeed.Item(i)("RssFeedID"), System.Guid) = RssFeedID Then
				Me.LstRssFeed.SelectedItem = DvwRssFeed.Item(i)
				Exit For
			End If
		Next


	End Sub

	''' <summary>
	''' Select The Row of the Picture Click
	''' </summary>
	''' <param name="sender"></param>
	''' <remarks></remarks>
	Public Sub SelectRecordPicture(ByVal sender As Object)
		' The icon's Tag holds its row's RssFeedID. Clicking the icon of a row that is not
		' selected selects that row first, so the update or delete that follows acts on it. Any
		' exception leaves the selection unchanged.
		Try
			Dim lbl As Image = CType(sender, Image)

			Dim r As DataRowView = CType(Me.LstRssFeed.SelectedItem, DataRowView)
			If r Is Nothing Then
				SelectRowByID(CType(lbl.Tag, System.Guid))
				Exit Sub
			End If

			If ClsGuid.ToGuid(CType(r("RssFeedID"), System.Guid)) <> ClsGuid.ToGuid(CType(lbl.Tag, System.Guid)) Then
				SelectRowByID(CType(lbl.Tag, System.Guid))

			End If
		Catch
		End Try
	End Sub

	''' <summary>
	''' Selects the row of the clicked edit icon, then edits it.
	''' </summary>
	Public Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

		SelectRecordPicture(sender)
		UpdateRecord()

	End Sub
	''' <summary>
	''' Selects the row of the clicked delete icon, then deletes it.
	''' </summary>
	Public Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

		SelectRecordPicture(sender)
		DeleteRecord()
	End Sub

	Private _FilerValue As Integer
	Public Property FilterValue() As Integer

		Get
			Return _FilerValue
		End Get
		Set(ByVal value As Integer)
			_FilerValue = value

		End Set
	End Property


	''' <summary>
	''' Row filter applied again after each ResetList; it stays Nothing until BindDataFilter or the
	''' Filter property sets it.
	''' </summary>
	Private _Filter As String

	''' <summary>
	''' Filter used in Last Data Load
	''' </summary>
	''' <value>Retrieves the property of Private member.</value>
	''' <returns>Returns the <see cref="Filter">filter</see></returns>
	''' <remarks>
	''' </remarks>

	Public Property Filter() As String

		Get
			Return _Filter
		End Get
		Set(ByVal value As String)
			_Filter = value

		End Set
	End Property
	''' <summary>
	''' Call the Detail To Update 
	''' </summary>
	''' <remarks></remarks>
	Public Sub UpdateRecord()
		If Redirect Then
			Dim r As DataRowView = CType(Me.LstRssFeed.SelectedItem, DataRowView)
			RaiseEvent Click_Update(r)
		Else
			' Without Redirect a selection is required, because SelectValue would otherwise return
			' a stale or empty ID.
			If IsRowSelected = False Then
				MsgBox("Select first a Row", MsgBoxStyle.Information)
				Exit Sub
			End If
			' The position is taken before the dialog so the same index is selected again after
			' the reload, and also when the dialog was cancelled.
			Dim index As Integer = CType(GetSelectedRows, Integer)

			Dim id As System.Guid = SelectValue
			Dim fdetail As New ScrRssFeedDetail

			fdetail.RssFeed = RssFeed
			fdetail.StatusUpdate(id)
			fdetail.Owner = Window.GetWindow(Me)
			fdetail.ShowDialog()

			If fdetail.Tag = "OK" Then
				RssFeed.ResetList()
				RssFeed.DvwRssFeed.RowFilter = Filter
				BindData()


			End If
			SelectRow(index)
		End If

	End Sub
	''' <summary>
	''' Delete The Current Record
	''' </summary>
	''' <remarks></remarks>
	Public Sub DeleteRecord()
		If Redirect Then
			Dim r As DataRowView = CType(Me.LstRssFeed.SelectedItem, DataRowView)
			RaiseEvent Click_Delete(r)
		Else
			Dim id As System.Guid = SelectValue

			' Fetch loads the record so its Name can appear in the confirmation text.
			RssFeed.Fetch(id)
			Dim ret As Boolean = clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " + RssFeed.Name + "?", "Albatross Rss", Window.GetWindow(Me))
			If ret Then
				Dim index As Integer = Me.LstRssFeed.SelectedIndex


				' If Delete fails, its error message is shown and the method leaves before saving
				' or reloading.
				If Not RssFeed.Delete() Then
					MsgBox(RssFeed.ErrorMessage)
					Exit Sub
				End If
				' SaveAll runs after Delete, and the Refresh flag is set before the list is
				' reloaded.
				RssFeed.SaveAll()
				Refresh.Refresh_RssFeed = True



				RssFeed.ResetList()
				RssFeed.DvwRssFeed.RowFilter = Filter
				BindData()


				' Selects the row above the deleted one only when index - 1 > 0. Deleting at index
				' 3 selects 2; deleting at 1 or 0 selects row 0.
				If RssFeed.DvwRssFeed.Count > 0 Then

					If index - 1 > 0 Then
						SelectRow(index - 1)
					Else
						SelectRow(0)
					End If
				End If
			End If
		End If

	End Sub

#End Region
#Region "selectionChange"
	Private Sub LstRssFeed_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstRssFeed.SelectionChanged
		' Button opacity is updated first, then the host is told the new ID.
		statusButton()
		Dim index As Integer = CType(GetSelectedRows, Integer)
		Dim id As System.Guid = SelectValue
		RaiseEvent SelectionChanged(id)


	End Sub

#End Region
#Region "size changed"


	''' <summary>
	''' Set Width Height of the ListView
	''' </summary>
	''' <param name="height"></param>
	''' <param name="width"></param>
	''' <remarks></remarks>
	Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)

		' Leaves a margin around the list: a 800 by 600 size gives a list 765 wide and 540 high.
		Me.LstRssFeed.Width = width - 35
		Me.LstRssFeed.Height = height - 60
	End Sub

	Private _IdealWidth As Integer
	''' <summary>
	''' Ideal Width for Listview
	''' </summary>
	''' <value>Retrieves the property of Private member.</value>
	''' <returns></returns>
	''' <remarks>
	''' </remarks>

	Public Property IdealWidth() As Integer

		Get
			' Adds up the Width of each column's header; every column's Header must be a
			' GridViewColumnHeader.
			Dim gv As System.Windows.Controls.GridView = CType(Me.LstRssFeed.View, GridView)
			Dim tWidth As Integer

			Dim column As GridViewColumn
			For Each column In gv.Columns
				Dim header As GridViewColumnHeader = CType(column.Header, GridViewColumnHeader)

				tWidth += header.Width
			Next
			Return tWidth
		End Get
		Set(ByVal value As Integer)
			_IdealWidth = value
		End Set
	End Property

	''' <summary>
	''' Recalculate the ideal width for the listview
	''' </summary>
	''' <returns>Return the Ideal Width</returns>
	''' <remarks></remarks>

	Public Function GetIdealWidth() As Integer

		Dim gv As System.Windows.Controls.GridView = CType(Me.LstRssFeed.View, GridView)
		' Adds about 13.9 per column plus one more: headers totalling 400 over 5 columns give 400
		' + 6 * 13.89 = 483. A result under 300 becomes 350.
		GetIdealWidth = CType(IdealWidth + ((gv.Columns.Count + 1) * 13.88888889), Integer)

		If GetIdealWidth < 300 Then
			GetIdealWidth = 350
		End If

	End Function

	''' <summary>
	''' Double-clicking a row opens it for editing, the same as the edit icon.
	''' </summary>
	Private Sub LstRssFeed_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstRssFeed.MouseDoubleClick
		UpdateRecord()

	End Sub

	Private Sub GridRssFeed_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
	End Sub

#End Region
#End Region

#Region "SQL"
	''' <summary>
	''' Runs the search when ColActionFields raises SearchClick.
	''' </summary>
	Sub DoitSql() Handles ColActionFields.SearchClick
		searchSQl()
	End Sub

	''' <summary>
	''' The search result replaces the view directly, without BindData, so it is not sorted by
	''' Sequence and Up and Down keep their current state.
	''' </summary>
	Sub searchSQl()
		Try
			' On failure the message is shown and the grid keeps its previous view.
			DvwRssFeed = RssFeed.GetListRssFeed(ColActionFields.SQL)
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Exclamation)
		End Try
	End Sub
#End Region
#Region "Selection"
	''' <summary>
	''' Builds an empty criteria screen and then updates the search button state.
	''' </summary>
	Private Sub BtnSearch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
		SearchInit()

		statusSearchButton()
	End Sub


#Region "Queries"
	Sub OpenQueries()
		IsLoadingQueries = True
		' Fills CmbQueries with the queries stored under NameSelection.
		ClsQueryManiputation.OpenQueries(Me.CmbQueries, NameSelection)


		IsLoadingQueries = False
	End Sub
	Private Sub CmbQueries_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged

		' Ignores changes raised before the control is loaded or while OpenQueries fills the
		' combo.
		If Not Me.IsLoaded Or IsLoadingQueries Then
			Exit Sub
		End If

		statusSearchButton()

		' Index 0 means no saved query: the criteria panel is cleared and the list is reloaded
		' with Filter. Any other index builds the criteria fields, loads the stored query into
		' them and runs it.
		If CmbQueries.SelectedIndex = 0 Then

			GrdSelection.Children.Clear()
			RssFeed.ResetList()
			RssFeed.DvwRssFeed.RowFilter = Filter
			BindData()

		Else
			SearchInit()
			Dim qry As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)

			ClsQueryManiputation.Open(qry.Name, NameSelection, ColActionFields)

			searchSQl()

		End If
	End Sub


	''' <summary>
	''' Call the List of Queries if the user press the Cancel Button on Queries Screen
	''' </summary>
	''' <remarks></remarks>
	Private Sub SaveQuery() Handles ColActionFields.HideClick
		' Setting index 0 raises CmbQueries_SelectionChanged, which clears the criteria and
		' reloads the list.
		' Already at index 0 no change event comes, so the list is reloaded here.
		If CmbQueries.SelectedIndex = 0 Then
			RssFeed.ResetList()
			RssFeed.DvwRssFeed.RowFilter = Filter
			BindData()
		End If
		' The criteria panel is cleared after the index change, so both paths end with an empty
		' panel.
		CmbQueries.SelectedIndex = 0
		GrdSelection.Children.Clear()
	End Sub
#End Region
#End Region
#Region "Criteria"
	''' <summary>
	'''Them Function will be called when a criteria to Build the control
	''' </summary>
	''' <remarks>Them Function will be called when a criteria to Build the control</remarks>
	Sub SearchInit()
		' Both the field list and the action collection are cleared so that fields from an earlier
		' search do not remain.
		ColActionFields.AllFields.ClearAll()
		ColActionFields.ClearAll()

		Dim col As New ClsFieldsSearchCollection

		Dim s As ClsFieldsSearch


		'	'aAditional ITEM
		s = New ClsFieldsSearch

		' Each Name is the column the criteria refer to; the group field is written as
		' "RssFeed.GroupID".
		s.Name = "Name"
		s.Caption = "Name"
		s.TypeField = CommonLib.ETypeField.TextField
		col.Add(s)
		'aAditional ITEM
		s = New ClsFieldsSearch

		s.Name = "Url"
		s.Caption = "Url"
		s.TypeField = CommonLib.ETypeField.TextField
		col.Add(s)
		'aAditional ITEM
		s = New ClsFieldsSearch

		s.Name = "Website"
		s.Caption = "Website"
		s.TypeField = CommonLib.ETypeField.TextField
		col.Add(s)

		'	'aAditional ITEM ComboBox

		Dim myArrayListValue As New ArrayList



		Dim classList As New ClsGroups
		Dim e1 As ClsTextID

		Dim j As Integer
		For j = 0 To classList.DvwGroups.Count - 1
			' Groups with a null GroupName are skipped. Each entry keeps the GroupID as a string
			' and the name as its text.
			If IsDBNull(classList.DvwGroups.Item(j)("GroupName")) = False Then
				e1 = New ClsTextID

				e1.text = CType(classList.DvwGroups.Item(j)("GroupName"), String)
				e1.ID = classList.DvwGroups.Item(j)("GroupID").ToString
				myArrayListValue.Add(e1)
			End If
		Next

		s = New ClsFieldsSearch
		s.Name = "RssFeed.GroupID"
		s.Caption = "Group"
		s.TypeField = CommonLib.ETypeField.ComboBox

		s.CmbValueList = myArrayListValue

		col.Add(s)
		'	'aAditional ITEM
		s = New ClsFieldsSearch

		s.Name = "NeverClose"
		s.Caption = "Never close automatically"
		s.TypeField = CommonLib.ETypeField.CheckBox
		col.Add(s)

		'aAditional ITEM
		s = New ClsFieldsSearch

		s.Name = "RefreshByOpen"
		s.Caption = "Refresh "
		s.TypeField = CommonLib.ETypeField.CheckBox
		col.Add(s)


		'aAditional ITEM
		s = New ClsFieldsSearch

		s.Name = "ImageBlock"
		s.Caption = "Image Block"
		s.TypeField = CommonLib.ETypeField.TextField
		col.Add(s)

		'	'aAditional ITEM
		s = New ClsFieldsSearch

		s.Name = "Hidden"
		s.Caption = "Hidden"
		s.TypeField = CommonLib.ETypeField.CheckBox
		col.Add(s)

		'	'aAditional ITEM
		s = New ClsFieldsSearch

		s.Name = "Encoding"
		s.Caption = "Encoding"
		s.TypeField = CommonLib.ETypeField.TextField
		col.Add(s)


		' The order matters: the fields are assigned, the criteria are added, then the controls
		' are built into GrdSelection.
		ColActionFields.AllFields = col
		ColActionFields.AddCriteria()
		ColActionFields.BuildScreen(GrdSelection)
	End Sub

	''' <summary>
	''' Declared WithEvents so its SearchClick, HideClick and View events reach the handlers in this
	''' control.
	''' </summary>
	Private WithEvents ColActionFields As New CommonLib.ClsFieldsSearchActionCollection

#Region "Queries"
	Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick

		' Save writes the current criteria back under the name of the selected query.
		Dim qry As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)

		ClsQueryManiputation.save(qry.Name, NameSelection, ColActionFields)
	End Sub
	Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
		' InputBox returns an empty string on Cancel, so nothing is saved then. The combo is
		' reloaded so the new query appears.
		Dim name As String = InputBox("Name for Query", "Save", "")
		If name <> "" Then

			ClsQueryManiputation.save(name, NameSelection, ColActionFields)
			OpenQueries()
		End If
	End Sub
	Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick

		' Deletes the selected query, clears the criteria panel and reloads the combo.
		Dim Qry As QueryItem = CType(CmbQueries.SelectedItem, QueryItem)
		ClsQueryManiputation.DeleteQuery(Qry, NameSelection)
		GrdSelection.Children.Clear()
		OpenQueries()
	End Sub

#End Region
#End Region

#Region "Up and Down"
#Region "UpDown"

	''' <summary>
	''' Moves the selected feed one place down.
	''' </summary>
	Private Sub BtnDown_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
		CommandDown()
	End Sub
	''' <summary>
	''' Moves the selected feed one place up.
	''' </summary>
	Private Sub BtnUp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click
		CommandUp()

	End Sub
#End Region
	''' <summary>
	''' Move the Item of the Grid One Position Up
	''' </summary>
	''' <remarks></remarks>

    Sub CommandUp()
        ' Swaps the Sequence values of the selected row and the row above. Selected 30 under 20
        ' gives selected 20 and above 30; if both are 20, the selected row gets 19 so the order
        ' still changes. The top row is skipped, and any exception, including when no row is
        ' selected, leaves the list unchanged.
        Try
            Dim r1 As DataRowView = CType(Me.LstRssFeed.SelectedItem, DataRowView)
            Dim selected As Integer = Me.LstRssFeed.SelectedIndex
            Refresh.Refresh_RssFeed = True
            Dim i As Integer
            For i = 0 To DvwRssFeed.Count - 1
                If DvwRssFeed.Item(i)("RssFeedID") = r1("RssFeedID") AndAlso i <> 0 Then


                    Dim l1 As Long = CType(DvwRssFeed.Item(i)("Sequence"), Long)
                    Dim l2 As Long = CType(DvwRssFeed.Item(i - 1)("Sequence"), Long)

                    If l1 = l2 Then
                        l2 -= 1
                    End If
                    Dim id As System.Guid = CType(DvwRssFeed.Item(i)("RssFeedID"), System.Guid)
                    Dim id2 As System.Guid = CType(DvwRssFeed.Item(i - 1)("RssFeedID"), System.Guid)
                    ' A separate ClsRssFeed instance does both updates; the bound RssFeed is
                    ' reloaded with ResetList afterwards.
                    Dim s As ClsRssFeed = New ClsRssFeed
                    s.Fetch(id)
                    s.Sequence = l2
                    s.Update()

                    s.Fetch(id2)
                    s.Sequence = l1
                    s.Update()

                    RssFeed.ResetList()
                    RssFeed.DvwRssFeed.RowFilter = Filter
                    BindData()
                    ' The moved row is now one index higher in the Sequence sort, so the selection
                    ' follows it.
                    SelectRow(selected - 1)
                    Exit For
                End If

            Next
            statusButton()

        Catch ex As Exception
        End Try
	End Sub

	''' <summary>
	''' Move the Item of the Grid One Position Down
	''' </summary>
	''' <remarks></remarks>
	Sub CommandDown()
		' The same steps as CommandUp towards the next row. Selected 20 above 30 gives 30 and 20;
		' with equal values the selected row gets one more. The last row is skipped.
		Try
             Dim r1 As DataRowView = CType(Me.LstRssFeed.SelectedItem, DataRowView)
             Dim selected As Integer = Me.LstRssFeed.SelectedIndex
             Refresh.Refresh_RssFeed = True
             Dim i As Integer
             For i = 0 To DvwRssFeed.Count - 1
                 If DvwRssFeed.Item(i)("RssFeedID") = r1("RssFeedID") AndAlso i <> DvwRssFeed.Count - 1 Then


                     Dim l1 As Long = CType(DvwRssFeed.Item(i)("Sequence"), Long)
                     Dim l2 As Long = CType(DvwRssFeed.Item(i + 1)("Sequence"), Long)

                     If l1 = l2 Then
                         l2 += 1
                     End If
                     Dim id As System.Guid = CType(DvwRssFeed.Item(i)("RssFeedID"), System.Guid)
                     Dim id2 As System.Guid = CType(DvwRssFeed.Item(i + 1)("RssFeedID"), System.Guid)
                     Dim s As ClsRssFeed = New ClsRssFeed
                     s.Fetch(id)
                     s.Sequence = l2
                     s.Update()

                     s.Fetch(id2)
                     s.Sequence = l1
                     s.Update()

                     RssFeed.ResetList()
                     RssFeed.DvwRssFeed.RowFilter = Filter
                     BindData()
                     ' The moved row is now one index lower, so the selection follows it.
                     SelectRow(selected + 1)
                    Exit For
                End If

            Next
            statusButton()

        Catch ex As Exception
		End Try
	End Sub

#End Region
#Region "statusButton"
	''' <summary>
	''' Set Status of Button base in properties
	''' </summary>
	''' <remarks></remarks>
	Sub statusButton()

		' Only opacity changes here, not IsEnabled. With an empty list SelectedIndex is -1, which
		' equals Count - 1, so Down is dimmed and Up is not.
		If Me.LstRssFeed.SelectedIndex = Me.LstRssFeed.Items.Count - 1 Then
			BtnDown.Opacity = 0.5
		Else
			BtnDown.Opacity = 1
		End If
		If Me.LstRssFeed.SelectedIndex = 0 Then
			BtnUp.Opacity = 0.5
		Else
			BtnUp.Opacity = 1
		End If


	End Sub
#End Region
#Region "Tool"
#Region "Export"
	Private Sub BtnExport_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExport.Click
		' Exports only the record given by SelectValue, so a row must be selected.
		If IsRowSelected = False Then
			MsgBox("Select first a Row", MsgBoxStyle.Information)
			Exit Sub
		End If

		Dim id As System.Guid = SelectValue
		Dim o As New Crm.ExportBuisiness
        o.ExportRssFeed(id, True)
    End Sub
#End Region
#Region "Export to DataBase"
    Private Sub BtnExportDatabase_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExportDatabase.Click


        If IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim list As New List(Of Guid)


        ' An empty connection string from SelectConnection skips the export.
        Dim sqlconnectionstring As String = Connection.SelectConnection


        If sqlconnectionstring <> "" Then


            Dim i As Integer
            Dim i1 As DataRowView

            ' Collects the IDs of all selected rows; the target is the chosen connection and the
            ' source is the connection built from Options.Database.
            For i = 0 To LstRssFeed.SelectedItems.Count - 1
                i1 = CType(LstRssFeed.SelectedItems(i), DataRowView)
                If i1 IsNot Nothing Then
                    list.Add(CType(i1("RssFeedID"), Guid))


                End If
            Next

            Dim o As New Crm.ExportBuisinessDataBase
            o.ExportRssFeed(list, ClsGlobal.ToConnectionstring(Options.Database), sqlconnectionstring)

        End If

    End Sub

#End Region
    Public Sub HideButton()
        ' Collapsing the New button hides it and frees its space in the layout.
        BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub
#End Region

End Class
