' Shows a ForbiddenWordsDetail editor for one forbidden-word record, either to change an existing
' one or to add a new one, and reports the outcome. The caller first sets ForbiddenWords, and for
' a new record fills DefaulValues. It then calls StatusUpdate or StatusAddNew, and each of these
' passes those values on before the editor shows. When the editor confirms, the returned ID is
' kept and Tag becomes "OK". A cancel from the editor, or Escape, makes Tag "CANCEL". The window
' is hidden rather than closed, so both results stay readable.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports APBaseClass
Imports Crm
Public Class ScrForbiddenWordsDetail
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

        ' Dit aanroep is vereist voor het Windows Formulier-ontwerpprogramma.
        InitializeComponent()
        ' Voeg hier eventuele initialisaties na de InitializeComponent() aanroep toe.
        Me.setscreen()
    End Sub

    Sub setscreen()

        ' The window is the editor's declared size plus 15 in width and 30 in height. For example,
        ' 500 by 300 becomes 515 by 330.
        Me.Width = Me.ForbiddenWordsDetail.Width + 15
        Me.Height = Me.ForbiddenWordsDetail.Height + 30
    End Sub


    Public Property ForbiddenWords() As Crm.ClsForbiddenWords
        Get
            Return _ForbiddenWords
        End Get
        Set(ByVal value As Crm.ClsForbiddenWords)
            _ForbiddenWords = value

        End Set
    End Property
    Private _ForbiddenWords As ClsForbiddenWords
    Private status As Mode

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    ''' <summary>
    ''' Assign ForbiddenWords before calling this, since it is passed to the editor before the
    ''' record with this ID is shown.
    ''' </summary>
    Sub StatusUpdate(ByVal ForbiddenWordID As System.Guid)
        ForbiddenWordsDetail.ForbiddenWords = Me.ForbiddenWords
        ForbiddenWordsDetail.ShowForUpdate(ForbiddenWordID)
    End Sub

    ''' <summary>
    ''' Only this mode passes DefaulValues to the editor, so entries must be added before the call.
    ''' </summary>
    Sub StatusAddNew()
        status = Mode.Addnew
        ForbiddenWordsDetail.ForbiddenWords = Me.ForbiddenWords
        ForbiddenWordsDetail.DefaulValues = Me.DefaulValues
        ForbiddenWordsDetail.ShowForAddNew()
    End Sub


    Private _ForbiddenWordID As Guid = Nothing
    Public Property ForbiddenWordID() As System.Guid
        Get
            Return _ForbiddenWordID
        End Get
        Set(ByVal value As System.Guid)
            _ForbiddenWordID = value
        End Set
    End Property


    Private Sub ForbiddenWordsDetail_HideScreenOk(ByVal ForbiddenWordID As System.Guid) Handles ForbiddenWordsDetail.HideScreenOk
        ' This ID is what ForbiddenWordID returns to the caller after an "OK" outcome.
        _ForbiddenWordID = ForbiddenWordID
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub ForbiddenWordsDetail_HideScreenCancel() Handles ForbiddenWordsDetail.HideScreenCancel
        CancelClick()
    End Sub

    Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub

    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew() As Boolean
        Get
            HideSaveAndNew = _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            ' The editor's button changes at once. Hidden keeps its layout space, whereas
            ' Collapsed would not.
            If value Then
                ForbiddenWordsDetail.btnNew.Visibility = Windows.Visibility.Hidden
            Else
                ForbiddenWordsDetail.btnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property

    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Escape ends the dialog the same way as the editor's cancel event, setting Tag to
        ' "CANCEL".
        Select Case e.Key
            Case Key.Escape
                Me.CancelClick()
        End Select

        Select Case e.Key
            Case Key.Escape
        End Select

    End Sub

    End Class
