' Wraps an embedded RssFeedItemDetail editor so it can be shown as a screen for editing an
' existing item or adding a new one. The caller sets RssFeedItem, and DefaulValues for add-new,
' and then calls StatusUpdate or StatusAddNew. Those calls pass the values to the editor before it
' is shown. When the editor reports OK or cancel, the screen hides itself and leaves the outcome
' in Tag as "OK" or "CANCEL". On OK it also puts the saved ID in RssFeedItemID.
Imports Interfaces
Imports System.Data.SqlClient
Imports System.Windows

Public Class ScrRssFeedItemDetail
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
        ' Fits the screen to the embedded editor plus a fixed margin, so an editor of 600 by 400
        ' gives a screen of 615 by 430.
        Me.Width = RssFeedItemDetail.Width + 15
        Me.Height = RssFeedItemDetail.Height + 30
    End Sub

#End Region

    ''' <summary>
    ''' Only StatusAddNew sets this, and StatusUpdate leaves it unchanged.
    ''' </summary>
    Private status As Mode

    Public Property RssFeedItem As Crm.ClsRssFeedItem

    Public Sub StatusUpdate(ByVal RssFeedItemID As Long)
        ' The item is passed before ShowForUpdate so that the editor has it when it shows.
        RssFeedItemDetail.RssFeedItem = Me.RssFeedItem
        RssFeedItemDetail.ShowForUpdate(RssFeedItemID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew
        RssFeedItemDetail.RssFeedItem = Me.RssFeedItem
        RssFeedItemDetail.DefaulValues = Me.DefaulValues
        RssFeedItemDetail.ShowForAddNew()
    End Sub

    Public Property RssFeedItemID As Integer

    ''' <summary>
    ''' Callers read RssFeedItemID after the screen hides and check Tag first to tell OK from
    ''' cancel.
    ''' </summary>
    Private Sub RssFeedItemDetail_HideScreenOk(ByVal RssFeedItemID As Long) Handles RssFeedItemDetail.HideScreenOk
        Me.RssFeedItemID = RssFeedItemID
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub RssFeedItemDetail_HideScreenCancel() Handles RssFeedItemDetail.HideScreenCancel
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
                ' Hidden, not Collapsed, keeps the button's layout space, so the other footer
                ' buttons do not move.
                RssFeedItemDetail.BtnNew.Visibility = Visibility.Hidden
            Else
                RssFeedItemDetail.BtnNew.Visibility = Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property

    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Escape ends the screen the same way as the editor's own cancel.
        If e.Key = Windows.Input.Key.Escape Then CancelClick()
        If e.Key = Windows.Input.Key.Escape Then
        End If
    End Sub
End Class
