' Holds one feed item's text fields along with per-item display settings that a WPF view can read
' as properties. FillinExtraField turns the item's comments text into those display settings. That
' text is a comma-separated list of Key=Value pairs, so comments must be filled before it is
' called. Each read of Description2 rebuilds a shortened plain-text description from
' i_description: HTML is stripped by HTMLToText and HtmlToChar, getImage reads the first img tag
' into the image properties, and getFirstPart cuts the result to the configured length. Because of
' that side effect, reading Description2 can overwrite an ImageSource that FillinExtraField set
' earlier.
Imports System.Windows
Imports System.Windows.Media
Public Class RssFeedItem

    ''' <summary>
    ''' The text fields start as empty strings, not Nothing, so string calls such as the Split in
    ''' FillinExtraField work on a freshly created item.
    ''' </summary>
    Dim _Read As Boolean = False
    Dim _i_title As String = ""
    Dim _i_link As String = ""
    Dim _i_description As String = ""
    Dim _author As String = ""
    Dim _i_category As String = ""
    Dim _comments As String = ""
    Dim _enclosure As String = ""
    Dim _guid As String = ""
    Dim _i_pubDate As String = ""
    Dim _source As String = ""
    Dim _exists As Boolean = False
    ''' <summary>
    ''' The display settings from here on start at their type defaults until FillinExtraField sets
    ''' them: Nothing for brushes and strings, 0 for numbers and False for flags. ImageVisible and
    ''' ImageBorder start at Visibility.Visible, because that is the enum's zero value.
    ''' </summary>
    Dim _FillUniform As Boolean
    Dim _Keep As Boolean
    Dim _FontColor As SolidColorBrush
    Dim _VisibleAutor As Double
    Dim _VisibleDate As Double
    ''' <summary>
    ''' FontSizeText starts at 11, ItemVisible at Visible and DescriptionVisible at Collapsed; a
    ''' matching key in comments overrides each one.
    ''' </summary>
    Dim _FontSizeText As Double = 11
    Dim _ItemVisible As Visibility = Visibility.Visible
    Dim _DescriptionVisible As Visibility = Visibility.Collapsed
    Dim _ImageVisible As Visibility
    Dim _ItemWidth As Double
    Dim _ItemBorder As Thickness
    Dim _ItemBorderColor As SolidColorBrush
    Dim _ImageSource As String
    Dim _ImageBorder As Visibility
    Dim _ItemFixed As Boolean
    Dim _Descriptionheight As Double
    Dim _ImageHeight As Double
    Dim _ItemBorderBackground As SolidColorBrush
    Dim _ItemImage As String
    Dim _ItemImageWidth As Double
    Dim _ItemImageHeight As Double
    Dim _ImageMargin As Double
    Dim _ColorLink As SolidColorBrush
    Dim _ColorDate As SolidColorBrush
    Dim _ColorAutor As SolidColorBrush
    Dim _ColorDescription As SolidColorBrush
    Dim _TargetLink As String
    Dim _FontBold As FontWeight
    Dim _Index As Integer

    Public Property Read As Boolean
        Get
            Return _Read
        End Get
        Set(ByVal value As Boolean)
            _Read = value
        End Set
    End Property

    Public Property i_title As String
        Get
            Return _i_title
        End Get
        Set(ByVal value As String)
            _i_title = value
        End Set
    End Property

    Public Property i_link As String
        Get
            Return _i_link
        End Get
        Set(ByVal value As String)
            _i_link = value
        End Set
    End Property

    ''' <summary>
    ''' i_description holds the raw item text, which may be HTML; the Description2 getter reads it
    ''' on every get and never writes it back.
    ''' </summary>
    Public Property i_description As String
        Get
            Return _i_description
        End Get
        Set(ByVal value As String)
            _i_description = value
        End Set
    End Property

    Public Property author As String
        Get
            Return _author
        End Get
        Set(ByVal value As String)
            _author = value
        End Set
    End Property

    Public Property i_category As String
        Get
            Return _i_category
        End Get
        Set(ByVal value As String)
            _i_category = value
        End Set
    End Property

    ''' <summary>
    ''' comments is also the input that FillinExtraField parses as comma-separated Key=Value pairs.
    ''' </summary>
    Public Property comments As String
        Get
            Return _comments
        End Get
        Set(ByVal value As String)
            _comments = value
        End Set
    End Property

    Public Property enclosure As String
        Get
            Return _enclosure
        End Get
        Set(ByVal value As String)
            _enclosure = value
        End Set
    End Property

    Public Property guid As String
        Get
            Return _guid
        End Get
        Set(ByVal value As String)
            _guid = value
        End Set
    End Property

    Public Property i_pubDate As String
        Get
            Return _i_pubDate
        End Get
        Set(ByVal value As String)
            _i_pubDate = value
        End Set
    End Property

    Public Property source As String
        Get
            Return _source
        End Get
        Set(ByVal value As String)
            _source = value
        End Set
    End Property

    Public Property exists As Boolean
        Get
            Return _exists
        End Get
        Set(ByVal value As Boolean)
            _exists = value
        End Set
    End Property

    Public Property FillUniform As Boolean
        Get
            Return _FillUniform
        End Get
        Set(ByVal value As Boolean)
            _FillUniform = value
        End Set
    End Property

    Public Property Keep As Boolean
        Get
            Return _Keep
        End Get
        Set(ByVal value As Boolean)
            _Keep = value
        End Set
    End Property

    Public Property FontColor As SolidColorBrush
        Get
            Return _FontColor
        End Get
        Set(ByVal value As SolidColorBrush)
            _FontColor = value
        End Set
    End Property

    Public Property VisibleAutor As Double
        Get
            Return _VisibleAutor
        End Get
        Set(ByVal value As Double)
            _VisibleAutor = value
        End Set
    End Property

    Public Property VisibleDate As Double
        Get
            Return _VisibleDate
        End Get
        Set(ByVal value As Double)
            _VisibleDate = value
        End Set
    End Property

    Public Property FontSizeText As Double
        Get
            Return _FontSizeText
        End Get
        Set(ByVal value As Double)
            _FontSizeText = value
        End Set
    End Property

    Public Property ItemVisible As Visibility
        Get
            Return _ItemVisible
        End Get
        Set(ByVal value As Visibility)
            _ItemVisible = value
        End Set
    End Property

    Public Property DescriptionVisible As Visibility
        Get
            Return _DescriptionVisible
        End Get
        Set(ByVal value As Visibility)
            _DescriptionVisible = value
        End Set
    End Property

    Public Property ImageVisible As Visibility
        Get
            Return _ImageVisible
        End Get
        Set(ByVal value As Visibility)
            _ImageVisible = value
        End Set
    End Property

    Public Property ItemWidth As Double
        Get
            Return _ItemWidth
        End Get
        Set(ByVal value As Double)
            _ItemWidth = value
        End Set
    End Property

    Public Property ItemBorder As Thickness
        Get
            Return _ItemBorder
        End Get
        Set(ByVal value As Thickness)
            _ItemBorder = value
        End Set
    End Property

    Public Property ItemBorderColor As SolidColorBrush
        Get
            Return _ItemBorderColor
        End Get
        Set(ByVal value As SolidColorBrush)
            _ItemBorderColor = value
        End Set
    End Property

    ''' <summary>
    ''' ImageSource has two writers in this class: FillinExtraField, from an ImageSource key, and
    ''' getImage, which the Description2 getter calls when i_description contains HTML with an img
    ''' tag. Whichever runs last wins.
    ''' </summary>
    Public Property ImageSource As String
        Get
            Return _ImageSource
        End Get
        Set(ByVal value As String)
            _ImageSource = value
        End Set
    End Property

    Public Property ImageBorder As Visibility
        Get
            Return _ImageBorder
        End Get
        Set(ByVal value As Visibility)
            _ImageBorder = value
        End Set
    End Property

    Public Property ItemFixed As Boolean
        Get
            Return _ItemFixed
        End Get
        Set(ByVal value As Boolean)
            _ItemFixed = value
        End Set
    End Property

    Public Property Descriptionheight As Double
        Get
            Return _Descriptionheight
        End Get
        Set(ByVal value As Double)
            _Descriptionheight = value
        End Set
    End Property

    Public Property ImageHeight As Double
        Get
            Return _ImageHeight
        End Get
        Set(ByVal value As Double)
            _ImageHeight = value
        End Set
    End Property

    Public Property ItemBorderBackground As SolidColorBrush
        Get
            Return _ItemBorderBackground
        End Get
        Set(ByVal value As SolidColorBrush)
            _ItemBorderBackground = value
        End Set
    End Property

    Public Property ItemImage As String
        Get
            Return _ItemImage
        End Get
        Set(ByVal value As String)
            _ItemImage = value
        End Set
    End Property

    Public Property ItemImageWidth As Double
        Get
            Return _ItemImageWidth
        End Get
        Set(ByVal value As Double)
            _ItemImageWidth = value
        End Set
    End Property

    Public Property ItemImageHeight As Double
        Get
            Return _ItemImageHeight
        End Get
        Set(ByVal value As Double)
            _ItemImageHeight = value
        End Set
    End Property

    Public Property ImageMargin As Double
        Get
            Return _ImageMargin
        End Get
        Set(ByVal value As Double)
            _ImageMargin = value
        End Set
    End Property

    Public Property ColorLink As SolidColorBrush
        Get
            Return _ColorLink
        End Get
        Set(ByVal value As SolidColorBrush)
            _ColorLink = value
        End Set
    End Property

    Public Property ColorDate As SolidColorBrush
        Get
            Return _ColorDate
        End Get
        Set(ByVal value As SolidColorBrush)
            _ColorDate = value
        End Set
    End Property

    Public Property ColorAutor As SolidColorBrush
        Get
            Return _ColorAutor
        End Get
        Set(ByVal value As SolidColorBrush)
            _ColorAutor = value
        End Set
    End Property

    Public Property ColorDescription As SolidColorBrush
        Get
            Return _ColorDescription
        End Get
        Set(ByVal value As SolidColorBrush)
            _ColorDescription = value
        End Set
    End Property

    Public Property TargetLink As String
        Get
            Return _TargetLink
        End Get
        Set(ByVal value As String)
            _TargetLink = value
        End Set
    End Property

    Public Property FontBold As FontWeight
        Get
            Return _FontBold
        End Get
        Set(ByVal value As FontWeight)
            _FontBold = value
        End Set
    End Property

    Public Property Index As Integer
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            _Index = value
        End Set
    End Property

    ''' <summary>
    ''' Applies display settings from comments; for example "Keep=True, ItemWidth=200" sets Keep to
    ''' True and ItemWidth to 200. Keys are matched case-insensitively after trimming, and values
    ''' are used untrimmed. Entries without "=" and unknown keys are skipped, and a repeated key
    ''' keeps its last value. Values go through implicit conversion, so ItemWidth=abc raises
    ''' InvalidCastException. That exception is not caught here, so the entries after it stay
    ''' unapplied.
    ''' </summary>
    Public Sub FillinExtraField()
        Dim vr() As String
        Dim oneline As String = comments
        Dim comVr As New List(Of String)
        ' Split returns at least one element, so an empty comments string yields one empty entry
        ' that has no "=" and sets nothing. A comma inside a value, such as in an image URL,
        ' splits that value across two entries.
        vr = oneline.Split(",")
        ' Keep=True,ItemBackground=Transparant,ItemBorder=1
        If vr.Length > 0 Then
            For teller As Integer = 0 To vr.Length - 1
                comVr.Add(vr(teller))
            Next
        End If
        ' Each entry is split on "=" and only hrd(1) is used, so a value that itself contains "="
        ' is cut there: ImageSource=a.php?x=1 stores a.php?x.
        For teller As Integer = 0 To comVr.Count - 1
            Dim hrd() As String
            Dim rd As String
            rd = comVr(teller)
            hrd = rd.Split("=")
            If hrd.Length > 1 Then
                ' Upper-casing both sides makes the key match case-insensitive, and Trim removes
                ' the space left after a comma, as in ", ItemWidth=200".
                Dim vvv As String = hrd(0).ToUpper.Trim
                If vvv = "Keep".ToUpper Then
                    ' Boolean targets such as Keep, ItemFixed and FillUniform take the text
                    ' through VB's conversion to Boolean. True or False in any case works, numeric
                    ' text counts as true when nonzero, and other text throws.
                    Keep = hrd(1)
                ElseIf vvv = "FontColor".ToUpper Then
                    ' Each colour key resolves its text through ColorName.GetColorFromString and
                    ' wraps the result in a new brush that belongs to this item.
                    FontColor = New SolidColorBrush(ColorName.GetColorFromString(hrd(1)))
                ElseIf vvv = "VisibleAutor".ToUpper Then
                    VisibleAutor = hrd(1)
                ElseIf vvv = "VisibleDate".ToUpper Then
                    VisibleDate = hrd(1)
                ElseIf vvv = "FontSizeText".ToUpper Then
                    FontSizeText = hrd(1)
                ElseIf vvv = "ItemVisible".ToUpper Then
                    ' All four visibility keys map a true result from
                    ' FeedTextHelpers.ConvertToBoolaen to Visible and anything else to Collapsed,
                    ' so this method never produces Hidden.
                    If FeedTextHelpers.ConvertToBoolaen(hrd(1)) = True Then
                        ItemVisible = Visibility.Visible
                    Else
                        ItemVisible = Visibility.Collapsed
                    End If
                ElseIf vvv = "DescriptionVisible".ToUpper Then
                    If FeedTextHelpers.ConvertToBoolaen(hrd(1)) = True Then
                        DescriptionVisible = Visibility.Visible
                    Else
                        DescriptionVisible = Visibility.Collapsed
                    End If
                ElseIf vvv = "ImageVisible".ToUpper Then
                    If FeedTextHelpers.ConvertToBoolaen(hrd(1)) = True Then
                        ImageVisible = Visibility.Visible
                    Else
                        ImageVisible = Visibility.Collapsed
                    End If
                ElseIf vvv = "ItemWidth".ToUpper Then
                    ItemWidth = hrd(1)
                ElseIf vvv = "ItemBorder".ToUpper Then
                    ' The text becomes one Double used for all four sides of the Thickness, so
                    ' ItemBorder=2 gives a 2-unit border all round. Per-side values cannot be
                    ' given, because commas already separate the entries.
                    ItemBorder = New Thickness(hrd(1))
                ElseIf vvv = "ItemBorderColor".ToUpper Then
                    ItemBorderColor = New SolidColorBrush(ColorName.GetColorFromString(hrd(1)))
                ElseIf vvv = "ImageSource".ToUpper Then
                    ' ImageSource and ItemImage pass through FeedTextHelpers.replaceIs before
                    ' being stored, while TargetLink is stored exactly as written.
                    ImageSource = FeedTextHelpers.replaceIs(hrd(1))
                ElseIf vvv = "ImageBorder".ToUpper Then
                    If FeedTextHelpers.ConvertToBoolaen(hrd(1)) = True Then
                        ImageBorder = Visibility.Visible
                    Else
                        ImageBorder = Visibility.Collapsed
                    End If
                ElseIf vvv = "ItemFixed".ToUpper Then
                    ItemFixed = hrd(1)
                ElseIf vvv = "Descriptionheight".ToUpper Then
                    Descriptionheight = hrd(1)
                ElseIf vvv = "ImageHeight".ToUpper Then
                    ImageHeight = hrd(1)
                ElseIf vvv = "ItemBorderBackground".ToUpper Then
                    ItemBorderBackground = New SolidColorBrush(ColorName.GetColorFromString(hrd(1)))
                ElseIf vvv = "ItemImage".ToUpper Then
                    ItemImage = FeedTextHelpers.replaceIs(hrd(1))
                ElseIf vvv = "ItemImageWidth".ToUpper Then
                    ItemImageWidth = hrd(1)
                ElseIf vvv = "ItemImageHeight".ToUpper Then
                    ItemImageHeight = hrd(1)
                ElseIf vvv = "ImageMargin".ToUpper Then
                    ImageMargin = hrd(1)
                ElseIf vvv = "ColorLink".ToUpper Then
                    ColorLink = New SolidColorBrush(ColorName.GetColorFromString(hrd(1)))
                ElseIf vvv = "ColorDate".ToUpper Then
                    ColorDate = New SolidColorBrush(ColorName.GetColorFromString(hrd(1)))
                ElseIf vvv = "ColorAutor".ToUpper Then
                    ColorAutor = New SolidColorBrush(ColorName.GetColorFromString(hrd(1)))
                ElseIf vvv = "ColorDescription".ToUpper Then
                    ColorDescription = New SolidColorBrush(ColorName.GetColorFromString(hrd(1)))
                ElseIf vvv = "TargetLink".ToUpper Then
                    TargetLink = hrd(1)
                ElseIf vvv = "FillUniform".ToUpper Then
                    FillUniform = hrd(1)
                ElseIf vvv = "FontBold".ToUpper Then
                End If
            End If
        Next
    End Sub

   
    ''' <summary>
    ''' Decodes HTML entities by plain successive replacement: the numeric forms for 34, 38, 39, 60,
    ''' 62 and 160 to 255, then their named equivalents. Any other entity is left as it is. txt has
    ''' no declared type, so the Replace calls are late-bound on whatever is passed; the shown
    ''' caller passes a String.
    ''' </summary>
    Function HtmlToChar(ByVal txt) As String
        txt = txt.Replace("&#34;", """"c)
        txt = txt.Replace("&#39;", "'")
        ' Order matters, because each step runs over the whole text. An "&" produced here can join
        ' following text into a new entity: &#38;lt; becomes &lt; here and then "<" at the &lt;
        ' step further down.
        txt = txt.Replace("&#38;", "&")
        txt = txt.Replace("&#60;", "<")
        txt = txt.Replace("&#62;", ">")

        txt = txt.Replace("&#160;", " ")	' non-breaking space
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


        ' The named forms map to the same characters as the numeric block above, so either
        ' spelling in a feed decodes to the same text.
        txt = txt.Replace("&quot;", """"c)
        txt = txt.Replace("&apos; (does not work in IE)", "'")
        txt = txt.Replace("&amp;", "&")
        txt = txt.Replace("&lt;", "<")
        txt = txt.Replace("&gt;", ">")
        txt = txt.Replace("&nbsp;", " ")	' non-breaking space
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
    ''' ImageStretch, ImageSourceWidth and ImageSourceHeight are written in this class only by
    ''' getImage. NaN marks a size that the img tag did not give.
    ''' </summary>
    Public Property ImageStretch As Stretch = Stretch.None

    Public Property ImageSourceWidth As Double = Double.NaN
    Public Property ImageSourceHeight As Double = Double.NaN
    Dim _Description2 As String
    ''' <summary>
    ''' Rebuilds the description from i_description on every get and, when HTML is present, also
    ''' updates the image properties. The backing field is overwritten on each read, so a value
    ''' assigned through the setter is not what the next get returns.
    ''' </summary>
    Public Property Description2 As String
        Get
            ' Any "<" is taken as a sign of HTML, so plain text that merely contains a less-than
            ' sign also goes through HTMLToText and tag stripping.
            If InStr(1, i_description, "<") > 0 Then
                _Description2 = ""
                _Description2 = HTMLToText(i_description)
                _Description2 = Trim(_Description2)
                ' Repeats until no double space remains: "a    b" (four spaces) becomes "a  b"
                ' after one pass and "a b" after the second.
                Do
                    Dim i As Integer = InStr(_Description2, "  ")
                    If i = 0 Then Exit Do
                    _Description2 = _Description2.Replace("  ", " ")
                Loop
                ' Drops leading carriage returns one at a time; Left on an empty string gives "",
                ' which is not vbCr, so the loop also ends when nothing is left.
                Do Until Left(_Description2, 1) <> vbCr
                    _Description2 = Mid(_Description2, 2)
                Loop

                ' HtmlToChar runs after the tags are gone, so it decodes the entities HTMLToText
                ' left. Any "<" or ">" it produces stays in the text instead of being stripped as
                ' a tag.
                _Description2 = HtmlToChar(_Description2)
                _Description2 = FeedTextHelpers.Replace10(_Description2)
                _Description2 = Trim(_Description2)

                ' Called only for its effect on ImageSource, ImageSourceWidth, ImageSourceHeight
                ' and ImageStretch; it scans i_description itself, not the cleaned text.
                getImage(i_description)
                _Description2 = _Description2.Replace(vbTab, " ")
                ' Truncation comes last in this branch, after decoding and whitespace cleanup, so
                ' the limit counts the characters that will be shown.
                _Description2 = getFirstPart(_Description2)

            Else
                ' Text without "<" skips tag removal, entity decoding and image lookup; only
                ' Replace10, leading-CR removal, trimming, truncation and line-break removal
                ' apply.
                _Description2 = FeedTextHelpers.Replace10(i_description)
                Try
                    Do Until Left(_Description2, 1) <> vbCr
                        _Description2 = Mid(_Description2, 2)
                    Loop
                Catch ex As Exception

                End Try

                _Description2 = Trim(_Description2)
                _Description2 = getFirstPart(_Description2)
                ' Line breaks are removed after getFirstPart, so in this branch the length limit
                ' also counts CR and LF characters that are then dropped.
                _Description2 = _Description2.Replace(vbLf, "")
                _Description2 = _Description2.Replace(vbCr, "")
            End If
            Return _Description2
        End Get
        Set(ByVal value As String)
            _Description2 = value
        End Set
    End Property

    ''' <summary>
    ''' Cuts txt to roughly options.RssMaxDescription characters. A limit of 0 returns "", and text
    ''' within the limit comes back unchanged. Longer text is cut after the first space at or beyond
    ''' the limit, and "..." is appended. For example, with limit 10 and "The quick brown fox" (19
    ''' characters), InStr(10, txt, " ") finds the space at 10, giving "The quick ...". The length
    ''' test reads _Description2, which holds the same text as txt at both calls in Description2.
    ''' </summary>
    Function getFirstPart(ByVal txt As String)
        Dim value As Integer = options.RssMaxDescription
        If value = 0 Then Return ""
        If Len(_Description2) > value Then
            Dim noord As Integer = InStr(value, txt, " ")
            If noord > 0 Then
                txt = Left(txt, noord) & "..."
            Else
                ' With no space at or after the limit, the cut is hard: limit 5 and
                ' "Supercalifragilistic" give "Super...".
                txt = Left(txt, value) & "..."
            End If
            Return txt
        End If
        Return txt
    End Function

    ''' <summary>
    ''' Returns the trimmed, quoted value that follows the first occurrence of paramater, searching
    ''' from position from + 1. The name is matched as a plain substring, so "src" also matches
    ''' inside a longer attribute name such as data-src.
    ''' </summary>
    Function getParameter(ByVal i_description As String, ByVal paramater As String, ByVal from As Integer) As String
        Dim noord, noord1, noord2 As Integer
        Dim data As String
        noord = InStr(from + 1, i_description, paramater)
        If noord <> 0 Then
            ' The first double quote and the first single quote after the name are both located.
            ' The single quote is taken only when it exists and lies before the double quote, and
            ' the value then runs to the next quote of the chosen kind. For example, in <img
            ' src="a.jpg"> the name sits at 6, the opening quote at 10 and the closing one at 16,
            ' so Mid returns the five characters a.jpg.
            noord1 = InStr(noord + 1, i_description, Chr(34))
            noord2 = InStr(noord + 1, i_description, "'")
            If (noord2) <> 0 And (noord2 < noord1) Then
                noord = noord2
                noord2 = InStr(noord + 1, i_description, "'")
            Else
                noord = noord1
                noord2 = InStr(noord + 1, i_description, Chr(34))
            End If
            ' The value is taken only when both quotes were found in order. Otherwise data was
            ' never assigned and Nothing is returned, which VB's = and <> treat as equal to "".
            If (noord2 > noord) And Not (noord = 0) And Not (noord2 = 0) Then
                data = Trim(Mid(i_description, noord + 1, noord2 - noord - 1))
            End If
        End If
        Return data
    End Function

    ''' <summary>
    ''' Looks for the first "&lt;img" in i_description and copies its src, height and width into the
    ''' image properties. It returns no value and is used only for those side effects.
    ''' </summary>
    Function getImage(ByVal txt As String) As Object
        Dim noord As Integer
        noord = InStr(1, i_description, "<img")
        If noord <> 0 Then
            ' The search for src starts just after the "<img" position, so if this tag has no src,
            ' an src attribute further on in the text is picked up instead.
            ImageSource = getParameter(i_description, "src", noord + 1)
            Dim noord1 As Integer = InStr(4, ImageSource, "http")
            If noord1 > 3 Then
                ImageSource = Mid(ImageSource, noord1)
            End If
            Dim data As String = ""
            ' Height is parsed before width. If the height text does not convert to Double, as
            ' with height="100px", the function exits at once and skips the width, stretch and
            ' small-width steps below.
            data = getParameter(i_description, "height", noord + 1)
            If data <> "" Then
                Try
                    ImageSourceHeight = data
                Catch
                    Exit Function
                End Try
            End If

            data = getParameter(i_description, "width", noord + 1)
            If data <> "" Then
                Try
                    ImageSourceWidth = data
                Catch ex As Exception
                    Exit Function
                End Try
            End If

            ' UniformToFill needs both sizes to be positive numbers; a missing size stays NaN, NaN
            ' > 0 is False, and ImageStretch keeps its earlier value.
            If ImageSourceWidth > 0 And ImageSourceHeight > 0 Then
                ImageStretch = Stretch.UniformToFill
            End If
            ' A width greater than 0 and below 5, such as width="1", clears ImageSource and resets
            ' the width to NaN. The height and any ImageStretch already set are left unchanged.
            If ImageSourceWidth > 0 And ImageSourceWidth < 5 Then
                ImageSourceWidth = Double.NaN
                ImageSource = ""
            End If


        End If
    End Function
    ''' <summary>
    ''' Turns HTML into plain text: it deletes head and script blocks with lazy, case-insensitive,
    ''' multi-line regexes, replaces ten entities through the paired arrays, and finally removes
    ''' every &lt;...&gt; tag with a regex.
    ''' </summary>
    Function HTMLToText(ByVal HTMLCode As String) As String


        Try
            ' Remove new lines since they are not visible in HTML
            HTMLCode = HTMLCode.Replace("\n", " ")
            HTMLCode = HTMLCode.Replace("\t", " ")

            ' Remove multiple white spaces from HTML
            HTMLCode = System.Text.RegularExpressions.Regex.Replace(HTMLCode, "\\s+", "  ")

            ' Remove HEAD tag
            HTMLCode = System.Text.RegularExpressions.Regex.Replace(HTMLCode, "<head.*?</" & "head>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)

            ' Remove any JavaScripts
            HTMLCode = System.Text.RegularExpressions.Regex.Replace(HTMLCode, "<script.*?</" & "script>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)

            ' Replace special characters like &, <, >, " etc.
            Dim sbHTML As New System.Text.StringBuilder(HTMLCode)
            ' OldWords and NewWords are paired by index and must keep the same length and order.
            ' Because &amp; is replaced before &lt;, text such as &amp;lt; ends up as "<", which
            ' the final tag regex can then treat as the start of a tag.
            Dim OldWords() As String = {"&nbsp;", "&amp;", "&quot;", "&lt;", "&gt;", "&reg;", "&copy;", "&bull;", "&trade;", "&#39;"}
            Dim NewWords() As String = {" ", "&", """", "<", ">", "®", "©", "•", "™", "'"}
            For i As Integer = 0 To OldWords.Length - 1
                sbHTML.Replace(OldWords(i), NewWords(i))
            Next

            ' Check if there are line breaks (<br>) or paragraph (<p>)
            sbHTML.Replace("<br>", "\n<br>")
            sbHTML.Replace("<br ", "\n<br ")
            sbHTML.Replace("<p ", "\n<p ")
            sbHTML.Replace("\n", "")

            ' Finally, remove all HTML tags and return plain text
            Return System.Text.RegularExpressions.Regex.Replace(sbHTML.ToString(), "<[^>]*>", "")

        Catch ex As Exception
            ' On an exception the Catch does nothing, and execution reaches End Function without a
            ' Return, so the caller gets Nothing. VB's Trim in the Description2 getter turns that
            ' into "".
            Dim s As Integer = s
        End Try

    End Function


End Class
