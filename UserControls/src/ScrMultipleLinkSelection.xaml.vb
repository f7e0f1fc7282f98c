' Turns the embedded MultipleLink control into a pick-one screen. OK, Enter and a click on an item
' all run OkClick, which stores the selected ID in MutipleLinkID and sets ReturnOk only when an
' item is selected. Cancel and Escape clear ReturnOk; both paths hide the screen.
Imports System.Windows
Imports System.Windows.Input

Public Class ScrMultipleLinkSelection

    Public Sub New(ConnectionString As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' The connection string reaches the inner control before its selection layout is built;
        ' Load is not called on this path.
        MultipleLink.ConnectionString = ConnectionString
        MultipleLink.LayoutSelectionScreen()
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        MultipleLink.Load()
        MultipleLink.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        MultipleLink.BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        MultipleLink.RmHid.Visibility = Windows.Visibility.Collapsed
        MultipleLink.LayoutSelectionScreen()
    End Sub

    Private Sub BtnOk_Click(sender As Object, e As RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    Public Sub OkClick()
        ' Without a selection the screen stays open and the earlier ReturnOk and MutipleLinkID
        ' values remain.
        If MultipleLink.IsItemSelected() Then
            MutipleLinkID = MultipleLink.GetMutipleLinkID
            ReturnOk = True
            Hide()
        End If
    End Sub

    Public Property ReturnOk As Boolean
    Public Property MutipleLinkID As Guid = Nothing
    Public Sub Extrafilter(filter As String)
        MultipleLink.ExtraFilter = filter
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Public Sub CancelClick()
        ReturnOk = False
        Hide()
    End Sub

    Private Sub MultipleLink_ClickItem(MutipleLinkID As Guid) Handles MultipleLink.ClickItem
        OkClick()
    End Sub

    Private Sub ScrConnectionsSelection_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' The window is 75 taller than the inner control, e.g. 500 gives 575; sizing errors
            ' are swallowed.
            Me.Height = MultipleLink.ActualHeight + 75
        Catch
        End Try
    End Sub

    Private Sub msgboxxaml_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then CancelClick()
        If e.Key = Key.Enter Then OkClick()
    End Sub
    Private Sub Favorites_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles MultipleLink.SizeChanged
        Try
            ' Runs on every resize of the inner control, so the window height keeps following it.
            Me.Height = MultipleLink.ActualHeight + 75
        Catch
        End Try
    End Sub

    Public Sub setEditInvisible()
        ' Hidden, not Collapsed, so the footer, its border and the edit image keep their space in
        ' the layout.
        MultipleLink.SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        MultipleLink.BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        MultipleLink.imgEdit.Visibility = Windows.Visibility.Hidden
    End Sub

    Public Sub LoadAlfabet()
        MultipleLink.loadAlfabet()
    End Sub

End Class
