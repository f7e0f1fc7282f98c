' Hosts the MultipleSearch_To_SearchDetail control as a popup and reports back how it closed. The
' caller sets MultipleSearch_To_Search, and DefaulValues for a new record. It then calls
' StatusUpdate with an id, or StatusAddNew, and each passes that state to the inner control and
' opens it in that mode. When the inner control confirms, its Guid goes into
' MultipleSearch_To_SearchID and Tag is set to "OK". A cancel from the inner control or the Escape
' key sets Tag to "CANCEL". In both cases the window hides, so the caller checks Tag and the id
' afterwards.
Imports Crm
Imports System.Windows.Input

Partial Public Class ScrMultipleSearch_To_SearchDetail
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
    ''' <summary>
    ''' The same Hashtable instance is given to the inner control, but only by StatusAddNew, so
    ''' defaults apply just when adding.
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
        ' setscreen can only run after InitializeComponent, since the inner control is created by
        ' the XAML load.
        setscreen()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen.

    End Sub
    Public Sub setscreen()
        ' The host is 15 wider and 30 taller than the inner control's designed size, so 700 by 500
        ' becomes 715 by 530.
        Me.Width = MultipleSearch_To_SearchDetail.Width + 15
        Me.Height = MultipleSearch_To_SearchDetail.Height + 30

    End Sub

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private _MultipleSearch_To_Search As ClsMultipleSearch_To_Search
    Public Property MultipleSearch_To_Search() As ClsMultipleSearch_To_Search
        Get
            Return _MultipleSearch_To_Search
        End Get
        Set(ByVal value As ClsMultipleSearch_To_Search)
            _MultipleSearch_To_Search = value
        End Set
    End Property
    Private status As Mode
    Public Sub StatusUpdate(ByVal MultipleSearch_To_SearchID As Guid)

        ' The record object is copied over at call time, so it must be assigned before
        ' StatusUpdate or StatusAddNew.
        MultipleSearch_To_SearchDetail.MultipleSearch_To_Search = MultipleSearch_To_Search
        MultipleSearch_To_SearchDetail.ShowForUpdate(MultipleSearch_To_SearchID)

    End Sub
    Public Sub StatusAddNew()
        status = Mode.Addnew
        MultipleSearch_To_SearchDetail.MultipleSearch_To_Search = MultipleSearch_To_Search
        MultipleSearch_To_SearchDetail.DefaulValues = DefaulValues
        MultipleSearch_To_SearchDetail.ShowForAddNew()

    End Sub
    Private _MultipleSearch_To_SearchID As New Guid

    Public Property MultipleSearch_To_SearchID() As Guid
        Get
            Return _MultipleSearch_To_SearchID
        End Get
        Set(ByVal value As Guid)
            _MultipleSearch_To_SearchID = value
        End Set
    End Property
 
    Private Sub MultipleSearch_To_SearchDetail_HideScreenOk(ByVal MultipleSearch_To_SearchID As System.Guid) Handles MultipleSearch_To_SearchDetail.HideScreenOk

        ' The id is stored before hiding, so it is ready when the caller sees Tag "OK".
        _MultipleSearch_To_SearchID = MultipleSearch_To_SearchID
        Me.Tag = "OK"
        Me.Hide()

    End Sub

    Private Sub MultipleSearch_To_SearchDetail_HideScreenCancel() Handles MultipleSearch_To_SearchDetail.HideScreenCancel

        CancelClick()

    End Sub
    ''' <summary>
    ''' Tag "CANCEL" distinguishes this exit from the OK path, which sets "OK" and an id.
    ''' </summary>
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
            ' Hidden keeps the button's space in the layout, so the window size computed in
            ' setscreen stays correct.
            If value Then
                MultipleSearch_To_SearchDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                MultipleSearch_To_SearchDetail.BtnNew.Visibility = Windows.Visibility.Visible

            End If
            _HideSaveAndNew = value
        End Set
    End Property


    ''' <summary>
    ''' Escape gives the same result as a cancel from the inner control.
    ''' </summary>
    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If
    End Sub
End Class
