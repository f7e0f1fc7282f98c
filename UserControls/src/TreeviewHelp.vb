' Builds the small WPF visuals used for tree and panel items. Each builder takes an icon path and
' a caption and returns a new control holding an Image above or beside a TextBlock. GetMixicon
' supplies a path for a type number, using the same 1 to 9 numbering that GuidToBitmapMix switches
' on, and its result can be passed straight to the builders. Nothing is cached: each call creates
' fresh elements and a new BitmapImage.
Imports System.Windows.Media.Imaging
Imports System.Windows.Controls
Imports System.Windows

Public Class TreeviewHelp

    ''' <summary>
    ''' A number outside 1 to 9 matches no case, so the function returns Nothing. Types 1, 6 and 7
    ''' get link.png, news.png and search.png here, while GuidToBitmapMix hands those types to other
    ''' converters.
    ''' </summary>
    Public Shared Function GetMixicon(ByVal TypeMix As Integer) As String

        Select Case TypeMix
            Case 1 'Add
                Return "./Resources/link.png"
            Case 2 'Clouds
                Return "./Resources/clouds.png"
            Case 3 'Folder
                Return "./Resources/folder.png"
            Case 4 'Component
                Return "./Resources/Component.png"
            Case 5 'SearchRobot
                Return "./Resources/searchplus.png"
            Case 6 'NewsFeed
                Return "./Resources/news.png"
            Case 7 'SearchRobot
                Return "./Resources/search.png"
            Case 8 'WindowsProgram
                Return "./Resources/window.png"
            Case 9 'Java Script
                Return "./Resources/settings.png"

        End Select

    End Function
    ''' <summary>
    ''' Builds a 75 by 75 tile: a Navy-bordered Border with 10-unit rounded corners holds a vertical
    ''' StackPanel. The panel shows a 15 by 15 icon over a wrapped caption of font size 10, and the
    ''' caption also serves as the icon's tooltip.
    ''' </summary>
    Public Shared Function getBlockPanel2(ByVal iconFileName As String, ByVal txtT As String) As Border
        Dim Bo As New Border
        Bo.Margin = New Thickness(3)
        Bo.BorderBrush = System.Windows.Media.Brushes.Navy
        Bo.CornerRadius = New CornerRadius(10)
        Bo.BorderThickness = New Thickness(1)
        Dim GradientBrush As System.Windows.Media.LinearGradientBrush
        GradientBrush = New System.Windows.Media.LinearGradientBrush()

        ' The brush is assigned before its stops are added; because the Border holds this same
        ' brush object, the stops added later still show.
        Bo.Background = GradientBrush
        ' Diagonal gradient from the top-left to the bottom-right corner, shading from WhiteSmoke
        ' at 0 to LightGray at 0.5 to Gray at 1.
        GradientBrush.StartPoint = New Point(0, 0)
        GradientBrush.EndPoint = New Point(1, 1)

        Dim grxayStop As System.Windows.Media.GradientStop
        grxayStop = New System.Windows.Media.GradientStop()
        grxayStop.Color = System.Windows.Media.Colors.WhiteSmoke
        grxayStop.Offset = 0.0
        GradientBrush.GradientStops.Add(grxayStop)

        Dim grescStop As System.Windows.Media.GradientStop
        grescStop = New System.Windows.Media.GradientStop()
        grescStop.Color = System.Windows.Media.Colors.LightGray
        grescStop.Offset = 0.5
        GradientBrush.GradientStops.Add(grescStop)

        Dim gramuxteStop As System.Windows.Media.GradientStop
        gramuxteStop = New System.Windows.Media.GradientStop()
        gramuxteStop.Color = System.Windows.Media.Colors.Gray
        gramuxteStop.Offset = 1.0
        GradientBrush.GradientStops.Add(gramuxteStop)

        Dim St As New StackPanel
        St.Orientation = Orientation.Vertical

        Dim txt As New TextBlock
        txt.Text = txtT
        ' Captions shorter than 12 characters are centred. Longer ones, for example a 20-character
        ' title, keep the default left alignment and wrap inside the tile. Len of Nothing is 0, so
        ' a missing caption is centred too.
        If Len(txtT) < 12 Then
            txt.HorizontalAlignment = Windows.HorizontalAlignment.Center
        End If
        txt.TextWrapping = TextWrapping.Wrap
        txt.FontSize = 10
        txt.Visibility = Visibility.Visible
        txt.Margin = New Thickness(5)

        ' St is attached before its children are added; they still show because the Border keeps
        ' the same panel instance.
        Bo.Child = St

        Dim source As BitmapImage
        ' RelativeOrAbsolute lets the Uri take its kind from the string itself, unlike the
        ' leading-dot test used by the other builders.
        source = New BitmapImage(New Uri(iconFileName, UriKind.RelativeOrAbsolute))
        Dim img As New Image
        img.Width = 15
        img.Height = 15
        img.Margin = New Thickness(7)
        img.ToolTip = txtT
        img.Stretch = Media.Stretch.Fill
        img.Source = source

        St.Children.Add(img)
        St.Children.Add(txt)
        Bo.Width = 75
        Bo.Height = 75
        Return Bo
    End Function
    ''' <summary>
    ''' Builds a 30 by 40 vertical panel with a 25 by 25 icon above a font-size 10 caption; the
    ''' caption also serves as the icon's tooltip.
    ''' </summary>
    Public Shared Function getBlockPanel(ByVal iconFileName As String, ByVal txt As String) As StackPanel
        Dim source As BitmapImage
        Dim St As New StackPanel
        St.Orientation = Orientation.Vertical
        ' Only the first character decides the Uri kind. "./Resources/link.png" becomes relative;
        ' anything else, such as "C:\icons\a.jpg", must be an absolute path, or the Uri
        ' constructor throws, and that includes an empty string.
        If Left(iconFileName, 1) = "." Then
            source = New BitmapImage(New Uri(iconFileName, UriKind.Relative))
        Else
            source = New BitmapImage(New Uri(iconFileName, UriKind.Absolute))
        End If
        St.Width = 30
        St.Height = 40

        Dim img As New Image
        img.Width = 25
        img.Height = 25
        img.Margin = New Thickness(2)
        img.ToolTip = txt
        img.VerticalAlignment = Windows.VerticalAlignment.Center
        img.Margin = New Thickness(0, 0, 2, 0)
        img.Source = source
        St.Children.Add(img)
        Dim Tx As New TextBlock
        Tx.VerticalAlignment = Windows.VerticalAlignment.Center
        Tx.Text = txt
        Tx.FontSize = 10
        St.Children.Add(Tx)
        St.Margin = New Thickness(5)
        Return St
    End Function
    ''' <summary>
    ''' Builds a horizontal row of a 15 by 15 icon followed by the caption in the default font, with
    ''' no tooltip.
    ''' </summary>
    Public Shared Function getStackPanel(ByVal iconFileName As String, ByVal txt As String) As StackPanel
        Dim source As BitmapImage
        Dim St As New StackPanel
        St.Orientation = Orientation.Horizontal
        If Left(iconFileName, 1) = "." Then
            source = New BitmapImage(New Uri(iconFileName, UriKind.Relative))
        Else
            source = New BitmapImage(New Uri(iconFileName, UriKind.Absolute))
        End If
        Dim img As New Image
        img.Width = 15
        img.Height = 15
        img.Margin = New Thickness(5)
        img.VerticalAlignment = Windows.VerticalAlignment.Center
        img.Margin = New Thickness(0, 0, 4, 0)
        img.Source = source
        St.Children.Add(img)
        Dim Tx As New TextBlock
        Tx.VerticalAlignment = Windows.VerticalAlignment.Center
        Tx.Text = txt
        St.Children.Add(Tx)
        St.Margin = New Thickness(5)
        Return St
    End Function
    ''' <summary>
    ''' Builds the same row as getStackPanel; the only difference is the caption's white foreground.
    ''' </summary>
    Public Shared Function getStackPanel2(ByVal iconFileName As String, ByVal txt As String) As StackPanel
        Dim source As BitmapImage
        Dim St As New StackPanel
        St.Orientation = Orientation.Horizontal
        If Left(iconFileName, 1) = "." Then
            source = New BitmapImage(New Uri(iconFileName, UriKind.Relative))
        Else
            source = New BitmapImage(New Uri(iconFileName, UriKind.Absolute))
        End If
        Dim img As New Image
        img.Width = 15
        img.Height = 15
        img.Margin = New Thickness(5)
        img.VerticalAlignment = Windows.VerticalAlignment.Center
        img.Margin = New Thickness(0, 0, 4, 0)
        img.Source = source
        St.Children.Add(img)
        Dim Tx As New TextBlock
        Tx.VerticalAlignment = Windows.VerticalAlignment.Center
        Tx.Text = txt
        Tx.Foreground = Media.Brushes.White
        St.Children.Add(Tx)
        St.Margin = New Thickness(5)
        Return St
    End Function
End Class
