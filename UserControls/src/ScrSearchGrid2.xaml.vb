' Shows a grid bound to a new ClsSearch with its first row selected and the window width set from
' the grid's ideal width. A speech synthesizer is created alongside it and disposed when the
' window closes.
Imports System
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports DataAccess
Imports crm
Imports System.Speech.Synthesis
Partial Public Class ScrSearchGrid2
    Private synthesizer As SpeechSynthesizer


    Private Sub Window1_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Window1.Loaded
      
    End Sub
    ''' <summary>
    ''' A closed WPF window cannot be shown again, so the synthesizer is released exactly once here.
    ''' </summary>
    Private Sub Window1_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Window1.Closed
        synthesizer.Dispose()
    End Sub

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim Search As New ClsSearch
        DataGridSearch.Search = Search
        DataGridSearch.BindData()
        DataGridSearch.SelectFirstRow()
        Me.Width = DataGridSearch.GetIdealWidth()

        synthesizer = New SpeechSynthesizer()
        synthesizer.SpeakAsync("")

    End Sub
End Class
