' Loads feed history entries from XML that comes from a file path, a string of XML text, or a file
' in the application's isolated storage. An XmlReader is walked node by node. Each opening
' FeedHistory element starts a new FeedHistoryItem numbered by a running counter, text under a
' Guid element fills that item's Guid, and the closing FeedHistory tag appends the item to
' ColFeedHistory. GetItemsWithThisIndex maps that counter back to a list position.
Imports RsFeedreaderLight.IsoStorage
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Xml

''' <summary>
''' An instance built with the parameterless constructor starts with an empty list and no source.
''' </summary>
Public Class ClsFeedHistory

#Region "variablen"
    ''' <summary>
    ''' Set only for the local-file source, and before the existence check, so it holds the path
    ''' even when nothing was loaded.
    ''' </summary>
    Public FileName As String

    Public CurrentLocation As SourceXML
    Private _FeedHistory As List(Of FeedHistoryItem) = New List(Of FeedHistoryItem)
#End Region

#Region "functions"
    Public Function Save()

    End Function


#End Region
#Region "constructors"
    Public Sub New()

    End Sub
    ''' <summary>
    ''' XmlFileName is a path for EmbeddedFile and localFile, but the XML text itself for XMLString.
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
                If fileExist(XmlFileName) = False Then Exit Sub
                Dim xmlIn As New XmlReaderSettings()
                ' Disposing the reader at the end of the Using block then also closes the isolated
                ' storage stream it opened.
                xmlIn.CloseInput = True
                reader = System.Xml.XmlReader.Create(IsolatedStorageFile.GetUserStoreForApplication().OpenFile(XmlFileName, FileMode.Open, FileAccess.Read), xmlIn)
        End Select

        ' Starts at zero, so entries get 0, 1, 2 in document order.
        Dim index As Integer
        'Create item and early values for this sub

        'Read stream from Xml File
        Using reader

            Dim currentElementValue As String = ""
            Dim item As FeedHistoryItem

            While reader.Read
                Select Case reader.NodeType

                    Case XmlNodeType.Element
                        ' Keeps the most recently opened element name, because the following Text
                        ' node carries no name of its own; only text whose latest opened element
                        ' is Guid is stored.
                        currentElementValue = reader.Name
                        If currentElementValue = "FeedHistory" Then
                            item = New FeedHistoryItem
                            item.Index = index
                            index += 1
                        End If

                    Case XmlNodeType.Text


                        Select Case currentElementValue
                            Case "Guid"
                                item.Guid = reader.Value

                        End Select

                    Case XmlNodeType.EndElement

                        If reader.Name = "FeedHistory" Then
                            ' An entry is added only when its closing tag is read, so the list
                            ' follows document order.
                            ColFeedHistory.Add(item)
                        End If

                End Select
            End While
        End Using

    End Sub
#End Region

#Region "subs"

#End Region


#Region "Functions"
    ''' <summary>
    ''' Linear search returning the first position whose Index matches, or -1 when none does. Right
    ''' after loading, Index equals position, so 2 returns 2 until the list is reordered or
    ''' replaced.
    ''' </summary>
    Public Function GetItemsWithThisIndex(ByVal index As Integer) As Integer

        For i = 0 To ColFeedHistory.Count - 1
            If ColFeedHistory.Item(i).Index = index Then
                Return i
            End If
        Next
        Return -1
    End Function
#End Region

#Region "properties"
    Public Property ColFeedHistory() As List(Of FeedHistoryItem)
        Get
            Return _FeedHistory
        End Get
        Set(ByVal value As List(Of FeedHistoryItem))
            _FeedHistory = value
        End Set
    End Property


#End Region
End Class
Public Class FeedHistoryItem

#Region "variables"
    Private _Guid As String = ""

    Private _Index As Integer
#End Region

#Region "properties"

    Public Property Guid() As String
        Get
            Return _Guid
        End Get
        Set(ByVal value As String)
            _Guid = value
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
