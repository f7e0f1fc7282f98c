Imports System.IO.IsolatedStorage
Imports System.Windows

Public Class General
End Class
Module FeedTextHelpers
    ''' <summary>
    ''' Turns the "#IS#" placeholder back into "=" and drops line feeds, so "a#IS#b" &amp; vbLf
    ''' gives "a=b".
    ''' </summary>
    Function Replace10(txt As String) As String
        txt = txt.Replace("#IS#", "=")
        Return txt.Replace(vbLf, "")
    End Function
    ''' <summary>
    ''' Scans the URL from its last character back and keeps only the letters A to Z, uppercased, so
    ''' the result comes out reversed: "a/b2c" gives "CBA". It stops after the 16th letter, and an
    ''' empty URL gives "".
    ''' </summary>
    Function getnameHistoryfile(ByVal FeedUrl) As String
        Dim ii As Integer
        Dim gr As String = ""
        Dim v1 As Integer = Len(FeedUrl)
        Do Until v1 < 1
            If AscW(UCase(Mid(FeedUrl, v1, 1))) >= 65 And AscW(UCase(Mid(FeedUrl, v1, 1))) <= 90 Then
                ii = ii + 1
                gr = gr + UCase(Mid(FeedUrl, v1, 1))
                If ii > 15 Then Return gr
            End If
            v1 = v1 - 1
        Loop
        Return gr
    End Function
    ''' <summary>
    ''' Linear scan that returns the first index whose FeedUrl matches exactly, or -1 when none
    ''' does.
    ''' </summary>
    Function GetStateID(url As String, ClsState As ClsStateItems) As Integer
        For i As Integer = 0 To ClsState.ColStateItems.Count - 1
            If ClsState.ColStateItems.Item(i).FeedUrl = url Then Return i
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Case-insensitive "true" or "yes", or exactly "1" or "-1", counts as True; anything else,
    ''' including "", is False.
    ''' </summary>
    Function ConvertToBoolaen(txt As String) As Boolean
        If UCase(txt) = "TRUE" Then Return True
        If UCase(txt) = "YES" Then Return True
        If UCase(txt) = "1" Or txt = "-1" Then Return True
        Return False
    End Function
    ' Opens a file that ships with the program, by its name in the program's folder.
    Function GetResourceStream(ByVal FileName As String) As IO.Stream
        Return IO.File.OpenRead(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, FileName))
    End Function
    Function ConvertUf8(txt As String) As String
        ' The longer sequence is replaced first, or its shorter prefix would match inside it and
        ' leave a stray character.
        txt = txt.Replace("â€™", "'")
        txt = txt.Replace("â€", "'")
        txt = Replace(txt, vbCr, "")
        txt = Replace(txt, vbLf, "")
        txt = Replace(txt, vbNullChar, "")
        Return txt
    End Function
End Module
