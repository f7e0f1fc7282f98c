' Holds one RSS feed: channel-level text properties plus a list of RssFeedItem entries. The
' parameterised constructor loads it and Save writes it back. The constructor turns an embedded
' resource, a raw XML string or an isolated-storage file into an XmlReader. It then walks the
' nodes once, sending each Text or CDATA value to a channel property or to the item being built,
' depending on the last start tag seen. Save writes only the items, under
' RootRssFeed/items/RssFeed, using element names the item branch of the parser also accepts, so a
' saved file can be reloaded with SourceXML.localFile.
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Windows
Imports System.Windows.Resources
Imports System.Xml

Public Class ClsRssFeed
    ''' <summary>
    ''' Writes to isolated storage under FileName, which only the localFile constructor path
    ''' assigns, so for other sources the caller must set it first. FileMode.Create truncates any
    ''' existing file, so each call replaces the whole saved feed instead of appending. Channel
    ''' properties such as title and link are not written, so after reloading the saved file they
    ''' come back as empty strings.
    ''' </summary>
    Public Function Save()
        Dim Store As System.IO.IsolatedStorage.IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForAssembly
        Using Stream As New IsolatedStorageFileStream(Me.FileName, FileMode.Create, Store)

            Dim idx As Integer
            Dim xmlWriterSettings As New XmlWriterSettings
            xmlWriterSettings.Indent = True
            ' The writer sits inside the stream's Using block and is disposed first, so its
            ' buffered output reaches the file before the stream closes.
            Using writer As XmlWriter = XmlWriter.Create(Stream, xmlWriterSettings)
                writer.WriteStartElement("RootRssFeed")
                writer.WriteStartElement("items")
                ' One RssFeed element per list entry, in list order. Index is not written, so
                ' reloading numbers the items again from 0 in this order.
                For idx = 0 To Me.ColRssFeed.Count - 1
                    writer.WriteStartElement("RssFeed")
                    ' Each child name matches a case in the constructor's item branch, and
                    ' WriteElementString escapes markup characters, so values come back as Text
                    ' nodes rather than CDATA.
                    writer.WriteElementString("Read", Me.ColRssFeed(idx).Read)
                    writer.WriteElementString("i_title", Me.ColRssFeed(idx).i_title)
                    writer.WriteElementString("i_link", Me.ColRssFeed(idx).i_link)
                    writer.WriteElementString("i_description", Me.ColRssFeed(idx).i_description)
                    writer.WriteElementString("author", Me.ColRssFeed(idx).author)
                    writer.WriteElementString("i_category", Me.ColRssFeed(idx).i_category)
                    writer.WriteElementString("comments", Me.ColRssFeed(idx).comments)
                    writer.WriteElementString("enclosure", Me.ColRssFeed(idx).enclosure)
                    writer.WriteElementString("guid", Me.ColRssFeed(idx).guid)
                    writer.WriteElementString("i_pubDate", Me.ColRssFeed(idx).i_pubDate)
                    writer.WriteElementString("source", Me.ColRssFeed(idx).source)
                    writer.WriteElementString("exists", Me.ColRssFeed(idx).exists)
                    ' Closes RssFeed; the parser adds an item to the list when it meets this end
                    ' tag.
                    writer.WriteEndElement()
                Next
                ' Closes items and then RootRssFeed; the parser matches neither name, so they only
                ' wrap the entries.
                writer.WriteEndElement()
                writer.WriteEndElement()
                writer.Flush()
                Dim XmlString As String = writer.ToString
            End Using 'wrtier
        End Using 'stream
    End Function


    ''' <summary>
    ''' Isolated-storage name used by Save; among the shown paths only the localFile constructor
    ''' branch assigns it.
    ''' </summary>
    Public FileName As String
    ''' <summary>
    ''' Records which SourceXML branch built this object; the parameterless constructor leaves it
    ''' unassigned.
    ''' </summary>
    Public CurrentLocation As SourceXML 'cette va nous simplifier la vie

    ''' <summary>
    ''' Backing list for ColRssFeed, created here so the parser can add to it and Save can iterate
    ''' it without first building a list.
    ''' </summary>
    Private _RssFeed As New List(Of RssFeedItem)
    ''' <summary>
    ''' Channel fields start as empty strings, so a property whose element is absent from the feed
    ''' reads as "" rather than Nothing.
    ''' </summary>
    Private _title As String = ""
    Private _link As String = ""
    Private _description As String = ""
    Private _language As String = ""
    Private _managingEditor As String = ""
    Private _webMaster As String = ""
    Private _pubDate As String = ""
    Private _lastBuildDate As String = ""
    Private _category As String = ""
    Private _generator As String = ""
    Private _docs As String = ""
    Private _cloud As String = ""
    Private _ttl As String = ""
    Private _image_url As String = ""
    Private _image_link As String = ""
    Private _image_description As String = ""
    Private _image_title As String = ""
    Private _rating As String = ""
    Private _textInput As String = ""
    Private _skipHours As String = ""
    Private _skipDays As String = ""
    ''' <summary>
    ''' Stays 0 unless an ImageWidth element is parsed before the first item.
    ''' </summary>
    Private _ImageWidth As Int64 = 0

    ''' <summary>
    ''' Builds an empty feed with no items and no FileName, for code that fills ColRssFeed itself
    ''' before calling Save.
    ''' </summary>
    Sub New()

    End Sub
    'cette partie va me permettre de passer un fichier xml de l'extérieur afin de mieux le controler
    Sub New(ByVal XmlFileName As String, ByVal source As SourceXML)
        Dim reader As XmlReader
        Dim stream As Stream
        ' For EmbeddedFile XmlFileName is a resource name and for XMLString it is the XML text
        ' itself; only localFile treats it as a storage file name.
        Select Case source
            Case SourceXML.EmbeddedFile 'si c'est un fichier qui est inclus dans le xap

                ' The name is resolved against the program's own folder.
                stream = FeedTextHelpers.GetResourceStream(XmlFileName)
                reader = XmlReader.Create(stream)
                Me.CurrentLocation = SourceXML.EmbeddedFile
            Case SourceXML.XMLString 'si c'est une variable string

                ' The argument is parsed directly as markup, so it must be a complete XML
                ' document, not a path.
                reader = XmlReader.Create(New System.IO.StringReader(XmlFileName))
                Me.CurrentLocation = SourceXML.XMLString
            Case SourceXML.localFile 'le fichier est dans l'Isolated Storage
                ' FileName is set before the existence check, so an object built for a missing
                ' file can still Save under that name.
                Me.FileName = XmlFileName
                If IsoStorage.fileExist(XmlFileName) = False Then
                    ' Leaving here gives an empty feed with no items and CurrentLocation unset.
                    Exit Sub
                End If

                Dim IsoStore As System.IO.IsolatedStorage.IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForAssembly
                ' The whole file is read into memory and the store released before parsing, so the
                ' file is not held open while the reader walks the text.
                Dim sr As New StreamReader(IsoStore.OpenFile(XmlFileName, FileMode.Open, FileAccess.Read))
                Dim strContent As String = sr.ReadToEnd
                sr.Close()
                IsoStore.Dispose()
                reader = XmlReader.Create(New System.IO.StringReader(strContent))
                Me.CurrentLocation = SourceXML.localFile
        End Select


        Using reader
            'Instanciation des objets & initialisation des variables


            Dim CurrentElement As String = ""

            ' Set on the first item or RssFeed start tag and never cleared. From then on every
            ' Text or CDATA node is treated as item content, and channel elements that come after
            ' the first item are not stored on the channel.
            Dim readingChannels As Boolean
            ' True between a non-empty image start tag and its end tag; it sends title and link
            ' text to image_title and image_link.
            Dim readingImage As Boolean
            ' The item being filled; replaced at each item start tag and appended at the matching
            ' end tag.
            Dim itm As RssFeedItem
            ' Counts item start tags from 0 and becomes each item's Index, so Index follows
            ' document order.
            Dim idxItm As Integer


            Do While (reader.Read())

                Select Case reader.NodeType

                    Case XmlNodeType.Element
                        ' CurrentElement holds the last start tag's name and is not cleared at end
                        ' tags; the Text and CDATA cases use it to choose the target property.
                        CurrentElement = reader.Name
                        ' An empty image element produces no EndElement node, so readingImage is
                        ' set only when the element has content; otherwise nothing would ever
                        ' reset it.
                        If CurrentElement = "image" Then readingImage = Not reader.IsEmptyElement
                        'si on rencontre un Item additionnal deviens TRUE
                        If CurrentElement = "item" OrElse CurrentElement = "RssFeed" Then
                            readingChannels = True
                            ' Example: a feed with three item elements gives them Index 0, 1 and 2
                            ' in that order.
                            itm = New RssFeedItem
                            itm.Index = idxItm
                            idxItm += 1
                        End If


                    Case XmlNodeType.CDATA

                        ' CDATA is taken only inside items, and only for title, description and
                        ' link. It is stored without going through FeedTextHelpers.Replace10, and CDATA in
                        ' channel elements is dropped. A later Text node in the same element
                        ' overwrites the value.
                        If readingChannels Then
                            If CurrentElement = "title" Then itm.i_title = reader.Value
                            If CurrentElement = "description" Then itm.i_description = reader.Value
                            If CurrentElement = "link" Then itm.i_link = reader.Value
                        End If

                    Case XmlNodeType.Text
                        ' Channel branch, reached only before the first item start tag.
                        If Not readingChannels Then
                            Select Case CurrentElement
                                Case "title"
                                    ' Only title and link are checked against readingImage.
                                    ' Description, url and the other names go to the same property
                                    ' whether or not they sit inside image.
                                    If readingImage Then
                                        Me.image_title = FeedTextHelpers.Replace10(reader.Value)
                                    Else
                                        Me.title = FeedTextHelpers.Replace10(reader.Value)
                                    End If
                                Case "link"
                                    If readingImage Then
                                        Me.image_link = FeedTextHelpers.Replace10(reader.Value)
                                    Else
                                        Me.link = FeedTextHelpers.Replace10(reader.Value)
                                    End If
                                Case "description"
                                    Me.description = FeedTextHelpers.Replace10(reader.Value)
                                Case "language"
                                    Me.language = FeedTextHelpers.Replace10(reader.Value)
                                Case "managingEditor"
                                    Me.managingEditor = FeedTextHelpers.Replace10(reader.Value)
                                Case "webMaster"
                                    Me.webMaster = FeedTextHelpers.Replace10(reader.Value)
                                Case "pubDate"
                                    Me.pubDate = FeedTextHelpers.Replace10(reader.Value)
                                Case "lastBuildDate"
                                    Me.lastBuildDate = FeedTextHelpers.Replace10(reader.Value)
                                Case "category"
                                    Me.category = FeedTextHelpers.Replace10(reader.Value)
                                Case "generator"
                                    Me.generator = FeedTextHelpers.Replace10(reader.Value)
                                Case "docs"
                                    Me.docs = FeedTextHelpers.Replace10(reader.Value)
                                Case "cloud"
                                    Me.cloud = FeedTextHelpers.Replace10(reader.Value)
                                Case "ttl"
                                    Me.ttl = FeedTextHelpers.Replace10(reader.Value)
                                ' url is stored as image_url wherever it appears before the first
                                ' item.
                                Case "url"
                                    Me.image_url = FeedTextHelpers.Replace10(reader.Value)
                                ' Flat image_link, image_description and image_title elements are
                                ' accepted as well as the nested title and link inside image.
                                Case "image_link"
                                    Me.image_link = FeedTextHelpers.Replace10(reader.Value)
                                Case "image_description"
                                    Me.image_description = FeedTextHelpers.Replace10(reader.Value)
                                Case "image_title"
                                    Me.image_title = FeedTextHelpers.Replace10(reader.Value)
                                Case "rating"
                                    Me.rating = FeedTextHelpers.Replace10(reader.Value)
                                Case "textInput"
                                    Me.textInput = FeedTextHelpers.Replace10(reader.Value)
                                Case "skipHours"
                                    Me.skipHours = FeedTextHelpers.Replace10(reader.Value)
                                Case "skipDays"
                                    Me.skipDays = FeedTextHelpers.Replace10(reader.Value)
                                Case "ImageWidth"
                                    ' The returned value is converted to Int64 on assignment, so
                                    ' text that does not convert raises an exception and stops the
                                    ' constructor.
                                    Me.ImageWidth = FeedTextHelpers.Replace10(reader.Value)
                            End Select

                        Else
                            ' Item branch: cases accept both the RSS element name and the name
                            ' Save writes, for example title and i_title, so this one loop reads a
                            ' downloaded feed and a saved file alike.
                            Select Case CurrentElement
                                ' Read and exists have no RSS element; they come back only from
                                ' files written by Save.
                                Case "Read"
                                    itm.Read = FeedTextHelpers.Replace10(reader.Value)
                                Case "title", "i_title"
                                    itm.i_title = FeedTextHelpers.Replace10(reader.Value)
                                Case "link", "i_link"
                                    itm.i_link = FeedTextHelpers.Replace10(reader.Value)
                                Case "description", "i_description"
                                    itm.i_description = FeedTextHelpers.Replace10(reader.Value)
                                Case "author"
                                    itm.author = FeedTextHelpers.Replace10(reader.Value)
                                Case "category", "i_category"
                                    itm.i_category = FeedTextHelpers.Replace10(reader.Value)
                                Case "comments"
                                    ' "#IS#" stays until FillinExtraField has split the entries at "=".
                                    itm.comments = reader.Value.Replace(vbLf, "")
                                Case "enclosure"
                                    itm.enclosure = FeedTextHelpers.Replace10(reader.Value)
                                Case "guid"
                                    itm.guid = FeedTextHelpers.Replace10(reader.Value)
                                Case "pubDate", "i_pubDate"
                                    itm.i_pubDate = FeedTextHelpers.Replace10(reader.Value)
                                Case "source"
                                    itm.source = FeedTextHelpers.Replace10(reader.Value)
                                Case "exists"
                                    itm.exists = FeedTextHelpers.Replace10(reader.Value)
                            End Select

                        End If


                    Case XmlNodeType.EndElement
                        ' Clearing readingImage here sends later title and link text back to the
                        ' channel properties.
                        If reader.Name = "image" Then readingImage = False
                        ' Items are appended at their end tag in document order, so right after
                        ' parsing each list position equals its item's Index.
                        If reader.Name = "item" OrElse reader.Name = "RssFeed" Then
                            Me.ColRssFeed.Add(itm)
                        End If
                End Select

            Loop

        End Using
    End Sub

    ''' <summary>
    ''' Maps a parse-time Index to the item's current list position by linear search, returning the
    ''' first match or -1 when none matches. Example: items with Index 0, 1, 2; after removing
    ''' position 0 the list holds 1 and 2, and GetItemsWithThisIndex(2) returns 1.
    ''' </summary>
    Public Function GetItemsWithThisIndex(ByVal index As Integer) As Integer
        For i As Integer = 0 To Me.ColRssFeed.Count - 1
            If Me.ColRssFeed(i).Index = index Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Setting this replaces the list that Save writes and GetItemsWithThisIndex searches; Index
    ''' values in the new list are kept as they are.
    ''' </summary>
    Property ColRssFeed() As List(Of RssFeedItem)
        Get
            Return Me._RssFeed
        End Get
        Set(ByVal value As List(Of RssFeedItem))
            Me._RssFeed = value
        End Set
    End Property

    ''' <summary>
    ''' The constructor fills the channel properties below only from text before the first item, and
    ''' Save does not write them.
    ''' </summary>
    Public Property title() As String
        Get
            Return Me._title
        End Get
        Set(ByVal value As String)
            Me._title = value
        End Set
    End Property

    Public Property link() As String
        Get
            Return Me._link
        End Get
        Set(ByVal value As String)
            Me._link = value
        End Set
    End Property

    Public Property description() As String
        Get
            Return Me._description
        End Get
        Set(ByVal value As String)
            Me._description = value
        End Set
    End Property

    Public Property language() As String
        Get
            Return Me._language
        End Get
        Set(ByVal value As String)
            Me._language = value
        End Set
    End Property

    Public Property managingEditor() As String
        Get
            Return Me._managingEditor
        End Get
        Set(ByVal value As String)
            Me._managingEditor = value
        End Set
    End Property

    Public Property webMaster() As String
        Get
            Return Me._webMaster
        End Get
        Set(ByVal value As String)
            Me._webMaster = value
        End Set
    End Property

    Public Property pubDate() As String
        Get
            Return Me._pubDate
        End Get
        Set(ByVal value As String)
            Me._pubDate = value
        End Set
    End Property

    Public Property lastBuildDate() As String
        Get
            Return Me._lastBuildDate
        End Get
        Set(ByVal value As String)
            Me._lastBuildDate = value
        End Set
    End Property

    Public Property category() As String
        Get
            Return Me._category
        End Get
        Set(ByVal value As String)
            Me._category = value
        End Set
    End Property

    Public Property generator() As String
        Get
            Return Me._generator
        End Get
        Set(ByVal value As String)
            Me._generator = value
        End Set
    End Property

    Public Property docs() As String
        Get
            Return Me._docs
        End Get
        Set(ByVal value As String)
            Me._docs = value
        End Set
    End Property

    Public Property cloud() As String
        Get
            Return Me._cloud
        End Get
        Set(ByVal value As String)
            Me._cloud = value
        End Set
    End Property

    Public Property ttl() As String
        Get
            Return Me._ttl
        End Get
        Set(ByVal value As String)
            Me._ttl = value
        End Set
    End Property

    Public Property image_url() As String
        Get
            Return Me._image_url
        End Get
        Set(ByVal value As String)
            Me._image_url = value
        End Set
    End Property

    Public Property image_link() As String
        Get
            Return Me._image_link
        End Get
        Set(ByVal value As String)
            Me._image_link = value
        End Set
    End Property

    Public Property image_description() As String
        Get
            Return Me._image_description
        End Get
        Set(ByVal value As String)
            Me._image_description = value
        End Set
    End Property

    Public Property image_title() As String
        Get
            Return Me._image_title
        End Get
        Set(ByVal value As String)
            Me._image_title = value
        End Set
    End Property

    Public Property rating() As String
        Get
            Return Me._rating
        End Get
        Set(ByVal value As String)
            Me._rating = value
        End Set
    End Property

    Public Property textInput() As String
        Get
            Return Me._textInput
        End Get
        Set(ByVal value As String)
            Me._textInput = value
        End Set
    End Property

    Public Property skipHours() As String
        Get
            Return Me._skipHours
        End Get
        Set(ByVal value As String)
            Me._skipHours = value
        End Set
    End Property

    Public Property skipDays() As String
        Get
            Return Me._skipDays
        End Get
        Set(ByVal value As String)
            Me._skipDays = value
        End Set
    End Property

    ''' <summary>
    ''' The only numeric channel value; it is filled by converting the ImageWidth element's text.
    ''' </summary>
    Public Property ImageWidth() As Int64
        Get
            Return Me._ImageWidth
        End Get
        Set(ByVal value As Int64)
            Me._ImageWidth = value
        End Set
    End Property

End Class
