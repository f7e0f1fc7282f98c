' Hosts an embedded user-group detail editor and turns its outcome into a result the caller reads
' once the screen is hidden. The caller sets UserGroups (and DefaulValues for adding), then calls
' StatusUpdate or StatusAddNew, which hand those values to the editor before asking it to show.
' Because they are handed over only at that moment, the properties must be set first. When the
' editor reports OK, the returned ID goes into UserGroupID and Tag becomes "OK". A cancel from the
' editor or the Escape key sets Tag to "CANCEL". Either way the screen hides instead of closing,
' so the caller can inspect Tag and UserGroupID afterwards.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class ScrUserGroupsDetail
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
    Public DefaulValues As New Collections.Hashtable
    Private _ConnectionString As String
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = Value
        End Set
    End Property

    Rem #Region "Constructors"
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        setscreen()
    End Sub
    Public Sub setscreen()
        ' Sizes the host from the editor's Width and Height plus a fixed margin. For example, an
        ' editor of 400 by 300 gives a host of 415 by 330. This runs once from the constructor, so
        ' later changes to the editor's size are not followed.
        Me.Width = UserGroupsDetail.Width + 15
        Me.Height = UserGroupsDetail.Height + 30

    End Sub

    Rem #End Region

    Rem #Region "Properties"
    Private _UserGroups As Crm.ClsUserGroups
    Public Property UserGroups() As Crm.ClsUserGroups
        Get
            Return _UserGroups
        End Get
        Set(ByVal Value As Crm.ClsUserGroups)
            _UserGroups = Value
        End Set
    End Property
    Rem #End Region

    Rem #Region "Methods"
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Dim Status As Mode
    Rem #Region "Status"
    Rem #Region "Update"
    ''' <summary>
    ''' running mode update
    ''' </summary>
    Public Sub StatusUpdate(ByVal UserGroupID As Guid)
        ' The editor receives the collection only here, so setting UserGroups after this call does
        ' not reach it.
        UserGroupsDetail.UserGroups = UserGroups

        UserGroupsDetail.ShowForUpdate(UserGroupID)
    End Sub
    ''' <summary>
    ''' running mode addnew
    ''' </summary>
    Public Sub StatusAddNew()
        Status = Mode.Addnew

        UserGroupsDetail.UserGroups = UserGroups
        ' The same Hashtable object is passed, so entries added to DefaulValues before
        ' ShowForAddNew are visible to the editor.
        UserGroupsDetail.DefaulValues = DefaulValues
        UserGroupsDetail.ShowForAddNew()

    End Sub
    Rem #End Region
    Private _UserGroupID As Guid = Nothing
    Public Property UserGroupID() As Guid
        Get
            Return _UserGroupID
        End Get
        Set(ByVal Value As Guid)
            _UserGroupID = Value
        End Set
    End Property

    Private Sub UserGroupsDetail_HideScreenOk(ByVal UserGroupID As System.Guid) Handles UserGroupsDetail.HideScreenOk
        ' Keeps the ID reported by the editor so the caller can read it through UserGroupID after
        ' the screen hides.
        _UserGroupID = UserGroupID

        ' Tag carries the outcome to the caller: "OK" here, and "CANCEL" from CancelClick.
        Me.Tag = "OK"

        ' Hiding instead of closing keeps this instance alive, so Tag and UserGroupID remain
        ' readable.
        Me.Hide()
    End Sub

    Private Sub UserGroupsDetail_HideScreenCancel() Handles UserGroupsDetail.HideScreenCancel
        CancelClick()
    End Sub

    Public Sub CancelClick()
        ' Both the editor's cancel event and the Escape key come through here, so each cancel path
        ' leaves the same "CANCEL" marker.
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub
    Rem #End Region

    Rem #Region "Properties"
    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal Value As Boolean)
            ' Hidden keeps the button's layout space, so the editor's remaining controls do not
            ' shift when it disappears.
            If Value = True Then
                Me.UserGroupsDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                Me.UserGroupsDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = Value
        End Set
    End Property
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Only Escape is handled here; other keys are left unhandled by this screen.
        If e.Key = Key.Escape Then
            CancelClick()
        End If
    End Sub


    Rem #End Region

    
End Class
