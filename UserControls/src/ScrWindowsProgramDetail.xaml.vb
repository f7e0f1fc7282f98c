' Embeds a Windows program detail editor and exposes its result through Tag and WindowProgramID
' after the screen hides. A caller first sets WindowsProgram (and DefaulValues when adding), then
' calls StatusUpdate with an existing ID or StatusAddNew. Those calls forward the values to the
' editor and have it show. The editor's OK event records the returned ID and sets Tag to "OK". Its
' cancel event, like Escape, goes through CancelClick and sets Tag to "CANCEL". Hiding rather than
' closing leaves the instance readable afterwards.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class ScrWindowsProgramDetail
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
        ' The host takes the editor's Width and Height plus 15 and 30; for example, 450 by 320
        ' becomes 465 by 350. It is set once from the constructor.
        Me.Width = WindowsProgramDetail.Width + 15
        Me.Height = WindowsProgramDetail.Height + 30

    End Sub

    Rem #End Region

    Rem #Region "Properties"
    Private _WindowsProgram As Crm.ClsWindowsProgram
    Public Property WindowsProgram() As Crm.ClsWindowsProgram
        Get
            Return _WindowsProgram
        End Get
        Set(ByVal Value As Crm.ClsWindowsProgram)
            _WindowsProgram = Value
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
    Public Sub StatusUpdate(ByVal WindowProgramID As Guid)
        ' The editor is handed WindowsProgram only now, so it must be assigned before this call.
        WindowsProgramDetail.WindowsProgram = WindowsProgram

        WindowsProgramDetail.ShowForUpdate(WindowProgramID)
    End Sub
    ''' <summary>
    ''' running mode addnew
    ''' </summary>
    Public Sub StatusAddNew()
        Status = Mode.Addnew

        WindowsProgramDetail.WindowsProgram = WindowsProgram
        ' The editor shares this Hashtable object, so default entries must be in place before
        ' ShowForAddNew runs.
        WindowsProgramDetail.DefaulValues = DefaulValues
        WindowsProgramDetail.ShowForAddNew()

    End Sub
    Rem #End Region
    Private _WindowProgramID As Guid = Nothing
    Public Property WindowProgramID() As Guid
        Get
            Return _WindowProgramID
        End Get
        Set(ByVal Value As Guid)
            _WindowProgramID = Value
        End Set
    End Property

    Private Sub WindowsProgramDetail_HideScreenOk(ByVal WindowProgramID As System.Guid) Handles WindowsProgramDetail.HideScreenOk
        ' The ID reported on OK is stored so the caller can read WindowProgramID once the screen
        ' is hidden.
        _WindowProgramID = WindowProgramID

        ' Tag is the caller's outcome flag: "OK" here, "CANCEL" from CancelClick.
        Me.Tag = "OK"

        ' Hiding keeps the instance and its results available to the caller.
        Me.Hide()
    End Sub

    Private Sub WindowsProgramDetail_HideScreenCancel() Handles WindowsProgramDetail.HideScreenCancel
        CancelClick()
    End Sub

    Public Sub CancelClick()
        ' The editor's cancel event and the Escape key both arrive here, so they produce the same
        ' outcome.
        Me.Tag = "CANCEL"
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
                ' Hidden keeps the button's space reserved, so surrounding controls in the editor
                ' stay in place.
                Me.WindowsProgramDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                Me.WindowsProgramDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = Value
        End Set
    End Property
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Only Escape is handled by this screen; other keys pass through.
        If e.Key = Key.Escape Then
            CancelClick()
        End If
    End Sub


    Rem #End Region

    
End Class
