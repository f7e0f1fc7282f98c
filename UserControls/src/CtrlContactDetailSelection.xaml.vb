Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' Lists contact details (name search as in the other selections); a left click on a row raises
''' ClickItem with its ContactDetailID. Hosted by ScrContactDetailSelection.
''' </summary>
Public Class CtrlContactDetailSelection

    Public contactdetail As New Crm.ClsContactDetail
    Private _connectionstring As String
    Dim dvw As DataView

    Public Event ClickItem(ByVal ContactDetailID As Guid)
    Public Event ClickEdit()

    Public Property ConnectionString() As Object
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As Object)
            _connectionstring = value
            contactdetail.ConnectionStringDatabase = value
        End Set
    End Property

    ''' <summary>
    ''' A filter on the ContactDetail list (for example the contact's rows) that the search keeps.
    ''' </summary>
    Public Property ExtraFilter As String = ""

    Public Sub Load()
        dvw = contactdetail.GetListContactDetail(ExtraFilter)
        dvw.Sort = "Name"
        LstContactDetail.DataContext = dvw
        LstContactDetail.IsTabStop = False
        SearchAlfabet.setFocusText()
    End Sub

    Public Function LayoutSelectionScreen()
        Me.LstContactDetail.MinHeight = 200
        Me.LstContactDetail.BorderThickness = New Thickness(1)
        Return Nothing
    End Function

    Public Function IsItemSelected() As Boolean
        Return LstContactDetail.SelectedIndex <> -1
    End Function

    ''' <summary>
    ''' Guid.Empty when nothing is selected.
    ''' </summary>
    Public Function GetContactDetailID() As Guid
        If Not IsItemSelected() Then Return Guid.Empty
        Dim drv As DataRowView = CType(LstContactDetail.SelectedItem, DataRowView)
        Return CType(drv("ContactDetailID"), Guid)
    End Function

    Private Sub LstContactDetail_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles LstContactDetail.MouseUp
        If e.ChangedButton = MouseButton.Left AndAlso IsItemSelected() Then RaiseEvent ClickItem(GetContactDetailID())
    End Sub

    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        Dim filter As String = "Name like '%" & Replace(txt, "'", "''") & "%'"
        If ExtraFilter <> "" Then filter &= " and " & ExtraFilter
        dvw = contactdetail.GetListContactDetail(filter)
        dvw.Sort = "Name"
        LstContactDetail.DataContext = dvw
    End Sub

    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        Load()
    End Sub

    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        ' As in the other selections: Enter picks the row only when exactly one matches.
        If LstContactDetail.Items.Count = 1 Then
            LstContactDetail.SelectedIndex = 0
            RaiseEvent ClickItem(GetContactDetailID())
        End If
    End Sub

    Private Sub Rmatagrid_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub
End Class
