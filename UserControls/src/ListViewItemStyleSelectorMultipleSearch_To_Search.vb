' A StyleSelector subclass that WPF calls to choose a Style for each list view item.
Imports System.Windows
Imports System.Windows.Controls
Public Class ListViewItemStyleSelectorMultipleSearch_To_Search
    Inherits StyleSelector

    Dim index As Object = 0

    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style
      
    End Function


End Class
