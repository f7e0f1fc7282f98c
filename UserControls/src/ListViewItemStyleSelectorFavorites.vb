' WPF style selector for list items that never chooses a style.
Imports System.Windows
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorFavorites
    Inherits StyleSelector

    Private i = 0
    Public Overrides Function SelectStyle(item As Object, container As DependencyObject) As Style
        ' Nothing is returned whatever item or container is passed.
        Return Nothing
    End Function
End Class
