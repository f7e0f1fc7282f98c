Imports System.Net
Imports System.Threading

Public Class FeedServiceTests
    ' MainPage.openfeed's path: a new Service1Client at its configured (localhost) endpoint and the operation
    ' of the feed's encoding; the feed itself is served here on localhost. (openfeed's CloseAsync right after
    ' the call is left out: Mono's client aborts the pending request on close, .NET's waits for it.)
    <Fact>
    Public Sub ClientFetchesTheFeedThroughTheServiceInTheChosenEncoding()
        SynchronizationContext.SetSynchronizationContext(Nothing)
        Dim client As New RssFeed.ServiceReference1.Service1Client()
        Dim host = FeedService.FeedHost.Start(client.Endpoint.Address.Uri)
        Using feed As New HttpListener
            feed.Prefixes.Add("http://localhost:8734/feed/")
            feed.Start()
            ThreadPool.QueueUserWorkItem(Sub()
                                             Dim ctx = feed.GetContext()
                                             Dim bytes = Text.Encoding.Unicode.GetBytes("<rss version=""2.0""><channel><title>Café</title></channel></rss>")
                                             ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                                             ctx.Response.Close()
                                         End Sub)
            Dim args As RssFeed.ServiceReference1.GetFeedXmlUnicodeCompletedEventArgs = Nothing
            Dim done As New ManualResetEvent(False)
            AddHandler client.GetFeedXmlUnicodeCompleted, Sub(s, e)
                                                              args = e
                                                              done.Set()
                                                          End Sub
            client.GetFeedXmlUnicodeAsync("http://localhost:8734/feed/", "")
            Assert.True(done.WaitOne(20000))
            host.Close()
            Assert.Null(args.Error)
            Assert.Equal("Café", New RssFeed.ClsRssFeed(args.Result, RssFeed.SourceXML.XMLString).title)
        End Using
    End Sub
End Class
