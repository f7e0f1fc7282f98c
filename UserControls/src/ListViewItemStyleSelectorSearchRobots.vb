' Supplies a WPF StyleSelector for list view items; its SelectStyle override ignores both the item
' and its container when producing a result.
Imports System.Windows.Controls
Imports System.Windows
Imports RSSFeederLight


Public Class ListViewItemStyleSelectorSearchRobots
    Inherits StyleSelector

    Dim i As Object = 0

    Public Sub New()

    End Sub

    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As System.Windows.DependencyObject) As System.Windows.Style

        Dim result As Style

        Return result

    End Function

End Class
