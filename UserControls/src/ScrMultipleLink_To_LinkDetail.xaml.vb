' Hosts the MultipleLink_To_LinkDetail control as a screen for one Crm.ClsMultipleLink_To_Link
' record, in update or add-new form. The caller assigns MultipleLink_To_Link, plus DefaulValues
' when adding, then calls StatusUpdate or StatusAddNew; both pass the record to the inner control
' before it is shown. The inner control's HideScreenOk supplies the ID kept in MultipleToLinkID
' and sets Tag to "OK", while its cancel event, CancelClick and Escape set Tag to "CANCEL". Both
' paths hide the screen, and Tag records the outcome.
Imports System.Windows.Input

Public Class ScrMultipleLink_To_LinkDetail

    Private Enum Mode As Integer
        Update = 1
        Addnew = 2
    End Enum

    Public Event HideScreenOk()
    Public Event HideScreenCancel()

    Public DefaulValues As New Hashtable

    Public Property ConnectionString As String

    Private _MultipleLink_To_Link As Crm.ClsMultipleLink_To_Link
    Private status As Mode

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        setscreen()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub setscreen()

        ' Margins of 15 and 30 are added to the inner control's designed size, e.g. 700 by 450
        ' becomes 715 by 480.
        Me.Width = (MultipleLink_To_LinkDetail.Width + 15)
        Me.Height = (MultipleLink_To_LinkDetail.Height + 30)

    End Sub

    Public Property MultipleLink_To_Link As Crm.ClsMultipleLink_To_Link
        Get
            Return _MultipleLink_To_Link
        End Get
        Set(ByVal value As Crm.ClsMultipleLink_To_Link)
            _MultipleLink_To_Link = value
        End Set
    End Property

    Public Sub StatusUpdate(MultipleToLinkID As Guid)
        ' The record must be assigned before this call, since it is handed to the inner control
        ' just before ShowForUpdate runs.
        MultipleLink_To_LinkDetail.MultipleLink_To_Link = MultipleLink_To_Link
        MultipleLink_To_LinkDetail.ShowForUpdate(MultipleToLinkID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew
        MultipleLink_To_LinkDetail.MultipleLink_To_Link = MultipleLink_To_Link
        ' Default values are passed only on the add-new path; StatusUpdate does not pass them.
        MultipleLink_To_LinkDetail.DefaulValues = DefaulValues
        MultipleLink_To_LinkDetail.ShowForAddNew()
    End Sub

    Private _MultipleToLinkID As Guid = Nothing
    Public Property MultipleToLinkID As Guid
        Get
            Return _MultipleToLinkID
        End Get
        Set(ByVal value As Guid)
            _MultipleToLinkID = value
        End Set
    End Property

    Private Sub MultipleLink_To_LinkDetail_HideScreenOk(MultipleToLinkID As System.Guid) Handles MultipleLink_To_LinkDetail.HideScreenOk
        ' Writes the backing field directly with the ID the inner control reports.
        _MultipleToLinkID = MultipleToLinkID
        Me.Tag = "OK"
        Me.Hide()

    End Sub

    Private Sub MultipleLink_To_LinkDetail_HideScreenCancel() Handles MultipleLink_To_LinkDetail.HideScreenCancel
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
            ' Hidden rather than Collapsed, so the button keeps its place in the layout.
            If value = True Then
                MultipleLink_To_LinkDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                MultipleLink_To_LinkDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If


            _HideSaveAndNew = value
        End Set
    End Property

    Private Sub msgboxxaml_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Only Escape is handled here; unlike the selection screens there is no Enter shortcut.
        If e.Key = Key.Escape Then CancelClick()
    End Sub

End Class
