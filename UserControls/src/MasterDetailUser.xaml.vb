' A master-detail control that lists users and, beside them, the PsWds rows of the selected user.
' BindData gives each grid a new data object, binds both grids, then selects the first user.
Imports System.Windows.Controls
Imports Crm
Partial Public Class MasterDetail_Users
    Inherits UserControl
#Region "Properties"
    Public Property IdealHeight As Integer
    Public Property IdealWidht As Integer
#End Region
    Public Sub New()
        InitializeComponent()
        BindData()
    End Sub
    Public Sub BindData()
        Dim Persons As New Crm.ClsUsers
        DataGridUsers.Users = Persons
        DataGridUsers.BindData()
        Dim ads As New Crm.ClsPsWds
        DataGridPsWds.PsWds = ads
        DataGridPsWds.BindData()
        DataGridUsers.SelectFirstRow()

    End Sub
    Private Sub DataGridUsers_SelectionChanged(ByVal UserID As Guid) Handles DataGridUsers.SelectionChanged
        DataGridPsWds.BindDataFilter("UserID = '" & Trim(UserID.ToString) & "'")
        ' The selected UserID is stored as the PsWds grid's default value under the key "UserID".
        DataGridPsWds.DefaulValues("UserID") = UserID
    End Sub
    Private Sub MasterDetail_Contacts_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        Try
        Catch
        End Try

    End Sub
End Class
