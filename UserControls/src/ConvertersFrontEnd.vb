' Turns strings bound in the WPF views into BitmapImage icons through four one-way IValueConverter
' classes. Each Convert picks an image path from the bound value: either a file under
' options.Mapicons when one exists, or a fixed relative file under ./Resources. It then wraps that
' path in a new BitmapImage. GuidToBitmapMix asks Crm.ClsMix for a type number and either picks a
' resource icon itself or passes the same arguments to another converter's Convert. Every Convert
' catches all exceptions, so a failure hands the binding Nothing, and every ConvertBack throws.
Imports System
Imports System.Windows.Media.Imaging
Imports System.Windows.Data
Imports System.Globalization

''' <summary>
''' The attribute only declares String in and BitmapImage out as metadata; Convert itself calls
''' ToString on whatever value arrives.
''' </summary>
<ValueConversion(GetType(String), GetType(BitmapImage))> _
Public Class IconToBitMap
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, _
    ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim filename As String = TryCast(value, String)
        Try
            Dim FullPatch As String = ""
            Dim bmpSource As New BitmapImage
            ' ToUpper makes the prefix test case-insensitive. A null value throws at ToString, and
            ' the outer Catch then makes the function return Nothing.
            If value.ToString.ToUpper.StartsWith("FILE://") = True Then
                FullPatch = "./Resources/folder.png"
                bmpSource = New BitmapImage(New Uri(FullPatch, System.UriKind.Relative))
                Return bmpSource
            Else
                ' ClsUrl receives both the raw value and options.Mapicons; only its
                ' DomainNameClean property is read afterwards.
                Dim U As New CommonLib.ClsUrl(value.ToString(), options.Mapicons)
                ' The path is plain concatenation, so options.Mapicons must already end with a
                ' separator. With "C:\icons\" and a clean domain name of "example", the file
                ' tested is "C:\icons\example.jpg".
                FullPatch = options.Mapicons + U.DomainNameClean + ".jpg"
                If System.IO.File.Exists(FullPatch) = False Then
                    FullPatch = "./Resources/link.png"
                    bmpSource = New BitmapImage(New Uri(FullPatch, System.UriKind.Relative))
                    Return bmpSource
                Else
                    ' The Absolute kind means options.Mapicons must hold a rooted path; a relative
                    ' one makes the Uri constructor throw, and the converter returns Nothing.
                    bmpSource = New BitmapImage(New Uri(FullPatch, System.UriKind.Absolute))
                    Return bmpSource
                End If
            End If

        Catch
            'Do Nothing
        End Try
    End Function

    ''' <summary>
    ''' Bindings using these converters must be one-way, since writing back always throws.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, _
        ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New Exception("Cant convert back")
    End Function
End Class
<ValueConversion(GetType(String), GetType(BitmapImage))> _
Public Class GuidToBitmapWindowsProgram
    Implements IValueConverter
    ''' <summary>
    ''' The bound string is used unchanged as the file name, so a value "abc" looks for
    ''' options.Mapicons + "abc.jpg". When that file is missing, the fixed window icon is returned
    ''' instead.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, _
    ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim filename As String = TryCast(value, String)
        Try
            Dim bmpSource As BitmapImage
            Dim pathFile As String = options.Mapicons + value.ToString + ".jpg"
            If System.IO.File.Exists(pathFile) = True Then
                bmpSource = New BitmapImage(New Uri(pathFile, System.UriKind.Absolute))
                Return bmpSource
            Else
                bmpSource = New BitmapImage(New Uri("./Resources/window.png", System.UriKind.Relative))
                Return bmpSource
            End If
        Catch
            'Do Nothing
        End Try
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, _
        ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New Exception("Cant convert back")
    End Function
End Class


