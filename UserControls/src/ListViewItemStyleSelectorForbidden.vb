' A StyleSelector whose SelectStyle returns Nothing for every item, so no item gets a style from
' it.
Imports System.Windows.Controls
Imports System.Windows
Imports System
Imports System.Windows.Media.Effects
Public Class ListViewItemStyleSelectorForbidden
    Inherits StyleSelector

    Dim index As Object = 0

    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style
        Return Nothing
    End Function
End Class
