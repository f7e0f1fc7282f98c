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
End Class
