' Wraps the PsWds list as a modal picker. The parameterless constructor loads the list and
' collapses its grid and edit footer. The other constructor only sets the connection string before
' laying out the selection screen. OK, Enter or a click on an item confirm only when something is
' selected, storing the ID in PsWdID and setting ReturnOk. Cancel or Escape clear ReturnOk. Both
' paths only hide the window, and its height follows the list's height plus 75.
Imports Interfaces
Partial Public Class ScrPsWdsSelection

    ''' <summary>
    ''' Unlike the parameterless constructor, this one does not call Load.
    ''' </summary>
    Public Sub New(ConnectionString As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        PsWds.ConnectionString = ConnectionString
        PsWds.LayoutSelectionScreen()

    End Sub
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        PsWds.Load()
        PsWds.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        PsWds.BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        PsWds.LayoutSelectionScreen()

    End Sub

    Property ReturnOk As Boolean
    Property PsWdID As Guid = Nothing

    Private Sub BtnOk_Click(sender As Object, e As Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    ''' <summary>
    ''' Without a selection nothing happens and the window stays open.
    ''' </summary>
    Sub OkClick()
        If PsWds.IsItemSelected Then
            PsWdID = PsWds.GetPsWdID()
            ReturnOk = True
            Me.Hide()
        End If

    End Sub

    Sub Extrafilter(filter As String)
        PsWds.ExtraFilter = filter

    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub

    Private Sub PsWds_ClickItem(PsWdID As System.Guid) Handles PsWds.ClickItem
        OkClick()
    End Sub

    Private Sub ScrConnectionsSelection_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' Any exception from sizing is swallowed, so loading goes on.
            Me.Height = Me.PsWds.ActualHeight + 75
        Catch ex As Exception
        End Try
    End Sub

    Private Sub msgboxxaml_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            CancelClick()
        End If
        If e.Key = System.Windows.Input.Key.Return Then
            OkClick()
        End If

    End Sub

    Private Sub Favorites_SizeChanged(sender As Object, e As Windows.SizeChangedEventArgs) Handles PsWds.SizeChanged
        Try
            Me.Height = Me.PsWds.ActualHeight + 75
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Hides these parts rather than collapsing them, so they keep their layout space.
    ''' </summary>
    Sub setEditInvisible()
        PsWds.SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        PsWds.BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        PsWds.imgEdit.Visibility = Windows.Visibility.Hidden
    End Sub

    Public Sub LoadAlfabet()
        PsWds.loadAlfabet()
    End Sub
End Class
