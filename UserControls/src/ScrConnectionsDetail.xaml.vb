Imports System.Windows.Input

''' <summary>
''' Hosts CtrlConnectionsDetail and reports the result to the caller through Tag ("OK" or "CANCEL")
''' and ConnectionID.
''' </summary>
Public Class ScrConnectionsDetail


    Public Event HideScreenOk()
    Public Event HideScreenCancel()


    Public DefaulValues As New Hashtable
   
#Region "Properties"

    Private _ConnectionString As String

    ''' <summary>
    ''' For accessing the SQLserver where the voorraad database resides
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get

        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property

#End Region
#Region "Constructor"
    Public Sub New()

        ' Dit aanroep is vereist voor het ontwerp van de Windows Form Designer.
        InitializeComponent()
        ' Must follow InitializeComponent, because ConnectionsDetail is only created there.
        setscreen()
        ' Voeg code voor initialisatie toe na de aanroep van InitializeComponent().

    End Sub
    Public Sub setscreen()
        ' The window size follows the control's set size. For example, a 400 by 300 control gives
        ' a 415 by 330 window.
        Me.Width = ConnectionsDetail.Width + 15
        Me.Height = ConnectionsDetail.Height + 30
    End Sub

#End Region


    Private _Connections As Crm.ClsConnections
    ''' <summary>
    ''' Used in UpdateStatus and AddNewStatus procedure for changing this presentation screen. 
    ''' With global variable you want to transfer the data from and to the userform
    ''' </summary>
    ''' <remarks>must be set by the MAIN form otherwise updates can NOT be performed!</remarks>
    Public Property Connections() As Crm.ClsConnections
        Get
            Return _Connections
        End Get
        Set(ByVal Value As Crm.ClsConnections)
            _Connections = Value
        End Set
    End Property
    Private Enum Mode As Integer
        Update = 1
        Addnew = 2
    End Enum
    Private status As Mode
    Public Sub StatusUpdate( _
           ByVal ConnectionID As Guid _
           )
        ' Connections is handed on before the control is shown. If the caller never set it,
        ' Nothing is passed.
        ConnectionsDetail.Connections = Connections
        ConnectionsDetail.ShowForUpdate(ConnectionID)
    End Sub
    Public Sub StatusAddNew()
        status = Mode.Addnew
        ConnectionsDetail.Connections = Connections
        ConnectionsDetail.DefaulValues = DefaulValues
        ConnectionsDetail.ShowForAddNew()
    End Sub
    ''' <summary>
    ''' Holds Guid.Empty until an OK comes back. A cancel leaves the previous value in place.
    ''' </summary>
    Private _ConnectionID As New Guid
    ''' <summary>
    ''' Upon succesful update of application, you can access the updated _ConnectionID  
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ConnectionID() As Guid
        Get
            Return _ConnectionID
        End Get
        Set(ByVal Value As Guid)
            _ConnectionID = Value
        End Set
    End Property
    Private Sub ConnectionsDetail_HideScreenOk(ByVal ConnectionID As Guid) Handles ConnectionsDetail.HideScreenOk
        ' The ID is stored before Hide, and Hide keeps the window alive, so the caller can read it
        ' afterwards.
        _ConnectionID = ConnectionID
        Me.Tag = "OK"
        Me.Hide()
    End Sub
    Private Sub ConnectionsDetail_HideScreenCancel() Handles ConnectionsDetail.HideScreenCancel
        Me.CancelClick()
    End Sub
    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub
    Private _HideSaveAndNew As Boolean

    ''' <summary>
    ''' Defines whether the save and new button is visible (true) or hidden (false)
    ''' </summary>
    Public Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            'Hide SaveandNew
            If value = True Then
                ' Hidden, unlike Collapsed, keeps the button's layout space.
                Me.ConnectionsDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                Me.ConnectionsDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If

            ' Until the first set, the getter returns False whatever the button shows.
            _HideSaveAndNew = value
        End Set
    End Property
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown
        ' Escape takes the same path as the control's cancel.
        If e.Key = Key.Escape Then
            Me.CancelClick()
        End If

        If e.Key = Key.Escape Then
        End If
    End Sub
End Class
