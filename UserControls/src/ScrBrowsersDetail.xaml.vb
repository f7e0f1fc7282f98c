' Wraps the CloudsDetail editor in a dialog that the caller hides and reads back rather than
' closes. Clouds must be set first, because StatusUpdate and StatusAddNew both hand it to the
' editor before it loads. The editor's OK event records the reported cloud ID and sets Tag to
' "OK". Its cancel event, or Escape, sets Tag to "CANCEL". Both outcomes hide the window, so the
' caller can read Tag and BrowserID afterwards.
Imports System.Windows
Imports System.Windows.Input

Public Class ScrBrowsersDetail
    Public Event HideScreenOk()
    Public Event HideScreenCancel()

#Region "Properties"

    Public DefaulValues As New System.Collections.Hashtable

    Public Property ConnectionString() As String
    Public Property Browsers() As Crm.ClsBrowsers

    Private status As Mode
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    ''' <summary>
    ''' Shares the Browsers object with the editor, then asks it to load the record with this ID.
    ''' </summary>
    Public Sub StatusUpdate(ByVal BrowserID As System.Guid)
        Me.BrowsersDetail.Browsers = Me.Browsers
        Me.BrowsersDetail.ShowForUpdate(BrowserID)
    End Sub

    ''' <summary>
    ''' Unlike StatusUpdate, this path also passes DefaulValues to the editor before it opens a
    ''' blank record.
    ''' </summary>
    Public Sub StatusAddNew()
        status = Mode.Addnew
        Me.BrowsersDetail.Browsers = Me.Browsers
        Me.BrowsersDetail.DefaulValues = Me.DefaulValues
        Me.BrowsersDetail.ShowForAddNew()
    End Sub

    Private _BrowserID As New System.Guid
    Public Property BrowserID() As System.Guid
        Get
            Return _BrowserID
        End Get
        Set(ByVal value As System.Guid)
            _BrowserID = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps the ID the editor reports, so BrowserID returns it once the window is hidden. Tag "OK"
    ''' tells the caller this was not a cancel.
    ''' </summary>
    Private Sub BrowsersDetail_HideScreenOk(ByVal BrowserID As System.Guid) Handles BrowsersDetail.HideScreenOk
        _BrowserID = BrowserID
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub BrowsersDetail_HideScreenCancel() Handles BrowsersDetail.HideScreenCancel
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
            ' Hidden rather than Collapsed, so the button's layout space stays reserved.
            If value = True Then BrowsersDetail.BtnNew.Visibility = Visibility.Hidden Else BrowsersDetail.BtnNew.Visibility = Visibility.Visible
            _HideSaveAndNew = value
        End Set
    End Property


    ''' <summary>
    ''' Escape takes the same cancel path as the editor's cancel event.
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
    ''' Adds fixed margins to the editor's declared size. For example, an editor of 600 by 400 gives
    ''' a window of 615 by 430.
    ''' </summary>
    Public Sub setscreen()
        Me.Width = BrowsersDetail.Width + 15
        Me.Height = BrowsersDetail.Height + 30
    End Sub

    Public Sub New()

        InitializeComponent()

        ' Must follow InitializeComponent, because it reads the BrowsersDetail element that the
        ' XAML creates.
        setscreen()

    End Sub
End Class
