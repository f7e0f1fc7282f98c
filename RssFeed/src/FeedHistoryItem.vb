''' <summary>
''' Holds one seen item's identifier and its position in the loaded history.
''' </summary>
Public Class FeedHistoryItem
    Public Sub New()
    End Sub
    Public Property Guid As String = ""
    Public Property Index As Integer
End Class
