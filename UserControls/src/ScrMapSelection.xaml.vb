' Turns the embedded Map control into a pick-one screen. The OK button, the Enter key and a click
' on an item in Map all go through OkClick, which stores Map's ID in MapID and sets ReturnOk
' before hiding; Cancel and Escape set ReturnOk False and hide. The caller reads both properties
' afterwards.
Imports System.Windows
Imports System.Windows.Input

Public Class ScrMapSelection

    Public Sub New(ConnectionString As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' Map gets the connection string before its selection layout is built; this path does not
        ' call Map.Load, unlike the parameterless constructor.
        Map.ConnectionString = ConnectionString
        Map.LayoutSelectionScreen()
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        Map.Load()
        Map.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        Map.BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        Map.RmHid.Visibility = Windows.Visibility.Collapsed
        Map.LayoutSelectionScreen()
    End Sub

    Private Sub BtnOk_Click(sender As Object, e As RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    Public Sub OkClick()
        ' With nothing selected OK does nothing: the screen stays open and ReturnOk and MapID keep
        ' their earlier values.
        If Map.IsItemSelected() Then
            MapID = Map.GetMapID
            ReturnOk = True
            Hide()
        End If
    End Sub

    Public Property ReturnOk As Boolean
    Public Property MapID As Guid = Nothing
    Public Sub Extrafilter(filter As String)
        Map.ExtraFilter = filter
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Public Sub CancelClick()
        ReturnOk = False
        Hide()
    End Sub

    Private Sub Map_ClickItem(MapID As Guid) Handles Map.ClickItem
        OkClick()
    End Sub

    Private Sub ScrConnectionsSelection_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' 75 is added to Map's height, e.g. Map at 400 gives a window of 475; any error while
            ' sizing is swallowed.
            Me.Height = Map.ActualHeight + 75
        Catch
        End Try
    End Sub

    Private Sub msgboxxaml_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then CancelClick()
        If e.Key = Key.Enter Then OkClick()
    End Sub
    Private Sub Favorites_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Map.SizeChanged
        Try
            ' Re-applies the same rule whenever Map resizes, so the window height keeps following
            ' it.
            Me.Height = Map.ActualHeight + 75
        Catch
        End Try
    End Sub
End Class
