' Stand-in for Silverlight's Application as RssFeed's pages use it (compiled into RssFeedPages, namespace
' RssFeed, so the pages' "Application" means this one): Current.Resources, where the start-up parameters
' were kept (the WPF application's resources), and Current.Host.Content, the plug-in's area in the web
' page, which in the WPF program is its main window.
Public Class Application
    Public Shared ReadOnly Property Current As New Application

    Public ReadOnly Property Resources As System.Windows.ResourceDictionary
        Get
            Return System.Windows.Application.Current.Resources
        End Get
    End Property

    Public ReadOnly Property Host As New SilverlightHost
End Class

Public Class SilverlightHost
    Public ReadOnly Property Content As New Content
End Class

Public Class Content
    ' Follows the size of the main window.
    Public Custom Event Resized As EventHandler
        AddHandler(ByVal value As EventHandler)
            AddHandler System.Windows.Application.Current.MainWindow.SizeChanged, AddressOf value.Invoke
        End AddHandler
        RemoveHandler(ByVal value As EventHandler)
            RemoveHandler System.Windows.Application.Current.MainWindow.SizeChanged, AddressOf value.Invoke
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event
End Class
