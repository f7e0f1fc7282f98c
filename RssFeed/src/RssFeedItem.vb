
''' <summary>
''' Holds one feed entry's text fields and a set of display settings, and derives a short plain-text
''' summary from the entry's HTML description. Reading Description2 starts from i_description. When
''' that text contains "&lt;", HTMLToText drops head and script blocks, decodes some entities and
''' strips tags. The result then has its spaces collapsed and the remaining entities decoded by
''' HtmlToChar, getImage copies the first image's source and size into the image properties, and
''' getFirstPart shortens it. FillinExtraField separately parses the comments string into the
''' display properties, so comments must be set before it is called. ImageSource is written both by
''' that method and by getImage, so whichever runs last decides its value.
''' </summary>
Public Class RssFeedItem


    ''' <summary>
    ''' txt has no declared type, so it is Object and each Replace is a late-bound call on the
    ''' string it holds. If txt is Nothing, the first call throws and nothing here catches it.
    ''' Description2 passes in the text left after HTMLToText.
    ''' </summary>
    Public Function HtmlToChar(ByVal txt) As String
        ' The replacements run in sequence on the result so far, so the output of one step can be
        ' matched by a later one. For example, "&#38;#60;" first becomes "&#60;" and then "<".
        txt = txt.Replace("&#34;", """"c)
        txt = txt.Replace("&#39;", "'")
        txt = txt.Replace("&#38;", "&")
        txt = txt.Replace("&#60;", "<")
        txt = txt.Replace("&#62;", ">")
        ' Non-breaking spaces are deleted, not turned into ordinary spaces. The named form on the
        ' &nbsp; line does the same.
        txt = txt.Replace("&#160;", "")
        ' Codes 161 to 191 map one-to-one to the character with that code point; 215 and 247 are
        ' handled at the end of this block.
        txt = txt.Replace("&#161;", "¡")
        txt = txt.Replace("&#162;", "¢")
        txt = txt.Replace("&#163;", "£")
        txt = txt.Replace("&#164;", "¤")
        txt = txt.Replace("&#165;", "¥")
        txt = txt.Replace("&#166;", "¦")
        txt = txt.Replace("&#167;", "§")
        txt = txt.Replace("&#168;", "¨")
        txt = txt.Replace("&#169;", "©")
        txt = txt.Replace("&#170;", "ª")
        txt = txt.Replace("&#171;", "«")
        txt = txt.Replace("&#172;", "¬")
        txt = txt.Replace("&#173;", "­")
        txt = txt.Replace("&#174;", "®")
        txt = txt.Replace("&#175;", "¯")
        txt = txt.Replace("&#176;", "°")
        txt = txt.Replace("&#177;", "±")
        txt = txt.Replace("&#178;", "²")
        txt = txt.Replace("&#179;", "³")
        txt = txt.Replace("&#180;", "´")
        txt = txt.Replace("&#181;", "µ")
        txt = txt.Replace("&#182;", "¶")
        txt = txt.Replace("&#183;", "·")
        txt = txt.Replace("&#184;", "¸")
        txt = txt.Replace("&#185;", "¹")
        txt = txt.Replace("&#186;", "º")
        txt = txt.Replace("&#187;", "»")
        txt = txt.Replace("&#188;", "¼")
        txt = txt.Replace("&#189;", "½")
        txt = txt.Replace("&#190;", "¾")
        txt = txt.Replace("&#191;", "¿")
        txt = txt.Replace("&#215;", "×")
        txt = txt.Replace("&#247;", "÷")

        ' Letters 192 to 255 follow the same code-point rule, skipping 215 and 247, which are
        ' handled above.
        txt = txt.Replace("&#192;", "À")
        txt = txt.Replace("&#193;", "Á")
        txt = txt.Replace("&#194;", "Â")
        txt = txt.Replace("&#195;", "Ã")
        txt = txt.Replace("&#196;", "Ä")
        txt = txt.Replace("&#197;", "Å")
        txt = txt.Replace("&#198;", "Æ")
        txt = txt.Replace("&#199;", "Ç")
        txt = txt.Replace("&#200;", "È")
        txt = txt.Replace("&#201;", "É")
        txt = txt.Replace("&#202;", "Ê")
        txt = txt.Replace("&#203;", "Ë")
        txt = txt.Replace("&#204;", "Ì")
        txt = txt.Replace("&#205;", "Í")
        txt = txt.Replace("&#206;", "Î")
        txt = txt.Replace("&#207;", "Ï")
        txt = txt.Replace("&#208;", "Ð")
        txt = txt.Replace("&#209;", "Ñ")
        txt = txt.Replace("&#210;", "Ò")
        txt = txt.Replace("&#211;", "Ó")
        txt = txt.Replace("&#212;", "Ô")
        txt = txt.Replace("&#213;", "Õ")
        txt = txt.Replace("&#214;", "Ö")
        txt = txt.Replace("&#216;", "Ø")
        txt = txt.Replace("&#217;", "Ù")
        txt = txt.Replace("&#218;", "Ú")
        txt = txt.Replace("&#219;", "Û")
        txt = txt.Replace("&#220;", "Ü")
        txt = txt.Replace("&#221;", "Ý")
        txt = txt.Replace("&#222;", "Þ")
        txt = txt.Replace("&#223;", "ß")
        txt = txt.Replace("&#224;", "à")
        txt = txt.Replace("&#225;", "á")
        txt = txt.Replace("&#226;", "â")
        txt = txt.Replace("&#227;", "ã")
        txt = txt.Replace("&#228;", "ä")
        txt = txt.Replace("&#229;", "å")
        txt = txt.Replace("&#230;", "æ")
        txt = txt.Replace("&#231;", "ç")
        txt = txt.Replace("&#232;", "è")
        txt = txt.Replace("&#233;", "é")
        txt = txt.Replace("&#234;", "ê")
        txt = txt.Replace("&#235;", "ë")
        txt = txt.Replace("&#236;", "ì")
        txt = txt.Replace("&#237;", "í")
        txt = txt.Replace("&#238;", "î")
        txt = txt.Replace("&#239;", "ï")
        txt = txt.Replace("&#240;", "ð")
        txt = txt.Replace("&#241;", "ñ")
        txt = txt.Replace("&#242;", "ò")
        txt = txt.Replace("&#243;", "ó")
        txt = txt.Replace("&#244;", "ô")
        txt = txt.Replace("&#245;", "õ")
        txt = txt.Replace("&#246;", "ö")
        txt = txt.Replace("&#248;", "ø")
        txt = txt.Replace("&#249;", "ù")
        txt = txt.Replace("&#250;", "ú")
        txt = txt.Replace("&#251;", "û")
        txt = txt.Replace("&#252;", "ü")
        txt = txt.Replace("&#253;", "ý")
        txt = txt.Replace("&#254;", "þ")
        txt = txt.Replace("&#255;", "ÿ")
        ' String.Replace is ordinal, so named entities match only in the exact case shown.
        ' "&Agrave;" and "&agrave;" are separate entries, and "&AMP;" is left alone.
        txt = txt.Replace("&quot;", """"c)
        txt = txt.Replace("&apos; (does not work in IE)", "'")
        ' Named forms run after all the numeric ones, so "&amp;#233;" becomes "&#233;" here and
        ' stays that way, because no numeric step runs again.
        txt = txt.Replace("&amp;", "&")
        ' "&amp;lt;" becomes "&lt;" on the line above and "<" here.
        txt = txt.Replace("&lt;", "<")
        txt = txt.Replace("&gt;", ">")
        txt = txt.Replace("&nbsp;", "")
        txt = txt.Replace("&iexcl;", "¡")
        txt = txt.Replace("&cent;", "¢")
        txt = txt.Replace("&pound;", "£")
        txt = txt.Replace("&curren;", "¤")
        txt = txt.Replace("&yen;", "¥")
        txt = txt.Replace("&brvbar;", "¦")
        txt = txt.Replace("&sect;", "§")
        txt = txt.Replace("&uml;", "¨")
        txt = txt.Replace("&copy;", "©")
        txt = txt.Replace("&ordf;", "ª")
        txt = txt.Replace("&laquo;", "«")
        txt = txt.Replace("&not;", "¬")
        ' Gives the invisible soft hyphen, the same character produced for &#173; above.
        txt = txt.Replace("&shy;", "­")
        txt = txt.Replace("&reg;", "®")
        txt = txt.Replace("&macr;", "¯")
        txt = txt.Replace("&deg;", "°")
        txt = txt.Replace("&plusmn;", "±")
        txt = txt.Replace("&sup2;", "²")
        txt = txt.Replace("&sup3;", "³")
        txt = txt.Replace("&acute;", "´")
        txt = txt.Replace("&micro;", "µ")
        txt = txt.Replace("&para;", "¶")
        txt = txt.Replace("&middot;", "·")
        txt = txt.Replace("&cedil;", "¸")
        txt = txt.Replace("&sup1;", "¹")
        txt = txt.Replace("&ordm;", "º")
        txt = txt.Replace("&raquo;", "»")
        txt = txt.Replace("&frac14;", "¼")
        txt = txt.Replace("&frac12;", "½")
        txt = txt.Replace("&frac34;", "¾")
        txt = txt.Replace("&iquest;", "¿")
        txt = txt.Replace("&times;", "×")
        txt = txt.Replace("&divide;", "÷")
        txt = txt.Replace("&Agrave;", "À")
        txt = txt.Replace("&Aacute;", "Á")
        txt = txt.Replace("&Acirc;", "Â")
        txt = txt.Replace("&Atilde;", "Ã")
        txt = txt.Replace("&Auml;", "Ä")
        txt = txt.Replace("&Aring;", "Å")
        txt = txt.Replace("&AElig;", "Æ")
        txt = txt.Replace("&Ccedil;", "Ç")
        txt = txt.Replace("&Egrave;", "È")
        txt = txt.Replace("&Eacute;", "É")
        txt = txt.Replace("&Ecirc;", "Ê")
        txt = txt.Replace("&Euml;", "Ë")
        txt = txt.Replace("&Igrave;", "Ì")
        txt = txt.Replace("&Iacute;", "Í")
        txt = txt.Replace("&Icirc;", "Î")
        txt = txt.Replace("&Iuml;", "Ï")
        txt = txt.Replace("&ETH;", "Ð")
        txt = txt.Replace("&Ntilde;", "Ñ")
        txt = txt.Replace("&Ograve;", "Ò")
        txt = txt.Replace("&Oacute;", "Ó")
        txt = txt.Replace("&Ocirc;", "Ô")
        txt = txt.Replace("&Otilde;", "Õ")
        txt = txt.Replace("&Ouml;", "Ö")
        txt = txt.Replace("&Oslash;", "Ø")
        txt = txt.Replace("&Ugrave;", "Ù")
        txt = txt.Replace("&Uacute;", "Ú")
        txt = txt.Replace("&Ucirc;", "Û")
        txt = txt.Replace("&Uuml;", "Ü")
        txt = txt.Replace("&Yacute;", "Ý")
        txt = txt.Replace("&THORN;", "Þ")
        txt = txt.Replace("&szlig;", "ß")
        txt = txt.Replace("&agrave;", "à")
        txt = txt.Replace("&aacute;", "á")
        txt = txt.Replace("&acirc;", "â")
        txt = txt.Replace("&atilde;", "ã")
        txt = txt.Replace("&auml;", "ä")
        txt = txt.Replace("&aring;", "å")
        txt = txt.Replace("&aelig;", "æ")
        txt = txt.Replace("&ccedil;", "ç")
        txt = txt.Replace("&egrave;", "è")
        txt = txt.Replace("&eacute;", "é")
        txt = txt.Replace("&ecirc;", "ê")
        txt = txt.Replace("&euml;", "ë")
        txt = txt.Replace("&igrave;", "ì")
        txt = txt.Replace("&iacute;", "í")
        txt = txt.Replace("&icirc;", "î")
        txt = txt.Replace("&iuml;", "ï")
        txt = txt.Replace("&eth;", "ð")
        txt = txt.Replace("&ntilde;", "ñ")
        txt = txt.Replace("&ograve;", "ò")
        txt = txt.Replace("&oacute;", "ó")
        txt = txt.Replace("&ocirc;", "ô")
        txt = txt.Replace("&otilde;", "õ")
        txt = txt.Replace("&ouml;", "ö")
        txt = txt.Replace("&oslash;", "ø")
        txt = txt.Replace("&ugrave;", "ù")
        txt = txt.Replace("&uacute;", "ú")
        txt = txt.Replace("&ucirc;", "û")
        txt = txt.Replace("&uuml;", "ü")
        txt = txt.Replace("&yacute;", "ý")
        txt = txt.Replace("&thorn;", "þ")
        txt = txt.Replace("&yuml;", "ÿ")
        Return txt

    End Function

    ''' <summary>
    ''' Does nothing; every field starts from its declared initial value.
    ''' </summary>
    Public Sub New()


    End Sub


    ''' <summary>
    ''' Produces plain text in stages: drop head and script blocks, decode a short list of entities,
    ''' then delete the remaining tags. Any exception is swallowed by the empty Catch, and the
    ''' function then returns Nothing, for example when HTMLCode is Nothing. Description2 trims the
    ''' result, which turns Nothing into an empty string.
    ''' </summary>
    Public Function HTMLToText(ByVal HTMLCode As String) As String
        Dim a As Integer
        Try
            HTMLCode = HTMLCode.Replace("\n", " ")
            HTMLCode = HTMLCode.Replace("\t", " ")
            HTMLCode = System.Text.RegularExpressions.Regex.Replace(HTMLCode, "\\s+", "  ")

            ' The match is lazy and uses Singleline, so a block may span lines and ends at the
            ' first closing tag. A head with no closing tag is left in place, and only its tags
            ' are removed by the final strip.
            HTMLCode =
                System.Text.RegularExpressions.Regex.Replace(HTMLCode, "<head.*?</head>", "",
                System.Text.RegularExpressions.RegexOptions.Singleline Or
                System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' Scripts are removed as whole blocks before the tag strip, because that strip deletes
            ' only the tags and would leave the script body in the text.
            HTMLCode =
                System.Text.RegularExpressions.Regex.Replace(HTMLCode, "<script.*?</script>", "",
                System.Text.RegularExpressions.RegexOptions.Singleline Or
                System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' StringBuilder.Replace changes the buffer in place and matches ordinally and
            ' case-sensitively, so "&NBSP;" is not decoded here.
            Dim sb As New System.Text.StringBuilder(HTMLCode)

            ' decodeList and decodeString are parallel arrays: entry a of one is replaced by entry
            ' a of the other, so both must keep the same length and order. Here "&nbsp;" becomes a
            ' space, so HtmlToChar, which deletes that entity, no longer sees it when Description2
            ' calls both.
            Dim decodeList As String() = New String() {"&nbsp;", "&amp;", "&quot;", "&lt;", _
               "&gt;", "&reg;", "&copy;", "&bull;", "&trade;", "&#39;"}
            Dim decodeString As String() = New String() {" ", "&", """", "<", ">", "®", _
                "©", "•", "™", "'"}
            ' "&amp;" is replaced before "&lt;" and "&gt;", so "&amp;lt;" ends up as "<" and can
            ' then be removed as part of a tag.
            For a = 0 To decodeList.Length - 1
                sb.Replace(decodeList(a), decodeString(a))
            Next

            sb.Replace("<br>", "\n<br>")
            sb.Replace("<br ", "\n<br ")
            sb.Replace("<p ", "\n<p ")

            sb.Replace("\n", "")

            ' Removes each run from "<" to the next ">", inclusive. "a < b > c" becomes "a  c",
            ' while a "<" with no later ">" stays in the text. Assigning to the function name sets
            ' the return value.
            HTMLToText =
                System.Text.RegularExpressions.Regex.Replace(sb.ToString, "<[^>]*>", "")
        Catch ex As Exception
        End Try
    End Function


#Region "Properties"

    'Private Member
    Private _Description2 As String
    Private _Read As Boolean = False
    ''' <summary>
    ''' String fields start as "" rather than Nothing, so a fresh item can be passed to
    ''' FillinExtraField, which splits comments without checking for Nothing.
    ''' </summary>
    Private _i_title As String = ""
    Private _i_link As String = ""
    Private _i_description As String = ""
    Private _author As String = ""
    Private _i_category As String = ""
    Private _comments As String = ""
    Private _enclosure As String = ""
    Private _guid As String = ""
    Private _i_pubDate As String = ""
    Private _source As String = ""
    Private _exists As Boolean = False
    Private _FillUniform As Boolean
    Private _Keep As Boolean
    Private _FontColor As SolidColorBrush
    Private _VisibleAutor As Double
    Private _VisibleDate As Double
    ''' <summary>
    ''' These starting values apply until FillinExtraField or a caller sets the matching property:
    ''' font size 11, item visible, description collapsed.
    ''' </summary>
    Private _FontSizeText As Double = 11
    Private _ItemVisible As Visibility = Visibility.Visible
    Private _DescriptionVisible As Visibility = Visibility.Collapsed
    Private _ImageVisible As Visibility
    Private _ItemWidth As Double
    Private _ItemBorder As Thickness
    Private _ItemBorderColor As SolidColorBrush
    Private _ImageSource As String
    Private _ImageBorder As Visibility
    Private _ItemFixed As Boolean
    Private _Descriptionheight As Double
    Private _ImageHeight As Double
    Private _ItemBorderBackground As SolidColorBrush
    Private _ItemImage As String
    Private _ItemImageWidth As Double
    Private _ItemImageHeight As Double
    Private _ImageMargin As Double
    Private _ColorLink As SolidColorBrush
    Private _ColorDate As SolidColorBrush
    Private _ColorAutor As SolidColorBrush
    Private _ColorDescription As SolidColorBrush
    Private _TargetLink As String
    Private _FontBold As FontWeight
    Private _Index As Integer
    ''' <summary>
    ''' getImage can change this only to UniformToFill; nothing in this class sets it back to None.
    ''' </summary>
    Private _ImageStretch As Stretch = Stretch.None
    ''' <summary>
    ''' NaN means no size has been read. Every "&gt; 0" test in getImage is false for NaN, so
    ''' UniformToFill needs both sizes parsed. getImage sets these only when the tag carries a
    ''' readable value, so sizes from an earlier read stay when a later description omits them.
    ''' </summary>
    Private _ImageSourceWidth As Double = Double.NaN
    Private _ImageSourceHeight As Double = Double.NaN


    Public Property Read() As Boolean
        Get
            Return _Read
        End Get
        Set(ByVal value As Boolean)
            _Read = value

        End Set
    End Property

    Public Property i_title() As String
        Get
            Return _i_title
        End Get
        Set(ByVal value As String)

            _i_title = value
        End Set
    End Property
    Public Property i_link() As String
        Get
            Return _i_link
        End Get
        Set(ByVal value As String)
            _i_link = value
        End Set
    End Property
    ''' <summary>
    ''' Raw description text. Description2 and getImage read it on each call, so changing it changes
    ''' the next Description2 result.
    ''' </summary>
    Public Property i_description() As String
        Get
            Return _i_description
        End Get
        Set(ByVal value As String)
            _i_description = value
        End Set
    End Property
    Public Property author() As String
        Get
            Return _author
        End Get
        Set(ByVal value As String)
            _author = value
        End Set
    End Property
    Public Property i_category() As String
        Get
            Return _i_category
        End Get
        Set(ByVal value As String)
            _i_category = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the settings string that FillinExtraField parses; setting it alone changes no display
    ''' property.
    ''' </summary>
    Public Property comments() As String
        Get
            Return _comments
        End Get
        Set(ByVal value As String)
            _comments = value
        End Set
    End Property
    Public Property enclosure() As String
        Get
            Return _enclosure
        End Get
        Set(ByVal value As String)
            _enclosure = value
        End Set
    End Property
    Public Property guid() As String
        Get
            Return _guid
        End Get
        Set(ByVal value As String)
            _guid = value
        End Set
    End Property
    Public Property i_pubDate() As String
        Get
            Return _i_pubDate
        End Get
        Set(ByVal value As String)
            _i_pubDate = value
        End Set
    End Property
    Public Property source() As String
        Get
            Return _source
        End Get
        Set(ByVal value As String)
            _source = value
        End Set
    End Property
    Public Property exists() As Boolean
        Get
            Return _exists
        End Get
        Set(ByVal value As Boolean)
            _exists = value
        End Set
    End Property


    Public Property FillUniform() As Boolean
        Get
            Return _FillUniform
        End Get
        Set(ByVal value As Boolean)
            _FillUniform = value
        End Set
    End Property

    Public Property Keep() As Boolean
        Get
            Return _Keep
        End Get
        Set(ByVal value As Boolean)
            _Keep = value
        End Set
    End Property

    Public Property FontColor() As SolidColorBrush
        Get
            Return _FontColor
        End Get
        Set(ByVal value As SolidColorBrush)
            _FontColor = value
        End Set
    End Property

    Public Property VisibleAutor() As Double
        Get
            Return _VisibleAutor
        End Get
        Set(ByVal value As Double)
            _VisibleAutor = value
        End Set
    End Property

    Public Property VisibleDate() As Double
        Get
            Return _VisibleDate
        End Get
        Set(ByVal value As Double)
            _VisibleDate = value
        End Set
    End Property

    Public Property FontSizeText() As Double
        Get
            Return _FontSizeText
        End Get
        Set(ByVal value As Double)
            _FontSizeText = value
        End Set
    End Property

    ''' <summary>
    ''' Declared without an access modifier, which in a class still gives public access, like the
    ''' properties around it.
    ''' </summary>
    Property ItemVisible() As Visibility
        Get
            Return _ItemVisible
        End Get
        Set(ByVal value As Visibility)
            _ItemVisible = value
        End Set
    End Property

    Property DescriptionVisible() As Visibility
        Get
            Return _DescriptionVisible
        End Get
        Set(ByVal value As Visibility)
            _DescriptionVisible = value
        End Set
    End Property

    Property ImageVisible() As Visibility
        Get
            Return _ImageVisible
        End Get
        Set(ByVal value As Visibility)
            _ImageVisible = value
        End Set
    End Property

    Property ItemWidth() As Double
        Get
            Return _ItemWidth
        End Get
        Set(ByVal value As Double)
            _ItemWidth = value
        End Set
    End Property

    Property ItemBorder() As Thickness
        Get
            Return _ItemBorder
        End Get
        Set(ByVal value As Thickness)
            _ItemBorder = value
        End Set
    End Property

    Property ItemBorderColor() As SolidColorBrush
        Get
            Return _ItemBorderColor
        End Get
        Set(ByVal value As SolidColorBrush)
            _ItemBorderColor = value
        End Set
    End Property

    ''' <summary>
    ''' Written by FillinExtraField and also by getImage whenever Description2 is read and the
    ''' description holds an &lt;img tag.
    ''' </summary>
    Public Property ImageSource() As String
        Get
            Return _ImageSource
        End Get
        Set(ByVal value As String)
            _ImageSource = value
        End Set
    End Property

    Public Property ImageBorder() As Visibility
        Get
            Return _ImageBorder
        End Get
        Set(ByVal value As Visibility)
            _ImageBorder = value
        End Set
    End Property

    Public Property ItemFixed() As Boolean
        Get
            Return _ItemFixed
        End Get
        Set(ByVal value As Boolean)
            _ItemFixed = value
        End Set
    End Property

    Public Property Descriptionheight() As Double
        Get
            Return _Descriptionheight
        End Get
        Set(ByVal value As Double)
            _Descriptionheight = value
        End Set
    End Property

    Public Property ImageHeight() As Double
        Get
            Return _ImageHeight
        End Get
        Set(ByVal value As Double)
            _ImageHeight = value
        End Set
    End Property

    Public Property ItemBorderBackground() As SolidColorBrush
        Get
            Return _ItemBorderBackground
        End Get
        Set(ByVal value As SolidColorBrush)
            _ItemBorderBackground = value
        End Set
    End Property

    Public Property ItemImage() As String
        Get
            Return _ItemImage
        End Get
        Set(ByVal value As String)
            _ItemImage = value
        End Set
    End Property

    Public Property ItemImageWidth() As Double
        Get
            Return _ItemImageWidth
        End Get
        Set(ByVal value As Double)
            _ItemImageWidth = value
        End Set
    End Property

    Public Property ItemImageHeight() As Double
        Get
            Return _ItemImageHeight
        End Get
        Set(ByVal value As Double)
            _ItemImageHeight = value
        End Set
    End Property

    Public Property ImageMargin() As Double
        Get
            Return _ImageMargin
        End Get
        Set(ByVal value As Double)
            _ImageMargin = value
        End Set
    End Property

    Public Property ColorLink() As SolidColorBrush
        Get
            Return _ColorLink
        End Get
        Set(ByVal value As SolidColorBrush)
            _ColorLink = value
        End Set
    End Property

    Public Property ColorDate() As SolidColorBrush
        Get
            Return _ColorDate
        End Get
        Set(ByVal value As SolidColorBrush)
            _ColorDate = value
        End Set
    End Property

    Public Property ColorAutor() As SolidColorBrush
        Get
            Return _ColorAutor
        End Get
        Set(ByVal value As SolidColorBrush)
            _ColorAutor = value
        End Set
    End Property

    Public Property ColorDescription() As SolidColorBrush
        Get
            Return _ColorDescription
        End Get
        Set(ByVal value As SolidColorBrush)
            _ColorDescription = value
        End Set
    End Property

    Public Property TargetLink() As String
        Get
            Return _TargetLink
        End Get
        Set(ByVal value As String)
            _TargetLink = value
        End Set
    End Property

    Public Property FontBold() As FontWeight
        Get
            Return _FontBold
        End Get
        Set(ByVal value As FontWeight)
            _FontBold = value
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


    ''' <summary>
    ''' Parses comments as comma-separated name=value pairs. For example,
    ''' "Keep=True,FontSizeText=14" sets Keep and FontSizeText. Pairs are applied left to right, so
    ''' a repeated name ends with its last value, and names with no Case below are ignored.
    ''' </summary>
    Public Sub FillinExtraField()

        ' The split on ',' has no quoting, so a value cannot hold a comma. An empty comments
        ' string yields one empty entry, which the length check below skips. If comments is
        ' Nothing, this line throws.
        Dim line1 As String() = comments.Split(","c)
        Dim stringLines As New List(Of String)
        For i As Integer = 0 To line1.Length - 1
            stringLines.Add(line1(i))
        Next

        For l As Integer = 0 To stringLines.Count - 1
            Dim line2 As String() = stringLines(l).Split("="c)
            ' Entries without '=' are skipped.
            If line2.Length > 1 Then
                ' Keys are trimmed and matched without regard to case. Values are passed on as
                ' they are, except that ItemImage, ImageSource and TargetLink turn "#IS#" back into "=".
                Select Case line2(0).ToUpper.Trim

                    ' CBool and CDbl throw on text they cannot convert, and nothing here catches
                    ' it, so one bad value ends the method. Pairs before it are already applied;
                    ' pairs after it are not. CDbl reads numbers with the current culture's
                    ' decimal separator.
                    Case "FillUniform".ToUpper : FillUniform = CBool(line2(1))
                    Case "Keep".ToUpper : Keep = CBool(line2(1))
                    ' Each colour entry builds a new brush and replaces the previous object rather
                    ' than changing it.
                    Case "FontColor".ToUpper : FontColor = New SolidColorBrush(ColorName.GetColorFromString(line2(1)))
                    Case "VisibleAutor".ToUpper : VisibleAutor = CDbl(line2(1))
                    Case "VisibleDate".ToUpper : VisibleDate = CDbl(line2(1))
                    Case "FontSizeText".ToUpper : FontSizeText = CDbl(line2(1))
                    ' The Visibility keys map a true result to Visible and anything else to
                    ' Collapsed.
                    Case "ItemVisible".ToUpper : If ConvertToBoolaen(line2(1)) = True Then ItemVisible = Visibility.Visible Else ItemVisible = Visibility.Collapsed
                    Case "DescriptionVisible".ToUpper : If ConvertToBoolaen(line2(1)) = True Then DescriptionVisible = Visibility.Visible Else DescriptionVisible = Visibility.Collapsed
                    Case "ImageVisible".ToUpper : If ConvertToBoolaen(line2(1)) = True Then ImageVisible = Visibility.Visible Else ImageVisible = Visibility.Collapsed
                    Case "ItemWidth".ToUpper : ItemWidth = CDbl(line2(1))
                    ' One number gives the same thickness on all four sides, so "ItemBorder=2"
                    ' draws a border 2 wide on each side.
                    Case "ItemBorder".ToUpper : ItemBorder = New Thickness(CDbl(line2(1)))
                    Case "ItemBorderColor".ToUpper : ItemBorderColor = New SolidColorBrush(ColorName.GetColorFromString(line2(1)))
                    Case "ImageSource".ToUpper : ImageSource = Replace10(line2(1))
                    Case "ImageBorder".ToUpper : If ConvertToBoolaen(line2(1)) = True Then ImageBorder = Visibility.Visible Else ImageBorder = Visibility.Collapsed
                    Case "ItemFixed".ToUpper : ItemFixed = CBool(line2(1))
                    Case "Descriptionheight".ToUpper : Descriptionheight = CDbl(line2(1))
                    Case "ImageHeight".ToUpper : ImageHeight = CDbl(line2(1))
                    Case "ItemBorderBackground".ToUpper : ItemBorderBackground = New SolidColorBrush(ColorName.GetColorFromString(line2(1)))
                    Case "ItemImage".ToUpper : ItemImage = Replace10(line2(1))
                    Case "ItemImageWidth".ToUpper : ItemImageWidth = CDbl(line2(1))
                    Case "ItemImageHeight".ToUpper : ItemImageHeight = CDbl(line2(1))
                    Case "ImageMargin".ToUpper : ImageMargin = CDbl(line2(1))
                    Case "ColorLink".ToUpper : ColorLink = New SolidColorBrush(ColorName.GetColorFromString(line2(1)))
                    Case "ColorDate".ToUpper : ColorDate = New SolidColorBrush(ColorName.GetColorFromString(line2(1)))
                    Case "ColorAutor".ToUpper : ColorAutor = New SolidColorBrush(ColorName.GetColorFromString(line2(1)))
                    Case "ColorDescription".ToUpper : ColorDescription = New SolidColorBrush(ColorName.GetColorFromString(line2(1)))
                    Case "TargetLink".ToUpper : TargetLink = Replace10(line2(1))
                    Case "FontBold".ToUpper
                End Select
            End If
        Next

    End Sub


    ''' <summary>
    ''' Recomputed from i_description on every Get, so a value stored through Set is overwritten on
    ''' the next read. Text containing "&lt;" takes the HTML path, which also calls getImage and so
    ''' may change ImageSource, ImageSourceWidth, ImageSourceHeight and ImageStretch. Other text
    ''' only loses its leading carriage returns and is trimmed and shortened.
    ''' </summary>
    Public Property Description2() As String
        Get
            Dim space As Integer
            If InStr(1, i_description, "<", CompareMethod.Binary) > 0 Then
                _Description2 = ""
                _Description2 = HTMLToText(i_description)
                ' Trim of Nothing gives "", so a failed HTMLToText leaves an empty description
                ' instead of throwing here.
                _Description2 = Trim(_Description2)
                ' Each pass replaces non-overlapping pairs, so runs shrink until no double space
                ' is left: five spaces become three, then two, then one.
                Do
                    space = InStr(_Description2, "  ", CompareMethod.Binary) 'remove doppia spaziatura
                    If space = 0 Then Exit Do Else _Description2 = _Description2.Replace("  ", " ")
                Loop
                ' Drops leading carriage returns one at a time. The loop ends at the first other
                ' character or when the text is empty.
                Do
                    If Left(_Description2, 1) = vbCr Then _Description2 = Mid(_Description2, 2) Else Exit Do
                Loop
                ' Numeric entities are decoded only after the tags are gone, so "&#60;b&#62;"
                ' survives as the literal text "<b>". By contrast, "&lt;b&gt;" was decoded and
                ' then removed inside HTMLToText.
                _Description2 = HtmlToChar(_Description2)
                _Description2 = Replace10(_Description2)
                _Description2 = Trim(_Description2)
                ' Called for its effect on the image properties; its return value is not used. It
                ' scans i_description, the raw HTML, not the cleaned text.
                getImage(i_description)
                ' Tabs become spaces after the double-space pass, so a tab next to a space leaves
                ' two spaces.
                _Description2 = _Description2.Replace(vbTab, " ")
                ' Shortening comes last, so the limit counts the final cleaned characters.
                _Description2 = getFirstPart(_Description2)
                Return _Description2
            Else
                ' Text without "<" skips tag removal and entity decoding, and getImage is not
                ' called, so the image properties keep their earlier values.
                _Description2 = Replace10(i_description)
                ' Any exception from the carriage-return loop is ignored, and the text is used as
                ' it stands.
                Try
                    Do
                        If Left(_Description2, 1) = vbCr Then _Description2 = Mid(_Description2, 2) Else Exit Do
                    Loop
                Catch ex As Exception

                End Try
                _Description2 = Trim(_Description2)
                _Description2 = getFirstPart(_Description2)
                Return _Description2
            End If
        End Get
        Set(ByVal value As String)
            _Description2 = value
        End Set
    End Property

    ''' <summary>
    ''' Cuts long text to about options.RssMaxDescription characters, ending at the first space
    ''' found from that position onward, then appends "...". For example, with a limit of 200, 250
    ''' characters and a space at position 205, it keeps 205 characters and adds "...". With no such
    ''' space it keeps exactly the limit; a limit of 0 gives "". No return type is declared, so the
    ''' result is typed Object.
    ''' </summary>
    Function getFirstPart(ByVal txt As String)
        ' The limit is read on each call, so a change to it shows on the next Description2 read.
        Dim NCH As Integer = options.RssMaxDescription
        If NCH = 0 Then Return ""
        ' The length test uses _Description2, not txt; both callers pass that same field, so the
        ' two agree.
        If Len(_Description2) > NCH Then
            ' InStr is 1-based and starts searching at the limit itself, so a space exactly at the
            ' limit counts. The kept text includes the found space, so the result ends in " ...".
            ' A negative limit makes InStr throw.
            Dim spage As Integer = InStr(NCH, txt, " ", CompareMethod.Binary)
            If spage > 0 Then txt = Left(txt, spage) + "..." Else txt = Left(txt, NCH) + "..."
            Return txt
        Else
            Return txt
        End If
    End Function

    ''' <summary>
    ''' Finds the first occurrence of paramater at or after from (values below 1 are treated as 1)
    ''' and returns the trimmed text inside the next pair of matching quotes. The name is matched as
    ''' a plain substring with no tag bounds, so the quotes taken are simply the next ones after it,
    ''' even if they lie in a later tag. When no value is found the result is Nothing, which VB
    ''' string comparison treats as equal to "".
    ''' </summary>
    Public Function getParameter(ByVal i_description As String, ByVal paramater As String, ByVal from As Integer) As String
        Dim countStart, countEnd, closeCount1, closeCount2 As Integer
        Dim value As String
        countStart = InStr(Math.Max(from, 1), i_description, paramater, CompareMethod.Binary)
        If countStart <> 0 Then
            closeCount1 = InStr(countStart + 1, i_description, """", CompareMethod.Binary)
            closeCount2 = InStr(countStart + 1, i_description, "'", CompareMethod.Binary)
            ' The single quote is chosen only when both kinds occur after the name and it comes
            ' first. For <img src='x.png' alt="y">, the name is at 6 and the single quote at 10
            ' precedes the double quote. The closing quote is at 16, and Mid returns the 5
            ' characters "x.png".
            If closeCount2 <> 0 And closeCount2 < closeCount1 Then
                countStart = closeCount2
                countEnd = InStr(countStart + 1, i_description, "'", CompareMethod.Binary)
            Else
                countStart = closeCount1
                countEnd = InStr(countStart + 1, i_description, """", CompareMethod.Binary)
            End If

            ' A closing quote must follow the opening one; otherwise value stays Nothing.
            If countEnd > countStart And countStart <> 0 And countEnd <> 0 Then
                value = Trim(Mid(i_description, countStart + 1, countEnd - countStart - 1))

            End If
        End If
        Return value

    End Function


    ''' <summary>
    ''' Reads the first "&lt;img" in i_description, matched case-sensitively so "&lt;IMG" is not
    ''' found. It sets ImageSource, ImageSourceHeight, ImageSourceWidth and ImageStretch from the
    ''' src, height and width values that follow. No return type is declared and no value is
    ''' returned; callers rely only on these effects.
    ''' </summary>
    Function getImage(ByVal txt As String)
        Dim posImage, cEnd As Integer
        posImage = InStr(1, i_description, "<img", CompareMethod.Binary)
        If posImage <> 0 Then

            ' Searching from one past the tag start means the name is looked for in this tag or
            ' after it, never before it.
            ImageSource = getParameter(i_description, "src", posImage + 1)

            cEnd = InStr(4, ImageSource, "http", CompareMethod.Binary)
            If cEnd > 3 Then ImageSource = Mid(ImageSource, cEnd)


            Dim heightStr As String = ""
            heightStr = getParameter(i_description, "height", posImage + 1)
            ' When the height is missing, getParameter returns Nothing, which equals "" here, so
            ' the parse is skipped and the earlier height stays.
            If heightStr <> "" Then

                Try
                    ' Text that CDbl cannot read, such as "100px", ends the method at once. The
                    ' width and stretch steps below are then skipped, while ImageSource has
                    ' already been set.
                    ImageSourceHeight = CDbl(heightStr)
                Catch
                    Exit Function
                End Try
            End If

            Dim widthStr As String
            widthStr = getParameter(i_description, "width", posImage + 1)
            If widthStr <> "" Then
                Try
                    ImageSourceWidth = CDbl(widthStr)
                Catch ex As Exception
                    Exit Function
                End Try
            End If

            ' Both sizes must be positive, and NaN fails the test, so one missing size leaves the
            ' stretch as it was.
            If ImageSourceWidth > 0 And ImageSourceHeight > 0 Then ImageStretch = Stretch.UniformToFill

            ' A width above 0 and below 5, such as width="1", resets the width to NaN and the
            ' source to "", so the item is left with no image source. Height keeps the value just
            ' read.
            If ImageSourceWidth > 0 And ImageSourceWidth < 5 Then
                ImageSourceWidth = Double.NaN
                ImageSource = ""
            End If

        End If

    End Function


    Public Property ImageStretch() As Stretch
        Get
            Return _ImageStretch
        End Get
        Set(ByVal value As Stretch)
            _ImageStretch = value
        End Set
    End Property

    Public Property ImageSourceWidth() As Double
        Get
            Return _ImageSourceWidth
        End Get
        Set(ByVal value As Double)
            _ImageSourceWidth = value
        End Set
    End Property

    Public Property ImageSourceHeight() As Double
        Get
            Return _ImageSourceHeight
        End Get
        Set(ByVal value As Double)
            _ImageSourceHeight = value
        End Set
    End Property

#End Region


End Class
