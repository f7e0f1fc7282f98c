Imports System.Windows.Media


''' <summary>
''' Maps color names or hex text to a WPF Color. Every entry is an 8-digit AARRGGBB hex string, so
''' the first two digits are always the alpha.
''' </summary>
Public Class ColorName
    ''' <summary>
    ''' GetColorFromString keeps its own copy of these values and never reads the fields, so
    ''' changing a field here does not change what a name lookup returns.
    ''' </summary>
    Public Shared Aliceblue As String = "FFF0F8FF"
    ''' <summary>
    ''' Each field holds eight hex digits that GetColorFromHexa reads as the pairs AA RR GG BB. For
    ''' example, AntiqueWhite gives A=255 R=250 G=235 B=215. The fields are Public Shared and are
    ''' neither ReadOnly nor Const, so any code in the program can assign them new text.
    ''' GetColorFromHexa then decodes whatever text is stored, following the same length rules as
    ''' for any other input.
    ''' </summary>
    Public Shared AntiqueWhite As String = "FFFAEBD7"
    Public Shared Aqua As String = "FF00FFFF"
    Public Shared Aquamarine As String = "FF7FFFD4"
    Public Shared Azure As String = "FFF0FFFF"
    Public Shared Beige As String = "FFF5F5DC"
    Public Shared Bisque As String = "FFFFE4C4"
    ''' <summary>
    ''' This is the same text GetColorFromString uses for a name it does not know. Because of that,
    ''' an opaque black result cannot tell a caller whether "Black" was asked for or the name was
    ''' not found.
    ''' </summary>
    Public Shared Black As String = "FF000000"
    Public Shared BlanchedAlmond As String = "FFFFEBCD"
    ''' <summary>
    ''' The last pair is blue, not alpha. FF0000FF decodes to A=255 R=0 G=0 B=255.
    ''' </summary>
    Public Shared Blue As String = "FF0000FF"
    Public Shared BlueViolet As String = "FF8A2BE2"
    Public Shared Brown As String = "FFA52A2A"
    Public Shared BurlyWood As String = "FFDEB887"
    Public Shared CadetBlue As String = "FF5F9EA0"
    Public Shared Chartreuse As String = "FF7FFF00"
    Public Shared Chocolate As String = "FFD2691E"
    Public Shared Coral As String = "FFFF7F50"
    Public Shared CornflowerBlue As String = "FF6495ED"
    Public Shared Cornsilk As String = "FFFFF8DC"
    Public Shared Crimson As String = "FFDC143C"
    Public Shared Cyan As String = "FF00FFFF"
    Public Shared DarkBlue As String = "FF00008B"
    Public Shared DarkCyan As String = "FF008B8B"
    Public Shared DarkGoldenrod As String = "FFB8860B"
    ''' <summary>
    ''' DarkGray's channel pair A9 is 169, which is higher than Gray's 80, which is 128. So DarkGray
    ''' decodes to a lighter gray than Gray.
    ''' </summary>
    Public Shared DarkGray As String = "FFA9A9A9"
    Public Shared DarkGreen As String = "FF006400"
    Public Shared DarkKhaki As String = "FFBDB76B"
    Public Shared DarkMagenta As String = "FF8B008B"
    Public Shared DarkOliveGreen As String = "FF556B2F"
    Public Shared DarkOrange As String = "FFFF8C00"
    Public Shared DarkOrchid As String = "FF9932CC"
    Public Shared DarkRed As String = "FF8B0000"
    Public Shared DarkSalmon As String = "FFE9967A"
    Public Shared DarkSeaGreen As String = "FF8FBC8F"
    Public Shared DarkSlateBlue As String = "FF483D8B"
    Public Shared DarkSlateGray As String = "FF2F4F4F"
    Public Shared DarkTurquoise As String = "FF00CED1"
    Public Shared DarkViolet As String = "FF9400D3"
    Public Shared DeepPink As String = "FFFF1493"
    Public Shared DeepSkyBlue As String = "FF00BFFF"
    Public Shared DimGray As String = "FF696969"
    Public Shared DodgerBlue As String = "FF1E90FF"
    Public Shared Firebrick As String = "FFB22222"
    Public Shared FloralWhite As String = "FFFFFAF0"
    Public Shared ForestGreen As String = "FF228B22"
    Public Shared Fuchsia As String = "FFFF00FF"
    Public Shared Gainsboro As String = "FFDCDCDC"
    Public Shared GhostWhite As String = "FFF8F8FF"
    Public Shared Gold As String = "FFFFD700"
    Public Shared Goldenrod As String = "FFDAA520"
    Public Shared Gray As String = "FF808080"
    Public Shared Green As String = "FF008000"
    Public Shared GreenYellow As String = "FFADFF2F"
    Public Shared Honeydew As String = "FFF0FFF0"
    Public Shared HotPink As String = "FFFF69B4"
    Public Shared IndianRed As String = "FFCD5C5C"
    Public Shared Indigo As String = "FF4B0082"
    Public Shared Ivory As String = "FFFFFFF0"
    Public Shared Khaki As String = "FFF0E68C"
    Public Shared Lavender As String = "FFE6E6FA"
    Public Shared LavenderBlush As String = "FFFFF0F5"
    Public Shared LawnGreen As String = "FF7CFC00"
    Public Shared LemonChiffon As String = "FFFFFACD"
    Public Shared LightBlue As String = "FFADD8E6"
    Public Shared LightCoral As String = "FFF08080"
    Public Shared LightCyan As String = "FFE0FFFF"
    Public Shared LightGoldenrodYellow As String = "FFFAFAD2"
    Public Shared LightGray As String = "FFD3D3D3"
    Public Shared LightGreen As String = "FF90EE90"
    Public Shared LightPink As String = "FFFFB6C1"
    Public Shared LightSalmon As String = "FFFFA07A"
    Public Shared LightSeaGreen As String = "FF20B2AA"
    Public Shared LightSkyBlue As String = "FF87CEFA"
    Public Shared LightSlateGray As String = "FF778899"
    Public Shared LightSteelBlue As String = "FFB0C4DE"
    Public Shared LightYellow As String = "FFFFFFE0"
    ''' <summary>
    ''' Lime decodes to G=255, while Green (FF008000) decodes to G=128. The two names give different
    ''' colors.
    ''' </summary>
    Public Shared Lime As String = "FF00FF00"
    Public Shared LimeGreen As String = "FF32CD32"
    Public Shared Linen As String = "FFFAF0E6"
    Public Shared Magenta As String = "FFFF00FF"
    Public Shared Maroon As String = "FF800000"
    Public Shared MediumAquamarine As String = "FF66CDAA"
    Public Shared MediumBlue As String = "FF0000CD"
    Public Shared MediumOrchid As String = "FFBA55D3"
    Public Shared MediumPurple As String = "FF9370DB"
    Public Shared MediumSeaGreen As String = "FF3CB371"
    Public Shared MediumSlateBlue As String = "FF7B68EE"
    Public Shared MediumSpringGreen As String = "FF00FA9A"
    Public Shared MediumTurquoise As String = "FF48D1CC"
    Public Shared MediumVioletRed As String = "FFC71585"
    Public Shared MidnightBlue As String = "FF191970"
    Public Shared MintCream As String = "FFF5FFFA"
    Public Shared MistyRose As String = "FFFFE4E1"
    Public Shared Moccasin As String = "FFFFE4B5"
    Public Shared NavajoWhite As String = "FFFFDEAD"
    Public Shared Navy As String = "FF000080"
    Public Shared OldLace As String = "FFFDF5E6"
    Public Shared Olive As String = "FF808000"
    Public Shared OliveDrab As String = "FF6B8E23"
    Public Shared Orange As String = "FFFFA500"
    Public Shared OrangeRed As String = "FFFF4500"
    Public Shared Orchid As String = "FFDA70D6"
    Public Shared PaleGoldenrod As String = "FFEEE8AA"
    Public Shared PaleGreen As String = "FF98FB98"
    Public Shared PaleTurquoise As String = "FFAFEEEE"
    Public Shared PaleVioletRed As String = "FFDB7093"
    Public Shared PapayaWhip As String = "FFFFEFD5"
    Public Shared PeachPuff As String = "FFFFDAB9"
    Public Shared Peru As String = "FFCD853F"
    Public Shared Pink As String = "FFFFC0CB"
    Public Shared Plum As String = "FFDDA0DD"
    Public Shared PowderBlue As String = "FFB0E0E6"
    Public Shared Purple As String = "FF800080"
    Public Shared Red As String = "FFFF0000"
    Public Shared RosyBrown As String = "FFBC8F8F"
    Public Shared RoyalBlue As String = "FF4169E1"
    Public Shared SaddleBrown As String = "FF8B4513"
    Public Shared Salmon As String = "FFFA8072"
    Public Shared SandyBrown As String = "FFF4A460"
    Public Shared SeaGreen As String = "FF2E8B57"
    Public Shared SeaShell As String = "FFFFF5EE"
    Public Shared Sienna As String = "FFA0522D"
    Public Shared Silver As String = "FFC0C0C0"
    Public Shared SkyBlue As String = "FF87CEEB"
    Public Shared SlateBlue As String = "FF6A5ACD"
    Public Shared SlateGray As String = "FF708090"
    Public Shared Snow As String = "FFFFFAFA"
    Public Shared SpringGreen As String = "FF00FF7F"
    Public Shared SteelBlue As String = "FF4682B4"
    Public Shared Tan As String = "FFD2B48C"
    Public Shared Teal As String = "FF008080"
    Public Shared Thistle As String = "FFD8BFD8"
    Public Shared Tomato As String = "FFFF6347"
    ''' <summary>
    ''' Every other field starts with FF, so this is the one entry with alpha 00. It decodes to A=0
    ''' with R, G and B all 255, which is a fully transparent white rather than a transparent black.
    ''' </summary>
    Public Shared Transparent As String = "00FFFFFF"
    Public Shared Turquoise As String = "FF40E0D0"
    Public Shared Violet As String = "FFEE82EE"
    Public Shared Wheat As String = "FFF5DEB3"
    Public Shared White As String = "FFFFFFFF"
    Public Shared WhiteSmoke As String = "FFF5F5F5"
    Public Shared Yellow As String = "FFFFFF00"
    ''' <summary>
    ''' As a worked decode, YellowGreen gives A=255 R=154 G=205 B=50. It is the last of the 141
    ''' fields.
    ''' </summary>
    Public Shared YellowGreen As String = "FF9ACD32"
    ''' <summary>
    ''' Returns the color for a name, or opaque black when the name is not in the list. A Nothing
    ''' argument throws a NullReferenceException on the ToUpper call, before any lookup happens.
    ''' </summary>
    Public Shared Function GetColorFromString(ByVal NameColor As String) As Color

        ' The If chain below ends in an Else, so every path assigns ColorPicked. This starting
        ' value is always overwritten and never reaches GetColorFromHexa.
        Dim ColorPicked As String = ""

        ' Both sides are upper-cased, so "red", "Red" and "RED" all match. Spaces are not trimmed,
        ' so " Red" matches nothing and gives black. Hex text such as "#FF0000" also gives black
        ' here; send hex text to GetColorFromHexa instead.
        Dim NuName As String = NameColor.ToUpper

        ' The first matching branch wins. Some names share a value: Aqua and Cyan are both
        ' FF00FFFF, and Fuchsia and Magenta are both FFFF00FF.
        If NuName = "Aliceblue".ToUpper Then
            ' Each test upper-cases the literal at the moment it is compared, so the spelling
            ' inside the quotes does not need to match any case. "Aliceblue", "AliceBlue" and
            ' "ALICEBLUE" all compare equal here. The chain has 141 named tests and they run in
            ' order. A name such as "YellowGreen" passes 140 failed tests before it matches, and
            ' an unknown name runs all 141 before it reaches the Else.
            ColorPicked = "FFF0F8FF"
        ElseIf NuName = "AntiqueWhite".ToUpper Then
            ColorPicked = "FFFAEBD7"
        ElseIf NuName = "Aqua".ToUpper Then
            ColorPicked = "FF00FFFF"
        ElseIf NuName = "Aquamarine".ToUpper Then
            ColorPicked = "FF7FFFD4"
        ElseIf NuName = "Azure".ToUpper Then
            ColorPicked = "FFF0FFFF"
        ElseIf NuName = "Beige".ToUpper Then
            ColorPicked = "FFF5F5DC"
        ElseIf NuName = "Bisque".ToUpper Then
            ColorPicked = "FFFFE4C4"
        ElseIf NuName = "Black".ToUpper Then
            ' An explicit "Black" reaches this branch and gets the same FF000000 as the Else
            ' below. The result is identical either way; only the path through the chain differs.
            ColorPicked = "FF000000"
        ElseIf NuName = "BlanchedAlmond".ToUpper Then
            ColorPicked = "FFFFEBCD"
        ElseIf NuName = "Blue".ToUpper Then
            ColorPicked = "FF0000FF"
        ElseIf NuName = "BlueViolet".ToUpper Then
            ColorPicked = "FF8A2BE2"
        ElseIf NuName = "Brown".ToUpper Then
            ColorPicked = "FFA52A2A"
        ElseIf NuName = "BurlyWood".ToUpper Then
            ColorPicked = "FFDEB887"
        ElseIf NuName = "CadetBlue".ToUpper Then
            ColorPicked = "FF5F9EA0"
        ElseIf NuName = "Chartreuse".ToUpper Then
            ColorPicked = "FF7FFF00"
        ElseIf NuName = "Chocolate".ToUpper Then
            ColorPicked = "FFD2691E"
        ElseIf NuName = "Coral".ToUpper Then
            ColorPicked = "FFFF7F50"
        ElseIf NuName = "CornflowerBlue".ToUpper Then
            ColorPicked = "FF6495ED"
        ElseIf NuName = "Cornsilk".ToUpper Then
            ColorPicked = "FFFFF8DC"
        ElseIf NuName = "Crimson".ToUpper Then
            ColorPicked = "FFDC143C"
        ElseIf NuName = "Cyan".ToUpper Then
            ' "CYAN" fails the earlier Aqua test because the names differ, and it arrives here.
            ' Both names store the text FF00FFFF, so after conversion the two cannot be told
            ' apart.
            ColorPicked = "FF00FFFF"
        ElseIf NuName = "DarkBlue".ToUpper Then
            ColorPicked = "FF00008B"
        ElseIf NuName = "DarkCyan".ToUpper Then
            ColorPicked = "FF008B8B"
        ElseIf NuName = "DarkGoldenrod".ToUpper Then
            ColorPicked = "FFB8860B"
        ElseIf NuName = "DarkGray".ToUpper Then
            ColorPicked = "FFA9A9A9"
        ElseIf NuName = "DarkGreen".ToUpper Then
            ColorPicked = "FF006400"
        ElseIf NuName = "DarkKhaki".ToUpper Then
            ColorPicked = "FFBDB76B"
        ElseIf NuName = "DarkMagenta".ToUpper Then
            ColorPicked = "FF8B008B"
        ElseIf NuName = "DarkOliveGreen".ToUpper Then
            ColorPicked = "FF556B2F"
        ElseIf NuName = "DarkOrange".ToUpper Then
            ColorPicked = "FFFF8C00"
        ElseIf NuName = "DarkOrchid".ToUpper Then
            ColorPicked = "FF9932CC"
        ElseIf NuName = "DarkRed".ToUpper Then
            ColorPicked = "FF8B0000"
        ElseIf NuName = "DarkSalmon".ToUpper Then
            ColorPicked = "FFE9967A"
        ElseIf NuName = "DarkSeaGreen".ToUpper Then
            ColorPicked = "FF8FBC8F"
        ElseIf NuName = "DarkSlateBlue".ToUpper Then
            ColorPicked = "FF483D8B"
        ElseIf NuName = "DarkSlateGray".ToUpper Then
            ColorPicked = "FF2F4F4F"
        ElseIf NuName = "DarkTurquoise".ToUpper Then
            ColorPicked = "FF00CED1"
        ElseIf NuName = "DarkViolet".ToUpper Then
            ColorPicked = "FF9400D3"
        ElseIf NuName = "DeepPink".ToUpper Then
            ColorPicked = "FFFF1493"
        ElseIf NuName = "DeepSkyBlue".ToUpper Then
            ColorPicked = "FF00BFFF"
        ElseIf NuName = "DimGray".ToUpper Then
            ColorPicked = "FF696969"
        ElseIf NuName = "DodgerBlue".ToUpper Then
            ColorPicked = "FF1E90FF"
        ElseIf NuName = "Firebrick".ToUpper Then
            ColorPicked = "FFB22222"
        ElseIf NuName = "FloralWhite".ToUpper Then
            ColorPicked = "FFFFFAF0"
        ElseIf NuName = "ForestGreen".ToUpper Then
            ColorPicked = "FF228B22"
        ElseIf NuName = "Fuchsia".ToUpper Then
            ' Fuchsia and Magenta further down both end with FFFF00FF. Changing the value in only
            ' one of these two branches would make the two names give different colors.
            ColorPicked = "FFFF00FF"
        ElseIf NuName = "Gainsboro".ToUpper Then
            ColorPicked = "FFDCDCDC"
        ElseIf NuName = "GhostWhite".ToUpper Then
            ColorPicked = "FFF8F8FF"
        ElseIf NuName = "Gold".ToUpper Then
            ColorPicked = "FFFFD700"
        ElseIf NuName = "Goldenrod".ToUpper Then
            ColorPicked = "FFDAA520"
        ElseIf NuName = "Gray".ToUpper Then
            ColorPicked = "FF808080"
        ElseIf NuName = "Green".ToUpper Then
            ColorPicked = "FF008000"
        ElseIf NuName = "GreenYellow".ToUpper Then
            ColorPicked = "FFADFF2F"
        ElseIf NuName = "Honeydew".ToUpper Then
            ColorPicked = "FFF0FFF0"
        ElseIf NuName = "HotPink".ToUpper Then
            ColorPicked = "FFFF69B4"
        ElseIf NuName = "IndianRed".ToUpper Then
            ColorPicked = "FFCD5C5C"
        ElseIf NuName = "Indigo".ToUpper Then
            ColorPicked = "FF4B0082"
        ElseIf NuName = "Ivory".ToUpper Then
            ColorPicked = "FFFFFFF0"
        ElseIf NuName = "Khaki".ToUpper Then
            ColorPicked = "FFF0E68C"
        ElseIf NuName = "Lavender".ToUpper Then
            ColorPicked = "FFE6E6FA"
        ElseIf NuName = "LavenderBlush".ToUpper Then
            ColorPicked = "FFFFF0F5"
        ElseIf NuName = "LawnGreen".ToUpper Then
            ColorPicked = "FF7CFC00"
        ElseIf NuName = "LemonChiffon".ToUpper Then
            ColorPicked = "FFFFFACD"
        ElseIf NuName = "LightBlue".ToUpper Then
            ColorPicked = "FFADD8E6"
        ElseIf NuName = "LightCoral".ToUpper Then
            ColorPicked = "FFF08080"
        ElseIf NuName = "LightCyan".ToUpper Then
            ColorPicked = "FFE0FFFF"
        ElseIf NuName = "LightGoldenrodYellow".ToUpper Then
            ColorPicked = "FFFAFAD2"
        ElseIf NuName = "LightGray".ToUpper Then
            ' The literal in each branch is separate text and does not refer to the field of the
            ' same name. To keep a field and its lookup result in agreement, both places have to
            ' be edited.
            ColorPicked = "FFD3D3D3"
        ElseIf NuName = "LightGreen".ToUpper Then
            ColorPicked = "FF90EE90"
        ElseIf NuName = "LightPink".ToUpper Then
            ColorPicked = "FFFFB6C1"
        ElseIf NuName = "LightSalmon".ToUpper Then
            ColorPicked = "FFFFA07A"
        ElseIf NuName = "LightSeaGreen".ToUpper Then
            ColorPicked = "FF20B2AA"
        ElseIf NuName = "LightSkyBlue".ToUpper Then
            ColorPicked = "FF87CEFA"
        ElseIf NuName = "LightSlateGray".ToUpper Then
            ColorPicked = "FF778899"
        ElseIf NuName = "LightSteelBlue".ToUpper Then
            ColorPicked = "FFB0C4DE"
        ElseIf NuName = "LightYellow".ToUpper Then
            ColorPicked = "FFFFFFE0"
        ElseIf NuName = "Lime".ToUpper Then
            ColorPicked = "FF00FF00"
        ElseIf NuName = "LimeGreen".ToUpper Then
            ColorPicked = "FF32CD32"
        ElseIf NuName = "Linen".ToUpper Then
            ColorPicked = "FFFAF0E6"
        ElseIf NuName = "Magenta".ToUpper Then
            ' Magenta is matched here and not by the Fuchsia branch, which compares against
            ' "FUCHSIA". Each of these names reaches its own branch even though the values are the
            ' same.
            ColorPicked = "FFFF00FF"
        ElseIf NuName = "Maroon".ToUpper Then
            ColorPicked = "FF800000"
        ElseIf NuName = "MediumAquamarine".ToUpper Then
            ColorPicked = "FF66CDAA"
        ElseIf NuName = "MediumBlue".ToUpper Then
            ColorPicked = "FF0000CD"
        ElseIf NuName = "MediumOrchid".ToUpper Then
            ColorPicked = "FFBA55D3"
        ElseIf NuName = "MediumPurple".ToUpper Then
            ColorPicked = "FF9370DB"
        ElseIf NuName = "MediumSeaGreen".ToUpper Then
            ColorPicked = "FF3CB371"
        ElseIf NuName = "MediumSlateBlue".ToUpper Then
            ColorPicked = "FF7B68EE"
        ElseIf NuName = "MediumSpringGreen".ToUpper Then
            ColorPicked = "FF00FA9A"
        ElseIf NuName = "MediumTurquoise".ToUpper Then
            ColorPicked = "FF48D1CC"
        ElseIf NuName = "MediumVioletRed".ToUpper Then
            ColorPicked = "FFC71585"
        ElseIf NuName = "MidnightBlue".ToUpper Then
            ColorPicked = "FF191970"
        ElseIf NuName = "MintCream".ToUpper Then
            ColorPicked = "FFF5FFFA"
        ElseIf NuName = "MistyRose".ToUpper Then
            ColorPicked = "FFFFE4E1"
        ElseIf NuName = "Moccasin".ToUpper Then
            ColorPicked = "FFFFE4B5"
        ElseIf NuName = "NavajoWhite".ToUpper Then
            ColorPicked = "FFFFDEAD"
        ElseIf NuName = "Navy".ToUpper Then
            ColorPicked = "FF000080"
        ElseIf NuName = "OldLace".ToUpper Then
            ColorPicked = "FFFDF5E6"
        ElseIf NuName = "Olive".ToUpper Then
            ColorPicked = "FF808000"
        ElseIf NuName = "OliveDrab".ToUpper Then
            ColorPicked = "FF6B8E23"
        ElseIf NuName = "Orange".ToUpper Then
            ColorPicked = "FFFFA500"
        ElseIf NuName = "OrangeRed".ToUpper Then
            ColorPicked = "FFFF4500"
        ElseIf NuName = "Orchid".ToUpper Then
            ColorPicked = "FFDA70D6"
        ElseIf NuName = "PaleGoldenrod".ToUpper Then
            ColorPicked = "FFEEE8AA"
        ElseIf NuName = "PaleGreen".ToUpper Then
            ColorPicked = "FF98FB98"
        ElseIf NuName = "PaleTurquoise".ToUpper Then
            ColorPicked = "FFAFEEEE"
        ElseIf NuName = "PaleVioletRed".ToUpper Then
            ColorPicked = "FFDB7093"
        ElseIf NuName = "PapayaWhip".ToUpper Then
            ColorPicked = "FFFFEFD5"
        ElseIf NuName = "PeachPuff".ToUpper Then
            ColorPicked = "FFFFDAB9"
        ElseIf NuName = "Peru".ToUpper Then
            ColorPicked = "FFCD853F"
        ElseIf NuName = "Pink".ToUpper Then
            ColorPicked = "FFFFC0CB"
        ElseIf NuName = "Plum".ToUpper Then
            ColorPicked = "FFDDA0DD"
        ElseIf NuName = "PowderBlue".ToUpper Then
            ColorPicked = "FFB0E0E6"
        ElseIf NuName = "Purple".ToUpper Then
            ColorPicked = "FF800080"
        ElseIf NuName = "Red".ToUpper Then
            ' Tracing "red": it is upper-cased to "RED" and matches here. GetColorFromHexa then
            ' reads FFFF0000 as length 8, so A=255, R=255, G=0 and B=0.
            ColorPicked = "FFFF0000"
        ElseIf NuName = "RosyBrown".ToUpper Then
            ColorPicked = "FFBC8F8F"
        ElseIf NuName = "RoyalBlue".ToUpper Then
            ColorPicked = "FF4169E1"
        ElseIf NuName = "SaddleBrown".ToUpper Then
            ColorPicked = "FF8B4513"
        ElseIf NuName = "Salmon".ToUpper Then
            ColorPicked = "FFFA8072"
        ElseIf NuName = "SandyBrown".ToUpper Then
            ColorPicked = "FFF4A460"
        ElseIf NuName = "SeaGreen".ToUpper Then
            ColorPicked = "FF2E8B57"
        ElseIf NuName = "SeaShell".ToUpper Then
            ColorPicked = "FFFFF5EE"
        ElseIf NuName = "Sienna".ToUpper Then
            ColorPicked = "FFA0522D"
        ElseIf NuName = "Silver".ToUpper Then
            ColorPicked = "FFC0C0C0"
        ElseIf NuName = "SkyBlue".ToUpper Then
            ColorPicked = "FF87CEEB"
        ElseIf NuName = "SlateBlue".ToUpper Then
            ColorPicked = "FF6A5ACD"
        ElseIf NuName = "SlateGray".ToUpper Then
            ColorPicked = "FF708090"
        ElseIf NuName = "Snow".ToUpper Then
            ColorPicked = "FFFFFAFA"
        ElseIf NuName = "SpringGreen".ToUpper Then
            ColorPicked = "FF00FF7F"
        ElseIf NuName = "SteelBlue".ToUpper Then
            ColorPicked = "FF4682B4"
        ElseIf NuName = "Tan".ToUpper Then
            ColorPicked = "FFD2B48C"
        ElseIf NuName = "Teal".ToUpper Then
            ColorPicked = "FF008080"
        ElseIf NuName = "Thistle".ToUpper Then
            ColorPicked = "FFD8BFD8"
        ElseIf NuName = "Tomato".ToUpper Then
            ' Tracing "Tomato": FFFF6347 gives A=255, R=255, G=99 (63 hex) and B=71 (47 hex).
            ColorPicked = "FFFF6347"
        ElseIf NuName = "Transparent".ToUpper Then
            ' This is the one branch whose value starts with 00. "transparent" in any case
            ' therefore returns A=0, while every other name returns A=255.
            ColorPicked = "00FFFFFF"
        ElseIf NuName = "Turquoise".ToUpper Then
            ColorPicked = "FF40E0D0"
        ElseIf NuName = "Violet".ToUpper Then
            ColorPicked = "FFEE82EE"
        ElseIf NuName = "Wheat".ToUpper Then
            ColorPicked = "FFF5DEB3"
        ElseIf NuName = "White".ToUpper Then
            ColorPicked = "FFFFFFFF"
        ElseIf NuName = "WhiteSmoke".ToUpper Then
            ColorPicked = "FFF5F5F5"
        ElseIf NuName = "Yellow".ToUpper Then
            ColorPicked = "FFFFFF00"
        ElseIf NuName = "YellowGreen".ToUpper Then
            ' This is the last named test. Any name added to the list has to sit above the Else,
            ' because the Else catches everything that reaches it.
            ColorPicked = "FF9ACD32"
        Else
            ' Misspellings, names with extra spaces, and names that are not in the list all end
            ' here and come back as opaque black. No exception is raised for an unknown name.
            ColorPicked = "FF000000"
        End If

        ' Every value picked above has 8 digits, so the alpha comes from the table and not from
        ' the FF default in GetColorFromHexa.
        Return GetColorFromHexa(ColorPicked)

    End Function

    ''' <summary>
    ''' Reads "RRGGBB" or "AARRGGBB" text, with or without "#". For example, "#336699" gives A=255
    ''' R=51 G=102 B=153, and "80FF0000" gives A=128 R=255 G=0 B=0.
    ''' </summary>
    Public Shared Function GetColorFromHexa(ByVal hexaColor As String) As Color
        ' Used only to hold the default alpha of 255 before it is copied into ResultColor.
        Dim ColorA As Byte
        ' A new Color starts with all four channels at zero. Alpha is set to FF before the length
        ' check, so 6-digit text comes out opaque and not invisible.
        Dim ResultColor As Color = New Color()
        ' This is the read position inside hexaColor. It is 0 for RRGGBB text and 2 once an alpha
        ' pair has been read, and it never goes above 6, so a Byte is wide enough.
        Dim IndexLectureColor As Byte = 0

        ' Every "#" is removed, not only a leading one. The length checks below count only what is
        ' left.
        hexaColor = hexaColor.Replace("#", "")

        ' Convert.ToByte with base 16 reads "FF" as 255.
        ColorA = Convert.ToByte("FF", 16)
        ' The alpha is set before the length test, so every input with a length other than 8 keeps
        ' A=255. The 8-digit branch below then overwrites it.
        ResultColor.A = ColorA

        ' Only exactly 8 characters are read as having an alpha pair. With any other length,
        ' reading starts at index 0 as RRGGBB and alpha stays FF.
        If hexaColor.Length = 8 Then
            ' The first pair becomes the alpha. For "80FF0000", Substring(0, 2) is "80", which is
            ' 128.
            ResultColor.A = Convert.ToByte(hexaColor.Substring(IndexLectureColor, 2), 16)
            ' Moving the start to 2 makes the red pair come from after the alpha. Without this
            ' step, an 8-digit text would read its alpha pair again as red.
            IndexLectureColor = 2
        End If

        ' Text shorter than 6 characters after removing "#" throws an ArgumentOutOfRangeException
        ' in one of these Substring calls. A character that is not a hex digit throws a
        ' FormatException from Convert.ToByte.
        ResultColor.R = Convert.ToByte(hexaColor.Substring(IndexLectureColor, 2), 16)
        ' The position is now 2 for RRGGBB text or 4 for AARRGGBB text.
        IndexLectureColor += 2

        ' Green is read from index 2 or 4. For "80FF0000" this is "00", so G=0.
        ResultColor.G = Convert.ToByte(hexaColor.Substring(IndexLectureColor, 2), 16)
        ' The position is now 4 or 6, which is where the blue pair begins.
        IndexLectureColor += 2

        ' Nothing after the sixth RGB character is read. A 7-character text, or one longer than 8,
        ' uses its first six characters as RGB and ignores the rest.
        ResultColor.B = Convert.ToByte(hexaColor.Substring(IndexLectureColor, 2), 16)

        ' Color is a structure, so the caller gets the value as built here. A 7-character input
        ' such as "#1234567" becomes "1234567" once the # is removed. Its length is not 8, so
        ' A=255, and then R=18 (12 hex), G=52 (34 hex) and B=86 (56 hex). The final "7" is never
        ' read.
        Return ResultColor
    End Function
End Class
