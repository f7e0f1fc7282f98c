' Chooses a style for WPF list items through SelectStyle, whose empty body makes it return Nothing
' for every item.
Imports System.Windows
Imports System.Windows.Controls
Public Class ListViewItemStyleSelectorContacts
    Inherits StyleSelector

    Private i = 0
    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As _
      System.Windows.DependencyObject) As Style


    End Function
End Class
