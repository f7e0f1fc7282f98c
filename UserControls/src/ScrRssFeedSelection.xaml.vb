' Works as a picker over a RssFeed list and returns the selected feed's Guid ID. The constructor
' that takes a connection string sets it and applies the selection layout. The parameterless one
' loads the list at once and collapses some of its parts. The OK button, the Return key and item
' clicks all go through OkClick, which sets RssFeedID and ReturnOk to True only when an item is
' selected. Cancel and Escape leave ReturnOk False, and the screen's height tracks the list's
' height.
Imports APControls
Imports DataAccess
Imports Interfaces
Imports System.Data.SqlClient

Public Class ScrRssFeedSelection


    Public Sub New(ByVal ConnectionString As String)

        ' This call is required by the designer.
        InitializeComponent()
        ' Connection is assigned before layout; no Load is called on this path.
        RssFeed.ConnectionString = ConnectionString
        RssFeed.LayoutSelectionScreen()
        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Loads first, then collapses the grid, the edit footer and RmHid before the selection
        ' layout is applied.
        RssFeed.Load()
        RssFeed.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        RssFeed.BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        RssFeed.RmHid.Visibility = Windows.Visibility.Collapsed
        RssFeed.LayoutSelectionScreen()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub BtnOk_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    Public Sub OkClick()

        ' Without a selection, nothing changes and the screen stays open.
        If RssFeed.IsItemSelected() Then
            Me.RssFeedID = RssFeed.GetRssFeedID
            Me.ReturnOk = True
            Me.Hide()

        End If
    End Sub

    ''' <summary>
    ''' Callers read ReturnOk after the screen hides; only when it is True does RssFeedID hold the
    ''' selection.
    ''' </summary>
    Public Property ReturnOk As Boolean

    Public Property RssFeedID As System.Guid = Nothing

    Public Sub Extrafilter(ByVal filter As String)
        RssFeed.ExtraFilter = filter
    End Sub
    Private Sub BtnCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Public Sub CancelClick()
        Me.ReturnOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The Guid in the event is ignored, because OkClick reads the ID from the list's current
    ''' selection.
    ''' </summary>
    Private Sub RssFeed_ClickItem(ByVal RssFeedID As System.Guid) Handles RssFeed.ClickItem
        OkClick()
    End Sub

    Private Sub ScrConnectionsSelection_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Try
            ' The height is the list's height plus 75, so a 350 high list gives 425; errors are
            ' swallowed and the height is left unchanged.
            Me.Height = RssFeed.ActualHeight + 75

        Catch
        End Try
    End Sub
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Return goes through the same selection check as the OK button.
        If e.Key = Windows.Input.Key.Escape Then CancelClick()
        If e.Key = Windows.Input.Key.Return Then
            OkClick()
        End If
    End Sub

    Private Sub Favorites_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles RssFeed.SizeChanged

        Try
            ' Repeats the load-time sizing each time the list changes size.
            Me.Height = RssFeed.ActualHeight + 75

        Catch
        End Try
    End Sub


End Class
