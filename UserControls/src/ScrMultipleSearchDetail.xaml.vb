' Hosts the MultipleSearchDetail control as a popup and reports back how it closed. The caller
' sets MultipleSearch, and also DefaulValues when adding. It then calls StatusUpdate with an id,
' or StatusAddNew, and each hands its state to the inner control and opens it in that mode. When
' the inner control confirms, its Guid is kept in MultipeSearchID and Tag becomes "OK". A cancel
' from the inner control or the Escape key sets Tag to "CANCEL". Either way the host hides itself,
' so the caller reads Tag and the id afterwards.
Imports Crm
Imports System.Windows.Input

Partial Public Class ScrMultipleSearchDetail
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
    ''' <summary>
    ''' Only StatusAddNew hands this Hashtable on, and it passes the same object, so entries added
    ''' later are visible to the inner control too.
    ''' </summary>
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
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' setscreen must follow InitializeComponent, because MultipleSearchDetail only exists
        ' after the XAML is loaded.
        setscreen()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen.

    End Sub
    Public Sub setscreen()
        ' Sizing uses the inner control's designed Width and Height plus a margin, so an inner
        ' size of 600 by 400 gives 615 by 430.
        Me.Width = MultipleSearchDetail.Width + 15
        Me.Height = MultipleSearchDetail.Height + 30

    End Sub

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private _MultipleSearch As ClsMultipleSearch
    Public Property MultipleSearch() As ClsMultipleSearch
        Get
            Return _MultipleSearch
        End Get
        Set(ByVal value As ClsMultipleSearch)
            _MultipleSearch = value
        End Set
    End Property
    Private status As Mode
    Public Sub StatusUpdate(ByVal MultipeSearchID As Guid)

        ' Whatever MultipleSearch holds at call time is handed over, so it must be set before
        ' either StatusUpdate or StatusAddNew.
        MultipleSearchDetail.MultipleSearch = MultipleSearch
        MultipleSearchDetail.ShowForUpdate(MultipeSearchID)

    End Sub
    Public Sub StatusAddNew()
        status = Mode.Addnew
        MultipleSearchDetail.MultipleSearch = MultipleSearch
        MultipleSearchDetail.DefaulValues = DefaulValues
        MultipleSearchDetail.ShowForAddNew()

    End Sub
    Private _MultipeSearchID As New Guid

    Public Property MultipeSearchID() As Guid
        Get
            Return _MultipeSearchID
        End Get
        Set(ByVal value As Guid)
            _MultipeSearchID = value
        End Set
    End Property
 
    Private Sub MultipleSearchDetail_HideScreenOk(ByVal MultipeSearchID As System.Guid) Handles MultipleSearchDetail.HideScreenOk

        ' The Guid reported by the inner control is stored before hiding, so the caller can read
        ' MultipeSearchID once Tag is "OK".
        _MultipeSearchID = MultipeSearchID
        Me.Tag = "OK"
        Me.Hide()

    End Sub

    Private Sub MultipleSearchDetail_HideScreenCancel() Handles MultipleSearchDetail.HideScreenCancel

        CancelClick()

    End Sub
    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()

    End Sub
    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            ' Hidden, unlike Collapsed, keeps the button's layout space, so the size fixed in
            ' setscreen still fits.
            If value Then
                MultipleSearchDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                MultipleSearchDetail.BtnNew.Visibility = Windows.Visibility.Visible

            End If
            _HideSaveAndNew = value
        End Set
    End Property


    ''' <summary>
    ''' Escape takes the same path as a cancel raised by the inner control.
    ''' </summary>
    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If
    End Sub
End Class
