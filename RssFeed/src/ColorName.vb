''' <summary>
''' Maps color names to Color values. The shared fields store each name as an eight-digit hex string
''' whose pairs are read as alpha, red, green and blue. GetColorFromString matches a name without
''' regard to case, picks one of these strings and passes it to GetColorFromHexa. GetColorFromHexa
''' turns the hex pairs into the byte channels of a new Color. The lookup repeats the hex literals
''' in its own Select Case instead of reading the fields, so a change to one list must be made by
''' hand in the other. Neither method keeps state between calls, and GetColorFromHexa also accepts
''' six- or eight-digit strings from other callers, with or without '#'.
''' </summary>
Public Class ColorName

    ''' <summary>
    ''' Each field holds eight hex digits in alpha, red, green, blue order, and GetColorFromHexa
    ''' turns any of them into a Color. The fields are plain Shared variables, not constants, so any
    ''' code can reassign them. Such a change is seen by code that reads the field but not by
    ''' GetColorFromString, which uses its own copies of the literals.
    ''' </summary>
    Public Shared Aliceblue As String = "FFF0F8FF"
    Public Shared AntiqueWhite As String = "FFFAEBD7"
    ''' <summary>
    ''' Holds the same string as Cyan, so the two names always give identical colors.
    ''' </summary>
    Public Shared Aqua As String = "FF00FFFF"

    Public Shared Aquamarine As String = "FF7FFFD4"
    Public Shared Azure As String = "FFF0FFFF"
    Public Shared Beige As String = "FFF5F5DC"

    Public Shared Bisque As String = "FFFFE4C4"
    ''' <summary>
    ''' The lookup's fallback for unknown names uses this same string, so a Black result does not
    ''' show that the name was recognized.
    ''' </summary>
    Public Shared Black As String = "FF000000"
    Public Shared BlanchedAlmond As String = "FFFFEBCD"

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
    ''' <summary>
    ''' Same value as Aqua, and the lookup maps both names to matching literals as well.
    ''' </summary>
    Public Shared Cyan As String = "FF00FFFF"

    Public Shared DarkBlue As String = "FF00008B"
    Public Shared DarkCyan As String = "FF008B8B"
    Public Shared DarkGoldenrod As String = "FFB8860B"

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

    ''' <summary>
    ''' Same value as Magenta, so the two are interchangeable in both the fields and the lookup.
    ''' </summary>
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
    Public Shared Lime As String = "FF00FF00"
    Public Shared LimeGreen As String = "FF32CD32"

    Public Shared Linen As String = "FFFAF0E6"
    ''' <summary>
    ''' Duplicates Fuchsia's string.
    ''' </summary>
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
    ''' The only field whose leading pair is 00 rather than FF. GetColorFromHexa reads the first
    ''' pair of an eight-digit string as alpha, so this yields a Color with zero alpha while red,
    ''' green and blue are all FF.
    ''' </summary>
    Public Shared Transparent As String = "00FFFFFF"

    Public Shared Turquoise As String = "FF40E0D0"
    Public Shared Violet As String = "FFEE82EE"
    Public Shared Wheat As String = "FFF5DEB3"

    ''' <summary>
    ''' Fully opaque with all three color pairs at FF, unlike Transparent, which differs only in its
    ''' alpha pair.
    ''' </summary>
    Public Shared White As String = "FFFFFFFF"
    Public Shared WhiteSmoke As String = "FFF5F5F5"
    Public Shared Yellow As String = "FFFFFF00"
    Public Shared YellowGreen As String = "FF9ACD32"

    ''' <summary>
    ''' Looks up a color by name and returns the parsed Color. For example, "darkred", "DarkRed" and
    ''' "DARKRED" all upper-case to "DARKRED" and reach the same Case. A null name throws at the
    ''' ToUpper call before any matching is tried.
    ''' </summary>
    Public Shared Function GetColorFromString(ByVal NameColor As String) As Color
        ' This empty start value never reaches the parser, because every branch, including Case
        ' Else, assigns the variable.
        Dim hexaColor As String = ""

        ' The input and each Case label go through the same ToUpper call, which makes the match
        ' case-insensitive. Labels are tested in order until one is equal. No trimming is done, so
        ' " Red" with a leading space does not match "RED".
        Select Case NameColor.ToUpper()
            ' Labels are written in display casing and upper-cased at comparison time. A new name
            ' therefore needs only a Case in any casing plus its hex literal, and the matching
            ' field if the two lists are to stay aligned.
            Case "Aliceblue".ToUpper()
                hexaColor = "FFF0F8FF"
            Case "AntiqueWhite".ToUpper()
                hexaColor = "FFFAEBD7"
            Case "Aqua".ToUpper()
                hexaColor = "FF00FFFF"
            Case "Aquamarine".ToUpper()
                hexaColor = "FF7FFFD4"
            Case "Azure".ToUpper()
                hexaColor = "FFF0FFFF"
            Case "Beige".ToUpper()
                hexaColor = "FFF5F5DC"
            Case "Bisque".ToUpper()
                hexaColor = "FFFFE4C4"
            Case "Black".ToUpper()
                hexaColor = "FF000000"
            Case "BlanchedAlmond".ToUpper()
                hexaColor = "FFFFEBCD"
            Case "Blue".ToUpper()
                hexaColor = "FF0000FF"
            Case "BlueViolet".ToUpper()
                hexaColor = "FF8A2BE2"
            Case "Brown".ToUpper()
                hexaColor = "FFA52A2A"
            Case "BurlyWood".ToUpper()
                hexaColor = "FFDEB887"
            Case "CadetBlue".ToUpper()
                hexaColor = "FF5F9EA0"
            Case "Chartreuse".ToUpper()
                hexaColor = "FF7FFF00"
            Case "Chocolate".ToUpper()
                hexaColor = "FFD2691E"
            Case "Coral".ToUpper()
                hexaColor = "FFFF7F50"
            Case "CornflowerBlue".ToUpper()
                hexaColor = "FF6495ED"
            Case "Cornsilk".ToUpper()
                hexaColor = "FFFFF8DC"
            Case "Crimson".ToUpper()
                hexaColor = "FFDC143C"
            Case "Cyan".ToUpper()
                hexaColor = "FF00FFFF"
            Case "DarkBlue".ToUpper()
                hexaColor = "FF00008B"
            Case "DarkCyan".ToUpper()
                hexaColor = "FF008B8B"
            Case "DarkGoldenrod".ToUpper()
                hexaColor = "FFB8860B"
            Case "DarkGray".ToUpper()
                hexaColor = "FFA9A9A9"
            Case "DarkGreen".ToUpper()
                hexaColor = "FF006400"
            Case "DarkKhaki".ToUpper()
                hexaColor = "FFBDB76B"
            Case "DarkMagenta".ToUpper()
                hexaColor = "FF8B008B"
            Case "DarkOliveGreen".ToUpper()
                hexaColor = "FF556B2F"
            Case "DarkOrange".ToUpper()
                hexaColor = "FFFF8C00"
            Case "DarkOrchid".ToUpper()
                hexaColor = "FF9932CC"
            Case "DarkRed".ToUpper()
                hexaColor = "FF8B0000"
            Case "DarkSalmon".ToUpper()
                hexaColor = "FFE9967A"
            Case "DarkSeaGreen".ToUpper()
                hexaColor = "FF8FBC8F"
            Case "DarkSlateBlue".ToUpper()
                hexaColor = "FF483D8B"
            Case "DarkSlateGray".ToUpper()
                hexaColor = "FF2F4F4F"
            Case "DarkTurquoise".ToUpper()
                hexaColor = "FF00CED1"
            Case "DarkViolet".ToUpper()
                hexaColor = "FF9400D3"
            Case "DeepPink".ToUpper()
                hexaColor = "FFFF1493"
            Case "DeepSkyBlue".ToUpper()
                hexaColor = "FF00BFFF"
            Case "DimGray".ToUpper()
                hexaColor = "FF696969"
            Case "DodgerBlue".ToUpper()
                hexaColor = "FF1E90FF"
            Case "Firebrick".ToUpper()
                hexaColor = "FFB22222"
            Case "FloralWhite".ToUpper()
                hexaColor = "FFFFFAF0"
            Case "ForestGreen".ToUpper()
                hexaColor = "FF228B22"
            Case "Fuchsia".ToUpper()
                hexaColor = "FFFF00FF"
            Case "Gainsboro".ToUpper()
                hexaColor = "FFDCDCDC"
            Case "GhostWhite".ToUpper()
                hexaColor = "FFF8F8FF"
            Case "Gold".ToUpper()
                hexaColor = "FFFFD700"
            Case "Goldenrod".ToUpper()
                hexaColor = "FFDAA520"
            Case "Gray".ToUpper()
                hexaColor = "FF808080"
            Case "Green".ToUpper()
                hexaColor = "FF008000"
            Case "GreenYellow".ToUpper()
                hexaColor = "FFADFF2F"
            Case "Honeydew".ToUpper()
                hexaColor = "FFF0FFF0"
            Case "HotPink".ToUpper()
                hexaColor = "FFFF69B4"
            Case "IndianRed".ToUpper()
                hexaColor = "FFCD5C5C"
            Case "Indigo".ToUpper()
                hexaColor = "FF4B0082"
            Case "Ivory".ToUpper()
                hexaColor = "FFFFFFF0"
            Case "Khaki".ToUpper()
                hexaColor = "FFF0E68C"
            Case "Lavender".ToUpper()
                hexaColor = "FFE6E6FA"
            Case "LavenderBlush".ToUpper()
                hexaColor = "FFFFF0F5"
            Case "LawnGreen".ToUpper()
                hexaColor = "FF7CFC00"
            Case "LemonChiffon".ToUpper()
                hexaColor = "FFFFFACD"
            Case "LightBlue".ToUpper()
                hexaColor = "FFADD8E6"
            Case "LightCoral".ToUpper()
                hexaColor = "FFF08080"
            Case "LightCyan".ToUpper()
                hexaColor = "FFE0FFFF"
            Case "LightGoldenrodYellow".ToUpper()
                hexaColor = "FFFAFAD2"
            Case "LightGray".ToUpper()
                hexaColor = "FFD3D3D3"
            Case "LightGreen".ToUpper()
                hexaColor = "FF90EE90"
            Case "LightPink".ToUpper()
                hexaColor = "FFFFB6C1"
            Case "LightSalmon".ToUpper()
                hexaColor = "FFFFA07A"
            Case "LightSeaGreen".ToUpper()
                hexaColor = "FF20B2AA"
            Case "LightSkyBlue".ToUpper()
                hexaColor = "FF87CEFA"
            Case "LightSlateGray".ToUpper()
                hexaColor = "FF778899"
            Case "LightSteelBlue".ToUpper()
                hexaColor = "FFB0C4DE"
            Case "LightYellow".ToUpper()
                hexaColor = "FFFFFFE0"
            Case "Lime".ToUpper()
                hexaColor = "FF00FF00"
            Case "LimeGreen".ToUpper()
                hexaColor = "FF32CD32"
            Case "Linen".ToUpper()
                hexaColor = "FFFAF0E6"
            Case "Magenta".ToUpper()
                hexaColor = "FFFF00FF"
            Case "Maroon".ToUpper()
                hexaColor = "FF800000"
            Case "MediumAquamarine".ToUpper()
                hexaColor = "FF66CDAA"
            Case "MediumBlue".ToUpper()
                hexaColor = "FF0000CD"
            Case "MediumOrchid".ToUpper()
                hexaColor = "FFBA55D3"
            Case "MediumPurple".ToUpper()
                hexaColor = "FF9370DB"
            Case "MediumSeaGreen".ToUpper()
                hexaColor = "FF3CB371"
            Case "MediumSlateBlue".ToUpper()
                hexaColor = "FF7B68EE"
            Case "MediumSpringGreen".ToUpper()
                hexaColor = "FF00FA9A"
            Case "MediumTurquoise".ToUpper()
                hexaColor = "FF48D1CC"
            Case "MediumVioletRed".ToUpper()
                hexaColor = "FFC71585"
            Case "MidnightBlue".ToUpper()
                hexaColor = "FF191970"
            Case "MintCream".ToUpper()
                hexaColor = "FFF5FFFA"
            Case "MistyRose".ToUpper()
                hexaColor = "FFFFE4E1"
            Case "Moccasin".ToUpper()
                hexaColor = "FFFFE4B5"
            Case "NavajoWhite".ToUpper()
                hexaColor = "FFFFDEAD"
            Case "Navy".ToUpper()
                hexaColor = "FF000080"
            Case "OldLace".ToUpper()
                hexaColor = "FFFDF5E6"
            Case "Olive".ToUpper()
                hexaColor = "FF808000"
            Case "OliveDrab".ToUpper()
                hexaColor = "FF6B8E23"
            Case "Orange".ToUpper()
                hexaColor = "FFFFA500"
            Case "OrangeRed".ToUpper()
                hexaColor = "FFFF4500"
            Case "Orchid".ToUpper()
                hexaColor = "FFDA70D6"
            Case "PaleGoldenrod".ToUpper()
                hexaColor = "FFEEE8AA"
            Case "PaleGreen".ToUpper()
                hexaColor = "FF98FB98"
            Case "PaleTurquoise".ToUpper()
                hexaColor = "FFAFEEEE"
            Case "PaleVioletRed".ToUpper()
                hexaColor = "FFDB7093"
            Case "PapayaWhip".ToUpper()
                hexaColor = "FFFFEFD5"
            Case "PeachPuff".ToUpper()
                hexaColor = "FFFFDAB9"
            Case "Peru".ToUpper()
                hexaColor = "FFCD853F"
            Case "Pink".ToUpper()
                hexaColor = "FFFFC0CB"
            Case "Plum".ToUpper()
                hexaColor = "FFDDA0DD"
            Case "PowderBlue".ToUpper()
                hexaColor = "FFB0E0E6"
            Case "Purple".ToUpper()
                hexaColor = "FF800080"
            Case "Red".ToUpper()
                hexaColor = "FFFF0000"
            Case "RosyBrown".ToUpper()
                hexaColor = "FFBC8F8F"
            Case "RoyalBlue".ToUpper()
                hexaColor = "FF4169E1"
            Case "SaddleBrown".ToUpper()
                hexaColor = "FF8B4513"
            Case "Salmon".ToUpper()
                hexaColor = "FFFA8072"
            Case "SandyBrown".ToUpper()
                hexaColor = "FFF4A460"
            Case "SeaGreen".ToUpper()
                hexaColor = "FF2E8B57"
            Case "SeaShell".ToUpper()
                hexaColor = "FFFFF5EE"
            Case "Sienna".ToUpper()
                hexaColor = "FFA0522D"
            Case "Silver".ToUpper()
                hexaColor = "FFC0C0C0"
            Case "SkyBlue".ToUpper()
                hexaColor = "FF87CEEB"
            Case "SlateBlue".ToUpper()
                hexaColor = "FF6A5ACD"
            Case "SlateGray".ToUpper()
                hexaColor = "FF708090"
            Case "Snow".ToUpper()
                hexaColor = "FFFFFAFA"
            Case "SpringGreen".ToUpper()
                hexaColor = "FF00FF7F"
            Case "SteelBlue".ToUpper()
                hexaColor = "FF4682B4"
            Case "Tan".ToUpper()
                hexaColor = "FFD2B48C"
            Case "Teal".ToUpper()
                hexaColor = "FF008080"
            Case "Thistle".ToUpper()
                hexaColor = "FFD8BFD8"
            Case "Tomato".ToUpper()
                hexaColor = "FFFF6347"
            ' The only branch whose literal carries a zero alpha pair. It survives parsing because
            ' the string is exactly eight characters long.
            Case "Transparent".ToUpper()
                hexaColor = "00FFFFFF"
            Case "Turquoise".ToUpper()
                hexaColor = "FF40E0D0"
            Case "Violet".ToUpper()
                hexaColor = "FFEE82EE"
            Case "Wheat".ToUpper()
                hexaColor = "FFF5DEB3"
            Case "White".ToUpper()
                hexaColor = "FFFFFFFF"
            Case "WhiteSmoke".ToUpper()
                hexaColor = "FFF5F5F5"
            Case "Yellow".ToUpper()
                hexaColor = "FFFFFF00"
            Case "YellowGreen".ToUpper()
                hexaColor = "FF9ACD32"
            ' Catches any unlisted name, including an empty string or one with stray spaces. The
            ' result is opaque black rather than an error.
            Case Else
                hexaColor = "FF000000"
        End Select
        ' Every branch supplies exactly eight hex digits with no '#', so the parser always takes
        ' its alpha path here and cannot fail on these literals.
        Return GetColorFromHexa(hexaColor)
    End Function

    ''' <summary>
    ''' Parses a hex string into a Color. After every '#' is removed, exactly eight characters are
    ''' read as alpha, red, green and blue pairs. Any other length is read as red, green and blue
    ''' from the first character, with alpha left at 255. For example, "#1A2B3C" becomes "1A2B3C",
    ''' which has length 6, so A=255, R=26, G=43 and B=60. Null input throws at Replace, and a pair
    ''' that is not hex throws from Convert.ToByte.
    ''' </summary>
    Public Shared Function GetColorFromHexa(ByVal hexaColor As String) As Color
        Dim A As Byte
        ' Starts as a default Color whose channels are then set one by one below.
        Dim resultColor As New Color
        ' Index of the next pair to read. It moves to 2 only when an alpha pair is consumed, and
        ' its largest value, 6, fits in a Byte.
        Dim start As Byte = 0

        ' Removes every '#', not just a leading one, so "#12#3456" also reduces to six digits.
        hexaColor = hexaColor.Replace("#", "")
        ' Opaque alpha of 255, used for strings that carry no alpha pair.
        A = Convert.ToByte("FF", 16)
        resultColor.A = A
        'take account of alpha
        If hexaColor.Length = 8 Then
            ' Only an exact length of 8 counts as carrying alpha. With a length of 7, or 9 and
            ' above, this step is skipped and only the first six characters are read as color, so
            ' the rest is ignored. For "80FF0000", alpha becomes 0x80 = 128, and red, green and
            ' blue are read from index 2 onward.
            resultColor.A = Convert.ToByte(hexaColor.Substring(start, 2), 16)
            ' Moves the color reads past the alpha pair so that red starts at index 2.
            start = 2
        End If
        ' Red, green and blue come from consecutive pairs starting at start. With start = 0 they
        ' are read at indices 0, 2 and 4, and with start = 2 at indices 2, 4 and 6.
        resultColor.R = Convert.ToByte(hexaColor.Substring(start, 2), 16)
        ' Each advance of two keeps the pairs aligned. Skipping one would make the next channel
        ' reread or straddle a pair.
        start = start + 2
        resultColor.G = Convert.ToByte(hexaColor.Substring(start, 2), 16)
        start = start + 2
        ' Blue needs the string to reach start + 6 characters in total. With start = 0 and only
        ' five characters left, this Substring throws ArgumentOutOfRangeException.
        resultColor.B = Convert.ToByte(hexaColor.Substring(start, 2), 16)

        ' A new Color is built and returned on every call, and nothing is cached between calls.
        Return resultColor
    End Function

End Class
