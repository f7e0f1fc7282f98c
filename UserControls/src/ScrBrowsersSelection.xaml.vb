' Lets the user pick a browser from the embedded Browsers list and reports the result through
' ReturnOk and BrowserID. The OK button, Enter and a click on a list item all go through OkClick.
' OkClick acts only when the list has a selection, storing the selected ID and setting ReturnOk to
' True. The Cancel button and Escape set ReturnOk to False. Both outcomes hide the window instead
' of closing it, so the caller reads the two properties afterwards. The window height follows the
' list's actual height plus 75, on load and on every resize.
Imports System.Windows.Input
Imports System.Windows

Public Class ScrBrowsersSelection
    Inherits System.Windows.Window

    ''' <summary>
    ''' Only passes the connection string on and switches to the selection layout. Unlike the
    ''' parameterless constructor, it neither calls Load nor collapses the grid and edit footer.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        InitializeComponent()
        Browsers.ConnectionString = ConnectionString
        Browsers.LayoutSelectionScreen()

    End Sub

    ''' <summary>
    ''' Loads the list first, then collapses its grid and extended edit footer before applying the
    ''' selection layout.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        Browsers.Load()
        Browsers.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        Browsers.BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        Browsers.LayoutSelectionScreen()

    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    ''' <summary>
    ''' With nothing selected this does nothing, so the window stays open and BrowserID and ReturnOk
    ''' keep their previous values.
    ''' </summary>
    Public Sub OkClick()
        If Browsers.IsItemSelected Then
            BrowserID = Browsers.GetBrowserID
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


    Private _BrowserID As New System.Guid
    Public Property BrowserID() As System.Guid
        Get
            Return _BrowserID
        End Get
        Set(ByVal value As System.Guid)
            _BrowserID = value
        End Set
    End Property

    ''' <summary>
    ''' Forwards the filter text to the list control unchanged.
    ''' </summary>
    Public Sub Extrafilter(ByVal filter As String)
        Browsers.ExtraFilter = filter
    End Sub


    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Public Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The ID passed by the event is not used. OkClick reads it from the list's current selection
    ''' instead.
    ''' </summary>
    Private Sub Browsers_ClickItem(ByVal BrowserID As System.Guid) Handles Browsers.ClickItem
        OkClick()
    End Sub

    ''' <summary>
    ''' For example, a list 400 high gives a window of 475. Any exception is swallowed, leaving the
    ''' previous height.
    ''' </summary>
    Private Sub ScrConnectionsSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            Me.Height = Browsers.ActualHeight + 75
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Escape and Enter run the same paths as the Cancel and OK buttons.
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
    ''' Repeats the load-time sizing on every resize of the list, so the window grows and shrinks
    ''' with it.
    ''' </summary>
    Private Sub Favorites_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Browsers.SizeChanged
        Try
            Me.Height = Browsers.ActualHeight + 75
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Hidden keeps the space these edit elements occupy in the layout.
    ''' </summary>
    Public Sub setEditInvisible()
        Browsers.SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        Browsers.BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        Browsers.imgEdit.Visibility = Windows.Visibility.Hidden
    End Sub

    Public Sub LoadAlfabet()
        Browsers.loadAlfabet()
    End Sub
    
End Class