<ValueConversion(GetType(String), GetType(BitmapImage))> _
Public Class GuidToBitmapPageSpecial
    Implements IValueConverter
    ''' <summary>
    ''' Maps fixed identifier strings to resource icons. Any other value, including one differing
    ''' only in letter case, falls through to Help.png.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, _
    ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim filename As String = TryCast(value, String)
        Try
            Dim pathFile As String = ""
            ' Select Case compares strings with the default binary comparison, so the lower-case
            ' literals below only match lower-case input.
            Select Case value.ToString
                Case "faf2eb27-438e-481d-8ee9-c35dac1d8d17" 'Category
                    pathFile = "./Resources/cat.png"
                Case "7a1f99b2-e722-490f-ad04-8819869fca84" 'export
                    pathFile = "./Resources/export.png"
                Case "49a1429e-8ecb-45a2-8500-adb3520d23c1" 'Users
                    pathFile = "./Resources/user.png"
                Case "85946502-93a9-4c26-817e-ab450886bf84" 'keys
                    pathFile = "./Resources/key.png"
                Case "de3b3383-2af8-47bc-97e4-572273d1b9b3" 'Websites
                    pathFile = "./Resources/WebServer.png"
                Case "a4b16bb9-621d-407c-87da-87d1451803d7" 'Option
                    pathFile = "./Resources/settings.png"
                Case "ce2f65d9-446c-445f-8d23-b8e9f950c954" 'Grops
                    pathFile = "./Resources/usergroup.png"
                Case "d8dea5a9-f7be-4297-85bc-f20d7657d0ff" 'Favorites
                    pathFile = "./Resources/link.png"
                Case "7a630d00-5ef4-411d-a17d-8b27872d15fd" 'Favorites
                    pathFile = "./Resources/link.png"
                Case "11937df4-923b-4d32-9012-bd83e82f40cf" 'add
                    pathFile = "./Resources/Add.png"
                Case "5b2b032f-a39a-482b-ba8b-2386b91372ab" 'Folder
                    pathFile = "./Resources/folder.png"
                ' ToLower turns the upper-case literal into lower case, so only a lower-case bound
                ' value matches it; the upper-case form of the same value gets Help.png.
                Case "D71DAEE3-21CB-4A35-9025-ECB962ADF7FC".ToLower() 'search item
                    pathFile = "./Resources/webcloud.png"
                Case "2AFA6123-CBD5-4F2D-8871-6F050146B05D".ToLower() 'search cloud 
                    pathFile = "./Resources/webcloud.png"
                Case Else
                    pathFile = "./Resources/Help.png"
            End Select
            ' If building the chosen image fails, settings.png is returned instead, before the
            ' outer Catch is reached.
            Try
                Dim bmpSource As New BitmapImage(New Uri(pathFile, System.UriKind.Relative))
                Return bmpSource
            Catch
                Dim bmpSource As New BitmapImage(New Uri("./Resources/settings.png", System.UriKind.Relative))
                Return bmpSource
            End Try

        Catch
            'Do Nothing
        End Try
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, _
        ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New Exception("Cant convert back")
    End Function
End Class
<ValueConversion(GetType(String), GetType(BitmapImage))> _
Public Class GuidToBitmapMix
    Implements IValueConverter
    ''' <summary>
    ''' Reads the value as a Guid and asks Crm.ClsMix.GetMixType for its type number. Types 1, 2, 6
    ''' and 7 are delegated, with the same arguments, to the matching converter. Types 3, 4, 5, 8
    ''' and 9 get a fixed resource icon.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, _
    ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim filename As String = TryCast(value, String)
        Try
            Dim mix As New Crm.ClsMix
            ' New Guid throws on a string not in a Guid format, and the outer Catch then makes
            ' Convert return Nothing.
            Dim typemix As Integer = mix.GetMixType(New Guid(value.ToString))
            Dim pathFile As String = ""
            ' A type number outside 1 to 9 matches no case and leaves pathFile as the empty
            ' string.
            Select Case typemix
                Case 1 'Add
                    Dim G As New GuidToBitmapFavorites
                    Return G.Convert(value, targetType, parameter, culture)
                Case 2 'Clouds
                    Dim G As New GuidToBitmapClouds
                    Return G.Convert(value, targetType, parameter, culture)
                Case 3 'Folder
                    pathFile = "./Resources/folder.png"
                Case 4 'Component
                    pathFile = "./Resources/Component.png"
                Case 5 'SearchRobot
                    pathFile = "./Resources/searchplus.png"
                Case 6 'NewsFeed
                    Dim G As New GuidToBitmapRssFeed
                    Return G.Convert(value, targetType, parameter, culture)
                Case 7 'SearchRobot
                    Dim G As New GuidToBitmapSearchRobots
                    Return G.Convert(value, targetType, parameter, culture)
                Case 8 'WindowsProgram
                    pathFile = "./Resources/window.png"
                Case 9 'Java Script
                    pathFile = "./Resources/settings.png"
            End Select

            ' This is the same fallback as in GuidToBitmapPageSpecial: a failure building the
            ' chosen image returns settings.png.
            Try

                Dim bmpSource As New BitmapImage(New Uri(pathFile, System.UriKind.Relative))
                Return bmpSource
            Catch
                Dim bmpSource As New BitmapImage(New Uri("./Resources/settings.png", System.UriKind.Relative))
                Return bmpSource
            End Try

        Catch
            'Do Nothing
        End Try
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, _
        ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New Exception("Cant convert back")
    End Function
End Class
