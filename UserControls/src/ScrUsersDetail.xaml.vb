' Wraps an embedded user detail editor in a screen that reports its result through Tag and UserID.
' Before calling StatusUpdate or StatusAddNew, the caller assigns Users and, when adding,
' DefaulValues. Those methods pass the values to the editor and then ask it to show. OK from the
' editor stores the returned user ID and sets Tag to "OK". A cancel from the editor or Escape sets
' Tag to "CANCEL". The screen then hides rather than closes, leaving these results for the caller
' to read.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class ScrUsersDetail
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
        ' The host is 15 wider and 30 taller than the editor; an editor of 500 by 350 yields 515
        ' by 365. This is computed once, at construction.
        Me.Width = UsersDetail.Width + 15
        Me.Height = UsersDetail.Height + 30

    End Sub

    Rem #End Region

    Rem #Region "Properties"
    Private _Users As Crm.ClsUsers
    Public Property Users() As Crm.ClsUsers
        Get
            Return _Users
        End Get
        Set(ByVal Value As Crm.ClsUsers)
            _Users = Value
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
    Public Sub StatusUpdate(ByVal UserID As Guid)
        ' Users must already be set, because the editor is given it only at this point.
        UsersDetail.Users = Users

        UsersDetail.ShowForUpdate(UserID)
    End Sub
    ''' <summary>
    ''' running mode addnew
    ''' </summary>
    Public Sub StatusAddNew()
        Status = Mode.Addnew

        UsersDetail.Users = Users
        ' Passes the same Hashtable object, so default entries prepared by the caller are seen by
        ' the editor when it opens for adding.
        UsersDetail.DefaulValues = DefaulValues
        UsersDetail.ShowForAddNew()

    End Sub
    Rem #End Region
    Private _UserID As Guid = Nothing
    Public Property UserID() As Guid
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Guid)
            _UserID = Value
        End Set
    End Property

    Private Sub UsersDetail_HideScreenOk(ByVal UserID As System.Guid) Handles UsersDetail.HideScreenOk
        ' The user ID reported by the editor becomes readable through the UserID property after
        ' the screen is hidden.
        _UserID = UserID

        ' "OK" in Tag tells the caller the editor finished with a saved user; CancelClick sets
        ' "CANCEL" instead.
        Me.Tag = "OK"

        Me.Hide()
    End Sub

    Private Sub UsersDetail_HideScreenCancel() Handles UsersDetail.HideScreenCancel
        CancelClick()
    End Sub

    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        ' Hide keeps the object and its Tag and UserID available to the caller that opened it.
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
            If Value = True Then
                ' Hidden instead of Collapsed keeps the save-and-new button's space, so the layout
                ' stays the same.
                Me.UsersDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                Me.UsersDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = Value
        End Set
    End Property
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Escape follows the same path as the editor's cancel event.
        If e.Key = Key.Escape Then
            CancelClick()
        End If
    End Sub


    Rem #End Region

    
End Class
