Partial Public Class test
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' InitializeComponent loads Test.xaml, which holds only an empty Grid.
    ''' </summary>
    Public Sub New()

        ' Required to initialize variables
        InitializeComponent()



    End Sub

End Class
