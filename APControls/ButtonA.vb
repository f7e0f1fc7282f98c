Imports System.Windows.Controls

''' <summary>
''' A small action button of a panel; given no content, it shows its tooltip as its text.
''' </summary>
Public Class ButtonA
    Inherits Button

    Protected Overrides Sub OnInitialized(ByVal e As EventArgs)
        MyBase.OnInitialized(e)
        If Content Is Nothing Then Content = ToolTip
    End Sub
End Class
