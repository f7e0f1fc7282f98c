''' <summary>
''' Helpers shared by the screens and the data layer.
''' </summary>
Public Class CommonFunctions
    ' Contact detail types (ContactLinkType.ContactLinkTypeID) whose addresses take a scheme.
    Public Const DetailTypeWebsite As Long = 1
    Public Const DetailTypeEmail As Long = 2
    Public Const DetailTypePhone As Long = 3

    ''' <summary>
    ''' The address to open for a contact detail: an e-mail address gets mailto:, a phone number
    ''' tel:, anything else is returned as it is.
    ''' </summary>
    Public Shared Function adaptionUrl(ByVal url As String, ByVal detailType As Long) As String
        Select Case detailType
            Case DetailTypeEmail
                If Not url.StartsWith("mailto:", StringComparison.OrdinalIgnoreCase) Then Return "mailto:" & url
            Case DetailTypePhone
                If Not url.StartsWith("tel:", StringComparison.OrdinalIgnoreCase) Then Return "tel:" & url
        End Select
        Return url
    End Function

    ''' <summary>
    ''' The detail type that an address written by adaptionUrl stands for.
    ''' </summary>
    Public Shared Function adaptionUrl2(ByVal url As Object) As Integer
        Dim text As String = CStr(url)
        If text.StartsWith("mailto:", StringComparison.OrdinalIgnoreCase) Then Return DetailTypeEmail
        If text.StartsWith("tel:", StringComparison.OrdinalIgnoreCase) Then Return DetailTypePhone
        Return DetailTypeWebsite
    End Function

    ''' <summary>
    ''' A folder path that ends with a backslash, so a file name can be joined straight onto it.
    ''' </summary>
    Public Shared Function plusbar(ByVal path As String) As String
        If path = "" OrElse path.EndsWith("\") OrElse path.EndsWith("/") Then Return path
        Return path & "\"
    End Function

    ''' <summary>
    ''' A web address that ends with a slash, so a page name can be joined straight onto it.
    ''' </summary>
    Public Shared Function plusbarWeb(ByVal url As String) As String
        If url = "" OrElse url.EndsWith("/") Then Return url
        Return url & "/"
    End Function

    ''' <summary>
    ''' The time now in GMT as an RSS date, e.g. "Mon, 15 Jun 2009 20:45:30 GMT".
    ''' </summary>
    Public Shared Function getGTMDateTime() As String
        Return Date.UtcNow.ToString("r", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Opens the address in the system's browser (or the program the system gives it).
    ''' </summary>
    Public Shared Sub NavigateTo(ByVal url As String)
        Dim info As New ProcessStartInfo(url)
        info.UseShellExecute = True
        Process.Start(info)
    End Sub
End Class
