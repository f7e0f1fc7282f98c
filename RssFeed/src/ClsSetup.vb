' Keeps page-wide settings and an ordered list of per-feed settings, and reads them from an
' embedded resource, an XML string or an isolated-storage file. The loading constructor picks a
' reader by source and walks its nodes once. It remembers the last element name and sends each
' text node to a page property, or, once an item element has been seen, to the SetupItem being
' built. That item is appended to ColSetup when its element closes. Save writes the same element
' names in the order the constructor needs, and Index is renumbered on each load rather than
' saved.
Imports System.Xml
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Windows

Public Class ClsSetup
    ''' <summary>
    ''' Isolated-storage file name used by Save. Only the localFile load path sets it, so an
    ''' instance from another source or from New() needs it assigned before saving.
    ''' </summary>
    Public FileName As String
    ''' <summary>
    ''' Records which of the three load paths filled this instance; New() leaves it at the enum's
    ''' default value.
    ''' </summary>
    Public CurrentLocation As SourceXML
    'save
    Public Function Save()
        ' The per-user, per-assembly store is the same one the localFile constructor path opens,
        ' so a name saved here is found there on the next load.
        Using MyStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForAssembly()
            ' FileMode.Create replaces any existing file of that name, so each save rewrites the
            ' whole document rather than appending to it.
            Using MyFileStream As New IsolatedStorageFileStream(FileName, FileMode.Create, MyStore)
                'Using extra settings to have a nice indented "human readable XML" layout
                Dim xmlSettings As New XmlWriterSettings()
                ' Indenting adds whitespace between elements, which the reader reports as
                ' whitespace nodes rather than text, so it does not disturb loading.
                xmlSettings.Indent = True

                'Create the XmlWriter

                Using xmlOut As XmlWriter = XmlWriter.Create(MyFileStream, xmlSettings)

                    'Write the Root Element

                    xmlOut.WriteStartElement("RootSetup")
                    ' The page options come first, before the first item, where the loader reads them.
                    xmlOut.WriteElementString("Width", Width)
                    ' Boolean properties are converted by VB to the text "True" or "False" here,
                    ' which the constructor turns back through FeedTextHelpers.ConvertToBoolaen.
                    xmlOut.WriteElementString("FitToPage", FitToPage)
                    xmlOut.WriteElementString("FrameLayout", FrameLayout)
                    xmlOut.WriteElementString("TargetFrame", TargetFrame)
                    ' A Long is written as its decimal text, so 120 becomes "120"; loading
                    ' converts it back, and non-numeric text there makes that conversion throw.
                    xmlOut.WriteElementString("MinimumHeightItem", MinimumHeightItem)
                    xmlOut.WriteElementString("FrameBackground", FrameBackground)
                    xmlOut.WriteElementString("StartPage", StartPage)
                    ' The constructor never checks for "items" itself; only the start and end tags
                    ' of each item matter to it.
                    xmlOut.WriteStartElement("items") 'Items Element

                    'Write the item element the loader reads, once for each item
                    For xi As Integer = 0 To ColSetup.Count - 1
                        ' Items are written in list order, and since Index is not saved, a reload
                        ' numbers them 0, 1, 2 by this order.
                        xmlOut.WriteStartElement("item")
                        xmlOut.WriteElementString("MinState", ColSetup(xi).MinState)
                        xmlOut.WriteElementString("feedName", ColSetup(xi).feedName)
                        xmlOut.WriteElementString("FeedUrl", ColSetup(xi).FeedUrl)
                        xmlOut.WriteElementString("HeightItem", ColSetup(xi).HeightItem)
                        xmlOut.WriteElementString("SchemaColors", ColSetup(xi).SchemaColors)
                        xmlOut.WriteElementString("FeedBackGroundPicture", ColSetup(xi).FeedBackGroundPicture)
                        xmlOut.WriteElementString("FeedPicture", ColSetup(xi).FeedPicture)
                        xmlOut.WriteElementString("VisibleAutor", ColSetup(xi).VisibleAutor)
                        xmlOut.WriteElementString("VisibleDate", ColSetup(xi).VisibleDate)
                        xmlOut.WriteElementString("FontSize", ColSetup(xi).FontSize)
                        xmlOut.WriteElementString("DescriptionVisible", ColSetup(xi).DescriptionVisible)
                        xmlOut.WriteElementString("ItemBorder", ColSetup(xi).ItemBorder)
                        xmlOut.WriteElementString("TargetLink", ColSetup(xi).TargetLink)
                        xmlOut.WriteElementString("HostID", ColSetup(xi).HostID)
                        xmlOut.WriteElementString("HeightTarget", ColSetup(xi).HeightTarget)
                        xmlOut.WriteElementString("HiddenMenu", ColSetup(xi).HiddenMenu)
                        xmlOut.WriteElementString("Local", ColSetup(xi).Local)
                        xmlOut.WriteElementString("Encoding", ColSetup(xi).Encoding)
                        ' The end tag of each item is what makes the constructor add it to
                        ' ColSetup, so every item must be closed before the next opens.
                        xmlOut.WriteEndElement()
                    Next

                    xmlOut.WriteEndElement() 'end items

                    'Close the RootSetup Element

                    xmlOut.WriteEndElement()

                    'Flush the XmlWriter

                    xmlOut.Flush()
                    xmlOut.ToString()
                End Using
            End Using
        End Using
    End Function


    ''' <summary>
    ''' Empty instance with default values, an empty ColSetup and no FileName, for settings built in
    ''' code and saved once FileName is set.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' XmlFileName is a resource name, the XML text itself or an isolated-storage file name,
    ''' depending on source.
    ''' </summary>
    Public Sub New(ByVal XmlFileName As String, ByVal source As SourceXML)
        Dim rd As XmlReader
        Select Case source
            Case RssFeed.SourceXML.EmbeddedFile
                Dim s = FeedTextHelpers.GetResourceStream(XmlFileName)
                Dim xmlIn As New XmlReaderSettings()
                ' CloseInput makes disposing the reader at the end of the Using block also close
                ' the resource stream.
                xmlIn.CloseInput = True
                rd = Xml.XmlReader.Create(s, xmlIn)
                CurrentLocation = SourceXML.EmbeddedFile
            Case RssFeed.SourceXML.XMLString
                ' The string itself is the document here, and FileName stays Nothing.
                Dim sw As New StringReader(XmlFileName)
                rd = Xml.XmlReader.Create(sw)
                CurrentLocation = SourceXML.XMLString
            Case RssFeed.SourceXML.localFile
                ' FileName is set before the existence check, so a missing file leaves an instance
                ' with default values and an empty ColSetup that can still be saved under that
                ' name.
                FileName = XmlFileName
                If IsoStorage.fileExist(XmlFileName) = False Then Exit Sub
                Dim st As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForAssembly()
                ' The whole file is read into memory, and the reader and store are released before
                ' parsing, so no isolated-storage handle stays open while the XML is walked.
                Dim file = New System.IO.StreamReader(st.OpenFile(XmlFileName, FileMode.Open, FileAccess.Read))
                Dim data = file.ReadToEnd()
                file.Close()
                st.Dispose()
                Dim sw As New StringReader(data)

                rd = Xml.XmlReader.Create(sw)
                CurrentLocation = SourceXML.localFile
        End Select
        Using rd
            ' Holds the name of the latest start element. It is not cleared at end tags, but
            ' whitespace between elements is not a Text node, so only an element's own text is
            ' applied to it.
            Dim hlavicka As String = ""
            ' Turns True at the first item and is never reset. Any page option appearing after an
            ' item therefore reaches the item Select, which has no case for it, and is dropped.
            Dim itemFind As Boolean
            Dim itemSetup As SetupItem
            ' Numbers items in document order, so three items get Index 0, 1 and 2.
            Dim IIdx As Integer
            Do While rd.Read()
                Select Case rd.NodeType
                    Case XmlNodeType.Element
                        hlavicka = rd.Name
                        If hlavicka = "item" Then
                            itemFind = True
                            itemSetup = New SetupItem
                            itemSetup.Index = IIdx
                            IIdx += 1
                        End If
                    ' An empty element such as FeedUrl with no content produces no Text node, so
                    ' the property keeps its default "", False or 0.
                    Case XmlNodeType.Text
                        If itemFind = False Then
                            Select Case hlavicka
                                Case "Width"
                                    ' Width and the other string options are stored as read.
                                    ' MinimumHeightItem is Long, so its text goes through VB's
                                    ' string-to-number conversion: "40" gives 40 and "abc" throws.
                                    Width = rd.Value
                                Case "FitToPage"
                                    ' The two page Booleans go through the helper, while item
                                    ' Booleans below rely on VB's implicit conversion of the text.
                                    FitToPage = FeedTextHelpers.ConvertToBoolaen(rd.Value)
                                Case "FrameLayout"
                                    FrameLayout = FeedTextHelpers.ConvertToBoolaen(rd.Value)
                                Case "TargetFrame"
                                    TargetFrame = rd.Value
                                Case "MinimumHeightItem"
                                    MinimumHeightItem = rd.Value
                                Case "FrameBackground"
                                    FrameBackground = rd.Value
                                Case "StartPage"
                                    StartPage = rd.Value
                            End Select
                        Else
                            Select Case hlavicka
                                Case "MinState"
                                    ' The Boolean and Long item properties take their text by
                                    ' implicit VB conversion, so "True" becomes True and "12"
                                    ' becomes 12.
                                    itemSetup.MinState = rd.Value
                                Case "feedName"
                                    itemSetup.feedName = rd.Value
                                Case "FeedUrl"
                                    itemSetup.FeedUrl = rd.Value
                                Case "HeightItem"
                                    itemSetup.HeightItem = rd.Value
                                Case "SchemaColors"
                                    itemSetup.SchemaColors = rd.Value
                                Case "FeedBackGroundPicture"
                                    itemSetup.FeedBackGroundPicture = rd.Value
                                Case "FeedPicture"
                                    itemSetup.FeedPicture = rd.Value
                                Case "VisibleAutor"
                                    itemSetup.VisibleAutor = rd.Value
                                Case "VisibleDate"
                                    itemSetup.VisibleDate = rd.Value
                                Case "FontSize"
                                    itemSetup.FontSize = rd.Value
                                Case "DescriptionVisible"
                                    itemSetup.DescriptionVisible = rd.Value
                                Case "ItemBorder"
                                    itemSetup.ItemBorder = rd.Value
                                Case "TargetLink"
                                    itemSetup.TargetLink = rd.Value
                                Case "HostID"
                                    itemSetup.HostID = rd.Value
                                Case "HeightTarget"
                                    itemSetup.HeightTarget = rd.Value
                                Case "HiddenMenu"
                                    itemSetup.HiddenMenu = rd.Value
                                Case "Local"
                                    itemSetup.Local = rd.Value
                                Case "Encoding"
                                    itemSetup.Encoding = rd.Value
                            End Select

                        End If
                    ' Items are added only at their end tag, in document order, to a list that
                    ' starts empty, so after loading ColSetup holds the document's closed items in
                    ' order.
                    Case XmlNodeType.EndElement
                        If rd.Name = "item" Then
                            ColSetup.Add(itemSetup)
                        End If
                End Select
            Loop
        End Using

    End Sub

    ''' <summary>
    ''' Linear search returning the list position of the first item whose Index matches, or -1 when
    ''' none does. With items of Index 0, 1 and 2, removing the first makes index 2 return position
    ''' 1 and index 0 return -1.
    ''' </summary>
    Public Function GetItemsWithThisIndex(index As Integer) As Integer
        For i As Integer = 0 To ColSetup.Count - 1
            If ColSetup.Item(i).Index = index Then Return i
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Created with the instance, so a fresh or loaded object always has a list to add to;
    ''' assigning a new list through the setter drops the loaded items.
    ''' </summary>
    Private _Setup As New List(Of SetupItem)
    Public Property ColSetup() As List(Of SetupItem)
        Get
            Return _Setup
        End Get
        Set(ByVal value As List(Of SetupItem))
            _Setup = value
        End Set
    End Property
    ''' <summary>
    ''' Page-wide options start as empty text, False or 0 and keep those values when the loaded XML
    ''' lacks the element.
    ''' </summary>
    Private _Width As String = ""
    Public Property Width() As String
        Get
            Return _Width
        End Get
        Set(ByVal value As String)
            _Width = value
        End Set
    End Property
    Private _FitToPage As Boolean = False
    Public Property FitToPage() As Boolean
        Get
            Return _FitToPage
        End Get
        Set(ByVal value As Boolean)
            _FitToPage = value
        End Set
    End Property
    Private _FrameLayout As Boolean = False
    Public Property FrameLayout() As Boolean
        Get
            Return _FrameLayout
        End Get
        Set(ByVal value As Boolean)
            _FrameLayout = value
        End Set
    End Property
    Private _TargetFrame As String = ""
    Public Property TargetFrame() As String
        Get
            Return _TargetFrame
        End Get
        Set(ByVal value As String)
            _TargetFrame = value
        End Set
    End Property
    Private _MinimumHeightItem As Long = 0
    Public Property MinimumHeightItem() As Long
        Get
            Return _MinimumHeightItem
        End Get
        Set(ByVal value As Long)
            _MinimumHeightItem = value
        End Set
    End Property
    Private _FrameBackground As String = ""
    Public Property FrameBackground() As String
        Get
            Return _FrameBackground
        End Get
        Set(ByVal value As String)
            _FrameBackground = value
        End Set
    End Property
    Private _StartPage As String = ""
    Public Property StartPage() As String
        Get
            Return _StartPage
        End Get
        Set(ByVal value As String)
            _StartPage = value
        End Set
    End Property
