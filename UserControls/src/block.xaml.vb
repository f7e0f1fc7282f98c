' A clickable tile that shows either text with an icon or one full image. Its mouse-enter and
' left-click events carry the tile's GuidITem, so listeners can tell which tile raised them.
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class block
    Public GuidITem As New Guid
    Public Event Mousenter(ByVal t As Guid)
    Public Event ClickOnBlock(ByVal t As Guid)
    Public Sub setTOoltip(ByVal txt As String)
        ' An empty string leaves any existing tooltip in place.
        If txt <> "" Then
            stpBlock.ToolTip = txt
        End If
    End Sub
    ''' <summary>
    ''' Set the content text
    ''' </summary>
    ''' <param name="txt"></param>
    ''' <remarks></remarks>
    Public Sub setText(ByVal txt As String)
        txtBlock.Text = txt
    End Sub
    ''' <summary>
    ''' Set a full image
    ''' </summary>
    ''' <param name="iconFileName"></param>
    ''' <remarks></remarks>
    Public Sub setImageFull(ByVal iconFileName As String)
        ' Switches the tile from its text panel to its image panel before the image loads, so a
        ' failed load still leaves the text hidden.
        PanelTxt.Visibility = Windows.Visibility.Collapsed
        PanelImage.Visibility = Windows.Visibility.Visible
        If iconFileName.StartsWith("IMAGE:") Then
            ' Mid is 1-based, so starting at 7 drops the six-character prefix: "IMAGE:pic.png"
            ' becomes "pic.png".
            iconFileName = Mid(iconFileName, 7)
        End If
        ' Any failure to build the image is swallowed, and the previous source stays shown.
        Try
            Dim img As New Windows.Media.Imaging.BitmapImage(New System.Uri(iconFileName, System.UriKind.RelativeOrAbsolute))
            ImgFull.Stretch = Windows.Media.Stretch.UniformToFill
            ImgFull.Source = img
        Catch
        End Try
    End Sub
    Public Sub Setimage(ByVal iconFileName As String)

        ' Unlike setImageFull, no exception is caught here, so an invalid path reaches the caller.
        Dim img As New Windows.Media.Imaging.BitmapImage(New System.Uri(iconFileName, System.UriKind.RelativeOrAbsolute))

        imgblock.Source = img
    End Sub

    Private Sub block_MouseEnter(sender As System.Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
        RaiseEvent Mousenter(GuidITem)

    End Sub

    Private Sub block_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        RaiseEvent ClickOnBlock(GuidITem)
    End Sub

End Class
