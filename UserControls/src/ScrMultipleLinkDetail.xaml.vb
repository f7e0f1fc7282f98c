' Hosts the MultipleLinkDetail control as a screen for one Crm.ClsMultipleLink record, for editing
' an existing link or adding a new one. The caller assigns MultipleLink, and DefaulValues for a
' new record, then calls StatusUpdate or StatusAddNew, which hand them to the inner control before
' it shows. When the inner control raises HideScreenOk, its ID lands in MutipleLinkID and Tag
' becomes "OK"; the cancel paths set Tag to "CANCEL". Either way the screen hides, and Tag records
' the outcome.
Imports System.Windows.Input

Public Class ScrMultipleLinkDetail

    Private Enum Mode As Integer
        Update = 1
        Addnew = 2
    End Enum

    Public Event HideScreenOk()
    Public Event HideScreenCancel()

    Public DefaulValues As New Hashtable

    Public Property ConnectionString As String

    Private _MultipleLink As Crm.ClsMultipleLink
    Private status As Mode

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        setscreen()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub setscreen()

        ' The window is sized from the inner control's designed size plus margins, e.g. 600 by 400
        ' becomes 615 by 430.
        Me.Width = (MultipleLinkDetail.Width + 15)
        Me.Height = (MultipleLinkDetail.Height + 30)

    End Sub

    Public Property MultipleLink As Crm.ClsMultipleLink
        Get
            Return _MultipleLink
        End Get
        Set(ByVal value As Crm.ClsMultipleLink)
            _MultipleLink = value
        End Set
    End Property

    Public Sub StatusUpdate(MutipleLinkID As Guid)
        ' MultipleLink must be assigned before this call, since it is handed to the inner control
        ' just before ShowForUpdate runs.
        MultipleLinkDetail.MultipleLink = MultipleLink
        MultipleLinkDetail.ShowForUpdate(MutipleLinkID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew
        MultipleLinkDetail.MultipleLink = MultipleLink
        ' DefaulValues is passed only on the add-new path; StatusUpdate does not pass it.
        MultipleLinkDetail.DefaulValues = DefaulValues
        MultipleLinkDetail.ShowForAddNew()
    End Sub

    Private _MutipleLinkID As Guid = Nothing
    Public Property MutipleLinkID As Guid
        Get
            Return _MutipleLinkID
        End Get
        Set(ByVal value As Guid)
            _MutipleLinkID = value
        End Set
    End Property

    Private Sub MultipleLinkDetail_HideScreenOk(MutipleLinkID As System.Guid) Handles MultipleLinkDetail.HideScreenOk
        ' Writes the backing field directly with the ID reported by the inner control.
        _MutipleLinkID = MutipleLinkID
        Me.Tag = "OK"
        Me.Hide()

    End Sub

    Private Sub MultipleLinkDetail_HideScreenCancel() Handles MultipleLinkDetail.HideScreenCancel
        CancelClick()
    End Sub

    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        Hide()
    End Sub

    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            ' Hidden rather than Collapsed, so the button keeps its space in the layout.
            If value = True Then
                MultipleLinkDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                MultipleLinkDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If


            _HideSaveAndNew = value
        End Set
    End Property

    Private Sub msgboxxaml_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then CancelClick()
    End Sub

End Class
