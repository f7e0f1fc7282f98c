' Supplies a StyleSelector subclass that a ListView can use to choose each item's style.
Imports System.Windows
Imports System.Windows.Controls
Imports Crm.ClsConstContact

Public Class ListViewItemStyleSelectorBrowsers
    Inherits StyleSelector

    Dim i = 0

    Public Overrides Function SelectStyle(item As Object, container As DependencyObject) As Style

    End Function

End Class
