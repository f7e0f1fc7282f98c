Imports System.Net
Imports System.Threading

Public Class FeedServiceTests
    Private args As RssFeed.ServiceReference1.GetFeedXmlUnicodeCompletedEventArgs
    Private done As New ManualResetEvent(False)

    ' MainPage.openfeed's path: a new Service1Client at its configured (localhost) endpoint and the operation
    ' of the feed's encoding; the feed itself, a file that starts with its byte-order mark, is served here on
    ' localhost. (openfeed's CloseAsync right after the call is left out: Mono's client aborts the pending
    ' request on close, .NET's waits for it.) The service runs in its own process, as it would: hosted in this
    ' one, Mono's ServiceHost leaves a completed TransactionScope on the threads it used, and later database
    ' opens there fail.
    <Fact>
    Public Sub ClientFetchesTheFeedThroughTheServiceInTheChosenEncoding()
        SynchronizationContext.SetSynchronizationContext(Nothing)
        Dim client As New RssFeed.ServiceReference1.Service1Client()
        Dim service As New Diagnostics.ProcessStartInfo("mono", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FeedService.exe"))
        service.UseShellExecute = False
        service.RedirectStandardInput = True
        service.RedirectStandardOutput = True
        Dim host = Diagnostics.Process.Start(service)
        host.StandardOutput.ReadLine()
        Using feed As New HttpListener
            feed.Prefixes.Add("http://localhost:8734/feed/")
            feed.Start()
            ThreadPool.QueueUserWorkItem(AddressOf ServeFeed, feed)
            AddHandler client.GetFeedXmlUnicodeCompleted, AddressOf FeedCompleted
            client.GetFeedXmlUnicodeAsync("http://localhost:8734/feed/", "")
            Assert.True(done.WaitOne(20000))
            host.StandardInput.WriteLine()
            host.WaitForExit()
            Assert.Null(args.Error)
            Assert.Equal("Café", New RssFeed.ClsRssFeed(args.Result, RssFeed.SourceXML.XMLString).title)
        End Using
    End Sub

    ' Answers one request with the feed, written in UTF-16 after its byte-order mark.
    Private Sub ServeFeed(ByVal state As Object)
        Dim ctx As HttpListenerContext = CType(state, HttpListener).GetContext()
        Dim bytes() As Byte = Text.Encoding.Unicode.GetBytes(ChrW(&HFEFF) & "<rss version=""2.0""><channel><title>Café</title></channel></rss>")
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub

    Private Sub FeedCompleted(ByVal sender As Object, ByVal e As RssFeed.ServiceReference1.GetFeedXmlUnicodeCompletedEventArgs)
        args = e
        done.Set()
    End Sub
End Class
