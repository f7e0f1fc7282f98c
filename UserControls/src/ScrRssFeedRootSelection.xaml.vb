' Shows a RssFeedRoot list as a modal-style picker and hands the chosen root's ID back to the
' caller. One constructor takes a connection string and only lays out the list. The other loads
' the list at once and collapses its grid and edit footer. OK can come from the button, the Return
' key or a click on an item, and each of these goes through OkClick, which accepts only when an
' item is selected. Cancel and Escape set ReturnOk to False and hide the screen. The screen's
' height follows the list's height on load and on every resize.
Imports APControls
Imports DataAccess
Imports Interfaces
Imports System.Data.SqlClient

Public Class ScrRssFeedRootSelection

    Public Sub setEditInvisible()
        ' Hidden rather than Collapsed removes the edit controls but keeps their space, so the
        ' list layout stays the same.
        Me.RssFeedRoot.SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        Me.RssFeedRoot.BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        Me.RssFeedRoot.imgEdit.Visibility = Windows.Visibility.Hidden

    End Sub

    Public Sub LoadAlfabet()
        Me.RssFeedRoot.loadAlfabet()
    End Sub
    ''' <summary>
    ''' Sets the connection before layout; unlike the parameterless constructor, this one does not
    ''' call Load itself.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        ' This call is required by the designer.
        InitializeComponent()
        RssFeedRoot.ConnectionString = ConnectionString
        RssFeedRoot.LayoutSelectionScreen()
        ' Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' Loads with whatever connection the control already has, then collapses the grid and the edit
    ''' footer before switching to the selection layout.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        RssFeedRoot.Load()
        RssFeedRoot.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        RssFeedRoot.BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        RssFeedRoot.SptExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        RssFeedRoot.LayoutSelectionScreen()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub BtnOk_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    Public Sub OkClick()

        ' With nothing selected, OK does nothing, so the screen stays open and ReturnOk keeps its
        ' earlier value.
        If RssFeedRoot.IsItemSelected() Then
            Me.RssFeedRootID = RssFeedRoot.GetRssFeedRootID
            Me.ReturnOk = True
            Me.Hide()

        End If
    End Sub

    ''' <summary>
    ''' ReturnOk becomes True only through OkClick with a selection, and callers check it before
    ''' reading RssFeedRootID.
    ''' </summary>
    Public Property ReturnOk As Boolean

    Public Property RssFeedRootID As Long

    Public Sub Extrafilter(ByVal filter As String)
        RssFeedRoot.ExtraFilter = filter
    End Sub
    Private Sub BtnCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Public Sub CancelClick()
        Me.ReturnOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The ID in the event is not used; OkClick reads the ID from the current selection.
    ''' </summary>
    Private Sub RssFeedRoot_ClickItem(ByVal RssFeedRootID As Long) Handles RssFeedRoot.ClickItemLong
        OkClick()
    End Sub

    Private Sub ScrConnectionsSelection_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Try
            ' Height is the list's actual height plus 75, so a 400 high list gives 475; any
            ' failure is swallowed and the height is left as it was.
            Me.Height = RssFeedRoot.ActualHeight + 75

        Catch
        End Try
    End Sub
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Return goes through OkClick, so the same selection rule applies to it as to the button.
        If e.Key = Windows.Input.Key.Escape Then CancelClick()
        If e.Key = Windows.Input.Key.Return Then
            OkClick()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the screen's height in step whenever the list resizes, using the same plus 75 as on
    ''' load.
    ''' </summary>
    Private Sub Favorites_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles RssFeedRoot.SizeChanged

        Try
            Me.Height = RssFeedRoot.ActualHeight + 75

        Catch
        End Try
    End Sub


End Class
