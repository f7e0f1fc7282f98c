''' <summary>
''' One entry of a grid's saved-query combo (CmbQueries, DisplayMemberPath "Name"): the query's name,
''' its QueryId, and whether its conditions may be changed and saved (the fixed "Everything" entry may not).
''' </summary>
Public Class QueryItem
    Public Property Name As String
    Public Property Id As Integer
    Public Property Editable As Boolean = True
End Class
