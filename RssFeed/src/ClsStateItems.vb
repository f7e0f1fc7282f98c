' Holds a list of entries, each pairing a Boolean MinState with a FeedUrl, loaded from an embedded
' resource, an XML string or an isolated-storage file. The constructor walks the nodes once,
' tracking the last element name. It starts a new StateItemsItem at each StateItems element, fills
' its two values from text nodes and appends it to ColStateItems when that element closes. Save
' writes the same names back in list order. Index is not saved but renumbered on each load, and
' GetItemsWithThisIndex maps it back to a list position.
Imports System.Xml
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Windows
Public Class ClsStateItems
    ''' <summary>
    ''' Set only by the localFile load path, even when that file does not exist yet, so such an
    ''' instance can save to create it.
    ''' </summary>
    Public FileName As String
    Public CurrentLocation As SourceXML
    'save
    Public Function Save()
        ' A store made with New() (one per panel of the screens' feed list) has no file and stays in memory.
        If FileName Is Nothing Then Return Nothing
        Using MyStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForAssembly()
            ' FileMode.Create replaces any existing file, so the whole list is rewritten on every
            ' save.
            Using MyFileStream As New IsolatedStorageFileStream(FileName, FileMode.Create, MyStore)
                'Using extra settings to have a nice indented "human readable XML" layout
                Dim xmlSettings As New XmlWriterSettings()
                xmlSettings.Indent = True

                'Create the XmlWriter

                Using xmlOut As XmlWriter = XmlWriter.Create(MyFileStream, xmlSettings)

                    'Write the Root Element

                    xmlOut.WriteStartElement("RootStateItems")
                    xmlOut.WriteStartElement("items") 'Items Element

                    'Write the StateItems element, once for each item
                    For xi As Integer = 0 To ColStateItems.Count - 1
                        xmlOut.WriteStartElement("StateItems")
                        ' The Boolean is written as "True" or "False" and read back through VB's
                        ' implicit string-to-Boolean conversion.
                        xmlOut.WriteElementString("MinState", ColStateItems(xi).MinState)
                        xmlOut.WriteElementString("FeedUrl", ColStateItems(xi).FeedUrl)
                        xmlOut.WriteEndElement()
                    Next

                    xmlOut.WriteEndElement() 'end items

                    'Close the RootStateItems Element

                    xmlOut.WriteEndElement()

                    'Flush the XmlWriter

                    xmlOut.Flush()
                    xmlOut.ToString()
                End Using
            End Using
        End Using
    End Function


    Public Sub New()

    End Sub
    Public Sub New(ByVal XmlFileName As String, ByVal source As SourceXML)
        Dim rd As XmlReader
        Select Case source
            Case RssFeed.SourceXML.EmbeddedFile
                Dim s = FeedTextHelpers.GetResourceStream(XmlFileName)
                Dim xmlIn As New XmlReaderSettings()
                xmlIn.CloseInput = True
                rd = Xml.XmlReader.Create(s, xmlIn)
                CurrentLocation = SourceXML.EmbeddedFile
            Case RssFeed.SourceXML.XMLString
                Dim sw As New StringReader(XmlFileName)
                rd = Xml.XmlReader.Create(sw)
                CurrentLocation = SourceXML.XMLString
            Case RssFeed.SourceXML.localFile
                FileName = XmlFileName
                ' When the file is missing, the instance keeps FileName but stays empty.
                If IsoStorage.fileExist(XmlFileName) = False Then Exit Sub
                Dim st As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForAssembly()
                Dim file = New System.IO.StreamReader(st.OpenFile(XmlFileName, FileMode.Open, FileAccess.Read))
                Dim data = file.ReadToEnd()
                file.Close()
                st.Dispose()
                Dim sw As New StringReader(data)

                rd = Xml.XmlReader.Create(sw)
                CurrentLocation = SourceXML.localFile
        End Select
        Using rd
            ' Name of the latest start element, never cleared. MinState or FeedUrl text is applied
            ' to the current item wherever that element sits.
            Dim hlavicka As String = ""
            Dim itemStateItems As StateItemsItem
            ' Numbers entries in document order, so two StateItems elements get Index 0 and 1.
            Dim IIdx As Integer
            Do While rd.Read()
                Select Case rd.NodeType
                    Case XmlNodeType.Element
                        hlavicka = rd.Name
                        If hlavicka = "StateItems" Then
                            itemStateItems = New StateItemsItem
                            itemStateItems.Index = IIdx
                            IIdx += 1
                        End If
                    Case XmlNodeType.Text
                        Select Case hlavicka
                            Case "MinState"
                                itemStateItems.MinState = rd.Value
                            Case "FeedUrl"
                                itemStateItems.FeedUrl = rd.Value
                        End Select
                    Case XmlNodeType.EndElement
                        ' Entries are appended only at their end tag, so ColStateItems follows
                        ' document order.
                        If rd.Name = "StateItems" Then
                            ColStateItems.Add(itemStateItems)
                        End If
                End Select
            Loop
        End Using

    End Sub
    ''' <summary>
    ''' Returns the list position of the first entry with this Index, or -1. After removing the
    ''' entry at position 0 from three, Index 2 is found at position 1.
    ''' </summary>
    Public Function GetItemsWithThisIndex(index As Integer) As Integer
        For i As Integer = 0 To ColStateItems.Count - 1
            If ColStateItems.Item(i).Index = index Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Created with the instance, so loading always appends to an empty list.
    ''' </summary>
    Private _StateItems As New List(Of StateItemsItem)
    Public Property ColStateItems() As List(Of StateItemsItem)
        Get
            Return _StateItems
        End Get
        Set(ByVal value As List(Of StateItemsItem))
            _StateItems = value
        End Set
    End Property
End Class
Public Class StateItemsItem
    Private _MinState As Boolean = False
    Public Property MinState() As Boolean
        Get
            Return _MinState
        End Get
        Set(ByVal value As Boolean)
            _MinState = value
        End Set
    End Property
    Private _FeedUrl As String = ""
    Public Property FeedUrl() As String
        Get
            Return _FeedUrl
        End Get
        Set(ByVal value As String)
            _FeedUrl = value
        End Set
    End Property
    ''' <summary>
    ''' Not persisted by Save; assigned from document order on each load.
    ''' </summary>
    Private _Index As Integer
    Public Property Index() As Integer
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            _Index = value
        End Set
    End Property
End Class
