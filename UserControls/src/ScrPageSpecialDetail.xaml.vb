' Hosts the PageSpecialDetail control as a popup. The caller sets PageSpecial, plus DefaulValues
' when adding, then calls StatusUpdate with an id or StatusAddNew to open the inner control in
' that mode. OK from the inner control stores its Guid in PageSpecialID and sets Tag to "OK".
' Cancel sets Tag to "CANCEL". Both then hide the window for the caller to inspect.
Imports Crm

Partial Public Class ScrPageSpecialDetail
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
    Public DefaulValues As New Hashtable
    Private _PageSpecial As ClsPageSpecial
    Public Sub New()


        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Set the dimensions of the PopupWindow to fit the dimensions of the user control.
        Me.Width = PageSpecialDetail.Width + 13
        ' The padding is 13 across and 30 down, so an inner size of 500 by 300 gives 513 by 330.
        Me.Height = PageSpecialDetail.Height + 30

    End Sub
    Public Property PageSpecial() As ClsPageSpecial
        Get
            Return _PageSpecial
        End Get
        Set(ByVal value As ClsPageSpecial)
            _PageSpecial = value
        End Set
    End Property
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private status As Mode
    Public Sub StatusUpdate(ByVal PageSpecialID As Guid)
        ' PageSpecial is read at call time, so it must be assigned first.
        PageSpecialDetail.PageSpecial = PageSpecial
        PageSpecialDetail.ShowForUpdate(PageSpecialID)
    End Sub
    Public Sub StatusAddNew()
        status = Mode.Addnew
        PageSpecialDetail.PageSpecial = PageSpecial
        ' Only adding passes the defaults, and it passes the same Hashtable object.
        PageSpecialDetail.DefaulValues = DefaulValues
        PageSpecialDetail.ShowForAddNew()
    End Sub
    Private _PageSpecialID As New Guid
    Public Property PageSpecialID() As Guid
        Get
            Return _PageSpecialID
        End Get
        Set(ByVal value As Guid)
            _PageSpecialID = value
        End Set
    End Property
    Private Sub PageSpecialDetail_HideScreenOk(ByVal PageSpecialID As System.Guid) Handles PageSpecialDetail.HideScreenOk
        ' The id is saved before hiding, so the caller can read it once Tag is "OK".
        _PageSpecialID = PageSpecialID
        Me.Tag = "OK"
        Me.Hide()
    End Sub
    Private Sub PageSpecialDetail_HideScreenCancel() Handles PageSpecialDetail.HideScreenCancel
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub

    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            ' Hidden keeps the button's layout space, so the size set in the constructor still
            ' fits.
            If value Then
                PageSpecialDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                PageSpecialDetail.BtnNew.Visibility = Windows.Visibility.Visible

            End If
            _HideSaveAndNew = value
        End Set
    End Property
    
End Class
