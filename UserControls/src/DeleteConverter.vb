' A one-way value converter that answers every bound value with the RecordDel.png delete icon,
' whatever the value is.
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Globalization

<ValueConversion(GetType(String), GetType(System.Windows.Media.Imaging.BitmapImage))> _
Public Class DeleteConverter
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As Type, _
                            ByVal parameter As Object, _
                            ByVal culture As CultureInfo) As Object _
                            Implements IValueConverter.Convert
        ' value is bound source property.

        Dim url As String = TryCast(value, String)

        ' The image is created anew on each Convert from a relative resource Uri, and the TryCast
        ' to its own type returns that same image. There is no Try here, so any exception from
        ' building the image goes to the binding engine.
        Dim p5 As System.Windows.Media.Imaging.BitmapImage = TryCast(New System.Windows.Media.Imaging.BitmapImage(New Uri("./Resources/RecordDel.png", UriKind.Relative)), System.Windows.Media.Imaging.BitmapImage)
        Return p5
    End Function

    Public Function ConvertBack(ByVal value As Object, _
                ByVal targetType As Type, _
                ByVal parameter As Object, _
                ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        ' ConvertBack is not implemented for a OneWay binding.
        Throw New Exception("Cant convert back")
    End Function
End Class
