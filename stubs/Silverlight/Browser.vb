' Stand-in for Silverlight's System.Windows.Browser: the web page and browser window that hosted RssFeed's
' Silverlight pages. The WPF program has no host page, so the page holds no elements (GetElementById gives
' Nothing, which the pages' callers catch), its address is about:blank and its body is the program's main
' window; the window opens an address with the system's handler (the browser). Only the members the pages
' call.
Imports System.Collections.Generic

Namespace Global.System.Windows.Browser
    Public NotInheritable Class HtmlPage
        Public Shared ReadOnly Property Document As New HtmlDocument
        Public Shared ReadOnly Property Window As New HtmlWindow
        Public Shared ReadOnly Property BrowserInformation As New BrowserInformation
    End Class

    Public Class BrowserInformation
        Public ReadOnly Property Name As String = ""
    End Class

    ' Script properties by name; a property never set reads as Nothing.
    Public Class ScriptObject
        Private ReadOnly properties As New Dictionary(Of String, Object)

        Public Overridable Function GetProperty(ByVal name As String) As Object
            Dim value As Object = Nothing
            properties.TryGetValue(name, value)
            Return value
        End Function

        Public Sub SetProperty(ByVal name As String, ByVal value As Object)
            properties(name) = value
        End Sub
    End Class

    Public Class HtmlElement
        Inherits ScriptObject

        Public Function GetAttribute(ByVal name As String) As String
            Return CStr(GetProperty(name))
        End Function

        Public Sub SetAttribute(ByVal name As String, ByVal value As String)
            SetProperty(name, value)
        End Sub
    End Class

    Public Class HtmlBody
        Inherits HtmlElement

        Public Overrides Function GetProperty(ByVal name As String) As Object
            Dim window = Global.System.Windows.Application.Current.MainWindow
            If name = "clientHeight" Then Return window.ActualHeight
            If name = "clientWidth" Then Return window.ActualWidth
            Return MyBase.GetProperty(name)
        End Function
    End Class

    Public Class HtmlDocument
        Inherits ScriptObject

        Public ReadOnly Property DocumentUri As New Uri("about:blank")
        Public ReadOnly Property Body As New HtmlBody

        Public Function GetElementById(ByVal id As String) As HtmlElement
            Return Nothing
        End Function
    End Class

    Public Class HtmlWindow
        Inherits ScriptObject

        Public Sub Navigate(ByVal navigateToUri As Uri)
            Global.System.Diagnostics.Process.Start(navigateToUri.AbsoluteUri)
        End Sub

        Public Sub Navigate(ByVal navigateToUri As Uri, ByVal target As String)
            Navigate(navigateToUri)
        End Sub

        ' Only window.open(url, target) is called.
        Public Function Invoke(ByVal name As String, ByVal ParamArray args() As Object) As Object
            If name = "open" Then Navigate(New Uri(CStr(args(0))))
            Return Nothing
        End Function
    End Class
End Namespace
