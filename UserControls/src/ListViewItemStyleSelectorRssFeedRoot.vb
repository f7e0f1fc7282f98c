Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorRssFeedRoot
    Inherits StyleSelector

    Private i As Object = 0


    ''' <summary>
    ''' Ignores both the item and its container and returns Nothing every time, so this selector
    ''' picks no style for any item.
    ''' </summary>
    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As System.Windows.DependencyObject) As System.Windows.Style

        Return Nothing

    End Function

End Class
