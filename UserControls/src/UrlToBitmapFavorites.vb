' Converts bound keys or URLs into icons and layout sizes for WPF list bindings. Most converters
' follow one pattern: look for a .jpg named after the bound value in the options.Mapicons folder,
' and if there is none, return a fixed resource icon that differs per converter. The URL-based
' converters instead ask GlobalMod.GetPictureFromUrl for a local picture path. Two converters
' return a Double rather than an image, driven by options.OneLineLayout. Each Convert catches its
' own exceptions and returns Nothing or 0.0, and each ConvertBack throws, so bindings using these
' must be one-way.
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Globalization
Imports System.Windows

''' <summary>
''' Turns a bound URL into its locally stored picture when GlobalMod.GetPictureFromUrl names an
''' existing file, and otherwise into the generic link.png resource.
''' </summary>
<System.Windows.Data.ValueConversion(GetType(String), GetType(System.Windows.Media.Imaging.BitmapImage))> _
Public Class UrlToBitmapFavorites
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As Type, _
                            ByVal parameter As Object, _
                            ByVal culture As CultureInfo) As Object _
                            Implements IValueConverter.Convert

        ' value is bound source property.

        Dim url As String = TryCast(value, String)
        Try
            ' value.ToString throws for a null binding value, and the Catch then returns Nothing
            ' instead of the link icon.
            Dim lfilename As Object = GlobalMod.GetPictureFromUrl(value.ToString)
            ' CStr of a Nothing result gives Nothing, and File.Exists returns False for it, so the
            ' link.png fallback is used.
            Dim lfilename2 As String = CStr(lfilename)
            If System.IO.File.Exists(lfilename2) Then
                ' The existing file path must be absolute, because it is parsed with
                ' UriKind.Absolute; a relative one throws and ends in Nothing.
                Dim b As New System.Windows.Media.Imaging.BitmapImage(New Uri(lfilename2, UriKind.Absolute))
                Return b
            Else
                Dim b As System.Windows.Media.Imaging.BitmapImage = TryCast(New System.Windows.Media.Imaging.BitmapImage(New Uri("./Resources/link.png", UriKind.Relative)), System.Windows.Media.Imaging.BitmapImage)
                Return b
            End If
        Catch

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' A binding that writes back through any of these converters gets this exception as soon as
    ''' the target changes.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, _
                ByVal targetType As Type, _
                ByVal parameter As Object, _
                ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        ' ConvertBack is not implemented for a OneWay binding.
        Throw New Exception("Cant convert back")
    End Function
End Class
''' <summary>
''' Works like UrlToBitmapFavorites, but it also accepts a picture path starting with "." as a
''' relative resource, and it falls back to go.png.
''' </summary>
<ValueConversion(GetType(String), GetType(System.Windows.Media.Imaging.BitmapImage))> _
Public Class GuidToBitmapWebCloud
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As Type, _
                            ByVal parameter As Object, _
                            ByVal culture As CultureInfo) As Object _
                            Implements IValueConverter.Convert

        ' value is bound source property.

        Dim url As String = TryCast(value, String)
        Try
            Dim lfilename As Object = GlobalMod.GetPictureFromUrl(value.ToString)
            Dim lfilename2 As String = CStr(lfilename)
            ' Or evaluates both sides, so StartsWith runs even when the file exists, and
            ' lfilename2 must not be Nothing or the Catch returns Nothing instead of go.png. A
            ' path such as ./Resources/x.png passes through the second test without needing a file
            ' on disk.
            If System.IO.File.Exists(lfilename2) Or lfilename2.StartsWith(".") Then
                ' RelativeOrAbsolute lets the same constructor take both an absolute file path and
                ' a leading-dot relative path.
                Dim b As New System.Windows.Media.Imaging.BitmapImage(New Uri(lfilename2, UriKind.RelativeOrAbsolute))
                Return b
            Else
                Dim b As System.Windows.Media.Imaging.BitmapImage = TryCast(New System.Windows.Media.Imaging.BitmapImage(New Uri("./Resources/go.png", UriKind.Relative)), System.Windows.Media.Imaging.BitmapImage)
                Return b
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
''' <summary>
''' Produces a size instead of an image. 0.0 collapses the element, while Double.NaN, which WPF
''' treats as Auto for Width and Height, lets it size to its content.
''' </summary>
<ValueConversion(GetType(String), GetType(Double))> _
Public Class GuidToBitmapFavorites2
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As Type, _
                            ByVal parameter As Object, _
                            ByVal culture As CultureInfo) As Object _
                            Implements IValueConverter.Convert

        ' value is bound source property.

        Dim url As String = TryCast(value, String)
        Try
            ' One-line layout takes priority over the value and always collapses the element,
            ' whatever is bound.
            If options.OneLineLayout = True Then Return 0.0
            If IsDBNull(value) Then Return 0.0
            ' Select Case uses VB string equality, where Nothing equals "", so a null value
            ' returns 0.0 just as "" does, while "abc" returns NaN.
            Select Case CStr(value)
                Case ""
                    Return 0.0
                Case Else
                    Return Double.NaN
            End Select
        Catch
            ' Any conversion failure, such as a value CStr can't handle, collapses the element
            ' instead of expanding it.
            Return 0.0
        End Try

    End Function

    Public Function ConvertBack(ByVal value As Object, _
                ByVal targetType As Type, _
                ByVal parameter As Object, _
                ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        ' ConvertBack is not implemented for a OneWay binding.
        Throw New Exception("Cant convert back")
    End Function
End Class
''' <summary>
''' Follows the same size rule as GuidToBitmapFavorites2 but ignores the bound value entirely: only
''' options.OneLineLayout chooses between 0.0 and NaN.
''' </summary>
<ValueConversion(GetType(String), GetType(Double))> _
Public Class GuidToBitmapFavorites3
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As Type, _
                            ByVal parameter As Object, _
                            ByVal culture As CultureInfo) As Object _
                            Implements IValueConverter.Convert

        ' value is bound source property.

        Dim url As String = TryCast(value, String)
        Try
            If options.OneLineLayout Then Return 0.0
            Return Double.NaN
        Catch
            ' Only an exception while reading options.OneLineLayout can reach this.
            Return 0.0
        End Try

    End Function

    Public Function ConvertBack(ByVal value As Object, _
                ByVal targetType As Type, _
                ByVal parameter As Object, _
                ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        ' ConvertBack is not implemented for a OneWay binding.
        Throw New Exception("Cant convert back")
    End Function
End Class
''' <summary>
''' Resolves a favorite's icon in three steps: first a .jpg named after the bound GUID in
''' options.Mapicons, then a relative picture path that GlobalMod.GetPictureFromUrlTag derives from
''' the favorite's stored Url, and finally link.png.
''' </summary>
<ValueConversion(GetType(String), GetType(System.Windows.Media.Imaging.BitmapImage))> _
Public Class GuidToBitmapFavorites
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As Type, _
                            ByVal parameter As Object, _
                            ByVal culture As CultureInfo) As Object _
                            Implements IValueConverter.Convert

        ' value is bound source property.

        Dim url As String = TryCast(value, String)
        Try
            ' With options.Mapicons ending in a separator and a GUID value g, the file checked is
            ' that folder plus g plus .jpg.
            Dim lfilename As String = options.Mapicons & value.ToString & ".jpg"
            If System.IO.File.Exists(lfilename) Then
                Dim b As New System.Windows.Media.Imaging.BitmapImage(New Uri(lfilename, UriKind.Absolute))
                Return b
            Else
                ' The database lookup runs only when no stored .jpg exists, so a found icon skips
                ' the fetch on that bind.
                Dim myfav As New Crm.ClsFavorites
                ' New Guid throws FormatException for a value that is not GUID text, and the Catch
                ' then returns Nothing, not link.png. A fetch that finds no record falls through
                ' to link.png.
                If myfav.Fetch(New Guid(value.ToString)) Then
                    lfilename = GlobalMod.GetPictureFromUrlTag(myfav.Url)
                    ' The path is parsed as a relative Uri, so it must be relative; an empty or
                    ' Nothing result compares equal to "" and skips to link.png.
                    If lfilename <> "" Then
                        Dim b As System.Windows.Media.Imaging.BitmapImage = TryCast(New System.Windows.Media.Imaging.BitmapImage(New Uri(lfilename, UriKind.Relative)), System.Windows.Media.Imaging.BitmapImage)
                        Return b
                    End If
                End If
                Dim b2 As System.Windows.Media.Imaging.BitmapImage = TryCast(New System.Windows.Media.Imaging.BitmapImage(New Uri("./Resources/link.png", UriKind.Relative)), System.Windows.Media.Imaging.BitmapImage)
                Return b2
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
''' <summary>
''' Uses the shared Mapicons .jpg lookup with clouds.png as the fallback; the stored file must be
''' absolute, while the fallback is a relative resource.
''' </summary>
<System.Windows.Data.ValueConversion(GetType(String), GetType(System.Windows.Media.Imaging.BitmapImage))> _
Public Class GuidToBitmapClouds
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As Type, _
                            ByVal parameter As Object, _
                            ByVal culture As CultureInfo) As Object _
                            Implements IValueConverter.Convert

        ' value is bound source property.

        Dim url As String = TryCast(value, String)
        Try
            ' If the Mapicons folder has no trailing separator, the key is joined onto the folder
            ' name, the file is not found, and clouds.png is shown.
            Dim lfilename As String = options.Mapicons & value.ToString & ".jpg"
            If System.IO.File.Exists(lfilename) Then
                Dim b As New System.Windows.Media.Imaging.BitmapImage(New Uri(lfilename, UriKind.Absolute))
                Return b
            Else
                Dim b As System.Windows.Media.Imaging.BitmapImage = TryCast(New System.Windows.Media.Imaging.BitmapImage(New Uri("./Resources/clouds.png", UriKind.Relative)), System.Windows.Media.Imaging.BitmapImage)
                Return b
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
''' <summary>
''' Uses the same Mapicons lookup and falls back to folder.png.
''' </summary>
<System.Windows.Data.ValueConversion(GetType(String), GetType(System.Windows.Media.Imaging.BitmapImage))> _
Public Class GuidToBitmapMap
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As Type, _
                            ByVal parameter As Object, _
                            ByVal culture As CultureInfo) As Object _
                            Implements IValueConverter.Convert

        ' value is bound source property.

        Dim url As String = TryCast(value, String)
        ' Exceptions such as a null value or a path that is not absolute are swallowed, and the
        ' Nothing returned leaves the bound image empty.
        Try
            Dim lfilename As String = options.Mapicons & value.ToString & ".jpg"
            If System.IO.File.Exists(lfilename) Then
                Dim b As New System.Windows.Media.Imaging.BitmapImage(New Uri(lfilename, UriKind.Absolute))
                Return b
            Else
                Dim b As System.Windows.Media.Imaging.BitmapImage = TryCast(New System.Windows.Media.Imaging.BitmapImage(New Uri("./Resources/folder.png", UriKind.Relative)), System.Windows.Media.Imaging.BitmapImage)
                Return b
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
''' <summary>
''' Uses the same Mapicons lookup and falls back to Component.png.
''' </summary>
<System.Windows.Data.ValueConversion(GetType(String), GetType(System.Windows.Media.Imaging.BitmapImage))> _
Public Class GuidToBitmapMultipleLink
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As Type, _
                            ByVal parameter As Object, _
                            ByVal culture As CultureInfo) As Object _
                            Implements IValueConverter.Convert

        ' value is bound source property.

        Dim url As String = TryCast(value, String)
        Try
            ' File.Exists resolves a relative path against the working directory, so a relative
            ' Mapicons can pass the check and then throw when the absolute Uri is built.
            Dim lfilename As String = options.Mapicons & value.ToString & ".jpg"
            If System.IO.File.Exists(lfilename) Then
                Dim b As New System.Windows.Media.Imaging.BitmapImage(New Uri(lfilename, UriKind.Absolute))
                Return b
            Else
                Dim b As System.Windows.Media.Imaging.BitmapImage = TryCast(New System.Windows.Media.Imaging.BitmapImage(New Uri("./Resources/Component.png", UriKind.Relative)), System.Windows.Media.Imaging.BitmapImage)
                Return b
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
''' <summary>
''' Uses the same Mapicons lookup and falls back to searchplus.png.
''' </summary>
<System.Windows.Data.ValueConversion(GetType(String), GetType(System.Windows.Media.Imaging.BitmapImage))> _
Public Class GuidToBitmapMultipleSearch
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As Type, _
                            ByVal parameter As Object, _
                            ByVal culture As CultureInfo) As Object _
                            Implements IValueConverter.Convert

        ' value is bound source property.

        Dim url As String = TryCast(value, String)
        Try
            ' value.ToString is used as given, so the key must have the same text form as the
            ' stored file name; for example, braces around a GUID change the name looked up.
            Dim lfilename As String = options.Mapicons & value.ToString & ".jpg"
            If System.IO.File.Exists(lfilename) Then
                Dim b As New System.Windows.Media.Imaging.BitmapImage(New Uri(lfilename, UriKind.Absolute))
                Return b
            Else
                Dim b As System.Windows.Media.Imaging.BitmapImage = TryCast(New System.Windows.Media.Imaging.BitmapImage(New Uri("./Resources/searchplus.png", UriKind.Relative)), System.Windows.Media.Imaging.BitmapImage)
                Return b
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
''' <summary>
''' Uses the same Mapicons lookup and falls back to news.png.
''' </summary>
<System.Windows.Data.ValueConversion(GetType(String), GetType(System.Windows.Media.Imaging.BitmapImage))> _
Public Class GuidToBitmapRssFeed
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As Type, _
                            ByVal parameter As Object, _
                            ByVal culture As CultureInfo) As Object _
                            Implements IValueConverter.Convert

        ' value is bound source property.

        Dim url As String = TryCast(value, String)
        Try
            Dim lfilename As String = options.Mapicons & value.ToString & ".jpg"
            If System.IO.File.Exists(lfilename) Then
                Dim b As New System.Windows.Media.Imaging.BitmapImage(New Uri(lfilename, UriKind.Absolute))
                Return b
            Else
                Dim b As System.Windows.Media.Imaging.BitmapImage = TryCast(New System.Windows.Media.Imaging.BitmapImage(New Uri("./Resources/news.png", UriKind.Relative)), System.Windows.Media.Imaging.BitmapImage)
                Return b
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
''' <summary>
''' Uses the same Mapicons lookup and falls back to search.png.
''' </summary>
<System.Windows.Data.ValueConversion(GetType(String), GetType(System.Windows.Media.Imaging.BitmapImage))> _
Public Class GuidToBitmapSearchRobots
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As Type, _
                            ByVal parameter As Object, _
                            ByVal culture As CultureInfo) As Object _
                            Implements IValueConverter.Convert

        ' value is bound source property.

        Dim url As String = TryCast(value, String)
        Try
            Dim lfilename As String = options.Mapicons & value.ToString & ".jpg"
            If System.IO.File.Exists(lfilename) Then
                Dim b As New System.Windows.Media.Imaging.BitmapImage(New Uri(lfilename, UriKind.Absolute))
                Return b
            Else
                Dim b As System.Windows.Media.Imaging.BitmapImage = TryCast(New System.Windows.Media.Imaging.BitmapImage(New Uri("./Resources/search.png", UriKind.Relative)), System.Windows.Media.Imaging.BitmapImage)
                Return b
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