End Class
''' <summary>
''' One feed's settings, one per item element; these field defaults are what a missing or empty
''' child element leaves in place.
''' </summary>
Public Class SetupItem
    Private _MinState As Boolean = False
    Public Property MinState() As Boolean
        Get
            Return _MinState
        End Get
        Set(ByVal value As Boolean)
            _MinState = value
        End Set
    End Property
    Private _feedName As String = ""
    Public Property feedName() As String
        Get
            Return _feedName
        End Get
        Set(ByVal value As String)
            _feedName = value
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
    Private _HeightItem As String = ""
    Public Property HeightItem() As String
        Get
            Return _HeightItem
        End Get
        Set(ByVal value As String)
            _HeightItem = value
        End Set
    End Property
    Private _SchemaColors As String = ""
    Public Property SchemaColors() As String
        Get
            Return _SchemaColors
        End Get
        Set(ByVal value As String)
            _SchemaColors = value
        End Set
    End Property
    Private _FeedBackGroundPicture As String = ""
    Public Property FeedBackGroundPicture() As String
        Get
            Return _FeedBackGroundPicture
        End Get
        Set(ByVal value As String)
            _FeedBackGroundPicture = value
        End Set
    End Property
    Private _FeedPicture As String = ""
    Public Property FeedPicture() As String
        Get
            Return _FeedPicture
        End Get
        Set(ByVal value As String)
            _FeedPicture = value
        End Set
    End Property
    Private _VisibleAutor As Long = 0
    Public Property VisibleAutor() As Long
        Get
            Return _VisibleAutor
        End Get
        Set(ByVal value As Long)
            _VisibleAutor = value
        End Set
    End Property
    Private _VisibleDate As Long = 0
    Public Property VisibleDate() As Long
        Get
            Return _VisibleDate
        End Get
        Set(ByVal value As Long)
            _VisibleDate = value
        End Set
    End Property
    Private _FontSize As Long = 0
    Public Property FontSize() As Long
        Get
            Return _FontSize
        End Get
        Set(ByVal value As Long)
            _FontSize = value
        End Set
    End Property
    Private _DescriptionVisible As Boolean = False
    Public Property DescriptionVisible() As Boolean
        Get
            Return _DescriptionVisible
        End Get
        Set(ByVal value As Boolean)
            _DescriptionVisible = value
        End Set
    End Property
    Private _ItemBorder As Boolean = False
    Public Property ItemBorder() As Boolean
        Get
            Return _ItemBorder
        End Get
        Set(ByVal value As Boolean)
            _ItemBorder = value
        End Set
    End Property
    Private _TargetLink As String = ""
    Public Property TargetLink() As String
        Get
            Return _TargetLink
        End Get
        Set(ByVal value As String)
            _TargetLink = value
        End Set
    End Property
    Private _HostID As String = ""
    Public Property HostID() As String
        Get
            Return _HostID
        End Get
        Set(ByVal value As String)
            _HostID = value
        End Set
    End Property
    Private _HeightTarget As Long = 0
    Public Property HeightTarget() As Long
        Get
            Return _HeightTarget
        End Get
        Set(ByVal value As Long)
            _HeightTarget = value
        End Set
    End Property
    Private _HiddenMenu As Boolean = False
    Public Property HiddenMenu() As Boolean
        Get
            Return _HiddenMenu
        End Get
        Set(ByVal value As Boolean)
            _HiddenMenu = value
        End Set
    End Property
    Private _Local As Boolean = False
    Public Property Local() As Boolean
        Get
            Return _Local
        End Get
        Set(ByVal value As Boolean)
            _Local = value
        End Set
    End Property
    Private _Encoding As String = ""
    Public Property Encoding() As String
        Get
            Return _Encoding
        End Get
        Set(ByVal value As String)
            _Encoding = value
        End Set
    End Property
    ''' <summary>
    ''' Index is not written by Save. The constructor assigns it from document order, and
    ''' GetItemsWithThisIndex looks items up by it, so it stays tied to an item after others are
    ''' removed from the list.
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
