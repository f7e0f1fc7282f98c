' A WPF StyleSelector subclass whose SelectStyle override chooses each user item's style.
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorUsers
    Inherits StyleSelector

    Private i As Object = 0

    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As System.Windows.Style

    End Function

End Class
