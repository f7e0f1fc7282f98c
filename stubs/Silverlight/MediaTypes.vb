' Stand-in for the few Silverlight System.Windows / System.Windows.Media value types that the RSS
' classes of 003_RssFeed keep for display (Color, SolidColorBrush, Visibility, Thickness, FontWeight,
' Stretch). Silverlight does not exist here and WPF's copies cannot load under Mono, so these plain
' types hold the same values; nothing is drawn. Compiled into RssFeed as RssFeed.Silverlight, a
' namespace of its own, so that a project using WPF sees no clash with WPF's types.
Namespace Silverlight
    Public Structure Color
        Public Property A As Byte
        Public Property R As Byte
        Public Property G As Byte
        Public Property B As Byte
    End Structure

    Public Class SolidColorBrush
        Public Property Color As Color

        Public Sub New(ByVal color As Color)
            Me.Color = color
        End Sub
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
    End Structure

    ' Only held by RssFeedItem.FontBold; the weight is a number as in Silverlight's OpenType scale.
    Public Structure FontWeight
        Public Property Weight As Integer
    End Structure

    Public Enum Stretch
        None = 0
        UniformToFill = 3
    End Enum
End Namespace
