' Maps a bound key to an icon for WPF bindings. It looks for a .jpg named after the value in the
' options.Mapicons folder and falls back to globe.png in that same folder.
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Globalization

<ValueConversion(GetType(String), GetType(System.Windows.Media.Imaging.BitmapImage))> _
Public Class GuidToBitmap
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As Type, _
                            ByVal parameter As Object, _
                            ByVal culture As CultureInfo) As Object _
                            Implements IValueConverter.Convert

        ' value is bound source property.

        Dim url As String = TryCast(value, String)
        ' A null value throws on ToString, and a non-absolute path throws in the Uri constructor;
        ' either exception is swallowed and Nothing is returned, which leaves the target without
        ' an image.
        Try
            ' options.Mapicons is joined by plain concatenation, so it must end with a path
            ' separator and be absolute; for example, that folder plus key abc gives the folder
            ' followed by abc.jpg.
            Dim lfilename As String = options.Mapicons & value.ToString & ".jpg"
            If System.IO.File.Exists(lfilename) Then
                Dim b As New System.Windows.Media.Imaging.BitmapImage(New Uri(lfilename, UriKind.Absolute))
                Return b
            Else
                Dim b1 As New System.Windows.Media.Imaging.BitmapImage(New Uri(options.Mapicons & "globe.png", UriKind.Absolute))
                Return b1
            End If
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
