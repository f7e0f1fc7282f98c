' Supplies a WPF style selector for list items; its empty SelectStyle body returns Nothing for
' every item.
Imports System.Windows
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorClouds
    Inherits StyleSelector
    Dim i As Object = 0

    Public Overrides Function SelectStyle(item As Object, container As DependencyObject) As Style

    End Function
End Class
