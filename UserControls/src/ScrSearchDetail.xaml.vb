' Hosts a SearchDetail editor in a window sized around it, hands the editor the ClsSearch object
' and opens it either for an existing record or for a new one. When the editor reports OK or
' cancel, the window records the outcome in Tag as "OK" or "CANCEL", keeps the returned ID on OK
' and hides itself. A caller reads Tag and SearchID afterwards. Search must be assigned before
' StatusUpdate or StatusAddNew, because both copy it into the editor at call time.
Imports DataAccess
Imports Crm
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class ScrSearchDetail
    Public Event HideScreenOk()
    Public Event HideScreenCancel()

    ''' <summary>
    ''' Read only by StatusAddNew, which passes it to the editor before the add-new form is shown,
    ''' so fill it before that call.
    ''' </summary>
    Public DefaulValues As New Hashtable
    Private _ConnectionString As String

    Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property

    Private _Search As ClsSearch
    Private status As Mode
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    ''' <summary>
    ''' Nothing on a Guid gives Guid.Empty, which stays until the editor reports OK with an ID.
    ''' </summary>
    Private _SearchID As Guid = Nothing
    Private _HideSaveAndNew As Boolean

    Public Sub New()
        Me.InitializeComponent()
        setscreen()
    End Sub
    ''' <summary>
    ''' The window is 15 wider and 30 taller than the editor, e.g. an editor 400 by 300 gives a 415
    ''' by 330 window; this runs once in the constructor, so later editor resizes are not followed.
    ''' </summary>
    Sub setscreen()
        Me.Width = SearchDetail.Width + 15
        Me.Height = SearchDetail.Height + 30
    End Sub
    Property Search() As ClsSearch
        Get

            Return _Search
        End Get
        Set(ByVal value As ClsSearch)
            _Search = value
        End Set
    End Property

    ''' <summary>
    ''' Copies Search into the editor first, so the editor has it when it is shown for the given ID.
    ''' </summary>
    Public Sub StatusUpdate(ByVal SearchID As Guid)
        SearchDetail.Search = Me.Search


        SearchDetail.ShowForUpdate(SearchID)
    End Sub

    ''' <summary>
    ''' Unlike StatusUpdate, this also records the add-new mode and passes DefaulValues to the
    ''' editor.
    ''' </summary>
    Public Sub StatusAddNew()
        status = Mode.Addnew
        SearchDetail.Search = Me.Search
        SearchDetail.DefaulValues = Me.DefaulValues

        SearchDetail.ShowForAddNew()

    End Sub

    Property SearchID() As Guid
        Get
            Return _SearchID
        End Get
        Set(ByVal value As Guid)
            _SearchID = value
        End Set
    End Property

    ''' <summary>
    ''' The ID is stored before Hide, so a caller resuming after the window hides finds SearchID and
    ''' Tag = "OK" already set.
    ''' </summary>
    Private Sub SearchDetail_HideScreenOk(ByVal SearchID As Guid) Handles SearchDetail.HideScreenOk
        _SearchID = SearchID
        Me.Tag = "OK"
        Me.Hide()
    End Sub
    Private Sub SearchDetail_HideScreenCancel() Handles SearchDetail.HideScreenCancel
        CancelClick()

    End Sub
    ''' <summary>
    ''' Shared by the editor's cancel event and the Escape key; Tag is what tells a caller this was
    ''' a cancel rather than OK.
    ''' </summary>
    Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Only BtnNew is affected; Hidden keeps its layout space, so the other editor controls do not
    ''' shift.
    ''' </summary>
    Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                SearchDetail.BtnNew.Visibility = Visibility.Hidden
            Else
                SearchDetail.BtnNew.Visibility = Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property

    ''' <summary>
    ''' Escape ends the window the same way as the editor's own cancel.
    ''' </summary>
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            CancelClick()
        End If
        If e.Key = System.Windows.Input.Key.Escape Then
        End If
    End Sub


End Class
