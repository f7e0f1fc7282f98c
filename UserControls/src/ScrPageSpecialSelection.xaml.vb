' Lets the user pick one page special: OK or a click on a list item copies the selected ID into
' PageSpecialID, sets ReturnOk and hides the window for the caller.
Imports Interfaces
Class ScrPageSpecialSelection
    Public Property ReturnOk As Boolean
    Public Property PageSpecialID As Guid = Nothing

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        PageSpecial.Load()
    End Sub
    Private Sub BtnOk_Click(sender As Object, e As Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub
    ''' <summary>
    ''' Without a selection nothing happens and the window stays open.
    ''' </summary>
    Sub OkClick()
        If PageSpecial.IsItemSelected Then
            PageSpecialID = PageSpecial.GetPageSpecialID()
            ReturnOk = True
            Me.Hide()
        End If
    End Sub


    Private Sub BtnCancel_Click(sender As Object, e As Windows.RoutedEventArgs) Handles BtnCancel.Click
        ReturnOk = False
        Me.Hide()
    End Sub

    Private Sub PageSpecial_ClickItem(PageSpecialID As System.Guid) Handles PageSpecial.ClickItem
        OkClick()
    End Sub
End Class
