''' <summary>
''' The program's message boxes. The owner window, where a screen gives one, is not needed here.
''' </summary>
Public Class clsMessageBox
    Public Shared Sub MessageBoxOK(ByVal text As String, ByVal caption As String, Optional ByVal owner As Object = Nothing)
        MsgBox(text, MsgBoxStyle.OkOnly, caption)
    End Sub

    Public Shared Function MessageBoxYesNo(ByVal text As String, ByVal caption As String, Optional ByVal owner As Object = Nothing) As Boolean
        Return MsgBox(text, MsgBoxStyle.YesNo, caption) = MsgBoxResult.Yes
    End Function
End Class
