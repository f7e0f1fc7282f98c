' Stand-in for the few Silverlight System.Windows / System.Windows.Media value types that the RSS
' classes of 003_RssFeed keep for display (Color, SolidColorBrush, Visibility, Thickness, FontWeight,
' Stretch). Silverlight does not exist here and WPF's copies cannot load under Mono, so these plain
' types hold the same values; nothing is drawn. Compiled into RssFeed as RssFeed.Silverlight, a
' namespace of its own, so that a project using WPF sees no clash with WPF's types. The conversions to and
' from WPF's types are for MainPage (RssFeedPages), which runs on WPF; nothing under Mono calls them.
Namespace Silverlight
    Public Structure Color
        Public Property A As Byte
        Public Property R As Byte
        Public Property G As Byte
        Public Property B As Byte

        ' MainPage (WPF) hands these colours to WPF brushes and gradient stops.
        Public Shared Widening Operator CType(ByVal c As Color) As System.Windows.Media.Color
            Return System.Windows.Media.Color.FromArgb(c.A, c.R, c.G, c.B)
        End Operator
    End Structure

    Public Class SolidColorBrush
        Public Property Color As Color

        Public Sub New(ByVal color As Color)
            Me.Color = color
        End Sub

        ' MainPage (WPF) sets the feed items' brushes, border and weight from its WPF values.
        Public Shared Widening Operator CType(ByVal b As System.Windows.Media.SolidColorBrush) As SolidColorBrush
            If b Is Nothing Then Return Nothing
            Return New SolidColorBrush(New Color With {.A = b.Color.A, .R = b.Color.R, .G = b.Color.G, .B = b.Color.B})
        End Operator
    End Class

    ' Silverlight's values: there is no Hidden.
    Public Enum Visibility
        Visible = 0
        Collapsed = 1
    End Enum

    Public Structure Thickness
        Public Property Left As Double
        Public Property Top As Double
        Public Property Right As Double
        Public Property Bottom As Double

        Public Sub New(ByVal uniformLength As Double)
            Left = uniformLength
            Top = uniformLength
            Right = uniformLength
            Bottom = uniformLength
        End Sub

        Public Shared Widening Operator CType(ByVal t As System.Windows.Thickness) As Thickness
            Return New Thickness With {.Left = t.Left, .Top = t.Top, .Right = t.Right, .Bottom = t.Bottom}
        End Operator
    End Structure

    ' Only held by RssFeedItem.FontBold; the weight is a number as in Silverlight's OpenType scale.
    Public Structure FontWeight
        Public Property Weight As Integer

        Public Shared Widening Operator CType(ByVal w As System.Windows.FontWeight) As FontWeight
            Return New FontWeight With {.Weight = w.ToOpenTypeWeight()}
        End Operator
    End Structure

    Public Enum Stretch
        None = 0
        UniformToFill = 3
    End Enum
End Namespace
