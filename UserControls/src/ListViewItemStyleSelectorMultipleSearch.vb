Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' WPF calls SelectStyle for each item container to pick its Style.
''' </summary>
Public Class ListViewItemStyleSelectorMultipleSearch
    Inherits StyleSelector


    ''' <summary>
    ''' With an empty body, the function returns Nothing.
    ''' </summary>
    Public Overrides Function SelectStyle(item As Object, container As DependencyObject) As Style

    End Function

    Dim i As Object = 0



End Class
