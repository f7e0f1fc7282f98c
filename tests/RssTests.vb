''' <summary>
''' Checks the feed side of the program: RSS text parsed into a channel and its items, an item's
''' HTML description turned into short display text plus an image, display settings read from an
''' item's comments, the setup, state and history files saved and read back, and colors made from
''' names and hex text. Objects are built from XML strings or, for the file tests, saved in the
''' working directory and reloaded through the localFile source. Description2 reads the Shared
''' options.RssMaxDescription each time it is asked for, so the test that changes that limit ends by
''' setting it to 200.
''' </summary>
Public Class RssTests
    ''' <summary>
    ''' One channel with an image block and two items: the first has a CDATA HTML description with
    ''' entities and a 60 by 40 image, plus a comments field; the second has plain text and an
    ''' author.
    ''' </summary>
    Private Const Feed As String = "<?xml version=""1.0""?><rss version=""2.0""><channel><title>News</title>" &
        "<link>http://example.org/</link><description>Daily" & vbLf & " news</description><language>en</language>" &
        "<image><url>http://example.org/logo.png</url><title>Logo</title><link>http://example.org/home</link></image>" &
        "<item><title>First</title><link>http://example.org/1</link><category>c</category><guid>g1</guid>" &
        "<description><![CDATA[<p>Caf&eacute; &amp; <b>bar</b> &copy; 2024</p><img src=""http://example.org/a.png"" height=""40"" width=""60"">]]></description>" &
        "<comments>FontColor=Red</comments></item>" &
        "<item><title>Second</title><description>Plain text</description><author>me</author></item></channel></rss>"

    <Fact>
    Public Sub FeedTextGivesChannelFieldsAndItems()
        Dim f As New RssFeed.ClsRssFeed(Feed, RssFeed.SourceXML.XMLString)
        ' The channel description holds a line feed before " news"; the expected "Daily news"
        ' shows that line feed is dropped.
        Assert.Equal({"News", "http://example.org/", "Daily news", "en", "http://example.org/logo.png"},
                     {f.title, f.link, f.description, f.language, f.image_url})
        ' The image block has its own title and link, yet the channel still reads News and the
        ' root link, so nested elements must not overwrite channel fields.
        Assert.Equal({"Logo", "http://example.org/home"}, {f.image_title, f.image_link})
        Assert.Equal(2, f.ColRssFeed.Count)
        Assert.Equal({"First", "http://example.org/1", "c", "g1", "FontColor=Red"},
                     {f.ColRssFeed(0).i_title, f.ColRssFeed(0).i_link, f.ColRssFeed(0).i_category, f.ColRssFeed(0).guid, f.ColRssFeed(0).comments})
        Assert.StartsWith("<p>Caf&eacute;", f.ColRssFeed(0).i_description)
        Assert.Equal({"Second", "me"}, {f.ColRssFeed(1).i_title, f.ColRssFeed(1).author})
        ' With two items, index 1 is expected to give 1; the setup and history collections below
        ' are held to the same expectation.
        Assert.Equal(1, f.GetItemsWithThisIndex(1))

        Dim empty As New RssFeed.ClsRssFeed("<rss version=""2.0""><channel></channel></rss>", RssFeed.SourceXML.XMLString)
        Assert.Empty(empty.ColRssFeed)
        Assert.Equal("", empty.title)
    End Sub

    <Fact>
    Public Sub Description2StripsHtmlTakesFirstImageAndCutsAtRssMaxDescription()
        options.init()
        options.RssMaxDescription = 10
        Dim item = New RssFeed.ClsRssFeed(Feed, RssFeed.SourceXML.XMLString).ColRssFeed(0)
        ' Worked cut: the decoded, tag-free text is "Café & bar © 2024"; its first 10 characters
        ' are "Café & bar", and " ..." is appended because text was cut off.
        Assert.Equal("Café & bar ...", item.Description2)
        Assert.Equal("http://example.org/a.png", item.ImageSource)
        Assert.Equal(RssFeed.Silverlight.Stretch.UniformToFill, item.ImageStretch)

        options.RssMaxDescription = 200
        Assert.Equal("Café & bar © 2024", item.Description2)
        ' A tracking image narrower than 5 is dropped; text with no "<" is only trimmed.
        Dim pixel As New RssFeed.RssFeedItem
        pixel.i_description = "x<img src=""http://t/p.gif"" width=""1"">"
        Assert.Equal("x", pixel.Description2)
        Assert.Equal("", pixel.ImageSource)
        Dim plain As New RssFeed.RssFeedItem
        plain.i_description = vbCr & " Plain "
        Assert.Equal("Plain", plain.Description2)
        options.RssMaxDescription = 0
        ' A limit of 0 gives an empty string, not " ...".
        Assert.Equal("", plain.Description2)
        ' Options are Shared, so the limit goes back to 200 for later tests.
        options.RssMaxDescription = 200
    End Sub

    <Fact>
    Public Sub FillinExtraFieldReadsDisplaySettingsFromComments()
        Dim item As New RssFeed.RssFeedItem
        ' Keys match regardless of case and surrounding spaces ("descriptionvisible =yes"), "yes"
        ' counts as true, and both an unknown key and an entry with no "=" are passed over without
        ' error.
        item.comments = "FontColor=Red, descriptionvisible =yes,ItemBorder=2,ImageSource=http://example.org/b.png,Keep=True,Unknown=1,NoValue"
        item.FillinExtraField()
        Assert.Equal(255, item.FontColor.Color.R)
        Assert.Equal(0, item.FontColor.Color.G)
        Assert.Equal(RssFeed.Silverlight.Visibility.Visible, item.DescriptionVisible)
        Assert.Equal(2.0, item.ItemBorder.Left)
        Assert.Equal("http://example.org/b.png", item.ImageSource)
        Assert.True(item.Keep)

        ' A value that does not convert stops the parse: earlier entries stay, later ones are skipped.
        Dim bad As New RssFeed.RssFeedItem
        bad.comments = "Keep=True,FontSizeText=big,ItemWidth=5"
        Assert.Throws(Of InvalidCastException)(AddressOf bad.FillinExtraField)
        Assert.True(bad.Keep)
        Assert.Equal(0.0, bad.ItemWidth)
    End Sub

    <Fact>
    Public Sub SetupReadsXmlTextAndLoadsBackWhatItSaved()
        ' Every value arrives as text: "yes", "True" and lower-case "true" must read as booleans,
        ' MinimumHeightItem and VisibleAutor as Long, while Width stays a string.
        Dim s As New RssFeed.ClsSetup("<setup><Width>800</Width><FitToPage>yes</FitToPage><MinimumHeightItem>50</MinimumHeightItem>" &
            "<items><item><feedName>A</feedName><FeedUrl>http://a/rss</FeedUrl><MinState>True</MinState><Encoding>UTF8</Encoding></item>" &
            "<item><feedName>B</feedName><FeedUrl>http://b/rss</FeedUrl><Local>true</Local><VisibleAutor>1</VisibleAutor></item></items></setup>",
            RssFeed.SourceXML.XMLString)
        Assert.Equal("800", s.Width)
        Assert.True(s.FitToPage)
        Assert.Equal(50L, s.MinimumHeightItem)
        Assert.Equal(2, s.ColSetup.Count)

        ' A relative FileName, so Save writes into the current working directory, where the
        ' localFile constructor below reads it again.
        s.FileName = "RssTests.Setup.xml"
        s.Save()
        Dim back As New RssFeed.ClsSetup("RssTests.Setup.xml", RssFeed.SourceXML.localFile)
        Assert.Equal({"800", "True", "50"}, {back.Width, back.FitToPage.ToString, back.MinimumHeightItem.ToString})
        Assert.Equal(2, back.ColSetup.Count)
        Assert.Equal({"A", "http://a/rss", "UTF8"}, {back.ColSetup(0).feedName, back.ColSetup(0).FeedUrl, back.ColSetup(0).Encoding})
        Assert.True(back.ColSetup(0).MinState)
        Assert.Equal("B", back.ColSetup(1).feedName)
        Assert.True(back.ColSetup(1).Local)
        Assert.Equal(1L, back.ColSetup(1).VisibleAutor)
        Assert.Equal(1, back.GetItemsWithThisIndex(1))

        ' A file that does not exist gives an empty setup without an exception, and FileName still
        ' holds the given name.
        Dim missing As New RssFeed.ClsSetup("RssTests.NoSuchSetup.xml", RssFeed.SourceXML.localFile)
        Assert.Empty(missing.ColSetup)
        Assert.Equal("RssTests.NoSuchSetup.xml", missing.FileName)
    End Sub

    <Fact>
    Public Sub StateItemsLoadBackWhatWasSaved()
        Dim st As New RssFeed.ClsStateItems
        st.FileName = "RssTests.State.xml"
        Dim a As New RssFeed.StateItemsItem
        a.FeedUrl = "http://a/rss"
        a.MinState = True
        st.ColStateItems.Add(a)
        Dim b As New RssFeed.StateItemsItem
        b.FeedUrl = "http://b/rss"
        st.ColStateItems.Add(b)
        st.Save()
        Dim back As New RssFeed.ClsStateItems("RssTests.State.xml", RssFeed.SourceXML.localFile)
        Assert.Equal(2, back.ColStateItems.Count)
        Assert.Equal({"http://a/rss", "http://b/rss"}, {back.ColStateItems(0).FeedUrl, back.ColStateItems(1).FeedUrl})
        Assert.Equal({True, False}, {back.ColStateItems(0).MinState, back.ColStateItems(1).MinState})
    End Sub

    <Fact>
    Public Sub FeedHistoryLoadsBackWhatWasSavedInOrder()
        Dim h As New RssFeed.ClsFeedHistory
        h.FileName = "RssTests.History.xml"
        Dim g1 As New RssFeed.FeedHistoryItem
        g1.Guid = "g1"
        h.ColFeedHistory.Add(g1)
        Dim g2 As New RssFeed.FeedHistoryItem
        g2.Guid = "g2"
        h.ColFeedHistory.Add(g2)
        h.Save()
        Dim back As New RssFeed.ClsFeedHistory("RssTests.History.xml", RssFeed.SourceXML.localFile)
        Assert.Equal({"g1", "g2"}, {back.ColFeedHistory(0).Guid, back.ColFeedHistory(1).Guid})
        Assert.Equal(1, back.GetItemsWithThisIndex(1))
    End Sub

    <Fact>
    Public Sub ColorNamesAndHexTextGiveColors()
        Dim red = RssFeed.ColorName.GetColorFromString("red")
        Assert.Equal({255, 255, 0, 0}, {CInt(red.A), red.R, red.G, red.B})
        Assert.Equal(0, RssFeed.ColorName.GetColorFromString("Transparent").A)
        ' "#FF0000" is not a color name and GetColorFromString does not parse hex, so the result
        ' is opaque black.
        Dim unknown = RssFeed.ColorName.GetColorFromString("#FF0000")
        Assert.Equal({255, 0, 0, 0}, {CInt(unknown.A), unknown.R, unknown.G, unknown.B})
        ' Eight hex digits read as alpha, red, green, blue: 80, FF, 80, 00 give 128, 255, 128, 0;
        ' with six digits, as below, the color comes out opaque.
        Dim half = RssFeed.ColorName.GetColorFromHexa("#80FF8000")
        Assert.Equal({128, 255, 128, 0}, {CInt(half.A), half.R, half.G, half.B})
        Assert.Equal(255, RssFeed.ColorName.GetColorFromHexa("336699").A)
    End Sub

    ' An own feed's item writes an "=" inside a value as "#IS#" (CreateRssFeed.replaceIs); the reader
    ' (MainPage.startJob) parses the feed and then the item's comments.
    <Fact>
    Public Sub ValueWithAnEqualsSignInTheCommentsComesBackWhole()
        ' The comments end with a comma, so the empty last entry must be passed over as well.
        Dim f As New RssFeed.ClsRssFeed("<rss version=""2.0""><channel><item><title>A</title>" &
            "<comments>Keep=True,ItemImage=img.aspx?id#IS#5,TargetLink=page.aspx?f#IS#1,</comments></item></channel></rss>", RssFeed.SourceXML.XMLString)
        f.ColRssFeed(0).FillinExtraField()
        Assert.Equal("img.aspx?id=5", f.ColRssFeed(0).ItemImage)
        Assert.Equal("page.aspx?f=1", f.ColRssFeed(0).TargetLink)
    End Sub
End Class
