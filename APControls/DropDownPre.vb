Imports System.Windows.Controls

''' <summary>
''' A text field with a list of preset values to choose from, chosen by its name: colors for a
''' "...Color"/"...Background" field, the encoding names the RSS reader reads for "...Encoding", link
''' targets for "...Target...".
''' Any other text may be typed. SelectedValue is the text.
''' </summary>
Public Class DropDownPre
    Inherits ComboBox

    ' The colour names the RSS reader reads (RssFeed.ColorName).
    Private Const ColorNames As String = "AliceBlue,AntiqueWhite,Aqua,Aquamarine,Azure,Beige,Bisque,Black,BlanchedAlmond,Blue,BlueViolet," &
        "Brown,BurlyWood,CadetBlue,Chartreuse,Chocolate,Coral,CornflowerBlue,Cornsilk,Crimson,Cyan," &
        "DarkBlue,DarkCyan,DarkGoldenrod,DarkGray,DarkGreen,DarkKhaki,DarkMagenta,DarkOliveGreen," &
        "DarkOrange,DarkOrchid,DarkRed,DarkSalmon,DarkSeaGreen,DarkSlateBlue,DarkSlateGray,DarkTurquoise," &
        "DarkViolet,DeepPink,DeepSkyBlue,DimGray,DodgerBlue,Firebrick,FloralWhite,ForestGreen,Fuchsia," &
        "Gainsboro,GhostWhite,Gold,Goldenrod,Gray,Green,GreenYellow,Honeydew,HotPink,IndianRed,Indigo," &
        "Ivory,Khaki,Lavender,LavenderBlush,LawnGreen,LemonChiffon,LightBlue,LightCoral,LightCyan," &
        "LightGoldenrodYellow,LightGray,LightGreen,LightPink,LightSalmon,LightSeaGreen,LightSkyBlue," &
        "LightSlateGray,LightSteelBlue,LightYellow,Lime,LimeGreen,Linen,Magenta,Maroon,MediumAquamarine," &
        "MediumBlue,MediumOrchid,MediumPurple,MediumSeaGreen,MediumSlateBlue,MediumSpringGreen," &
        "MediumTurquoise,MediumVioletRed,MidnightBlue,MintCream,MistyRose,Moccasin,NavajoWhite,Navy," &
        "OldLace,Olive,OliveDrab,Orange,OrangeRed,Orchid,PaleGoldenrod,PaleGreen,PaleTurquoise," &
        "PaleVioletRed,PapayaWhip,PeachPuff,Peru,Pink,Plum,PowderBlue,Purple,Red,RosyBrown,RoyalBlue," &
        "SaddleBrown,Salmon,SandyBrown,SeaGreen,SeaShell,Sienna,Silver,SkyBlue,SlateBlue,SlateGray,Snow," &
        "SpringGreen,SteelBlue,Tan,Teal,Thistle,Tomato,Transparent,Turquoise,Violet,Wheat,White," &
        "WhiteSmoke,Yellow,YellowGreen"

    Public Sub New()
        IsEditable = True
    End Sub

    Public Shadows Property SelectedValue As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

    Protected Overrides Sub OnInitialized(ByVal e As EventArgs)
        MyBase.OnInitialized(e)
        Dim presets As String() = {}
        If Name.EndsWith("Color") OrElse Name.EndsWith("Background") Then
            presets = ColorNames.Split(","c)
        ElseIf Name.EndsWith("Encoding") Then
            presets = {"NoEncoding", "UTF8", "UTF7", "UTF32", "Unicode", "ASCII"}
        ElseIf Name.Contains("Target") Then
            presets = {"_blank", "_self", "_parent", "_top"}
        End If
        For Each preset As String In presets
            Items.Add(preset)
        Next
    End Sub
End Class
