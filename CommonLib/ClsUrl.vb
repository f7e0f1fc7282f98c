''' <summary>
''' A web address and the folder of the site icons. DomainNameClean is the name the icon of the
''' address's site is stored under (the same rule as the screens' GetPictureFromUrl): the address
''' up to the first slash after its scheme, without dots, slashes, colons and "www".
''' </summary>
Public Class ClsUrl
    Private ReadOnly Url As String

    ''' <summary>The icon folder is given by the caller, which joins it to DomainNameClean itself.</summary>
    Public Sub New(ByVal url As String, ByVal iconFolder As String)
        Me.Url = url
    End Sub

    Public ReadOnly Property DomainNameClean As String
        Get
            Dim name As String = Url
            If Len(name) > 8 Then
                Dim pos As Integer = InStr(8, name, "/")
                If pos > 0 Then name = Left(name, pos - 1)
            End If
            Return name.Replace(".", "").Replace("/", "").Replace(":", "").Replace("www", "")
        End Get
    End Property
End Class
