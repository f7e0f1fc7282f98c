' Loads and saves the feed reader's setup: one set of page-wide settings plus an ordered list of
' per-feed SetupItem entries. The constructor picks an XML source (a path or URI, a string of XML
' text, or a file in the application's isolated storage) and walks it with a forward-only reader.
' Each text value goes either into a ClsSetup property or into the SetupItem being built, and each
' finished item is appended to ColSetup. Save writes the same element names back to isolated
' storage under FileName, so its output can be reread through the localFile constructor.
' GetItemsWithThisIndex maps an item's Index back to its current list position.
Imports System.IO.IsolatedStorage
Imports Settings
Imports System.Windows
Imports System.Xml

Public Class ClsSetup
    ''' <summary>
    ''' Isolated storage name that Save writes to. Only the localFile constructor branch assigns it,
    ''' so other construction paths need it set before Save is called.
    ''' </summary>
    Public FileName As String
    ''' <summary>
    ''' If a localFile path does not exist, the constructor exits before assigning this, so it stays
    ''' 0, which matches no SourceXML member.
    ''' </summary>
    Public CurrentLocation As SourceXML
    ''' <summary>
    ''' Starts as an empty list, so ColSetup is not Nothing unless a caller assigns Nothing through
    ''' the setter.
    ''' </summary>
    Private _Setup As New List(Of SetupItem)
    Public Function Save()
        ' FileMode.Create replaces any existing file of the same name, so every save rewrites the
        ' whole setup.
        Dim myIsolatedStorage As IsolatedStorageFile =
               IsolatedStorageFile.GetUserStoreForApplication()

        ' Create a new xmlSettings file and open it.
        Using myIsolatedStorageStream As New _
            IsolatedStorageFileStream(FileName, IO.FileMode.Create,
                                      myIsolatedStorage)
            Dim xmlOut As XmlWriterSettings = New XmlWriterSettings()
            xmlOut.Indent = True

            'Create an 'XmlWriter' for writing to the xmlSettings file 
            'with the desired settings.
            Using writer As XmlWriter = XmlWriter.Create(
                                        myIsolatedStorageStream, xmlOut)
                ' Page-wide settings are written before the items because the reader only applies
                ' them while no item element has been seen yet.
                writer.WriteStartElement("RootSetup")
                ' Boolean and Long properties are turned into text implicitly, so a Boolean is
                ' written as "True" or "False".
                writer.WriteElementString("Width", Width)
                writer.WriteElementString("FitToPage", FitToPage)
                writer.WriteElementString("FrameLayout", FrameLayout)
                writer.WriteElementString("TargetFrame", TargetFrame)
                writer.WriteElementString("MinimumHeightItem", MinimumHeightItem)
                writer.WriteElementString("FrameBackground", FrameBackground)
                writer.WriteElementString("StartPage", StartPage)
                ' The "items" wrapper is ignored by the reader because only elements named "item"
                ' or "Setup" start an entry.
                writer.WriteStartElement("items")
                ' List order becomes document order, and the reader numbers entries from it. Index
                ' itself is not written, so after deleting the first of three items and saving,
                ' the survivors reload with Index 0 and 1.
                For i = 0 To ColSetup.Count - 1
                    writer.WriteStartElement("Setup")
                    writer.WriteElementString("MinState", ColSetup(i).MinState)
                    writer.WriteElementString("feedName", ColSetup(i).feedName)
                    writer.WriteElementString("FeedUrl", ColSetup(i).FeedUrl)
                    writer.WriteElementString("HeightItem", ColSetup(i).HeightItem)
                    writer.WriteElementString("SchemaColors", ColSetup(i).SchemaColors)
                    writer.WriteElementString("FeedBackGroundPicture",
                                              ColSetup(i).FeedBackGroundPicture)
                    writer.WriteElementString("FeedPicture", ColSetup(i).FeedPicture)
                    writer.WriteElementString("VisibleAutor", ColSetup(i).VisibleAutor)
                    writer.WriteElementString("VisibleDate", ColSetup(i).VisibleDate)
                    writer.WriteElementString("FontSize", ColSetup(i).FontSize)
                    writer.WriteElementString("DescriptionVisible",
                                              ColSetup(i).DescriptionVisible)
                    writer.WriteElementString("ItemBorder", ColSetup(i).ItemBorder)
                    writer.WriteElementString("TargetLink", ColSetup(i).TargetLink)
                    writer.WriteElementString("HostID", ColSetup(i).HostID)
                    writer.WriteElementString("HeightTarget", ColSetup(i).HeightTarget)
                    writer.WriteElementString("HiddenMenu", ColSetup(i).HiddenMenu)
                    writer.WriteElementString("Local", ColSetup(i).Local)
                    writer.WriteElementString("Encoding", ColSetup(i).Encoding)
                    ' Closes this Setup element. The next two calls close "items" and then
                    ' "RootSetup".
                    writer.WriteEndElement()
                Next
                writer.WriteEndElement()

                ' End body.
                writer.WriteEndElement()
                ' Flushes buffered output to the stream before both Using blocks dispose the
                ' writer and the file stream.
                writer.Flush()
                Dim test As String = writer.ToString
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Leaves every setting at its field default, ColSetup empty and FileName Nothing.
    ''' </summary>
    Sub New()
    End Sub
    ''' <summary>
    ''' XmlFileName is read as a path or URI, as raw XML text, or as an isolated storage name,
    ''' depending on source.
    ''' </summary>
    Sub New(ByVal XmlFileName As String, ByVal source As SourceXML)
        Dim isItem As Boolean
        Dim xmlR As Xml.XmlReader
        Select Case source
            Case SourceXML.EmbeddedFile
                ' XmlReader.Create resolves the string as a URI or path relative to the
                ' application.
                xmlR = Xml.XmlReader.Create(XmlFileName)
                CurrentLocation = SourceXML.EmbeddedFile

            Case SourceXML.XMLString
                ' Here the parameter is the XML document itself, wrapped in a StringReader.
                xmlR = Xml.XmlReader.Create(New IO.StringReader(XmlFileName))
                CurrentLocation = SourceXML.XMLString

            Case SourceXML.localFile
                FileName = XmlFileName
                ' A missing file is not an error. The setup keeps its defaults and an empty list,
                ' and FileName is already set, so a later Save creates the file.
                If IsoStorage.fileExist(XmlFileName) = False Then
                    Exit Sub
                End If
                Dim xmlIn As New XmlReaderSettings()
                ' CloseInput makes disposing the reader also close the isolated storage stream it
                ' was given.
                xmlIn.CloseInput = True
                xmlR = Xml.XmlReader.Create(New IsolatedStorageFileStream(XmlFileName, IO.FileMode.Open,
                                            IsolatedStorageFile.GetUserStoreForApplication()), xmlIn)
                CurrentLocation = SourceXML.localFile
        End Select
        Dim indexItems As Integer
        Dim currentElement As String
        Dim item As SetupItem
        Using (xmlR)
            ' currentElement holds the name of the most recently opened element. Each text node is
            ' routed by that name rather than by nesting depth.
            currentElement = ""
            Do While xmlR.Read
                Select Case xmlR.NodeType
                    ' Text inside a CDATA section is read as a CDATA node and dropped, so such
                    ' values are not loaded.
                    Case XmlNodeType.CDATA

                    Case XmlNodeType.Element
                        currentElement = xmlR.Name
                        ' Only elements named "item" or "Setup" start a new entry. Index counts them
                        ' from 0 in document order, so the third item read gets Index 2.
                        If currentElement = "item" OrElse currentElement = "Setup" Then
                            ' isItem is never reset. Any page-wide element that appears after the
                            ' first item falls into the item branch, matches none of its cases and
                            ' is ignored.
                            isItem = True
                            item = New SetupItem
                            item.Index = indexItems
                            indexItems += 1
                        End If
                    ' Whitespace between elements arrives as whitespace nodes, not Text, so it
                    ' does not overwrite values. An element with no text leaves its property at
                    ' the default.
                    Case Xml.XmlNodeType.Text
                        If Not isItem Then
                            Select Case currentElement
                                Case "Width"
                                    Width = xmlR.Value
                                Case "FitToPage"
                                    FitToPage = FeedTextHelpers.ConvertToBoolaen(xmlR.Value)
                                Case "FrameLayout"
                                    FrameLayout = FeedTextHelpers.ConvertToBoolaen(xmlR.Value)
                                Case "TargetFrame"
                                    TargetFrame = xmlR.Value
                                Case "MinimumHeightItem"
                                    ' The text is converted to Long implicitly, so a non-numeric
                                    ' value throws InvalidCastException and aborts the
                                    ' constructor.
                                    MinimumHeightItem = xmlR.Value
                                Case "FrameBackground"
                                    FrameBackground = xmlR.Value
                                Case "StartPage"
                                    StartPage = xmlR.Value
                            End Select

                        Else
                            Select Case currentElement
                                Case "MinState"
                                    ' Boolean and Long item fields are set from text by implicit
                                    ' conversion: "True" gives True and "12" gives 12, while text
                                    ' such as "abc" for FontSize throws and stops loading.
                                    item.MinState = xmlR.Value
                                Case "feedName"
                                    item.feedName = xmlR.Value
                                Case "FeedUrl"
                                    item.FeedUrl = xmlR.Value
                                Case "HeightItem"
                                    item.HeightItem = xmlR.Value
                                Case "SchemaColors"
                                    item.SchemaColors = xmlR.Value
                                Case "FeedBackGroundPicture"
                                    item.FeedBackGroundPicture = xmlR.Value
                                Case "FeedPicture"
                                    item.FeedPicture = xmlR.Value
                                Case "VisibleAutor"
                                    item.VisibleAutor = xmlR.Value
                                Case "VisibleDate"
                                    item.VisibleDate = xmlR.Value
                                Case "FontSize"
                                    item.FontSize = xmlR.Value
                                Case "DescriptionVisible"
                                    item.DescriptionVisible = xmlR.Value
                                Case "ItemBorder"
                                    item.ItemBorder = xmlR.Value
                                Case "TargetLink"
                                    item.TargetLink = xmlR.Value
                                Case "HostID"
                                    item.HostID = xmlR.Value
                                Case "HeightTarget"
                                    item.HeightTarget = xmlR.Value
                                Case "HiddenMenu"
                                    item.HiddenMenu = xmlR.Value
                                Case "Local"
                                    item.Local = xmlR.Value
                                Case "Encoding"
                                    item.Encoding = xmlR.Value
                            End Select
                        End If
                    Case Xml.XmlNodeType.EndElement
                        If xmlR.Name = "item" OrElse xmlR.Name = "Setup" Then
                            ' An item is only added when its element closes, and the same object
                            ' is stored, so later edits through ColSetup change that object.
                            ColSetup.Add(item)
                        End If
                End Select
            Loop
        End Using
    End Sub
    ''' <summary>
    ''' Linear search that returns the list position of the first item whose Index equals index, or
    ''' -1 if none does.
    ''' </summary>
    Public Function GetItemsWithThisIndex(ByVal index As Integer) As Integer
    
        For i = 0 To ColSetup.Count - 1
            If ColSetup(i).Index = index Then
                Return i
            End If
        Next
        Return -1
      
    End Function
    ''' <summary>
    ''' Returns the live list, so callers that add to or remove from it change what Save writes.
    ''' </summary>
    Public Property ColSetup As List(Of SetupItem)
        Get
            Return _Setup
        End Get
        Set(value As List(Of SetupItem))
            _Setup = value
        End Set
    End Property
    ''' <summary>
    ''' These defaults stay in effect for any element that is missing or has no text.
    ''' </summary>
    Private _Width As String = ""
    Private _FitToPage As Boolean = False
    Private _FrameLayout As Boolean = False
    Private _TargetFrame As String = ""
    Private _MinimumHeightItem As Long = 0
    Private _FrameBackground As String = ""
    Private _StartPage As String = ""

    Property Width As String
        Get
            Return _Width
        End Get
        Set(value As String)
            _Width = value
        End Set
    End Property

    Property FitToPage As Boolean
        Get
            Return _FitToPage
        End Get
        Set(value As Boolean)
            _FitToPage = value
        End Set
    End Property

    Property FrameLayout As Boolean
        Get
            Return _FrameLayout
        End Get
        Set(value As Boolean)
            _FrameLayout = value
        End Set
    End Property

    Property TargetFrame As String
        Get
            Return _TargetFrame
        End Get
        Set(value As String)
            _TargetFrame = value
        End Set
    End Property

    Property MinimumHeightItem As Long
        Get
            Return _MinimumHeightItem
        End Get
        Set(value As Long)
            _MinimumHeightItem = value
        End Set
    End Property

    Property FrameBackground As String
        Get
            Return _FrameBackground
        End Get
        Set(value As String)
            _FrameBackground = value
        End Set
    End Property

    Property StartPage As String
        Get
            Return _StartPage
        End Get
        Set(value As String)
            _StartPage = value
        End Set
    End Property
End Class
''' <summary>
''' One feed's display settings. The constructor fills it from one "item" or "Setup" element, and
''' Save writes it back as one "Setup" element.
''' </summary>
Public Class SetupItem

    Private _MinState As Boolean = False
    Private _feedName As String = ""
    Private _FeedUrl As String = ""
    Private _HeightItem As String = ""
    Private _SchemaColors As String = ""
    Private _FeedBackGroundPicture As String = ""
    Private _FeedPicture As String = ""
    Private _VisibleAutor As Long = 0
    Private _VisibleDate As Long = 0
    Private _FontSize As Long = 0
    Private _DescriptionVisible As Boolean = False
    Private _ItemBorder As Boolean = False
    Private _TargetLink As String = ""
    Private _HostID As String = ""
    Private _HeightTarget As Long = 0
    Private _HiddenMenu As Boolean = False
    Private _Local As Boolean = False
    Private _Encoding As String = ""
    ''' <summary>
    ''' Not stored in the XML. The constructor assigns it from the item's position in the document.
    ''' </summary>
    Private _Index As Integer
    Public Property MinState As Boolean
        Get
            Return _MinState
        End Get
        Set(value As Boolean)
            _MinState = value
        End Set
    End Property

    Property feedName As String
        Get
            Return _feedName
        End Get
        Set(value As String)
            _feedName = value
        End Set
    End Property

    Property FeedUrl As String
        Get
            Return _FeedUrl
        End Get
        Set(value As String)
            _FeedUrl = value
        End Set
    End Property

    Property HeightItem As String
        Get
            Return _HeightItem
        End Get
        Set(value As String)
            _HeightItem = value
        End Set
    End Property

    Property SchemaColors As String
        Get
            Return _SchemaColors
        End Get
        Set(value As String)
            _SchemaColors = value
        End Set
    End Property

    Property FeedBackGroundPicture As String
        Get
            Return _FeedBackGroundPicture
        End Get
        Set(value As String)
            _FeedBackGroundPicture = value
        End Set
    End Property

    Property FeedPicture As String
        Get
            Return _FeedPicture
        End Get
        Set(value As String)
            _FeedPicture = value
        End Set
    End Property

    Property VisibleAutor As Long
        Get
            Return _VisibleAutor
        End Get
        Set(value As Long)
            _VisibleAutor = value
        End Set
    End Property

    Property VisibleDate As Long
        Get
            Return _VisibleDate
        End Get
        Set(value As Long)
            _VisibleDate = value
        End Set
    End Property

    Property FontSize As Long
        Get
            Return _FontSize
        End Get
        Set(value As Long)
            _FontSize = value
        End Set
    End Property

    Property DescriptionVisible As Boolean
        Get
            Return _DescriptionVisible
        End Get
        Set(value As Boolean)
            _DescriptionVisible = value
        End Set
    End Property

    Property ItemBorder As Boolean
        Get
            Return _ItemBorder
        End Get
        Set(value As Boolean)
            _ItemBorder = value
        End Set
    End Property

    Property TargetLink As String
        Get
            Return _TargetLink
        End Get
        Set(value As String)
            _TargetLink = value
        End Set
    End Property

    Property HostID As String
        Get
            Return _HostID
        End Get
        Set(value As String)
            _HostID = value
        End Set
    End Property

    Property HeightTarget As Long
        Get
            Return _HeightTarget
        End Get
        Set(value As Long)
            _HeightTarget = value
        End Set
    End Property

    Property HiddenMenu As Boolean
        Get
            Return _HiddenMenu
        End Get
        Set(value As Boolean)
            _HiddenMenu = value
        End Set
    End Property

    Property Local As Boolean
        Get
            Return _Local
        End Get
        Set(value As Boolean)
            _Local = value
        End Set
    End Property

    Property Encoding As String
        Get
            Return _Encoding
        End Get
        Set(value As String)
            _Encoding = value
        End Set
    End Property

    Property Index As Integer
        Get
            Return _Index
        End Get
        Set(value As Integer)
            _Index = value
        End Set
    End Property
End Class
Public Enum EmStatusEdit
    AddNew = 1
    Update = 2
    Delete = 3
    NoEdit = 4
End Enum
''' <summary>
''' Values are numbered explicitly, so reordering the members does not change their numbers.
''' </summary>
Public Enum SourceXML
    EmbeddedFile = 1
    localFile = 3
    XMLString = 2
    InternetFile = 4
End Enum
Public Enum controlstate
    Minstate = 1
    MaxState = 2
End Enum
''' <summary>
''' SetupItem.Encoding is a String, so this enum's values are not stored there directly.
''' </summary>
Public Enum encoding
    NoEncoding = 1
    UTF8 = 2
    UTF7 = 3
    UTF32 = 4
    Unicode = 5
    ASCII = 6
End Enum
