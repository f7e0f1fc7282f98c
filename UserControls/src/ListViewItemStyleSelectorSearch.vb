' A list view item style selector that returns Nothing for every item, whatever the container.
Imports System.Security.Permissions
Imports System.Windows
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorSearch
    Inherits StyleSelector

    Dim i = 0

    Public Overrides Function SelectStyle(item As Object, container As DependencyObject) As Style
        ' When the selector returns Nothing, WPF applies no selected style to the item.
        Dim a As Style = Nothing
        Return a
    End Function


End Class
