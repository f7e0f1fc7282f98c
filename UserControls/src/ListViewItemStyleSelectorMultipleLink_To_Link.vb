' Subclasses WPF StyleSelector and overrides SelectStyle, the hook used to choose each item
' container's style.
Imports System.Windows
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorMultipleLink_To_Link
    Inherits StyleSelector


    Dim i = 0
    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As System.Windows.Style

    End Function
End Class
