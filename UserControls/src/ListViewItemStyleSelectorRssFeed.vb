' Supplies list view item styles to WPF by overriding StyleSelector.SelectStyle, which WPF calls
' for each item with its container.
Imports System.Windows
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorRssFeed
  Inherits StyleSelector

  Dim i = 0

  Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style
    Dim style As Style

    Return style
  End Function
End Class
