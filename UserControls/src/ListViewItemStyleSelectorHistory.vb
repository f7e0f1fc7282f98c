' Selects list view item styles by returning Nothing for every item, so no explicit style is
' chosen for any container.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Public Class ListViewItemStyleSelectorHistory
    Inherits StyleSelector

    Private i = 0
    Public Sub New()

    End Sub

    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style

        Dim style As Style = Nothing
        Return style
    End Function
End Class
