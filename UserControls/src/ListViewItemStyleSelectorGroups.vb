' Supplies a StyleSelector for list view items through an override of SelectStyle.
Imports System.Windows.Controls
Imports System.Windows
Imports System.ComponentModel

Public Class ListViewItemStyleSelectorGroups
    Inherits StyleSelector
    Private i = 0
    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As System.Windows.Style

    End Function
End Class
