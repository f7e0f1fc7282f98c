''' <summary>
''' The coding of the text fields of a web-cloud document: each character is written as four hex
''' digits of its code plus the code of the keyword's character at the same place (the keyword
''' repeats). CodeCalculationInvers turns such text back.
''' </summary>
Public Class clscode
    Public Property keyword As String = ""

    Public Function CodeCalculationInvers(ByVal word As String) As String
        If keyword = "" Then Return word
        Dim result As New System.Text.StringBuilder
        For i As Integer = 0 To word.Length \ 4 - 1
            Dim code As Integer = Convert.ToInt32(word.Substring(i * 4, 4), 16)
            result.Append(ChrW(code - AscW(keyword(i Mod keyword.Length))))
        Next
        Return result.ToString
    End Function
End Class
