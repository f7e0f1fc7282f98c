Imports Crm

Public Class ClsGlobalTests
    <Fact>
    Public Sub AlbFileGivesJetConnectionAndLeavesSql()
        ' A value ending in .Alb is treated as a Jet database file: it is wrapped in a Jet
        ' connection string, and SQL for the main database is returned exactly as written.
        ClsGlobal.MSAccesFile = "/data/Clouds.Alb"
        Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=/data/Clouds.Alb;Jet OLEDB:Database Password=YOUR_DATABASE_PASSWORD;", ClsGlobal.GetConnectionString())
        Assert.False(CBool(ClsGlobal.IsSqlServer()))
        Assert.Equal("Select * From Groups Where DefaultValue = True", ClsGlobal.AdaptSql("Select * From Groups Where DefaultValue = True"))
        ' SQL sent to a SQL Server connection is written for it, whatever the main database is.
        Assert.Equal("Select * From Groups Where DefaultValue = 1", ClsGlobal.AdaptSql("Select * From Groups Where DefaultValue = True", "Server=db;Database=crm"))
    End Sub

    <Fact>
    Public Sub OtherStringIsSqlServerAndSqlIsRewritten()
        ' Any other value is used as the connection string itself and counts as SQL Server.
        ClsGlobal.MSAccesFile = "Server=db;Database=crm"
        Assert.Equal("Server=db;Database=crm", ClsGlobal.GetConnectionString())
        Assert.True(CBool(ClsGlobal.IsSqlServer()))
        ' Worked case: False becomes 0, true becomes 1 whatever its case, and {guid {a1}} becomes
        ' the quoted 'a1'.
        Assert.Equal("Update Groups Set DefaultValue = 0 Where GroupID = 'a1' And Fixed = 1",
                     ClsGlobal.AdaptSql("Update Groups Set DefaultValue = False Where GroupID = {guid {a1}} And Fixed = true"))
        ' Given a connection string, IsSqlServer judges that string instead of the main database,
        ' and this Data Source string is not taken as SQL Server.
        Assert.False(CBool(ClsGlobal.IsSqlServer("Data Source=/data/copy.db")))
    End Sub
End Class
