''' <summary>
''' The save dialog shown to the person; FileName holds the file chosen last.
''' </summary>
Public Class Dialog
    Public Shared FileName As String = ""

    Public Shared Function saveFileDialog(ByVal extension As String, ByVal title As String, ByVal folder As String) As Boolean
        Using dlg As New System.Windows.Forms.SaveFileDialog
            dlg.Filter = extension & "|*." & extension.ToLower
            dlg.Title = title
            dlg.InitialDirectory = folder
            If dlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return False
            FileName = dlg.FileName
        End Using
        Return True
    End Function
End Class
