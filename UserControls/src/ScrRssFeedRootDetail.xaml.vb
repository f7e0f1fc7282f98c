' Presents an embedded RssFeedRootDetail editor as a screen for updating an existing feed root or
' adding a new one. The caller sets RssFeedRoot, and DefaulValues for add-new, before calling
' StatusUpdate or StatusAddNew, which forward them to the editor and show it. When the editor
' raises OK or cancel, the screen hides itself and records "OK" or "CANCEL" in Tag. On OK the
' returned ID is copied to RssFeedRootID.
Imports Interfaces
Imports System.Data.SqlClient
Imports System.Windows

Public Class ScrRssFeedRootDetail
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Public Property ConnectionString As String

#Region "Constructor"
    Public DefaulValues As Hashtable

    Public Sub New()
        DefaulValues = New Hashtable

        InitializeComponent()

        setscreen()
    End Sub
    Public Sub setscreen()
        ' Sizes the screen to the editor plus a fixed margin, so an editor of 500 by 300 gives a
        ' screen of 515 by 330.
        Me.Width = RssFeedRootDetail.Width + 15
        Me.Height = RssFeedRootDetail.Height + 30
    End Sub

#End Region

    ''' <summary>
    ''' Set to Addnew by StatusAddNew, while StatusUpdate does not touch it.
    ''' </summary>
    Private status As Mode

    Public Property RssFeedRoot As Crm.ClsRssFeedRoot

    Public Sub StatusUpdate(ByVal RssFeedRootID As Long)
        ' Handed over before ShowForUpdate so that the editor has the object when it shows.
        RssFeedRootDetail.RssFeedRoot = Me.RssFeedRoot
        RssFeedRootDetail.ShowForUpdate(RssFeedRootID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew
        RssFeedRootDetail.RssFeedRoot = Me.RssFeedRoot
        RssFeedRootDetail.DefaulValues = Me.DefaulValues
        RssFeedRootDetail.ShowForAddNew()
    End Sub

    Public Property RssFeedRootID As Integer

    ''' <summary>
    ''' After the screen hides, callers check Tag for "OK" before using RssFeedRootID.
    ''' </summary>
    Private Sub RssFeedRootDetail_HideScreenOk(ByVal RssFeedRootID As Long) Handles RssFeedRootDetail.HideScreenOk
        Me.RssFeedRootID = RssFeedRootID
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub RssFeedRootDetail_HideScreenCancel() Handles RssFeedRootDetail.HideScreenCancel
        CancelClick()
    End Sub

    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub

    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(value As Boolean)
            If value Then
                ' Hidden leaves the button's space in the layout, so the footer does not shift.
                RssFeedRootDetail.BtnNew.Visibility = Visibility.Hidden
            Else
                RssFeedRootDetail.BtnNew.Visibility = Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property

    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Escape behaves exactly like the editor's cancel.
        If e.Key = Windows.Input.Key.Escape Then CancelClick()
        If e.Key = Windows.Input.Key.Escape Then
        End If
    End Sub
End Class
