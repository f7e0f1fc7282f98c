Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' A text box that takes digits only.
''' </summary>
Public Class Nummeric
    Inherits TextBox

    Protected Overrides Sub OnPreviewTextInput(ByVal e As TextCompositionEventArgs)
        e.Handled = e.Text = ""
        For Each c As Char In e.Text
            If Not Char.IsDigit(c) Then e.Handled = True
        Next
        MyBase.OnPreviewTextInput(e)
    End Sub
End Class
