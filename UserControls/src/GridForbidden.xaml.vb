' A WPF user control that lists forbidden entries from a ClsForbidden object in a ListView, opens
' a ScrForbiddenDetail dialog to add or edit them, and deletes them after a yes/no prompt.
' initCtrl must run after ConnectionString is set: it creates the ClsForbidden, binds its DataView
' and selects the first row. After each confirmed add, edit or delete, the list is reset, the
' stored Filter is reapplied as RowFilter, BindData rebinds, and a row is reselected. When
' Redirect is True, new, update and delete only raise the Click_* events, and update and delete
' pass the selected row, so the host does the work.
Imports System.Data.SqlClient
Imports System.Speech
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Controls.GridViewColumnHeader
Imports Crm

Partial Public Class GridForbidden
    Inherits System.Windows.Controls.UserControl

    Public Event SelectionChanged(ByVal ForBiddenID As Guid)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)

    ''' <summary>
    ''' When True, NewClick, UpdateRecord and DeleteRecord raise Click_AddNew, Click_Update or
    ''' Click_Delete instead of opening dialogs or deleting.
    ''' </summary>
    Public Redirect As Boolean
    Public Event AddNew(ByVal ForBiddenID As Guid)
    Private CurrentSortField As String
    Private CurrentSortDirection As String
    ''' <summary>
    ''' Handed to the detail window only when adding a record.
    ''' </summary>
    Public DefaulValues As Hashtable = New Hashtable
    Dim NameSelection As Object = "Forbidden Screen"
    Dim IsLoadingQueries As Boolean

    Dim _ConnectionString As String
    Dim _UniqueIdentifier As String = ""

    Public Sub initCtrl()
        ' Any previous ClsForbidden is replaced. The connection string must already be set, either
        ' through the constructor or the property.
        Forbidden = New ClsForbidden
        Forbidden.ConnectionStringDatabase = ConnectionString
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
    ''' Stores the connection string but creates no ClsForbidden, so initCtrl is still needed before
    ''' the grid shows data.
    ''' </summary>
    Sub New(ByVal ConnectionString As String)
        InitializeComponent()
        _ConnectionString = ConnectionString
    End Sub
    Public Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As String)
            _UniqueIdentifier = value
        End Set
    End Property
    ''' <summary>
    ''' Only the WebSite header (Tag Url) is wired to this handler. Clicking the sorted column
    ''' while ascending switches it to descending; any other click sorts ascending. WebSite goes
    ''' ASC, DESC, ASC on repeated clicks.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim headerClicked As GridViewColumnHeader = CType(e.OriginalSource, GridViewColumnHeader)
        Dim direction As String = ""
        Dim currentSortfield1 As String
        currentSortfield1 = CType(headerClicked.Tag, String)
        If (currentSortfield1 = Me.CurrentSortField) And _
        (Me.CurrentSortDirection = "ASC") Then
            direction = "DESC"
        Else
            direction = "ASC"
        End If
        Me.CurrentSortDirection = direction
        Me.CurrentSortField = currentSortfield1

        ' The sort string has the form "Url DESC" and is applied to the current view, which
        ' reorders the bound list.
        Me.DvwForbidden.Sort = currentSortfield1 & " " & direction
    End Sub
    Private _IsRowSelected As Boolean
    Public Property IsRowSelected() As Boolean
        Get
            ' The getter recomputes from SelectedIndex on every read, so a value stored by the
            ' setter is overwritten the next time it is read.
            If Me.LstForbidden.SelectedIndex = -1 Then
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
    Public Property SelectValue() As Guid
        Get
            Dim ItemSelected As DataRowView = CType(Me.LstForbidden.SelectedItem, DataRowView)
            ' With no selection the getter returns whatever was last read or set, not an empty
            ' Guid.
            If Not ItemSelected Is Nothing Then
                _SelectValue = CType(ItemSelected.Item("ForBiddenID"), Guid)
            End If
            Return _SelectValue
        End Get
        Set(ByVal value As Guid)
            _SelectValue = value
        End Set
    End Property
    Public Property GetSelectedRows() As Object
        Get
            ' This is the index of the selected row, boxed as Object, and -1 when nothing is
            ' selected. The setter ignores its value.
            Return Me.LstForbidden.SelectedIndex
        End Get
        Set(ByVal value As Object)
        End Set
    End Property

    Public Function SelectFirstRow() As Boolean
        ' On an empty view it returns False and leaves the selection untouched.
        If Me.DvwForbidden.Count > 0 Then
            Me.SelectRow(0)
            Return True
        Else
            Return False
        End If
    End Function
    Public Sub SelectRow(ByVal Row As Integer)
        ' Setting the index fires LstForbidden_SelectionChanged, which raises SelectionChanged
        ' with the row's ID.
        Me.LstForbidden.SelectedIndex = Row
        Dim sItem As System.Data.DataRowView
        sItem = CType(Me.LstForbidden.SelectedItem, System.Data.DataRowView)
        Me.LstForbidden.ScrollIntoView(sItem)
    End Sub
    Public Sub New()
        InitializeComponent()
    End Sub

    Dim _DvwForbidden As DataView
    Public Property DvwForbidden() As Global.System.Data.DataView
        Get
            Return _DvwForbidden
        End Get
        Set(ByVal value As Global.System.Data.DataView)
            _DvwForbidden = value
            ' The view also becomes the list's DataContext, so the list's bindings resolve against
            ' it.
            Me.LstForbidden.DataContext = _DvwForbidden
        End Set
    End Property


    Dim _Forbidden As ClsForbidden
    Public Property Forbidden() As ClsForbidden
        Get
            Return _Forbidden
        End Get
        Set(ByVal value As ClsForbidden)
            _Forbidden = value
        End Set
    End Property

    Public Function BindData() As Boolean
        ' Requires Forbidden to be set, as initCtrl does. Otherwise this throws.
        Me.DvwForbidden = Forbidden.DvwForbidden
    End Function
    Dim _FilerValue As Integer
    Dim _Filter As String
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        ' The filter is kept in _Filter so that later rebinds after add, edit or delete reapply
        ' it. It uses DataView RowFilter syntax, such as "Name LIKE 'a%'".
        _Filter = Filter
        Forbidden.DvwForbidden.RowFilter = Filter
        Me.DvwForbidden = Forbidden.DvwForbidden
    End Function
    Public Sub AddNewRecord()
        Dim NewWindow As New ScrForbiddenDetail
        NewWindow.Forbidden = Forbidden
        NewWindow.DefaulValues = DefaulValues
        NewWindow.StatusAddNew()
        NewWindow.Owner = Window.GetWindow(Me)
        NewWindow.ShowDialog()
        ' The dialog sets Tag to "OK" on confirmation. The list is only reloaded in that case.
        If NewWindow.Tag = "OK" Then
            Forbidden.ResetList()
            Forbidden.DvwForbidden.RowFilter = Filter
            Me.BindData()
            ' Selects the last row of the rebound view and then reports the new ID returned by the
            ' dialog.
            Me.SelectRow(Forbidden.DvwForbidden.Count - 1)
            RaiseEvent AddNew(NewWindow.ForBiddenID)
        End If
    End Sub

    Private Sub NewClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Redirect Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If
    End Sub
    Public Sub SelectRowByID(ByVal ForBiddenID As Guid)
        Dim i As Integer
        ' This is a linear scan that selects the first matching row. If no row matches, the
        ' selection is unchanged. Unlike SelectRow, it does not scroll.
        For i = 0 To Me.DvwForbidden.Count - 1
            If CType(Me.DvwForbidden(i).Item("ForBiddenID"), Guid) = ForBiddenID Then
                Me.LstForbidden.SelectedItem = Me.DvwForbidden(i)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Row icons carry their record's ForBiddenID in the image Tag. The row under the clicked icon
    ''' is selected first, so the following update or delete acts on that row and not on an older
    ''' selection. Any exception, such as a sender that is not an Image, is caught, and the
    ''' selection stays as it was.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Try
            Dim senderImage As Image = CType(sender, Image)
            Dim sItem As System.Data.DataRowView
            sItem = CType(Me.LstForbidden.SelectedItem, System.Data.DataRowView)
            If sItem Is Nothing Then
                Me.SelectRowByID(CType(senderImage.Tag, Guid))
                Exit Sub
            End If
            ' Both IDs are compared as strings produced by ClsGuid.ToGuid. When they already
            ' match, no reselection happens.
            Dim ForBiddenID As String = ClsGuid.ToGuid(CType((sItem.Item("ForBiddenID")), Guid))
            If ForBiddenID <> ClsGuid.ToGuid(CType(senderImage.Tag, Guid)) Then
                Me.SelectRowByID(CType(senderImage.Tag, Guid))
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Handles an edit icon inside a row.
    ''' </summary>
    Public Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Me.SelectRecordPicture(sender)
        Me.UpdateRecord()
    End Sub

    ''' <summary>
    ''' Handles a delete icon inside a row.
    ''' </summary>
    Public Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Me.SelectRecordPicture(sender)
        Me.DeleteRecord()
    End Sub
    Public Property FilterValue() As Integer
        Get
            Return _FilerValue
        End Get
        Set(ByVal value As Integer)
            _FilerValue = value
        End Set
    End Property
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property

    Public Sub UpdateRecord()
        If Redirect Then
            Dim ItemSelected As DataRowView
            ' This can be Nothing when no row is selected, and the event is raised anyway.
            ItemSelected = CType(Me.LstForbidden.SelectedItem, DataRowView)
            RaiseEvent Click_Update(ItemSelected)
            Exit Sub
        End If
        If Me.IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' The index and ID are captured before the dialog opens, because rebinding after it closes
        ' can change the selection.
        Dim SelectedRow As Integer = Me.GetSelectedRows
        Dim TmpSelectValue As Guid = Me.SelectValue
        Dim NewWindows As New ScrForbiddenDetail
        NewWindows.Forbidden = Forbidden
        NewWindows.StatusUpdate(TmpSelectValue)
        NewWindows.Owner = Window.GetWindow(Me)
        NewWindows.ShowDialog()
        If NewWindows.Tag = "OK" Then
            Forbidden.ResetList()
            Forbidden.DvwForbidden.RowFilter = Filter
            Me.BindData()
        End If
        ' The old index is reselected even when the dialog was cancelled. After a reload, that
        ' index may point to a different record.
        Me.SelectRow(SelectedRow)

    End Sub

    Public Sub DeleteRecord()
        If Redirect Then
            Dim ItemSelected As DataRowView
            ItemSelected = CType(Me.LstForbidden.SelectedItem, DataRowView)
            RaiseEvent Click_Delete(ItemSelected)
            Exit Sub
        End If
        Dim SelectedValue = Me.SelectValue
        ' Loads the record so that its Name can appear in the confirmation prompt.
        Forbidden.Fetch(SelectedValue)
        If APControls.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & Forbidden.Name & "?", "Albatross Rss", Window.GetWindow(Me)) = True Then
            ' The index is captured before rebinding so that a neighbouring row can be selected
            ' afterwards.
            Dim SelectedIndex As Integer = Me.LstForbidden.SelectedIndex
            If Forbidden.Delete() = False Then
                MsgBox(Forbidden.ErrorMessage)
                Exit Sub
            Else
                Forbidden.SaveAll()
                ' Sets a shared flag on Refresh after the delete is saved.
                Refresh.Refresh_Forbidden = True
                Forbidden.ResetList()
                Forbidden.DvwForbidden.RowFilter = Filter
                Me.BindData()
                If Forbidden.DvwForbidden.Count > 0 Then
                    ' Selects the row above the deleted one, but only from index 2 upward.
                    ' Deleting index 3 selects 2, while deleting index 1 or 0 selects 0. When the
                    ' view is empty, nothing is selected.
                    If SelectedIndex - 1 > 0 Then
                        Me.SelectRow(SelectedIndex - 1)
                    Else
                        Me.SelectRow(0)
                    End If
                End If
            End If
        End If
    End Sub


    Private Sub LstForbidden_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstForbidden.SelectionChanged
        Dim SelectedRow As Integer = Me.GetSelectedRows
        ' When the selection is cleared, SelectValue returns the previous ID, so the event can
        ' carry an ID that is no longer selected.
        Dim SelectedValue As Guid = Me.SelectValue
        RaiseEvent SelectionChanged(SelectedValue)
    End Sub

    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        ' Reserves 35 pixels horizontally and 60 vertically. For example, 500 by 400 gives a list
        ' 465 wide and 340 tall.
        LstForbidden.Width = width - 35
        LstForbidden.Height = height - 60
    End Sub
    Dim _IdealWidth As Integer

    Public Property IdealWidth As Integer
        Get
            ' Always recomputed from the header widths. With the XAML values that is 200 + 100 +
            ' 100 = 400.
            Dim gridView As GridView = CType(Me.LstForbidden.View, GridView)
            ' This local shadows the field, so the setter's stored value is never read back.
            Dim _IdealWidth As Integer
            Dim column As GridViewColumn
            For Each column In gridView.Columns
                ' Each column header is cast to GridViewColumnHeader and its Width is summed.
                Dim cHeader As GridViewColumnHeader = CType(column.Header, GridViewColumnHeader)
                _IdealWidth = _IdealWidth + cHeader.Width
            Next

            Return _IdealWidth
        End Get
        Set(ByVal value As Integer)
            _IdealWidth = value
        End Set
    End Property

    Public Function GetIdealWidth() As Integer
        Dim _IdealWidth As Integer
        Dim gridView As GridView = CType(Me.LstForbidden.View, GridView)
        ' Adds 50 / 3.6 (about 13.9) per column plus one extra. With the three XAML headers: 400 +
        ' 4 * 13.9 = 455.6, stored as the Integer 456.
        _IdealWidth = Me.IdealWidth + ((gridView.Columns.Count + 1) * (50 / 3.6))
        ' Only totals below 300 are raised to 350. For example, 290 becomes 350, while 320 stays
        ' 320.
        If _IdealWidth < 300 Then
            _IdealWidth = 350
        End If
        Return _IdealWidth
    End Function

    Private Sub LstForbidden_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstForbidden.MouseDoubleClick
        ' Double-clicking edits the selected row, or raises Click_Update when Redirect is set.
        UpdateRecord()
    End Sub

    Private Sub GridForbidden_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub

    Public Sub HideButton()
        ' Collapsed takes the button out of the layout instead of only hiding it.
        Me.BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub

End Class
