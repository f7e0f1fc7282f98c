' Shows the inner MapDetail control in a dialog for updating or adding one map. The caller
' provides Map, optionally DefaulValues and HideSaveAndNew, and then calls StatusUpdate or
' StatusAddNew. When the inner control confirms, the map's ID is kept in MapID and Tag is set to
' "OK". Cancel or Escape sets Tag to "CANCEL". The window is only hidden, so the caller can still
' read Tag and MapID.
Imports System.Windows
Imports System.Windows.Input
Public Class ScrMapDetail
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
        ' The window size is the inner control's declared size plus 15 wide and 30 tall. For
        ' example, 400x250 becomes 415x280.
        Me.Width = Me.MapDetail.Width + 15
        Me.Height = Me.MapDetail.Height + 30
    End Sub
    Public Property Map() As Crm.ClsMap
    Private Enum Mode
        Update = 1
        Addnew = 2

    End Enum
    Dim status As Mode
    Public Sub StatusUpdate(ByVal MapID As Guid)
        ' Map is passed to the inner control here, so it must be set before the record is loaded.
        Me.MapDetail.Map = Map
        Me.MapDetail.ShowForUpdate(MapID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew
        Me.MapDetail.Map = Map
        ' This shares the DefaulValues Hashtable itself, so its entries must be in place before
        ' ShowForAddNew runs.
        Me.MapDetail.DefaulValues = DefaulValues
        Me.MapDetail.ShowForAddNew()
    End Sub
    Public Property MapID As Guid
    Private Sub MapDetail_HideScreenOk(ByVal MapID As Guid) Handles MapDetail.HideScreenOk
        ' This sets the backing field because the MapID parameter shadows the property.
        _MapID = MapID
        Me.Tag = "OK"
        Me.Hide()
    End Sub
    Private Sub MapDetail_HideScreenCancel() Handles MapDetail.HideScreenCancel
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
            ' Hidden rather than Collapsed keeps the button's space in the layout.
            If value Then
                Me.MapDetail.BtnNew.Visibility = Visibility.Hidden
            Else
                Me.MapDetail.BtnNew.Visibility = Visibility.Visible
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
