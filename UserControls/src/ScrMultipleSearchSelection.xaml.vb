' Shows the MultipleSearch list control as a dialog for picking one record. The constructor taking
' a connection string hands it to the list before laying out the selection screen. The
' parameterless constructor loads the list and collapses three of its parts before the same layout
' step. The OK button, Enter and a click on an item all go through OkClick. Cancel and Escape go
' through CancelClick. Afterwards the caller reads ReturnOk and MultipeSearchID, and the window
' height follows the list's rendered height.
Imports System.Windows.Controls
Imports System.Windows.Input
Partial Public Class ScrMultipleSearchSelection
    Public Sub New(ByVal ConnectionString As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' The connection string is assigned before LayoutSelectionScreen runs, so the layout step
        ' sees it.
        MultipleSearch.ConnectionString = ConnectionString

        MultipleSearch.LayoutSelectionScreen()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen.

    End Sub
    Private _ReturnOk As Boolean
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen.
        MultipleSearch.Load()

        ' Collapsed frees the layout space of these elements, so the list's ActualHeight, and with
        ' it this window's height, shrinks accordingly.
        MultipleSearch.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        MultipleSearch.BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        MultipleSearch.RmHid.Visibility = Windows.Visibility.Collapsed

        MultipleSearch.LayoutSelectionScreen()

    End Sub

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()


    End Sub
    Public Sub OkClick()
        ' With no item selected, nothing happens: the window stays open and ReturnOk keeps its
        ' previous value, so Enter on an empty selection is ignored.
        If MultipleSearch.IsItemSelected Then
            MultipeSearchID = MultipleSearch.GetMultipeSearchID
            ' ReturnOk is set before hiding, so the caller sees True as soon as the dialog goes
            ' away.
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
    Private _MultipeSearchID As New Guid

    Public Property MultipeSearchID() As Guid
        Get
            Return _MultipeSearchID
        End Get
        Set(ByVal value As Guid)
            _MultipeSearchID = value
        End Set
    End Property
    Public Sub Extrafilter(ByVal filter As String)
        MultipleSearch.ExtraFilter = filter
    End Sub
    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()

    End Sub
    Public Sub CancelClick()
        ' ReturnOk is reset to False here, so a cancel after an earlier OK still reports False.
        ReturnOk = False
        Me.Hide()

    End Sub

    ''' <summary>
    ''' The Guid passed with the event is not used, because OkClick reads the id again from the
    ''' list.
    ''' </summary>
    Private Sub MultipleSearch_ClickItem(ByVal MultipeSearchID As System.Guid) Handles MultipleSearch.ClickItem
        OkClick()
    End Sub


    Private Sub ScrConnectionsSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' Height is the list's rendered height plus 75, so 400 gives 475. Any exception is
            ' swallowed and the height is left unchanged.
            Me.Height = MultipleSearch.ActualHeight + 75
        Catch
        End Try

    End Sub
    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If

        If e.Key = Key.Enter Then
            OkClick()
        End If
    End Sub

    ''' <summary>
    ''' Re-applies the same height rule whenever the list changes size, for example after parts are
    ''' collapsed.
    ''' </summary>
    Private Sub Favorites_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles MultipleSearch.SizeChanged
        Try
            Me.Height = MultipleSearch.ActualHeight + 75
        Catch
        End Try

    End Sub
End Class
