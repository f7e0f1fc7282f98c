' Wraps the embedded ContactsDetail control in a dialog window. The caller sets Contacts, and
' DefaulValues for a new record, then calls StatusUpdate or StatusAddNew, which hand those values
' to the control and ask it to show the record. When the control raises HideScreenOk or
' HideScreenCancel, the window writes "OK" or "CANCEL" into Tag, keeps the returned ContactID on
' OK, and hides instead of closing. The caller can therefore read Tag and ContactID afterwards.
' Escape takes the cancel path.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class ScrContactsDetail
    Inherits Window


    Public Shadows Event HideScreenOk()
    Public Shadows Event HideScreenCancel()
    Public DefaulValues As Hashtable = New Hashtable()
    Private _ConnectionString As String
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property
    ''' <summary>
    ''' Sizing has to come after InitializeComponent, because ContactsDetail does not exist before
    ''' that call.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Call setscreen()

    End Sub


    ''' <summary>
    ''' Makes the window 15 wider and 30 taller than the hosted control, so a 600x400 control gives
    ''' a 615x430 window; call it again if the control's size changes.
    ''' </summary>
    Public Sub setscreen()
        Width = ContactsDetail.Width + 15.0
        Height = ContactsDetail.Height + 30.0

    End Sub

    Private _Contacts As Crm.ClsContacts
    Public Property Contacts() As Crm.ClsContacts
        Get
            Return _Contacts
        End Get
        Set(ByVal value As Crm.ClsContacts)
            _Contacts = value
        End Set
    End Property

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    Private status As Mode
    ''' <summary>
    ''' Contacts must be assigned first, because it is passed straight to the control before the
    ''' given contact is loaded for editing.
    ''' </summary>
    Public Sub StatusUpdate(ByVal ContactID As Guid)

        ContactsDetail.Contacts = Contacts
        ContactsDetail.ShowForUpdate(ContactID)
    End Sub
    ''' <summary>
    ''' DefaulValues is handed over before ShowForAddNew so the control has it when it shows the
    ''' blank record.
    ''' </summary>
    Public Sub StatusAddNew()
        Me.status = Mode.Addnew
        ContactsDetail.Contacts = Contacts
        ContactsDetail.DefaulValues = DefaulValues
        ContactsDetail.ShowForAddNew()
    End Sub

    Private _ContactID As Guid = System.Guid.Empty
    Public Property ContactID() As Guid
        Get
            Return _ContactID
        End Get
        Set(ByVal value As Guid)
            _ContactID = value
        End Set
    End Property


    ''' <summary>
    ''' Hide keeps the window object alive so the caller can still read the saved ContactID and the
    ''' "OK" Tag.
    ''' </summary>
    Private Sub ContactsDetail_HideScreenOk(ByVal ContactID As Guid) Handles ContactsDetail.HideScreenOk
        _ContactID = ContactID
        Me.Tag = "OK"
        Me.Hide()
    End Sub
 
    Private Sub ContactsDetail_HideScreenCancel() Handles ContactsDetail.HideScreenCancel
        CancelClick()

    End Sub

    ''' <summary>
    ''' Public so a caller can cancel the dialog from code; ContactID keeps whatever value it had
    ''' before.
    ''' </summary>
    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()


    End Sub
    Private _HideSaveAndNew As Boolean
    ''' <summary>
    ''' Hidden keeps the button's layout space, unlike Collapsed; the stored flag only feeds the
    ''' getter.
    ''' </summary>
    Public Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ContactsDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                ContactsDetail.BtnNew.Visibility = Windows.Visibility.Visible

            End If

            _HideSaveAndNew = value
        End Set
    End Property


    ''' <summary>
    ''' Escape cancels the dialog, the same as the control's own cancel.
    ''' </summary>
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then

            Call CancelClick()

        End If

        If e.Key = Key.Escape Then

        End If
    End Sub
End Class
