Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' WPF calls SelectStyle once per item, passing the data item and its generated container, to
''' choose that container's style.
''' </summary>
Public Class ListViewItemStyleSelectorRssFeedItem
    Inherits StyleSelector

    Dim i = 0

    Public Overrides Function SelectStyle(item As Object, container As DependencyObject) As Style
        Dim output As Style

        Return output

    End Function

End Class
