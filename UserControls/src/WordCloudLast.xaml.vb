' Supplies a WPF list item style selector whose SelectStyle has an empty body, so it returns
' Nothing for every item.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorMultipleLink

    Inherits StyleSelector

    Dim i = 0

    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As System.Windows.Style

    End Function

End Class
