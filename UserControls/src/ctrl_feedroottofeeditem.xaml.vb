' A WPF master-detail control linking RSS feed roots to their feed items, built the same way as
' the contacts pair. Construction binds the root grid and the item grid, then selects the first
' root. Selecting a root resets the item list, filters items to that root's id and presets
' RssFeedRootID as the foreign key for new items. NavigateClick from either grid is raised again
' as this control's own NavigateClick, so a host subscribes once for both.
Imports System.Windows
Imports System.Windows.Controls
Partial Public Class MasterDetail_RssFeedRoot
    Inherits UserControl
    Private _IdealHeight As Integer
    Private _IdealWidht As Integer

    Public Sub New()
        InitializeComponent()
        BindData()
    End Sub

    Public Sub BindData()
        Dim RssFeedRoot As New Crm.ClsRssFeedRoot
        DataGridRssFeedRoot.RssFeedRoot = RssFeedRoot
        DataGridRssFeedRoot.BindData()

        Dim RssFeedItem As New Crm.ClsRssFeedItem
        DataGridRssFeedItem.RssFeedItem = RssFeedItem
        DataGridRssFeedItem.BindData()

        ' Kept last so the item grid is already bound when the selection handler filters it.
        DataGridRssFeedRoot.SelectFirstRow()
    End Sub
    Public Property IdealHeight() As Integer
        Get
            Return _IdealHeight
        End Get
        Set(ByVal value As Integer)
            _IdealHeight = value
        End Set
    End Property

    Public Property IdealWidht() As Integer
        Get
            Return _IdealWidht
        End Get
        Set(ByVal value As Integer)
            _IdealWidht = value
        End Set
    End Property

    Private Sub DataGridRssFeedRoot_SelectionChanged(ByVal RssFeedRootID As Long) Handles DataGridRssFeedRoot.SelectionChanged
        Me.DataGridRssFeedItem.RssFeedItem.ResetList()
        ' The Long id is quoted in the filter text, so root 5 gives RssFeedRootID = '5'.
        Me.DataGridRssFeedItem.BindDataFilter("RssFeedRootID = '" + Trim(RssFeedRootID.ToString) + "'")
        ' New item rows added in the detail grid take this root id as their key.
        Me.DataGridRssFeedItem.DefaulValues("RssFeedRootID") = RssFeedRootID 'Define value to the field FK of the Table.
    End Sub

    Private Sub MasterDetail_Contacts_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        Try

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The signature matches both grids' NavigateClick, so arguments pass through unchanged.
    ''' </summary>
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)

    Public Sub clickUrl(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean) Handles DataGridRssFeedItem.NavigateClick
        RaiseEvent NavigateClick(url, name, uniqueIdentifier, Parent, confirmation)
    End Sub


    ''' <summary>
    ''' Same forwarding as clickUrl, but for clicks raised by the root grid.
    ''' </summary>
    Public Sub clickUrl2(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean) Handles DataGridRssFeedRoot.NavigateClick
        RaiseEvent NavigateClick(url, name, uniqueIdentifier, Parent, confirmation)
    End Sub
End Class
