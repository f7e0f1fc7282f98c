' Stand-in for the few Silverlight System.Windows / System.Windows.Media value types that the RSS
' classes of RssFeed keep for display (Color, SolidColorBrush, Visibility, Thickness, FontWeight,
' Stretch). Silverlight does not exist here and WPF's copies cannot load under Mono, so these plain
' types hold the same values; nothing is drawn. Compiled into RssFeed as RssFeed.Silverlight, a
' namespace of its own, so that a project using WPF sees no clash with WPF's types. The conversions to and
' from WPF's types (and WpfConverter, for MainPage's item template) are for MainPage (RssFeedPages), which
' runs on WPF; nothing under Mono calls them.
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

    <System.ComponentModel.TypeConverter(GetType(WpfConverter))>
    Public Class SolidColorBrush
        Public Property Color As Color

        Public Sub New(ByVal color As Color)
            Me.Color = color
        End Sub

        ' MainPage (WPF) sets the feed items' brushes, border and weight from its WPF values.
        Public Shared Widening Operator CType(ByVal b As System.Windows.Media.SolidColorBrush) As SolidColorBrush
            If b Is Nothing Then Return Nothing
            Dim c As New Color
            c.A = b.Color.A
            c.R = b.Color.R
            c.G = b.Color.G
            c.B = b.Color.B
            Return New SolidColorBrush(c)
        End Operator
    End Class

    ' Silverlight's values: there is no Hidden.
    <System.ComponentModel.TypeConverter(GetType(WpfConverter))>
    Public Enum Visibility
        Visible = 0
        Collapsed = 1
    End Enum

    <System.ComponentModel.TypeConverter(GetType(WpfConverter))>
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
            Dim thickness As New Thickness
            thickness.Left = t.Left
            thickness.Top = t.Top
            thickness.Right = t.Right
            thickness.Bottom = t.Bottom
            Return thickness
        End Operator
    End Structure

    ' Only held by RssFeedItem.FontBold; the weight is a number as in Silverlight's OpenType scale.
    <System.ComponentModel.TypeConverter(GetType(WpfConverter))>
    Public Structure FontWeight
        Public Property Weight As Integer

        Public Shared Widening Operator CType(ByVal w As System.Windows.FontWeight) As FontWeight
            Dim weight As New FontWeight
            weight.Weight = w.ToOpenTypeWeight()
            Return weight
        End Operator
    End Structure

    <System.ComponentModel.TypeConverter(GetType(WpfConverter))>
    Public Enum Stretch
        None = 0
        UniformToFill = 3
    End Enum

    ' MainPage's item template (WPF) binds the items' values; a WPF binding converts them to WPF's types
    ' with the TypeConverter their type carries.
    Public Class WpfConverter
        Inherits System.ComponentModel.TypeConverter

        Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
            Return destinationType Is GetType(System.Windows.Media.Brush) Or destinationType Is GetType(System.Windows.Visibility) Or
                destinationType Is GetType(System.Windows.Thickness) Or destinationType Is GetType(System.Windows.FontWeight) Or
                destinationType Is GetType(System.Windows.Media.Stretch)
        End Function

        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            If TypeOf value Is SolidColorBrush Then Return New System.Windows.Media.SolidColorBrush(CType(value, SolidColorBrush).Color)
            If TypeOf value Is Visibility Then
                If CType(value, Visibility) = Visibility.Visible Then Return System.Windows.Visibility.Visible
                Return System.Windows.Visibility.Collapsed
            End If
            If TypeOf value Is Thickness Then
                Dim t As Thickness = CType(value, Thickness)
                Return New System.Windows.Thickness(t.Left, t.Top, t.Right, t.Bottom)
            End If
            If TypeOf value Is FontWeight Then Return System.Windows.FontWeight.FromOpenTypeWeight(CType(value, FontWeight).Weight)
            If TypeOf value Is Stretch Then Return CType(CInt(value), System.Windows.Media.Stretch)
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function
    End Class
End Namespace
