' Presents a Search list for choosing one entry. OK, Return and an item click all route through
' OkClick, which only proceeds when something is selected: it saves the selected ID, sets ReturnOk
' to True and hides the window. Cancel and Escape set ReturnOk to False and hide. The caller
' inspects ReturnOk and SearchID once the window is hidden, and the window height follows the list
' height plus 75.
Imports System.Windows
Imports System.Windows.Controls
Imports Crm
Partial Public Class ScrSearchSelection

#Region "msgbox showoption"

   

    ''' <summary>
    ''' Sets the connection string before laying out the list; Load is not called and nothing is
    ''' collapsed on this path.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Search.ConnectionString = ConnectionString
        Search.LayoutSelectionScreen()
    End Sub

    ''' <summary>
    ''' Load comes before the grid and the extended edit footer are collapsed; unlike the robots
    ''' selection, no third part is hidden here.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Search.Load()
        Search.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        Search.BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed

        Search.LayoutSelectionScreen()
    End Sub

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnOk.Click

        OkClick()

    End Sub

    ''' <summary>
    ''' Without a selection the call is a no-op, so the window stays open and ReturnOk keeps its
    ''' value.
    ''' </summary>
    Sub OkClick()
        If Search.IsItemSelected = True Then
            SearchID = Search.GetSearchID

            ReturnOk = True
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Becomes True only through OkClick; CancelClick sets it to False.
    ''' </summary>
    Private _ReturnOk As Boolean
    Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property

    Private _SearchID As Guid = Nothing
    Property SearchID() As Guid
        Get

            Return _SearchID
        End Get
        Set(ByVal value As Guid)
            _SearchID = value
        End Set
    End Property
    Sub Extrafilter(ByVal filter As String)
        Search.ExtraFilter = filter
    End Sub


    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub
    ''' <summary>
    ''' The ID from the event is ignored, and OkClick reads the selection from the list.
    ''' </summary>
    Private Sub Search_ClickItem(ByVal SearchID As Guid) Handles Search.ClickItem
        OkClick()
    End Sub

    ''' <summary>
    ''' A list 300 high gives a window 375 high; if the assignment throws, the height is left
    ''' unchanged.
    ''' </summary>
    Private Sub ScrConnectionsSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try

            Me.Height = Search.ActualHeight + 75
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Escape always cancels; Return confirms only if an item is selected.
    ''' </summary>
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Windows.Input.Key.Escape Then
            CancelClick()
        End If
        If e.Key = Windows.Input.Key.Return Then
            OkClick()
        End If
    End Sub
    Private Sub Favorites_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Search.SizeChanged
        Try
            ' The window height follows the hosted list whenever the list changes size.
            Me.Height = Search.ActualHeight + 75
        Catch
        End Try
    End Sub
#End Region

End Class
