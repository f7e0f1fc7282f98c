' A WPF master-detail control that pairs a contacts grid with a contact-detail grid. The
' constructor binds both grids with fresh Crm data objects and then selects the first contact.
' Each selection change in the contacts grid refilters the detail grid to that contact's rows and
' sets ContactID as the default key for detail rows added there.
Imports System.Windows
Imports System.Windows.Controls
Partial Public Class MasterDetail_Contacts
    Inherits UserControl
    Private _IdealHeight As Integer
    Private _IdealWidht As Integer

    Public Sub New()
        InitializeComponent()
        BindData()
    End Sub

    Public Sub BindData()
        Dim Contacts As New Crm.ClsContacts
        DataGridContacts.Contacts = Contacts
        DataGridContacts.BindData()
        Dim ContactDetail As New Crm.ClsContactDetail
        DataGridContactDetail.ContactDetail = ContactDetail
        DataGridContactDetail.BindData()

        ' Comes after the detail grid is bound, since the SelectionChanged handler filters that
        ' grid.
        DataGridContacts.SelectFirstRow()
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
    Private Sub DataGridContacts_SelectionChanged(ByVal ContactID As Guid) Handles DataGridContacts.SelectionChanged
        ' The Guid text is quoted in the filter, giving ContactID = 'xxxxxxxx-…'.
        Me.DataGridContactDetail.BindDataFilter("ContactID = '" + Trim(ContactID.ToString) + "'")
        Me.DataGridContactDetail.DefaulValues("ContactID") = ContactID 'Define value to the field FK of the Table.
    End Sub

    Private Sub MasterDetail_Contacts_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        Try

        Catch
        End Try
    End Sub
End Class
