Imports CommonLib
Imports Crm

' The history grid's query builder: the where-clause of its criteria (ClsFieldsSearch.SqlWhere, the
' rows joined by And) selects the visits through GetListHistory.
Public Class QueryBuilderTests
    ''' <summary>
    ''' Adds a history row with only the page name and visit time set, and returns the ID that
    ''' AddNew gave it.
    ''' </summary>
    Private Function Visit(ByVal nameUrl As String, ByVal back As Date) As Guid
        Dim h As New ClsHistory
        h.NameUrl = nameUrl
        h.NavigateDateBack = back
        Assert.True(h.AddNew())
        Return h.HistoryID
    End Function

    <Fact>
    Public Sub DateAndTextCriteriaSelectTheVisits()
        TestDatabase.Create()
        ' Same name as the wanted visit but at 23:00 the day before, so only the date criterion
        ' (on or after midnight of 2 March) shuts it out.
        Visit("O'Brien's page", New Date(2024, 3, 1, 23, 0, 0))
        Dim wanted As Guid = Visit("O'Brien's page", New Date(2024, 3, 2, 10, 15, 0))
        ' Midnight of 2 March meets the date bound exactly but fails the text criterion.
        Visit("News", New Date(2024, 3, 2))
        Dim back As New ClsFieldsSearch
        back.Name = "NavigateDateBack"
        back.TypeField = ETypeField.Ttime
        Dim page As New ClsFieldsSearch
        page.Name = "NameUrl"
        page.TypeField = ETypeField.Tvarchar
        Dim history As New ClsHistory
        ' The test expects the lowercase "o'brien", apostrophe included, to match "O'Brien's
        ' page".
        Dim found As DataView = history.GetListHistory(back.SqlWhere(">=", New Date(2024, 3, 2)) & " And " & page.SqlWhere("Contains", "o'brien"))
        Assert.Equal(1, found.Count)
        Assert.Equal(wanted, found(0)("HistoryID"))
    End Sub
End Class
