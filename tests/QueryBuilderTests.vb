Imports CommonLib

Public Class QueryBuilderTests
    <Fact>
    Public Sub FilledRowGivesItsWhereClauseAndEmptyRowNone()
        Dim field As New ClsFieldsSearch With {.Name = "BrowserName", .TypeField = ETypeField.String}
        Assert.Equal("BrowserName Like '%O''Brien%'", field.SqlWhere("Contains", "O'Brien"))
        Assert.Equal("BrowserName <> 'x'", field.SqlWhere("<>", "x"))
        Assert.Equal("", field.SqlWhere("Contains", " "))
        Assert.Equal("", field.SqlWhere("=", Nothing))
    End Sub

    <Fact>
    Public Sub ValueIsWrittenAsTheFieldsKindAsks()
        Dim group As New ClsFieldsSearch With {.Name = "Clouds.GroupID", .TypeField = ETypeField.List}
        Assert.Equal("Clouds.GroupID = {guid {0b8e6b5a-3f0e-4c1e-9d3a-2b7f1c9e4a10}}", group.SqlWhere("=", "0b8e6b5a-3f0e-4c1e-9d3a-2b7f1c9e4a10"))
        Assert.Equal("Clouds.GroupID <> 7", group.SqlWhere("<>", "7"))
        Dim hidden As New ClsFieldsSearch With {.Name = "Hidden", .TypeField = ETypeField.Yes_No_}
        Assert.Equal("Hidden = False", hidden.SqlWhere("=", False))
        Dim width As New ClsFieldsSearch With {.Name = "WidthTab", .TypeField = ETypeField.Number}
        Assert.Equal("WidthTab = 12", width.SqlWhere("; Delete", "12"))
        Assert.Equal("", width.SqlWhere(">", "twelve"))
        Dim visited As New ClsFieldsSearch With {.Name = "NavigateDateBack", .TypeField = ETypeField.Ttime}
        Assert.Equal("NavigateDateBack >= #2020-01-31 00:00:00#", visited.SqlWhere(">=", New Date(2020, 1, 31)))
    End Sub
End Class
