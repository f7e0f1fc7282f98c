''' <summary>
''' The path box of CtrlFileDialog for a folder ("map").
''' </summary>
Public Class CtrlMapDialog
    Inherits CtrlFileDialog

    Public Sub New()
        IsDirectory = True
    End Sub
End Class
