''' <summary>
''' The save dialog shown to the person; FileName holds the file chosen last. A file named in Answer
''' beforehand is taken as the person's choice and no dialog is shown (the tests, where no dialog can show).
''' </summary>
Public Class Dialog
    Public Shared FileName As String = ""
    Public Shared Answer As String = ""

    Public Shared Function saveFileDialog(ByVal extension As String, ByVal title As String, ByVal folder As String) As Boolean
        If Answer <> "" Then
            FileName = Answer
            Return True
        End If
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
