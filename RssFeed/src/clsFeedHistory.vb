' Loads FeedHistoryItem entries from an embedded resource, an XML string or an isolated-storage
' file, and writes them back to the file named by FileName. The constructor records the source in
' CurrentLocation, then reads each FeedHistory element's Guid into the list exposed by
' ColFeedHistory. Only the localFile branch sets FileName, which Save needs, and Save rewrites the
' whole file from the list on each call.
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Xml

''' <summary>
''' Remembers which feed items were already seen and keeps their identifiers as XML in the
''' user's isolated storage.
''' </summary>
Public Class ClsFeedHistory
    Public FileName As String
    Public CurrentLocation As SourceXML
    Private _FeedHistory As New List(Of FeedHistoryItem)
    ''' <summary>
    ''' FileMode.Create truncates any existing file, so the output holds only the current list as
    ''' RootFeedHistory, items, FeedHistory, Guid. Index is not written; it is reassigned on load.
    ''' </summary>
    Public Function Save()
        Dim storage As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForAssembly
        Dim stream As New IsolatedStorageFileStream(FileName, FileMode.Create, storage)
        Using stream
            Dim settings As New XmlWriterSettings()
            settings.Indent = True
            Using writer As XmlWriter = XmlWriter.Create(stream, settings)
                writer.WriteStartElement("RootFeedHistory")
                writer.WriteStartElement("items")
                For i As Integer = 0 To ColFeedHistory.Count - 1
                    writer.WriteStartElement("FeedHistory")
                    writer.WriteElementString("Guid", ColFeedHistory.Item(i).Guid)
                    writer.WriteEndElement()
                Next
                writer.WriteEndElement()
                writer.WriteEndElement()
                writer.Flush()
                Dim str As String = writer.ToString
            End Using
        End Using
    End Function
    Public Sub New()

    End Sub
    Public Sub New(ByVal XmlFileName As String, ByVal source As SourceXML)
        Dim r As XmlReader = Nothing

        Select Case source
            Case SourceXML.EmbeddedFile
                Dim stream As System.IO.Stream = FeedTextHelpers.GetResourceStream(XmlFileName)
                Dim xmlIn As New XmlReaderSettings()
                xmlIn.CloseInput = True
                r = XmlReader.Create(stream, xmlIn)
                Me.CurrentLocation = SourceXML.EmbeddedFile

            Case SourceXML.XMLString
                Dim str As New StringReader(XmlFileName)
                r = XmlReader.Create(str)
                Me.CurrentLocation = SourceXML.XMLString

            Case SourceXML.localFile
                Me.FileName = XmlFileName
                ' A missing file is not an error. The object keeps an empty list and its FileName,
                ' so a later Save creates the file.
                If IsoStorage.fileExist(XmlFileName) = False Then Exit Sub
                Dim storage As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForAssembly
                Dim reader As New StreamReader(storage.OpenFile(XmlFileName, FileMode.Open, FileAccess.Read))
                Dim txt As String = reader.ReadToEnd
                reader.Close()
                storage.Dispose()
                ' The file is read fully into memory and the storage disposed before parsing, so
                ' no isolated-storage handle stays open during the XML read.
                Dim sr As StringReader = New StringReader(txt)
                r = XmlReader.Create(sr)
                Me.CurrentLocation = SourceXML.localFile
        End Select
        Using reader As XmlReader = r
            Dim str As String = ""
            Dim i As Integer
            Dim fOb As FeedHistoryItem = Nothing
            ' str keeps the latest element name, so each Text node is assigned by its enclosing
            ' element. Index counts FeedHistory openings from 0; for example, the third entry gets
            ' 2.
            While r.Read()
                Select Case r.NodeType
                    Case XmlNodeType.Element
                        str = r.Name
                        If str = "FeedHistory" Then
                            fOb = New FeedHistoryItem
                            fOb.Index = i
                            i += 1
                        End If
                    Case XmlNodeType.Text
                        Select Case str
                            Case "Guid" : fOb.Guid = r.Value
                        End Select
                    Case XmlNodeType.EndElement
                        If r.Name = "FeedHistory" Then ColFeedHistory.Add(fOb)
                End Select
            End While
        End Using
    End Sub
    ''' <summary>
    ''' Linear search returning the list position of the first item whose Index matches, or -1 if
    ''' none does.
    ''' </summary>
    Public Function GetItemsWithThisIndex(ByVal index As Integer) As Integer
        For j As Integer = 0 To ColFeedHistory.Count - 1
            If ColFeedHistory.Item(j).Index = index Then Return j
        Next
        Return -1
    End Function
    Public Property ColFeedHistory As List(Of FeedHistoryItem)
        Get
            Return _FeedHistory
        End Get
        Set(value As List(Of FeedHistoryItem))
            _FeedHistory = value
        End Set
    End Property
End Class
