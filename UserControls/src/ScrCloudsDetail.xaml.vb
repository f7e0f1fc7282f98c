' Hosts the CloudsDetail editor as a dialog that is hidden, not closed, when editing ends. Clouds
' must be assigned before StatusUpdate or StatusAddNew, since both pass it to the editor. An OK
' from the editor stores the returned cloud ID in CloudID and sets Tag to "OK". A cancel from the
' editor, or Escape, sets Tag to "CANCEL". The caller inspects Tag and CloudID after the window
' hides.
Imports System.Windows
Imports System.Windows.Input

Public Class ScrCloudsDetail
    Public Event HideScreenOk()
    Public Event HideScreenCancel()

#Region "Properties"

    Public DefaulValues As New System.Collections.Hashtable

    Public Property ConnectionString() As String
    Public Property Clouds() As Crm.ClsClouds

    Private status As Mode
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    ''' <summary>
    ''' Hands the shared Clouds object to the editor, then loads the record with the given ID.
    ''' </summary>
    Public Sub StatusUpdate(ByVal CloudID As System.Guid)
        Me.CloudsDetail.Clouds = Me.Clouds
        Me.CloudsDetail.ShowForUpdate(CloudID)
    End Sub

    ''' <summary>
    ''' Only the add-new path gives the editor DefaulValues along with Clouds.
    ''' </summary>
    Public Sub StatusAddNew()
        status = Mode.Addnew
        Me.CloudsDetail.Clouds = Me.Clouds
        Me.CloudsDetail.DefaulValues = Me.DefaulValues
        Me.CloudsDetail.ShowForAddNew()
    End Sub

    Private _CloudID As New System.Guid
    Public Property CloudID() As System.Guid
        Get
            Return _CloudID
        End Get
        Set(ByVal value As System.Guid)
            _CloudID = value
        End Set
    End Property

    ''' <summary>
    ''' Saves the editor's reported ID so CloudID returns it after the hide. Tag "OK" marks a
    ''' confirmed edit.
    ''' </summary>
    Private Sub CloudsDetail_HideScreenOk(ByVal CloudID As System.Guid) Handles CloudsDetail.HideScreenOk
        _CloudID = CloudID
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub CloudsDetail_HideScreenCancel() Handles CloudsDetail.HideScreenCancel
        CancelClick()
    End Sub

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
            ' Hidden keeps the button's space in the layout, unlike Collapsed.
            If value = True Then CloudsDetail.BtnNew.Visibility = Visibility.Hidden Else CloudsDetail.BtnNew.Visibility = Visibility.Visible
            _HideSaveAndNew = value
        End Set
    End Property


    ''' <summary>
    ''' Escape cancels exactly as the editor's cancel event does.
    ''' </summary>
    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If

        If e.Key = Key.Escape Then
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Window size is the editor's declared size plus 15 in width and 30 in height. For example,
    ''' 500 by 300 becomes 515 by 330.
    ''' </summary>
    Public Sub setscreen()
        Me.Width = CloudsDetail.Width + 15
        Me.Height = CloudsDetail.Height + 30
    End Sub

    Public Sub New()

        InitializeComponent()

        ' Called after InitializeComponent, because the CloudsDetail element only exists once the
        ' XAML is loaded.
        setscreen()

    End Sub
End Class
