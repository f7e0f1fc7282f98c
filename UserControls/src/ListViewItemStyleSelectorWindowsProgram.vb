' Declares a WPF StyleSelector whose SelectStyle override is called with each item and its
' container.
Imports System.Windows
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorWindowsProgram
    Inherits StyleSelector

    Private i = 0
    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style

    End Function
End Class
