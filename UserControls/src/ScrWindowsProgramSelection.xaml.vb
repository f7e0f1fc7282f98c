' A dialog for picking one windows program from an embedded WindowsProgram list, reporting the
' choice through ReturnOk and WindowProgramID. The OK button, the Enter key and clicking a list
' item all go through OkClick, while Cancel and Escape go through CancelClick. Both paths hide the
' window rather than close it, so the result properties can still be read afterwards. The window
' height follows the list's height as it resizes.
Imports System.Windows.Controls.Primitives

Partial Public Class ScrWindowsProgramSelection
    Private _ReturnOk As Boolean
    ''' <summary>
    ''' Assigning Nothing to a Guid gives Guid.Empty, which stays the value unless an item is
    ''' accepted.
    ''' </summary>
    Private _WindowProgramID As Guid = Nothing
    Sub New(ByVal ConnectionString As String)

        ' This call is required by the designer.
        InitializeComponent()
        WindowsProgram.ConnectionString = ConnectionString

        ' Add any initialization after the InitializeComponent() call.
        WindowsProgram.LayoutSelectionScreen()

    End Sub
    ''' <summary>
    ''' Unlike the other constructor, this one calls Load on the list itself and collapses three of
    ''' its parts before laying it out.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        WindowsProgram.Load()
        WindowsProgram.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        WindowsProgram.BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        WindowsProgram.RmHid.Visibility = Windows.Visibility.Collapsed

        ' Add any initialization after the InitializeComponent() call.
        WindowsProgram.LayoutSelectionScreen()

    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    ''' <summary>
    ''' Does nothing when no item is selected, so the window stays open and ReturnOk keeps its
    ''' earlier value.
    ''' </summary>
    Sub OkClick()
        If WindowsProgram.IsItemSelected() Then
            WindowProgramID = WindowsProgram.GetWindowProgramID()
            ReturnOk = True
            Me.Hide()
        End If
    End Sub

    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal Value As Boolean)
            _ReturnOk = Value
        End Set
    End Property
    Public Property WindowProgramID() As Guid
        Get
            Return _WindowProgramID
        End Get
        Set(ByVal Value As Guid)
            _WindowProgramID = Value
        End Set
    End Property

    Sub Extrafilter(ByVal filter As String)
        WindowsProgram.ExtraFilter = filter
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub

    Private Sub WindowsProgram_ClickItem(ByVal WindowProgramID As System.Guid) Handles WindowsProgram.ClickItem
        OkClick()
    End Sub

    Private Sub ScrConnectionsSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' Adds 75 to the list's height, so a 400-high list gives a 475-high window; any
            ' exception is swallowed and leaves the height unchanged.
            Me.Height = WindowsProgram.ActualHeight + 75
        Catch
        End Try
    End Sub

    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then CancelClick()
        If e.Key = Input.Key.Enter Then OkClick()
    End Sub

    ''' <summary>
    ''' Repeats the Loaded sizing whenever the list resizes, so the window keeps tracking it.
    ''' </summary>
    Private Sub Favorites_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles WindowsProgram.SizeChanged
        Try
            Me.Height = WindowsProgram.ActualHeight + 75
        Catch

        End Try
    End Sub
End Class
