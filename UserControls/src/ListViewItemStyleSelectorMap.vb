' A WPF style selector that picks no style for any item.
Imports System.Windows
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorMap
    Inherits StyleSelector
    Dim i As Object = 0

    ''' <summary>
    ''' Neither argument is read, so every item and container gets the same Nothing result.
    ''' </summary>
    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style
        Dim x As Style = Nothing
        Return x
    End Function

End Class
