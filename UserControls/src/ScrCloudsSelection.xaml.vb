' Dialog for choosing a cloud from the embedded Clouds list, with the result returned through
' ReturnOk and CloudID. OkClick is reached from the OK button, Enter and an item click. It stores
' the selected ID and sets ReturnOk to True only when the list has a selection. Cancel and Escape
' set ReturnOk to False, and both outcomes hide the window for the caller to read. Height tracks
' the list's actual height plus 75 on load and on resize.
Imports System.Windows.Input
Imports System.Windows

Public Class ScrCloudsSelection
    Inherits System.Windows.Window

    ''' <summary>
    ''' Passes the connection string on and applies the selection layout, without calling Load or
    ''' collapsing any list parts.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        InitializeComponent()
        Clouds.ConnectionString = ConnectionString
        Clouds.LayoutSelectionScreen()

    End Sub

    ''' <summary>
    ''' Loads the list, then collapses its grid, extended edit footer and RmHid element before the
    ''' selection layout is applied.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        Clouds.Load()
        Clouds.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        Clouds.BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        Clouds.RmHid.Visibility = Windows.Visibility.Collapsed
        Clouds.LayoutSelectionScreen()

    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    ''' <summary>
    ''' Without a selection nothing happens, so the dialog stays open with CloudID and ReturnOk
    ''' unchanged.
    ''' </summary>
    Public Sub OkClick()
        If Clouds.IsItemSelected Then
            CloudID = Clouds.GetCloudID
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


    Private _CloudID As New System.Guid
    Public Property CloudID() As System.Guid
        Get
            Return _CloudID
        End Get
        Set(ByVal value As System.Guid)
            _CloudID = value
        End Set
    End Property

    ''' <summary>
    ''' Passes the filter text to the list control unchanged.
    ''' </summary>
    Public Sub Extrafilter(ByVal filter As String)
        Clouds.ExtraFilter = filter
    End Sub


    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Public Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The event's ID argument is ignored. OkClick takes the ID from the list's selection.
    ''' </summary>
    Private Sub Clouds_ClickItem(ByVal CloudID As System.Guid) Handles Clouds.ClickItem
        OkClick()
    End Sub

    ''' <summary>
    ''' For example, a list 320 high gives a window of 395. Exceptions are caught and dropped,
    ''' leaving the height unchanged.
    ''' </summary>
    Private Sub ScrConnectionsSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            Me.Height = Clouds.ActualHeight + 75
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Keyboard shortcuts that mirror the Cancel and OK buttons.
    ''' </summary>
    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If

        If e.Key = Key.Enter Then
            OkClick()
        End If

    End Sub


    ''' <summary>
    ''' Keeps the window height in step with the list whenever the list resizes, using the same
    ''' plus-75 rule as on load.
    ''' </summary>
    Private Sub Favorites_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Clouds.SizeChanged
        Try
            Me.Height = Clouds.ActualHeight + 75
        Catch
        End Try
    End Sub

End Class
