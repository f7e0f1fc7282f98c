' Serves as a WPF StyleSelector for list items, but its empty SelectStyle override returns Nothing
' for every item.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Runtime.InteropServices

Public Class ListViewItemStyleSelectorContactDetail
    Inherits StyleSelector


    Dim i As Object = 0

    Public Overrides Function SelectStyle(item As Object, container As DependencyObject) As Style
       
    End Function


End Class
