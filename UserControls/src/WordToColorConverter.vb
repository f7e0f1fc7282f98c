' Maps bound words to display values. WordToColorConverter picks a brush from the text, and
' WordToBitMap returns one fixed picture from an absolute file path whatever the value is. Both
' support only one-way bindings.
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Globalization

<ValueConversion(GetType(String), GetType(SolidColorBrush))> _
Public Class WordToColorConverter
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As Type, _
                            ByVal parameter As Object, _
                            ByVal culture As CultureInfo) As Object _
                            Implements IValueConverter.Convert

        ' value is bound source property.

        Dim num As String = TryCast(value, String)

        Dim brush As SolidColorBrush = Nothing

        ' Null or non-string values become "" through If, then case and surrounding spaces are
        ' removed, so " HOT " matches "hot" and gives red.
        Select Case If(num, String.Empty).ToLower().Trim()
            Case "hot"
                brush = New SolidColorBrush(Colors.Red)
                Exit Select

            Case "cold"
                brush = New SolidColorBrush(Colors.Green)
                Exit Select
            ' Anything else, including empty or null input, gets yellow; a new brush is made on
            ' each call rather than shared.
            Case Else
                brush = New SolidColorBrush(Colors.Yellow)
                Exit Select
        End Select

        Return brush
    End Function

    ''' <summary>
    ''' Any binding that writes back through this converter fails on the first edit of the target.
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
''' Returns the same picture for every bound value; the value is read but not used to choose the
''' image.
''' </summary>
<ValueConversion(GetType(String), GetType(System.Windows.Media.Imaging.BitmapImage))> _
Public Class WordToBitMap
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, _
                            ByVal targetType As Type, _
                            ByVal parameter As Object, _
                            ByVal culture As CultureInfo) As Object _
                            Implements IValueConverter.Convert

        ' value is bound source property.

        Dim num As String = TryCast(value, String)


        Try
            ' The picture comes from a fixed absolute path, not from the value; if loading fails,
            ' the Catch returns Nothing and the target stays empty.
            Dim p5 As System.Windows.Media.Imaging.BitmapImage = TryCast(New System.Windows.Media.Imaging.BitmapImage(New Uri("C:\AP\Crm\Code\UserControls\Resources\alex_sample.jpg")), System.Windows.Media.Imaging.BitmapImage)
            Return p5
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
