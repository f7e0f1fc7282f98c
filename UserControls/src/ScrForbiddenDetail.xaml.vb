' Hosts a ForbiddenDetail editor for one record, opened either for an existing record or for a new
' one, and reports how the user left it. A caller sets Forbidden (and DefaulValues for a new
' record) and then calls StatusUpdate or StatusAddNew. An OK from the editor stores the returned
' ID and sets Tag to "OK". A cancel from the editor, or Escape, sets Tag to "CANCEL". The host
' only hides, so the caller can still read Tag and ForBiddenID afterwards.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports APBaseClass
Imports Crm
Public Class ScrForbiddenDetail
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
    Public DefaulValues As New Hashtable
    Private _ConnectionString As String
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property
    Sub New()

        ' Dit aanroep is vereist voor het Windows Formulier-ontwerpprogramma.
        InitializeComponent()
        ' Voeg hier eventuele initialisaties na de InitializeComponent() aanroep toe.
        Me.setscreen()
    End Sub

    Sub setscreen()

        ' The host takes the editor's declared size plus a margin. For example, an editor of 600
        ' by 400 gives a host of 615 by 430.
        Me.Width = Me.ForbiddenDetail.Width + 15
        Me.Height = Me.ForbiddenDetail.Height + 30
    End Sub


    Public Property Forbidden() As Crm.ClsForbidden
        Get
            Return _Forbidden
        End Get
        Set(ByVal value As Crm.ClsForbidden)
            _Forbidden = value

        End Set
    End Property
    Private _Forbidden As ClsForbidden
    Private status As Mode

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    ''' <summary>
    ''' Forbidden must already be set, because it is copied to the editor before the record with
    ''' this ID is shown.
    ''' </summary>
    Sub StatusUpdate(ByVal ForBiddenID As System.Guid)
        ForbiddenDetail.Forbidden = Me.Forbidden
        ForbiddenDetail.ShowForUpdate(ForBiddenID)
    End Sub

    ''' <summary>
    ''' DefaulValues is handed to the editor only in this mode, so the caller must fill it before
    ''' this call.
    ''' </summary>
    Sub StatusAddNew()
        status = Mode.Addnew
        ForbiddenDetail.Forbidden = Me.Forbidden
        ForbiddenDetail.DefaulValues = Me.DefaulValues
        ForbiddenDetail.ShowForAddNew()
    End Sub


    Private _ForBiddenID As Guid = Nothing
    Public Property ForBiddenID() As System.Guid
        Get
            Return _ForBiddenID
        End Get
        Set(ByVal value As System.Guid)
            _ForBiddenID = value
        End Set
    End Property


    Private Sub ForbiddenDetail_HideScreenOk(ByVal ForBiddenID As System.Guid) Handles ForbiddenDetail.HideScreenOk
        ' This is the ID the caller reads through ForBiddenID when Tag is "OK".
        _ForBiddenID = ForBiddenID
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub ForbiddenDetail_HideScreenCancel() Handles ForbiddenDetail.HideScreenCancel
        CancelClick()
    End Sub

    Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub

    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew() As Boolean
        Get
            HideSaveAndNew = _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            ' Hidden, unlike Collapsed, keeps the button's space in the editor's layout.
            If value Then
                ForbiddenDetail.btnNew.Visibility = Windows.Visibility.Hidden
            Else
                ForbiddenDetail.btnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property

    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Escape takes the same path as the editor's cancel event.
        Select Case e.Key
            Case Key.Escape
                Me.CancelClick()
        End Select

        Select Case e.Key
            Case Key.Escape
        End Select

    End Sub

    End Class
