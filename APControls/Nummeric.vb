Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' A text box that takes digits only.
''' </summary>
Public Class Nummeric
    Inherits TextBox

    Protected Overrides Sub OnPreviewTextInput(ByVal e As TextCompositionEventArgs)
        e.Handled = e.Text = "" OrElse Not e.Text.All(AddressOf Char.IsDigit)
        MyBase.OnPreviewTextInput(e)
    End Sub
End Class
