' Shows the current user's navigation history in a grid, newest first, and passes grid clicks and
' button presses to the hosting code through events. load builds a fresh history object, filters
' its view to the current user, hands it to the grid, binds it and selects the first row. Refresh
' and delete-all both end by calling load, so the grid is rebuilt from the database after each.
Imports Crm
Imports ControlLibrary
Imports APClass

Public Class CtrlHistory2
    Private _UniqueIdentifier As String
    Public Delegate Sub HistoryClickEventHandler(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Public Event HistoryClick As HistoryClickEventHandler
    Public Delegate Sub CloseChilderenEventHandler(ByVal Parentstr As String)
    Public Event CloseChilderen As CloseChilderenEventHandler

    Public Sub load()
        DataGridHistory.HideButton()
        Dim lcHistory As New Crm.clsHistory(Crm.clsGlobal.ConnectionDatabase)
        ' The sort is applied before binding, so the row picked by SelectFirstRow is the most
        ' recent visit.
        lcHistory.DvwHistory.Sort = "NavigateDate Desc"
        lcHistory.DvwHistory.RowFilter = "userID = '" & user.UserID.ToString & "'"
        DataGridHistory.History = lcHistory
        DataGridHistory.BindData()
        DataGridHistory.SelectFirstRow()
    End Sub

    Public Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal value As String)
            _UniqueIdentifier = value
        End Set
    End Property

    Private Sub DataGridHistory_LinkNameClicked(ByVal url As String) Handles DataGridHistory.LinkNameUrlClicked
        ' Only the url comes from the grid; name and unique identifier go out empty, this
        ' control's UniqueIdentifier fills the Parent slot, and confirmation is False.
        RaiseEvent HistoryClick(url, "", "", UniqueIdentifier, False)
    End Sub

    Private Sub hpDeleteAll_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpDeleteAll.Click
        Dim lchist As New Crm.clsHistory(Crm.clsGlobal.ConnectionDatabase)
        ' Single quotes in the ID are doubled so the value stays inside the SQL string literal;
        ' the rows are removed directly in the database and load re-reads them.
        Crm.clsGlobal.QueryNoView("Delete from History where userID = '" & user.UserID.ToString.Replace("'", "''") & "'", Crm.clsGlobal.ConnectionDatabase())
        load()
    End Sub

    Private Sub hpRefresh_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpRefresh.Click
        load()
    End Sub

    Private Sub hpClearChilder_click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpClearChilder.Click
        ' This control's UniqueIdentifier is the only data sent, as the parent string.
        RaiseEvent CloseChilderen(UniqueIdentifier)
    End Sub
End Class
