Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' The standard button of the screens (OK, Cancel, New). Given no content, it shows its name
''' without the "Btn" prefix (BtnCancel shows "Cancel"); Settext or ButtonText set another text.
''' </summary>
Public Class StButton
    Inherits Button

    Private _ButtonText As String = ""
    Private _ButtonTextAlignment As TextAlignment = TextAlignment.Center

    Public Property ButtonText As String
        Get
            Return _ButtonText
        End Get
        Set(ByVal value As String)
            Settext(value)
        End Set
    End Property

    Public Property ButtonTextAlignment As TextAlignment
        Get
            Return _ButtonTextAlignment
        End Get
        Set(ByVal value As TextAlignment)
            _ButtonTextAlignment = value
            If _ButtonText <> "" Then Settext(_ButtonText)
        End Set
    End Property

    Public Sub Settext(ByVal text As String)
        _ButtonText = text
        HorizontalContentAlignment = HorizontalAlignment.Stretch
        Dim caption As New TextBlock
        caption.Text = text
        caption.TextAlignment = _ButtonTextAlignment
        Content = caption
    End Sub

    Protected Overrides Sub OnInitialized(ByVal e As EventArgs)
        MyBase.OnInitialized(e)
        If Content Is Nothing AndAlso Name.StartsWith("Btn", StringComparison.OrdinalIgnoreCase) Then Settext(Name.Substring(3))
    End Sub
End Class
