''' <summary>
''' Modul zum konvertieren von Inhalten. Etwas unordentlich.
''' </summary>
Module FeedTextHelpers


    ''' <summary>
    ''' Ersetzt die ms reservierten Wörter aus den Grundeinstellungen. Notwendig für das Speichern.
    ''' </summary>
    Function replaceIs(ByVal txt As String) As String
        txt = txt.Replace("#IS#", "=")
        Return txt
    End Function
    Function Replace10(ByVal txt As String) As String
        ' Only line feeds are removed; carriage returns stay.
        Return txt.Replace(vbLf, "")
    End Function

    Function getnameHistoryfile(ByVal FeedUrl) As String
        'History Dateiname erstellen!
        Dim l As Integer 'zählt die zeichen max 15
        Dim Historyfile As String = ""
        For i As Integer = Len(FeedUrl) To 1 Step -1
            'Äöü? bei Umbrüchen
            If AscW(UCase(Mid(FeedUrl, i, 1))) >= 65 And AscW(UCase(Mid(FeedUrl, i, 1))) <= 90 Then
                l = l + 1 'ordnet die Dateinamen sinnvoll
                Historyfile = Historyfile & UCase(Mid(FeedUrl, i, 1))
                ' Returns as soon as the sixteenth letter is added.
                If l > 15 Then
                    Return Historyfile
                End If
            End If
        Next
        Return Historyfile
    End Function
    Function GetStateID(ByVal url As String, ByVal ClsState As ClsStateItems) As Integer
        'Auswahl der Statusdaten einer einzelnen Url. Es wird die ID ermittelt und als Integer zurück gegeben
        'Gibt -1 zurück wenn diese nicht gefunden wurde.
        For i As Integer = 0 To ClsState.ColStateItems.Count - 1
            ' With duplicate URLs the first matching index is returned.
            If ClsState.ColStateItems.Item(i).FeedUrl = url Then
                Return i
            End If
        Next
        Return -1
    End Function
    Function ConvertToBoolaen(ByVal txt As String) As Boolean
        If UCase(txt) = "TRUE" Then Return True
        If UCase(txt) = "YES" Then Return True
        ' "-1" is accepted because VB stores True as -1; any other text, including empty, gives
        ' False.
        If UCase(txt) = "1" Or txt = "-1" Then Return True
        Return False
    End Function

    Function ConvertUf8(ByVal txt As String) As String
        ' Must run before the shorter "â€" replacement, otherwise that prefix would be replaced
        ' first and leave its third character behind.
        txt = txt.Replace("â€™", "'")
        txt = txt.Replace("â€", "'")
        txt = Replace(txt, vbCr, "")
        txt = Replace(txt, vbLf, "")
        txt = Replace(txt, vbNullChar, "")
        Return txt
    End Function

End Module
