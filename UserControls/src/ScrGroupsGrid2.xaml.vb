''' <summary>
''' Builds a new Crm.ClsGroups, binds it to the DataGridGroups grid, selects the first row and sets
''' the window width to the grid's ideal width. A speech synthesizer is created in the constructor
''' and disposed when the window closes.
''' </summary>
Public Class ScrGroupsGrid2
    Dim synthesizer As System.Speech.Synthesis.SpeechSynthesizer
    Private Sub Window1_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Window1.Loaded
    End Sub
    Private Sub Window1_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Window1.Closed
        synthesizer.Dispose()
    End Sub
    Sub New()
        ' Dit wordt vereist door de Windows Form-ontwerper.
        InitializeComponent()
        Dim Groups As New Crm.ClsGroups
        DataGridGroups.Groups = Groups
        DataGridGroups.BindData()
        DataGridGroups.SelectFirstRow()
        Me.Width = DataGridGroups.GetIdealWidth()
        synthesizer = New System.Speech.Synthesis.SpeechSynthesizer()
        synthesizer.SpeakAsync("")
    End Sub
End Class
