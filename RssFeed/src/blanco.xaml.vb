' Placeholder page that App shows when no feed source is configured or when loading the setup XML
' fails.
Imports System.Windows
Imports System.Windows.Controls

Public Partial Class blanco
    Inherits UserControl

    ''' <summary>
    ''' InitializeComponent loads the layout from the matching XAML markup.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
