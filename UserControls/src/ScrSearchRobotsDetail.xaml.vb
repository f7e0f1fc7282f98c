' Wraps a SearchRobotsDetail editor in a window sized to fit it, hands the editor the
' ClsSearchRobots object and opens it for an existing record or as a new one. The editor's OK and
' cancel events are turned into Tag = "OK" or "CANCEL". On OK the returned ID is kept, then the
' window hides. A caller checks Tag and SearchRobotsID after that. Set SearchRobots before calling
' StatusUpdate or StatusAddNew, since each copies it into the editor when called.
Imports DataAccess
Imports Crm
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class ScrSearchRobotsDetail
    Public Event HideScreenOk()
    Public Event HideScreenCancel()

    ''' <summary>
    ''' Used only by StatusAddNew, which gives it to the editor just before the add-new form opens.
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

    Private _SearchRobots As ClsSearchRobots
    Private status As Mode
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    ''' <summary>
    ''' Starts as Guid.Empty, since that is what Nothing means for a Guid, and is replaced only by
    ''' the ID the editor reports on OK.
    ''' </summary>
    Private _SearchRobotsID As Guid = Nothing
    Private _HideSaveAndNew As Boolean

    Public Sub New()
        Me.InitializeComponent()
        setscreen()
    End Sub
    ''' <summary>
    ''' Adds 15 to the editor's width and 30 to its height, e.g. 500 by 350 becomes 515 by 380; it
    ''' is called only from the constructor.
    ''' </summary>
    Sub setscreen()
        Me.Width = SearchRobotsDetail.Width + 15
        Me.Height = SearchRobotsDetail.Height + 30
    End Sub
    Property SearchRobots() As ClsSearchRobots
        Get

            Return _SearchRobots
        End Get
        Set(ByVal value As ClsSearchRobots)
            _SearchRobots = value
        End Set
    End Property

    ''' <summary>
    ''' The editor receives SearchRobots before ShowForUpdate, so it must already be set here.
    ''' </summary>
    Public Sub StatusUpdate(ByVal SearchRobotsID As Guid)
        SearchRobotsDetail.SearchRobots = Me.SearchRobots


        SearchRobotsDetail.ShowForUpdate(SearchRobotsID)
    End Sub

    ''' <summary>
    ''' Besides the mode, this also passes DefaulValues, which StatusUpdate never does.
    ''' </summary>
    Public Sub StatusAddNew()
        status = Mode.Addnew
        SearchRobotsDetail.SearchRobots = Me.SearchRobots
        SearchRobotsDetail.DefaulValues = Me.DefaulValues

        SearchRobotsDetail.ShowForAddNew()

    End Sub

    Property SearchRobotsID() As Guid
        Get
            Return _SearchRobotsID
        End Get
        Set(ByVal value As Guid)
            _SearchRobotsID = value
        End Set
    End Property

    ''' <summary>
    ''' Storing the ID before Hide means the caller sees both SearchRobotsID and Tag = "OK" once the
    ''' window is hidden.
    ''' </summary>
    Private Sub SearchRobotsDetail_HideScreenOk(ByVal SearchRobotsID As Guid) Handles SearchRobotsDetail.HideScreenOk
        _SearchRobotsID = SearchRobotsID
        Me.Tag = "OK"
        Me.Hide()
    End Sub
    Private Sub SearchRobotsDetail_HideScreenCancel() Handles SearchRobotsDetail.HideScreenCancel
        CancelClick()

    End Sub
    ''' <summary>
    ''' Reached from the editor's cancel event and from Escape; only Tag distinguishes this outcome
    ''' from OK.
    ''' </summary>
    Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Switches only BtnNew; Hidden rather than Collapsed leaves its space in place, so the layout
    ''' does not move.
    ''' </summary>
    Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                SearchRobotsDetail.BtnNew.Visibility = Visibility.Hidden
            Else
                SearchRobotsDetail.BtnNew.Visibility = Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property

    ''' <summary>
    ''' Escape cancels just as the editor's own cancel would.
    ''' </summary>
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            CancelClick()
        End If
        If e.Key = System.Windows.Input.Key.Escape Then
        End If
    End Sub


End Class
