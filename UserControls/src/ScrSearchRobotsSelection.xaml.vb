' Lets the user pick one entry from a SearchRobots list. The OK button, the Return key and
' clicking an item all go through OkClick, which acts only when an item is selected: it stores
' that item's ID, sets ReturnOk and hides the window. The Cancel button and Escape set ReturnOk to
' False and hide it. A caller reads ReturnOk and SearchRobotsID afterwards. The window height
' tracks the list height plus 75.
Imports System.Windows
Imports System.Windows.Controls
Imports Crm
Partial Public Class ScrSearchRobotsSelection

#Region "msgbox showoption"

   

    ''' <summary>
    ''' Gives the list the connection string before laying it out; unlike the other constructor it
    ''' neither calls Load nor collapses any parts.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SearchRobots.ConnectionString = ConnectionString
        SearchRobots.LayoutSelectionScreen()
    End Sub

    ''' <summary>
    ''' Load runs first, then the grid, the extended edit footer and RmHid are collapsed, and the
    ''' selection layout is applied last.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SearchRobots.Load()
        SearchRobots.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        SearchRobots.BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        SearchRobots.RmHid.Visibility = Visibility.Collapsed
        SearchRobots.LayoutSelectionScreen()
    End Sub

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnOk.Click

        OkClick()

    End Sub

    ''' <summary>
    ''' With no selection nothing happens, so OK, Return or a click leaves the window open and
    ''' ReturnOk unchanged.
    ''' </summary>
    Sub OkClick()
        If SearchRobots.IsItemSelected = True Then
            SearchRobotsID = SearchRobots.GetSearchRobotsID

            ReturnOk = True
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' False until a successful OkClick; CancelClick puts it back to False.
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

    Private _SearchRobotsID As Guid = Nothing
    Property SearchRobotsID() As Guid
        Get

            Return _SearchRobotsID
        End Get
        Set(ByVal value As Guid)
            _SearchRobotsID = value
        End Set
    End Property
    Sub Extrafilter(ByVal filter As String)
        SearchRobots.ExtraFilter = filter
    End Sub


    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub
    ''' <summary>
    ''' The clicked ID is not used; OkClick takes the ID from the list's current selection instead.
    ''' </summary>
    Private Sub SearchRobots_ClickItem(ByVal SearchRobotsID As Guid) Handles SearchRobots.ClickItem
        OkClick()
    End Sub

    ''' <summary>
    ''' E.g. a list 400 high makes the window 475 high; any exception is swallowed and the height
    ''' stays as it was.
    ''' </summary>
    Private Sub ScrConnectionsSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try

            Me.Height = SearchRobots.ActualHeight + 75
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Return with nothing selected does nothing, while Escape always cancels.
    ''' </summary>
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Windows.Input.Key.Escape Then
            CancelClick()
        End If
        If e.Key = Windows.Input.Key.Return Then
            OkClick()
        End If
    End Sub
    Private Sub Favorites_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles SearchRobots.SizeChanged
        Try
            ' The window height follows the hosted list whenever the list changes size.
            Me.Height = SearchRobots.ActualHeight + 75
        Catch
        End Try
    End Sub
#End Region

End Class
