' Hosts the inner GroupsDetail control as a dialog window for editing or adding one group. The
' caller sets Groups, and optionally DefaulValues and HideSaveAndNew, then calls StatusUpdate or
' StatusAddNew and shows the window. When the inner control reports OK, the saved group's ID goes
' into GroupID and Tag becomes "OK". Cancel or Escape sets Tag to "CANCEL". The window only hides,
' so the caller reads Tag and GroupID afterwards.
Imports System.Windows
Imports System.Windows.Input
Public Class ScrGroupsDetail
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
        ' The window size comes from the inner control's declared size plus fixed margins. For
        ' example, a 500x400 control gives a 515x430 window.
        Me.Width = Me.GroupsDetail.Width + 15
        Me.Height = Me.GroupsDetail.Height + 30
    End Sub
    Public Property Groups() As Crm.ClsGroups
    Private Enum Mode
        Update = 1
        Addnew = 2

    End Enum
    Dim status As Mode
    Public Sub StatusUpdate(ByVal GroupID As Guid)
        ' Groups must be assigned before this call, because the inner control receives it here
        ' before loading the record.
        Me.GroupsDetail.Groups = Groups
        Me.GroupsDetail.ShowForUpdate(GroupID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew
        Me.GroupsDetail.Groups = Groups
        ' The same Hashtable instance is handed over, so entries added to DefaulValues before
        ' StatusAddNew reach the inner control.
        Me.GroupsDetail.DefaulValues = DefaulValues
        Me.GroupsDetail.ShowForAddNew()
    End Sub
    Public Property GroupID As Guid
    Private Sub GroupsDetail_HideScreenOk(ByVal GroupID As Guid) Handles GroupsDetail.HideScreenOk
        ' This writes the auto-property's backing field, because the parameter name hides the
        ' GroupID property inside this handler.
        _GroupID = GroupID
        Me.Tag = "OK"
        Me.Hide()
    End Sub
    Private Sub GroupsDetail_HideScreenCancel() Handles GroupsDetail.HideScreenCancel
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
            ' Hidden keeps the button's layout space, so the other buttons do not shift.
            If value Then
                Me.GroupsDetail.BtnNew.Visibility = Visibility.Hidden
            Else
                Me.GroupsDetail.BtnNew.Visibility = Visibility.Visible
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
