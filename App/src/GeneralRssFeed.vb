''' <summary>
''' Holds one shared flag, RssAutoLoad, which starts as False.
''' </summary>
Public Class GeneralRssFeed
    Public Shared RssAutoLoad As Boolean = False
End Class
