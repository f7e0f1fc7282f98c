''' <summary>
''' One choice of the options window: its text and the name of its icon (./Resources/IconFile.png).
''' </summary>
Public Class ClsOptionsDialog
    Public Property Item As String = ""
    Public Property IconFile As String = ""
End Class
