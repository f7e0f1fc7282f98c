''' <summary>
''' One choice of a list field: the text shown and the ID written into the query.
''' </summary>
Public Class ClsTextID
    Public Property ID As String = ""
    Public Property text As String = ""

    Public Overrides Function ToString() As String
        Return text
    End Function
End Class
