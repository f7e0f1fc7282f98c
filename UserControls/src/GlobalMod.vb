Imports System.IO
Imports System.Reflection

''' <summary>
''' Maps a link to an icon path. GetPictureFromUrlTag checks scheme prefixes and returns a fixed
''' "./Resources" icon. GetPictureFromUrl uses that icon, except for link.png, where it builds a
''' per-domain picture name under options.Mapicons. AlternativeMap looks for a file by its name
''' beside the database, then in the Images folder that GetMapExecutable locates beside the
''' assembly.
''' </summary>
Public Module GlobalMod

    ''' <summary>
    ''' Matches the scheme prefix case-insensitively: speak:, mailto:, image:, callto: and map:.
    ''' Links containing "maps.google" share the map icon. Everything else gets link.png, so the
    ''' result is never empty.
    ''' </summary>
    Public Function GetPictureFromUrlTag(ByVal _domainNameClean As String) As String
        If _domainNameClean.ToString.ToUpper.StartsWith("SPEAK:") Then
            Return "./Resources/Speaker.png"
        ElseIf _domainNameClean.ToString.ToUpper.StartsWith("MAILTO:") Then
            Return "./Resources/MailNew.png"
        ElseIf _domainNameClean.ToString.ToUpper.StartsWith("IMAGE:") Then
            Return "./Resources/clouds.png"
        ElseIf _domainNameClean.ToString.ToUpper.StartsWith("CALLTO:") Then
            Return "./Resources/phone.png"
        ElseIf _domainNameClean.ToString.ToUpper.StartsWith("MAP:") Then
            Return "./Resources/Home.png"
        End If
        If InStr(1, _domainNameClean, "maps.google") <> 0 Then Return "./Resources/Home.png"
        Return "./Resources/link.png"
    End Function
    Public Function GetPictureFromUrl(ByVal url As String) As String
        Dim _domainNameClean As String
        _domainNameClean = url
        Dim s As String = GetPictureFromUrlTag(_domainNameClean)
        ' link.png is the only result meaning "no prefix matched", so any other result is final.
        If s <> "./Resources/link.png" Then Return s
        If Len(_domainNameClean) > 8 Then

            Dim pos As Integer
            pos = InStr(8, _domainNameClean, "/")
            If pos > 0 Then
                _domainNameClean = Left(_domainNameClean, pos - 1)
            End If
        End If
        _domainNameClean = _domainNameClean.Replace(".", "")
        _domainNameClean = _domainNameClean.Replace("/", "")
        _domainNameClean = _domainNameClean.Replace(":", "")
        ' Every "www" in the string is removed, not just a leading one.
        _domainNameClean = _domainNameClean.Replace("www", "")
        Return options.Mapicons & _domainNameClean & ".jpg"
    End Function

    Function AlternativeMap(ByRef file As String) As Boolean
        If InStr(1, file.ToUpper, "WWW.") > 0 Then
            Return True
        End If
        Dim newfile As String = CommonLib.CommonFunctions.plusbar(Path.GetDirectoryName(options.Database)) & Path.GetFileName(file)

        If System.IO.File.Exists(newfile) Then
            ' On success the ByRef argument is replaced with the full path that was found.
            file = newfile
            Return True
        End If
        newfile = GetMapExecutable() & "Images\" & Path.GetFileName(file)

        If System.IO.File.Exists(newfile) Then
            file = newfile
            Return True
        End If
        ' On False, file keeps the value it came in with.
        Return False
    End Function

    ''' <summary>
    ''' The result ends in whatever plusbar appends, and callers join "Images\" straight onto
    ''' it.
    ''' </summary>
    Function GetMapExecutable() As String
        Dim file2 As String = Assembly.GetExecutingAssembly.Location
        file2 = Path.GetDirectoryName(file2)
        file2 = CommonLib.CommonFunctions.plusbar(file2)
        Return file2
    End Function


End Module
