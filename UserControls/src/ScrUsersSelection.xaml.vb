' Presents a users list as a selection dialog. The caller may pass a connection string and call
' Extrafilter, then shows the dialog and reads ReturnOk and UserID once it hides. The OK button,
' the Enter key and clicking a list item all go through OkClick, which accepts only when the list
' has a selected item. Cancel and Escape set ReturnOk to False. The window height follows the
' list's rendered height plus 75.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class ScrUsersSelection

    Public Sub New(ByVal ConnectionString As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' This overload sets the connection string before laying out the list, and it calls no
        ' Users.Load, unlike the parameterless constructor.
        Users.ConnectionString = ConnectionString

        ' Add any initialization after the InitializeComponent() call.
        Users.LayoutSelectionScreen()
    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Users.Load()
        Users.LayoutSelectionScreen()
    End Sub
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub
    Public Sub OkClick()
        ' With nothing selected this does nothing: the dialog stays open and ReturnOk keeps its
        ' earlier value.
        If Users.IsItemSelected Then
            UserID = Users.GetUserID()
            ReturnOk = True
            Me.Hide()
        End If
    End Sub
    Public Property ReturnOk() As Boolean

    ''' <summary>
    ''' Remains Guid.Empty until a selection is accepted.
    ''' </summary>
    Public Property UserID() As Guid = Nothing

    Public Sub Extrafilter(ByVal filter As String)
        Users.ExtraFilter = filter
    End Sub


    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Public Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub


    Private Sub Users_ClickItem(ByVal UserID As System.Guid) Handles Users.ClickItem
        OkClick()
    End Sub

    Private Sub ScrConnectionsSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' A list 300 high gives a window 375 high. Any exception is swallowed, so a sizing
            ' failure leaves the current height.
            Me.Height = Users.ActualHeight + 75
        Catch ex As Exception
        End Try
    End Sub
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If
        ' Enter is accepted only through the same selection check as the OK button.
        If e.Key = Key.Return Then
            OkClick()
        End If
    End Sub

    Private Sub Favorites_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Users.SizeChanged
        Try
            ' Re-applies the height whenever the list resizes, so the window follows the list
            ' after loading.
            Me.Height = Users.ActualHeight + 75
        Catch ex As Exception
        End Try
    End Sub
End Class
