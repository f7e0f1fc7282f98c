' Presents the inner HistoryDetail control as a dialog for editing or creating one history record.
' The caller assigns History and may fill DefaulValues or set HideSaveAndNew before calling
' StatusUpdate or StatusAddNew. An OK from the inner control stores the record's ID in HistoryID
' and sets Tag to "OK". Cancel or Escape sets Tag to "CANCEL". Because the window is hidden rather
' than closed, Tag and HistoryID remain readable afterwards.
Imports System.Windows
Imports System.Windows.Input
Public Class ScrHistoryDetail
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
        InitializeComponent()
        setscreen()
    End Sub
    Public Sub setscreen()
        ' The dialog is sized from the inner control's declared size plus 15 wide and 30 tall. For
        ' example, a 600x300 control gives a 615x330 window.
        Me.Width = Me.HistoryDetail.Width + 15
        Me.Height = Me.HistoryDetail.Height + 30
    End Sub
    Public Property History() As Crm.ClsHistory
    Private Enum Mode
        Update = 1
        Addnew = 2

    End Enum
    Dim status As Mode
    Public Sub StatusUpdate(ByVal HistoryID As Guid)
        ' History has to be set first, since it is passed to the inner control just before the
        ' record loads.
        Me.HistoryDetail.History = History
        Me.HistoryDetail.ShowForUpdate(HistoryID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew
        Me.HistoryDetail.History = History
        ' The inner control gets this same Hashtable, so defaults must be added before
        ' StatusAddNew.
        Me.HistoryDetail.DefaulValues = DefaulValues
        Me.HistoryDetail.ShowForAddNew()
    End Sub
    Public Property HistoryID As Guid
    Private Sub HistoryDetail_HideScreenOk(ByVal HistoryID As Guid) Handles HistoryDetail.HideScreenOk
        ' This assigns the backing field directly, because the HistoryID parameter hides the
        ' property of that name.
        _HistoryID = HistoryID
        Me.Tag = "OK"
        Me.Hide()
    End Sub
    Private Sub HistoryDetail_HideScreenCancel() Handles HistoryDetail.HideScreenCancel
        CancelClick()
    End Sub
    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub
    Public Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            ' The button is set to Hidden rather than Collapsed, so its layout space stays
            ' reserved.
            If value Then
                Me.HistoryDetail.BtnNew.Visibility = Visibility.Hidden
            Else
                Me.HistoryDetail.BtnNew.Visibility = Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property
    Private _HideSaveAndNew As Boolean
    
    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If
        If e.Key = Key.Escape Then
        End If
    End Sub
End Class
