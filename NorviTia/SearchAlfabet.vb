''' <summary>
''' The same search box as APControls.SearchAlfabet, under the name one screen gives it.
''' </summary>
Public Class SearchAlfabet
    Inherits APControls.SearchAlfabet
End Class
