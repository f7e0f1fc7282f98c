' Lets the user pick one record from a Forbidden list control and returns its ID to the caller.
' The caller may call Extrafilter, then shows the window and reads ReturnOk and ForBiddenID once
' it hides. The OK button, Return and a click on a list item all go through OkClick. The Cancel
' button and Escape go through CancelClick. The window's height follows the list control's height.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports Crm
Imports Interfaces
Imports APControls
Imports Settings
Imports System.Windows.Threading


Partial Public Class ScrForbiddenSelection
    Inherits Window
    ''' <summary>
    ''' This constructor passes the connection string on and sets the selection layout. Unlike the
    ''' parameterless constructor, it does not call Load or collapse the grid and the footer.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        InitializeComponent()
        Forbidden.ConnectionString = ConnectionString
        Forbidden.LayoutSelectionScreen()
    End Sub
    Public Sub New()
        InitializeComponent()
        Forbidden.Load()
        Forbidden.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        Forbidden.BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        Forbidden.LayoutSelectionScreen()

    End Sub




    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        Me.OkClick()
    End Sub
    Sub OkClick()
        ' With nothing selected, the call does nothing: the window stays open, and ReturnOk and
        ' ForBiddenID keep their earlier values.
        If Forbidden.IsItemSelected Then
            ForBiddenID = Forbidden.GetForBiddenID()
            ReturnOk = True
            Me.Hide()
        End If

    End Sub

    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property

    Private _ReturnOk As Boolean

    Private _ForBiddenID As Guid = Nothing
    Public Property ForBiddenID() As System.Guid
        Get
            Return _ForBiddenID
        End Get
        Set(ByVal value As System.Guid)
            _ForBiddenID = value
        End Set
    End Property

    ''' <summary>
    ''' The filter is stored on the list control as ExtraFilter, and how it is applied is up to that
    ''' control.
    ''' </summary>
    Public Sub Extrafilter(ByVal filter As String)
        Forbidden.ExtraFilter = filter
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub
    Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub


    ''' <summary>
    ''' The ID in the event is not used; OkClick reads the selection from the control again.
    ''' </summary>
    Private Sub Forbidden_ClickItem(ByVal ForBiddenID As System.Guid) Handles Forbidden.ClickItem
        OkClick()
    End Sub

    Private Sub ScrConnectionsSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' A list control 500 high gives a window 575 high. Any exception is ignored, and the
            ' height then stays unchanged.
            Me.Height = Forbidden.ActualHeight + 75
        Catch
        End Try

    End Sub

    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.Escape
                Me.CancelClick()
            Case Key.Return
                OkClick()


        End Select

    End Sub

    ''' <summary>
    ''' Each time the control resizes, the Loaded sizing is repeated so the window keeps following
    ''' it.
    ''' </summary>
    Private Sub Favorites_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Forbidden.SizeChanged
        Try
            Me.Height = Forbidden.ActualHeight + 75
        Catch
        End Try

    End Sub


End Class
