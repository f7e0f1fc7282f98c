' A one-way converter that returns the generic user.png icon for every bound value.
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Globalization

<ValueConversion(GetType(String), GetType(System.Windows.Media.Imaging.BitmapImage))> _
Public Class GuidToBitmapContacts
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As Type, _
                            ByVal parameter As Object, _
                            ByVal culture As CultureInfo) As Object _
                            Implements IValueConverter.Convert

        ' value is bound source property.

        Dim url As String = TryCast(value, String)

        ' Any exception while creating the image is caught, and Nothing is returned, so the
        ' binding shows no image instead of raising an error.
        Try
            Dim b As System.Windows.Media.Imaging.BitmapImage = TryCast(New System.Windows.Media.Imaging.BitmapImage(New Uri("./Resources/user.png", UriKind.Relative)), System.Windows.Media.Imaging.BitmapImage)
            Return b
        Catch

        End Try
        Return Nothing
    End Function

    Public Function ConvertBack(ByVal value As Object, _
                ByVal targetType As Type, _
                ByVal parameter As Object, _
                ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        ' ConvertBack is not implemented for a OneWay binding.
        Throw New Exception("Cant convert back")
    End Function
End Class
