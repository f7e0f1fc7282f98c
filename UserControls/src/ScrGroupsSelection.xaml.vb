' Wraps the Groups control as a dialog for picking one group. A pick is confirmed through the OK
' button, the Enter key or a click on an item. OkClick stores the selected group's ID in GroupID
' and sets ReturnOk to True only when an item is selected; otherwise the window stays open. Cancel
' or Escape sets ReturnOk to False. Both paths hide the window, and the window's height follows
' the Groups control.
Imports System.Windows.Input
Public Class ScrGroupsSelection
    Public Property ReturnOk As Boolean
    Private _GroupID As New Guid
   Public Property GroupID() As Guid
        Get
            Return _GroupID
        End Get
        Set(ByVal value As Guid)
            _GroupID = value
        End Set
   End Property
    ''' <summary>
    ''' This constructor passes the connection string to the Groups control and lays it out, but
    ''' does not call Load or collapse the grid and edit footer as the parameterless one does.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        InitializeComponent() 
        Groups.ConnectionString = ConnectionString
        Groups.LayoutSelectionScreen()
    End Sub
    Public Sub New() 
        InitializeComponent()
        Groups.Load()
        Groups.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        Groups.BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        Groups.LayoutSelectionScreen()
    End Sub
    Private Sub BtnOk_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub
    Public Sub OkClick()
        ' If nothing is selected, OK, Enter and item clicks do nothing, so ReturnOk and GroupID
        ' keep their previous values.
        If Groups.IsItemSelected() Then
            Me.GroupID = Groups.GetGroupID
            ReturnOk = True
            Me.Hide()
        End If
    End Sub

    Public Sub Extrafilter(ByVal filter As String)
        Me.Groups.ExtraFilter = filter
    End Sub

    Private Sub BtnCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub
    Public Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub

    Private Sub Groups_ClickItem(ByVal GroupID As Guid) Handles Groups.ClickItem
        OkClick()
    End Sub
 
    Private Sub ScrConnectionsSelection_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try
            ' The height is the inner control's actual height plus a fixed 75. For example, 400
            ' gives 475. Any exception is swallowed, so a failed sizing leaves the current height
            ' unchanged.
            Me.Height = Groups.ActualHeight + 75

        Catch
        End Try
    End Sub

    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If
        If e.Key = Key.Enter Then
            OkClick()
        End If
    End Sub

    Private Sub Favorites_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles Groups.SizeChanged
        Try
            ' The same rule runs on every resize of Groups, so the window keeps following the
            ' control's height.
            Me.Height = Groups.ActualHeight + 75
        Catch
        End Try
    End Sub

    Public Sub SetSelectionStatus()
        Groups.GridEditInvisible()
    End Sub 
End Class
