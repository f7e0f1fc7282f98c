Imports Crm

' One test per data job of 001_Crm, through its class as the screens call it, on a fresh database.
Public Class DataJobsTests
    <Fact>
    Public Sub Browsers()
        TestDatabase.Create()
        Dim a As New ClsBrowsers : a.BrowserName = "Firefox" : Assert.True(a.AddNew())
        Dim b As New ClsBrowsers : b.BrowserName = "Chrome" : Assert.True(b.AddNew())
        Dim c As New ClsBrowsers
        Assert.True(c.HasItems())
        Assert.Equal(2, c.GetListBrowsers().Count)
        Assert.True(c.Fetch(a.BrowserID))
        Assert.Equal("Firefox", c.BrowserName)
        c.Executable = "/usr/bin/opera" : c.BrowserName = "Opera" : Assert.True(c.Update())
        Assert.Equal(a.BrowserID, c.GetListBrowsers("BrowserName = 'OPERA'")(0)("BrowserID"))
        Assert.True(c.Delete())
        c.ResetList() : c.FetchFirst()
        Assert.Equal("Chrome", c.BrowserName)
        Assert.True(c.DeleteAll())
        Assert.False(c.HasItems())
    End Sub
End Class
