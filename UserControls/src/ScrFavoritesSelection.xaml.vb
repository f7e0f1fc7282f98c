' Turns the Favorites list control into a selection window. The OK button, the Return key and a
' click on a list item all call OkClick. OkClick accepts only when an item is selected, then
' stores FavoriteID, sets ReturnOk to True and hides the window. Cancel and Escape set ReturnOk to
' False. The window height tracks the list's actual height plus 75.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class ScrFavoritesSelection
    Inherits Window

    ''' <summary>
    ''' Sets the connection string before LayoutSelectionScreen runs; this constructor does not call
    ''' Load or collapse the list's parts.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Favorites.ConnectionString = ConnectionString
        Favorites.LayoutSelectionScreen()
    End Sub
    ''' <summary>
    ''' Loads the list, then collapses three of its parts so they take no space, then lays out the
    ''' selection view.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Favorites.Load()
        Favorites.Rmatagrid.Visibility = System.Windows.Visibility.Collapsed
        Favorites.BrdExtendedEditFooter.Visibility = System.Windows.Visibility.Collapsed
        Favorites.RmHid.Visibility = System.Windows.Visibility.Collapsed
        Favorites.LayoutSelectionScreen()
    End Sub
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    ''' <summary>
    ''' Nothing happens without a selection, so the window stays open and ReturnOk and FavoriteID
    ''' keep their earlier values.
    ''' </summary>
    Public Sub OkClick()
        If Favorites.IsItemSelected() Then
            FavoriteID = Favorites.GetFavoriteID()
            ReturnOk = True
            Me.Hide()
        End If
    End Sub
    Private _ReturnOk As Boolean
    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Private _FavoriteID As Guid = Guid.Empty
    Public Property FavoriteID() As Guid
        Get
            Return _FavoriteID
        End Get
        Set(ByVal value As Guid)
            _FavoriteID = value
        End Set
    End Property
    ''' <summary>
    ''' The filter text goes to the list control as is.
    ''' </summary>
    Public Sub Extrafilter(ByVal filter As String)
        Favorites.ExtraFilter = filter
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()

    End Sub

    ''' <summary>
    ''' FavoriteID is left unchanged, so ReturnOk is the only sign of cancellation.
    ''' </summary>
    Public Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' A click accepts straight away, and the ID is read again through GetFavoriteID rather than
    ''' taken from the argument.
    ''' </summary>
    Private Sub Favorites_ClickItem(ByVal FavoriteID As System.Guid) Handles Favorites.ClickItem
        OkClick()
    End Sub

    ''' <summary>
    ''' A list 350 high gives a window height of 425; an exception keeps the old height.
    ''' </summary>
    Private Sub ScrConnectionsSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            Me.Height = Favorites.ActualHeight + 75.0
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Escape acts as Cancel and Return as OK.
    ''' </summary>
    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            Call CancelClick()
        End If

        If e.Key = Key.Return Then
            OkClick()
        End If
    End Sub
    ''' <summary>
    ''' Keeps the height at the list's height plus 75 whenever the list changes size.
    ''' </summary>
    Private Sub Favorites_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Favorites.SizeChanged
        Try
            Me.Height = Favorites.ActualHeight + 75.0
        Catch
        End Try
    End Sub

End Class
