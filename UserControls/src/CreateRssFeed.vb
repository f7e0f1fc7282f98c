Imports System.Xml
Imports System.Text
Imports System
Imports System.IO
Imports Crm

''' <summary>
''' Writes one RSS 2.0 file from a ClsRssFeedRoot record and its ClsRssFeedItem records, and can
''' then upload that file by FTP.
''' </summary>
Public Class CreateRssFeed

    ''' <summary>
    ''' Item images and image sources go into the comments element as Key=Value pairs, so an "="
    ''' inside the value is replaced to keep it from being read as a separator. For example,
    ''' "img.aspx?id=5" becomes "img.aspx?id#IS#5".
    ''' </summary>
    Public Function replaceIs(ByVal txt As String) As String
        txt = txt.Replace("=", "#IS#")
        Return txt
    End Function

    ''' <summary>
    '''   Creates a new XML based RSS file in the path specified, also uploads it to the server 
    '''   if specified (see Settings module).
    ''' </summary>
    ''' <remarks>
    '''   Creates an RSS 2.0 File based on the parameters specified in the RssFeed.
    ''' </remarks>
    ''' <param name="Index">
    '''   Id of the ClsRssFeedRoot record.
    ''' </param>
    ''' <param name="filename">
    '''   Fully qualified XML to be created and stored for FTP upload
    ''' </param>
    ''' <param name="upload">
    '''   Boolean, True means that the Feed is uploaded to FTP Server specified in settings module.
    ''' </param>
    Public Sub Create(ByVal Index As Integer, ByVal filename As String, ByVal upload As Boolean)

        ' Every failure, including a failed upload, ends in a message box here. The caller never
        ' receives an exception.
        Try
            '#######################################################################

            'TO CREATE the Rss file from the DB --> extract RssFeed root elements

            Dim rssData As New ClsRssFeedRoot
            rssData.Fetch(Index)

            Dim settings As New XmlWriterSettings()
            settings.Indent = True
            ' "NoEncoding" leaves the XmlWriterSettings default, which is UTF-8. Any name not
            ' listed, such as an empty one, falls back to Encoding.Default, the system code page.
            Select Case rssData.Encoding
                Case "ASCII"
                    settings.Encoding = Encoding.ASCII
                Case "NoEncoding"
                Case "Unicode"
                    settings.Encoding = Encoding.Unicode
                Case "UTF32"
                    settings.Encoding = Encoding.UTF32
                Case "UTF7"
                    settings.Encoding = Encoding.UTF7
                Case "UTF8"
                    settings.Encoding = Encoding.UTF8
                Case "Default"
                    settings.Encoding = Encoding.Default
                Case Else
                    settings.Encoding = Encoding.Default
            End Select
            ' XmlWriter.Create overwrites any existing file at this path.
            Using writer As XmlWriter = XmlWriter.Create(filename, settings)

                writer.WriteStartElement("rss") 'BEGIN RSS
                writer.WriteAttributeString("version", "2.0")

                'The authors of RSS recommend a specific order for the elements in the Channel element
                writer.WriteStartElement("channel")

                ' Each channel element is written even when its stored value is empty, so the
                ' channel always has the same set of child elements.
                writer.WriteElementString("title", rssData.title) 'A free-text field that provides the name for the published feed.
                'This field is required.

                writer.WriteElementString("link", rssData.link) 'A link to the Web or intranet site associated with the published feed.
                'This field is required.

                writer.WriteElementString("description", rssData.description) 'A free-form text field that provides descriptive text, 
                'such as news that can be visible on a web site that references the RSS file.
                'This field is required.

                writer.WriteElementString("language", rssData.language) 'The primary language of the published document.

                writer.WriteElementString("managingEditor", rssData.managingEditor) 'The author of the published content.

                writer.WriteElementString("webMaster", rssData.webMaster) 'The person responsible for any technical problems with the RSS file.

                writer.WriteElementString("pubDate", rssData.pubDate) 'The date on which the published feed (channel) was last modified; 
                'this field is optional.

                writer.WriteElementString("lastBuildDate", rssData.lastBuildDate) 'The date that the published feed was last changed; 
                'If not specified, the pub date of the RSS file is assumed to be when the last change occurred.

                writer.WriteElementString("category", rssData.category)

                writer.WriteElementString("generator", rssData.generator) 'The tool used to create the published feed; this field is optional.

                writer.WriteElementString("docs", rssData.docs) 'A link to the documentation for this XML file type, RSS.

                writer.WriteElementString("cloud", rssData.cloud) 'not supported currently

                writer.WriteElementString("ttl", rssData.ttl) 'A number, in minutes, that indicates how long the feed can be 
                'held in cache before reloading. Again, this feature is not widely supported.

                writer.WriteStartElement("image") 'An image that can be displayed. three required sub-elements, which are url (the URL of 
                'the image file), link (the link to follow if the image is clicked), and title (a description of the image if it is not successfully loaded). 
                'A fourth optional element, description, contains text that is used as an alternative description if the image is not loaded.

                writer.WriteElementString("url", rssData.image_url)
                writer.WriteElementString("link", rssData.image_link)
                writer.WriteElementString("description", rssData.image_description)
                writer.WriteElementString("title", rssData.image_title)

                ' This closes the image element. Later channel elements must come after it so they
                ' are not nested inside it.
                writer.WriteEndElement() 'END IMAGE ELEMENT

                writer.WriteElementString("rating", rssData.rating) 'Pics Rating for content found in the RSS File.

                writer.WriteElementString("textInput", rssData.textInput) 'A field that recipients of the RSS file can enter text, such as keywords, into.

                writer.WriteElementString("skipHours", rssData.skipHours) 'A value, one to 23 (Military Time), that indicates when the RSS file should not be reloaded.

                writer.WriteElementString("skipDays", rssData.skipDays)

                '--------------------------------------------------------

                'DECLARATIONS
                Dim rssItemsData As New ClsRssFeedItem
                Dim dv As DataView
                ' Only items belonging to this root are written. They are sorted by Sequence, so
                ' Sequence sets their order in the feed.
                dv = rssItemsData.GetListRssFeedItem("RssFeedRootId =" + Index.ToString)
                dv.Sort = "Sequence"
                Dim intIndex As Integer

                'WRITTING THE ITEMS WITHIN THE RSS FILE 
                'NOTE THAT ITEMS BUT BE IN THE ORDER BELOW!
                For intIndex = 0 To dv.Count - 1
                    ' The same ClsRssFeedItem object is reused and refilled for each row. Every
                    ' field written below belongs to the current row.
                    rssItemsData.Fetch(dv(intIndex)("RssFeedItemID"))
                    writer.WriteStartElement("item")

                    writer.WriteElementString("title", rssItemsData.title) 'The title of the item, stock symbol, headline, etc.

                    writer.WriteElementString("link", rssItemsData.link) 'The link to the Web or intranet site
                    writer.WriteStartElement("description")
                    ' The description goes into CDATA so HTML in the item body is kept as written
                    ' and not escaped.
                    writer.WriteCData(rssItemsData.description) 'The main body of the item.
                    writer.WriteEndElement()

                    writer.WriteElementString("author", rssItemsData.author)

                    writer.WriteElementString("category", rssItemsData.category)

                    ' Multi-line comments become one comma-separated list. For example,
                    ' "Keep=True" and "FontColor=Red" on two lines become
                    ' "Keep=True,FontColor=Red".
                    If InStr(1, rssItemsData.comments, vbCrLf) <> 0 Then
                        rssItemsData.comments = Replace(rssItemsData.comments, vbCrLf, ",")
                    End If

                    'The Readerlight parameters for resizing the images
                    'ImageBorderColor, ImageBorderBackground, ImageSource

                    'SOMETIMES IS PREFERABLE TO KEEP A FEED ALL INSIDE COMMENTS
                    If rssItemsData.comments = "" Then
                        ' Stored comments take priority. The option fields below are used only
                        ' when comments is empty. Each pair ends with a comma, so Keep plus font
                        ' size 12 gives "Keep=True,FontSizeText=12,". If no option is set, the
                        ' result is an empty comments element.
                        Dim temp As String
                        temp = ""

                        ' Options are written only when they differ from their defaults. Keep
                        ' appears only when True, numbers only when nonzero, and text only when
                        ' non-empty.
                        If rssItemsData.Keep = True Then
                            temp += "Keep=True,"
                        End If
                        If rssItemsData.FontColor <> "" Then
                            temp += "FontColor=" + rssItemsData.FontColor + ","
                        End If
                        If rssItemsData.FontSizeText <> 0 Then
                            temp += "FontSizeText=" + rssItemsData.FontSizeText.ToString + ","
                        End If
                        ' ItemVisible is written only when False, so a missing key means the item
                        ' is visible.
                        If rssItemsData.ItemVisible = False Then
                            temp += "ItemVisible=False,"
                        End If
                        If rssItemsData.ItemBorder <> 0 Then
                            temp += "ItemBorder=" + rssItemsData.ItemBorder.ToString + ","
                        End If
                        If rssItemsData.ItemBorderColor <> "" Then
                            temp += "ItemBorderColor=" + rssItemsData.ItemBorderColor.ToString + ","
                        End If
                        If rssItemsData.ItemBorderBackground <> "" Then
                            temp += "ItemBorderBackground=" + rssItemsData.ItemBorderBackground.ToString + ","
                        End If
                        If rssItemsData.ItemImage <> "" Then
                            temp += "ItemImage=" + replaceIs(rssItemsData.ItemImage.ToString) + ","
                        End If


                        If rssItemsData.TargetLink <> "" Then
                            temp += "TargetLink=" + replaceIs(rssItemsData.TargetLink.ToString) + ","
                        End If
                        If rssItemsData.ImageSource <> "" Then
                            temp += "ImageSource=" + replaceIs(rssItemsData.ImageSource.ToString) + ","
                        End If

                        If rssItemsData.FillUniform = True Then
                            temp += "FillUniform=True,"
                        End If
                        writer.WriteElementString("comments", temp)
                    Else
                        writer.WriteElementString("comments", rssItemsData.comments)
                    End If
                    writer.WriteElementString("enclosure", rssItemsData.enclosure) 'Allows a file, such as an audio or video file, 
                    'to be included with the publication.

                    writer.WriteElementString("guid", rssItemsData.guid) 'A string that uniquely identifies the item.

                    writer.WriteElementString("pubDate", rssItemsData.pubDate) 'The date the published local item was last changed.

                    writer.WriteElementString("source", rssItemsData.source) 'not supported currently
                    writer.WriteEndElement() 'END ITEM ELEMENT
                Next

                writer.WriteEndElement() 'END CHANNEL ELEMENT

                writer.WriteEndElement() 'CLOSE RSS ELEMENT
                ' The file must be flushed and closed before the upload reads it from disk.
                ' Otherwise the uploaded copy could be incomplete.
                writer.Flush()
                writer.Close()

                If upload Then
                    Dim mydestination As String

                    'VALIDATION OF SERVER DESTINATION
                    mydestination = options.FTPAddress
                    ' A trailing slash is added so the file name is appended as a path segment.
                    ' For example, "feeds" plus "rss.xml" gives "feeds/rss.xml".
                    If Right(mydestination, 1) <> "/" Then
                        mydestination += "/"
                    End If

                    ' The True argument shows the upload progress dialog. The timeout is
                    ' 1,000,000,000 ms, which is about 11.6 days.
                    My.Computer.Network.UploadFile(filename, mydestination + Path.GetFileName(filename), options.Logon, options.Pswd, True, 1000000000)
                    APControls.clsMessageBox.MessageBoxOK("Rss Feed " + filename + " uploaded to server ", "Albatross Rss")
                End If

            End Using

        Catch ex As Exception
            MsgBox("Error Creation Rss Feed: " + ex.Message, MsgBoxStyle.Exclamation, "Error")
        End Try

    End Sub


End Class
