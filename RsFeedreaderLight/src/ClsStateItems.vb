' Loads per-feed state entries from XML taken from a file path, a string of XML text, or a file in
' the application's isolated storage. The XML is streamed with an XmlReader. An opening StateItems
' element creates a StateItemsItem with the next running number, text under MinState or FeedUrl
' fills the matching property, and the closing StateItems tag appends the item to ColStateItems.
' GetItemsWithThisIndex later finds an entry's list position from that number.
Imports RsFeedreaderLight.IsoStorage
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Xml

Public Class ClsStateItems

#Region "variablen"
    Public FileName As String

    ''' <summary>
    ''' Records which kind of source the entries came from; it stays at its default when the local
    ''' file is missing, because the constructor returns before setting it.
    ''' </summary>
    Public CurrentLocation As SourceXML
    Private _StateItems As List(Of StateItemsItem) = New List(Of StateItemsItem)
#End Region

#Region "functions"
    Public Function Save()

    End Function


#End Region

#Region "constructors"
    Public Sub New()

    End Sub
    ''' <summary>
    ''' XmlFileName holds a path for EmbeddedFile and localFile, but the XML text itself for
    ''' XMLString.
    ''' </summary>
    Public Sub New(ByVal XmlFileName As String, ByVal source As SourceXML)

        Dim reader As XmlReader


        Select Case source
            Case SourceXML.EmbeddedFile
                reader = System.Xml.XmlReader.Create(XmlFileName)
                CurrentLocation = SourceXML.EmbeddedFile

            Case SourceXML.XMLString
                reader = System.Xml.XmlReader.Create(New System.IO.StringReader(XmlFileName))
                CurrentLocation = SourceXML.XMLString
            Case SourceXML.localFile
                FileName = XmlFileName
                ' A missing file ends the constructor here, leaving an empty list with FileName
                ' already set.
                If fileExist(XmlFileName) = False Then Exit Sub

                Dim store As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication()
                Dim xmlIn As New XmlReaderSettings()
                ' The Using block's disposal of the reader then also closes the isolated storage
                ' stream.
                xmlIn.CloseInput = True
                reader = System.Xml.XmlReader.Create(store.OpenFile(XmlFileName, FileMode.Open, FileAccess.Read), xmlIn)
                CurrentLocation = SourceXML.localFile
        End Select

        Dim index As Integer
        'Create item and early values for this sub

        'Read stream from Xml File
        Using reader

            ' Holds the latest opened element name, so each Text node is routed by the element it
            ' sits in.
            Dim currentElementValue As String = ""
            Dim item As StateItemsItem

            While reader.Read
                Select Case reader.NodeType

                    Case XmlNodeType.Element
                        currentElementValue = reader.Name
                        If currentElementValue = "StateItems" Then
                            item = New StateItemsItem
                            item.Index = index
                            index += 1
                        End If

                    Case XmlNodeType.Text


                        Select Case currentElementValue
                            Case "MinState"
                                ' The element text is converted to Boolean by Visual Basic's
                                ' implicit string conversion, so text such as True or False sets
                                ' the flag.
                                item.MinState = reader.Value
                            Case "FeedUrl"
                                item.FeedUrl = reader.Value
                        End Select

                    Case XmlNodeType.EndElement

                        ' Items join the list only on their closing tag, in document order.
                        If reader.Name = "StateItems" Then
                            ColStateItems.Add(item)
                        End If

                End Select
            End While
        End Using

    End Sub
#End Region


#Region "Functions"
    ''' <summary>
    ''' Scans from the start and returns the first position whose Index equals the argument, or -1
    ''' if none does; with three loaded entries, 1 returns 1.
    ''' </summary>
    Public Function GetItemsWithThisIndex(ByVal index As Integer) As Integer

        For i = 0 To ColStateItems.Count - 1
            If ColStateItems.Item(i).Index = index Then
                Return i
            End If
        Next
        Return -1
    End Function
#End Region

#Region "properties"
    ''' <summary>
    ''' The getter hands out the live list, so callers' changes affect this object; the setter swaps
    ''' the whole list, after which Index values need not match positions.
    ''' </summary>
    Public Property ColStateItems() As List(Of StateItemsItem)
        Get
            Return _StateItems
        End Get
        Set(ByVal value As List(Of StateItemsItem))
            _StateItems = value
        End Set
    End Property

#End Region
End Class
Public Class StateItemsItem

#Region "variables"
    Private _MinState As Boolean = False

    Private _FeedUrl As String = ""
    Private _Index As Integer
#End Region

#Region "properties"
    Public Property MinState() As Boolean
        Get
            Return _MinState
        End Get
        Set(ByVal value As Boolean)
            _MinState = value
        End Set
    End Property


    Public Property FeedUrl() As String
        Get
            Return _FeedUrl
        End Get
        Set(ByVal value As String)
            _FeedUrl = value
        End Set
    End Property

    Public Property Index() As Integer
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            _Index = value
        End Set
    End Property
#End Region

End Class
