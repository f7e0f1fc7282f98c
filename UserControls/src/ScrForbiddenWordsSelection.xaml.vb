' Presents a ForbiddenWords list control for choosing one record and returns the chosen ID. Before
' showing the window, a caller may narrow the list through Extrafilter. After the window hides,
' the caller checks ReturnOk and reads ForbiddenWordID. The OK button, Return and an item click
' all lead to OkClick. Cancel and Escape lead to CancelClick. The window resizes whenever the list
' control does.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports Crm
Imports Interfaces
Imports APControls
Imports Settings
Imports System.Windows.Threading


Partial Public Class ScrForbiddenWordsSelection
    Inherits Window
    ''' <summary>
    ''' This constructor only sets the connection string and the selection layout. The parameterless
    ''' constructor instead calls Load and collapses Rmatagrid and BrdExtendedEditFooter.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        InitializeComponent()
        ForbiddenWords.ConnectionString = ConnectionString
        ForbiddenWords.LayoutSelectionScreen()
    End Sub
    Public Sub New()
        InitializeComponent()
        ForbiddenWords.Load()
        ForbiddenWords.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        ForbiddenWords.BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        ForbiddenWords.LayoutSelectionScreen()

    End Sub




    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        Me.OkClick()
    End Sub
    Sub OkClick()
        ' When no item is selected, nothing happens: the window remains visible and the earlier
        ' ReturnOk and ForbiddenWordID stay.
        If ForbiddenWords.IsItemSelected Then
            ForbiddenWordID = ForbiddenWords.GetForbiddenWordID()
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

    Private _ForbiddenWordID As Guid = Nothing
    Public Property ForbiddenWordID() As System.Guid
        Get
            Return _ForbiddenWordID
        End Get
        Set(ByVal value As System.Guid)
            _ForbiddenWordID = value
        End Set
    End Property

    ''' <summary>
    ''' The filter is handed to the list control's ExtraFilter, and its effect depends on that
    ''' control.
    ''' </summary>
    Public Sub Extrafilter(ByVal filter As String)
        ForbiddenWords.ExtraFilter = filter
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub
    Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub


    ''' <summary>
    ''' The event's own ID is ignored, and the selection is read again through OkClick.
    ''' </summary>
    Private Sub ForbiddenWords_ClickItem(ByVal ForbiddenWordID As System.Guid) Handles ForbiddenWords.ClickItem
        OkClick()
    End Sub

    Private Sub ScrConnectionsSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' The window is the control's actual height plus 75, so a 400-high control gives 475.
            ' An exception here is swallowed, leaving the previous height.
            Me.Height = ForbiddenWords.ActualHeight + 75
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
    ''' The same sizing rule runs on every resize of the control, not only at load.
    ''' </summary>
    Private Sub Favorites_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles ForbiddenWords.SizeChanged
        Try
            Me.Height = ForbiddenWords.ActualHeight + 75
        Catch
        End Try

    End Sub


End Class
