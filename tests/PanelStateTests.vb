Public Class PanelStateTests
    ' The screens' feed list gives each panel (MainPage) a state store made with New(); the panel saves it on
    ' every open and close (MainPage.Updatestate). With no file the state stays in memory.
    <Fact>
    Public Sub PanelStoreWithoutFileSavesInMemory()
        Dim state As New RssFeed.ClsStateItems
        state.ColStateItems.Add(New RssFeed.StateItemsItem With {.FeedUrl = "http://a/rss", .MinState = True})
        state.Save()
        Assert.True(state.ColStateItems(0).MinState)
    End Sub
End Class
