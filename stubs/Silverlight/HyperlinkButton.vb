' Stand-in for Silverlight's HyperlinkButton, which WPF lacks: a WPF Button that keeps the TargetName the
' pages set. The pages navigate in their own Click handlers.
Namespace Global.System.Windows.Controls
    Public Class HyperlinkButton
        Inherits Button

        Public Property TargetName As String
    End Class
End Namespace
