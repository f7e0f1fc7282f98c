' Formats a bound date value as the short date, a space, and the short time, each in the current
' culture's format, for one-way display.
Imports System.Windows.Data
Imports System.Globalization

Public Class NamesConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Try
            ' DBNull from a database column yields Nothing; a value CDate can't convert throws,
            ' and the Catch also yields Nothing.
            If Not IsDBNull(value) Then
                Return FormatDateTime(CDate(value), DateFormat.ShortDate) & " " & FormatDateTime(CDate(value), DateFormat.ShortTime)
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Edits made through the target are dropped, because converting back always returns
        ' Nothing.
        Return Nothing
    End Function
End Class
