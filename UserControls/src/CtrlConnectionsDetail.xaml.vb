' A WPF user control that adds or edits one connection record held in a ClsConnections object
' supplied by the host. ShowForAddNew or ShowForUpdate sets the mode, loads the record (cleared
' and filled from DefaulValues, or fetched by ID) and copies it into the fields. The OK and New
' buttons run save, which validates, copies the fields back and calls AddNew or Update, then
' SaveAll. The host learns the outcome through HideScreenOk or HideScreenCancel. Connections must
' be assigned before any Show method or the ConnectionString setter runs.
Imports System.Windows
Imports Microsoft.Win32
Imports System.Windows.Media.Animation
Imports Crm
Imports APControls

Partial Public Class CtrlConnectionsDetail
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Raised after a successful OK save, and also on Cancel once New has stored at least one
    ''' record; it carries the current record's ID.
    ''' </summary>
    Public Event HideScreenOk(ByVal ConnectionID As Guid)
    Public Event HideScreenCancel()

    ''' <summary>
    ''' Set by ShowForAddNew or ShowForUpdate; until then it holds 0, which matches neither Mode
    ''' value, so save's Select Case picks no branch.
    ''' </summary>
    Private status As Mode
    Public WordObject As String = "Connections"

    Private _Connections As ClsConnections
    Private _ConnectionID As Guid
    ''' <summary>
    ''' Only the keys ConnectionID, Name, ConnectionString, AccesDatabase, DefaultValue and
    ''' Encryption are read by Correction; any other key is ignored.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Set once New has saved a record, so that Cancel reports HideScreenOk instead of
    ''' HideScreenCancel.
    ''' </summary>
    Private _MultipeAdd As Boolean
    Private _connectionstring As String

    Public Sub New()
        Me.InitializeComponent()

    End Sub

    Public Property Connections() As ClsConnections
        Get
            Return _Connections
        End Get
        Set(ByVal value As ClsConnections)
            _Connections = value

        End Set
    End Property

    Public Property ConnectionID() As Guid
        Get
            ConnectionID = _ConnectionID
        End Get
        Set(ByVal value As Guid)
            _ConnectionID = value
        End Set
    End Property

    Sub Correction()
        ' The value goes through ToString before parsing, so either a Guid or its string form can
        ' be stored under this key.
        If DefaulValues.ContainsKey("ConnectionID") Then Connections.ConnectionID = New Guid(DefaulValues("ConnectionID").ToString())
        If DefaulValues.ContainsKey("Name") Then Connections.Name = DefaulValues("Name")
        If DefaulValues.ContainsKey("ConnectionString") Then Connections.ConnectionString = DefaulValues("ConnectionString")
        If DefaulValues.ContainsKey("AccesDatabase") Then Connections.AccesDatabase = DefaulValues("AccesDatabase")
        If DefaulValues.ContainsKey("DefaultValue") Then Connections.DefaultValue = DefaulValues("DefaultValue")
        If DefaulValues.ContainsKey("Encryption") Then Connections.Encryption = DefaulValues("Encryption")

    End Sub

    Public Sub ShowForAddNew()
        status = Mode.Addnew
        ' Clear must come before Correction, or it would wipe the defaults just applied.
        Connections.Clear()
        Correction()
        PutInformationOnTheSreen()
        Me.txtTitleForm.Text = "Add new " + WordObject
    End Sub


    Public Sub ShowForUpdate(ByVal ConnectionID As Guid)
        status = Mode.Update
        _ConnectionID = ConnectionID
        ' Fetching before the title is set lets the title show the stored name.
        Connections.Fetch(ConnectionID)
        Me.txtTitleForm.Text = "Update " + WordObject + " " + Connections.Name
        PutInformationOnTheSreen()
    End Sub

    Sub PutInformationOnTheSreen()
        Me.TxtName.Text = Connections.Name
        TxtName.Focus()
        Me.TxtConnectionString.Text = Connections.ConnectionString
        Me.TxtAccesDatabase.Text = Connections.AccesDatabase
        Me.ChkDefaultValue.IsChecked = Connections.DefaultValue
        ' Runs after the connection string is filled, so the stored Encryption value replaces
        ' whatever the TextChanged handler just computed.
        Me.TxtEncryption.Text = Connections.Encryption
    End Sub

    Function save() As Boolean
        ' Exit Function leaves save at its default False, so both button handlers stop without
        ' raising events.
        If CheckInput() = False Then Exit Function
        ' The refresh flag is set as soon as input passes, even if AddNew or Update later fails.
        Refresh.Refresh_Connections = True
        save = True
        If status = Mode.Update Then
            ' Re-fetching means columns not shown on the screen keep their stored values; only the
            ' five edited fields are overwritten.
            Connections.Fetch(_ConnectionID)
        End If
        Connections.Name = Me.TxtName.Text
        Connections.ConnectionString = Me.TxtConnectionString.Text
        Connections.AccesDatabase = Me.TxtAccesDatabase.Text
        Connections.DefaultValue = Me.ChkDefaultValue.IsChecked
        Connections.Encryption = Me.TxtEncryption.Text


        Select Case status
            Case Mode.Update
                If Connections.Update = False Then
                    MsgBox(Connections.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                If Connections.AddNew = False Then
                    MsgBox(Connections.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    Return False
                End If
        End Select

        ' Reached only when AddNew or Update returned True; save then returns the True set
        ' earlier.
        Connections.SaveAll()
    End Function

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If save() = False Then Exit Sub

        RaiseEvent HideScreenOk(Connections.ConnectionID)

    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        If Me.MultipeAdd = False Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(Connections.ConnectionID)
        End If
    End Sub

    Function CheckInput() As Boolean
        CheckInput = True
        Dim line As String = ""

        ' With sound off each message line ends in a line break for the message box; with sound on
        ' the text is only spoken.
        If options.Sound = False Then line = vbNewLine

        If status = Mode.Addnew Then

        End If

        Dim Err As String

        ' Name is the only required field; an empty name gives Err = "Name is a required field. "
        ' followed by the line break chosen above.
        If Me.TxtName.Text = "" Then
            Err += "Name" + " is a required field. " + line
            Me.TxtName.Focus()
            Me.TxtName.Tag = "1"
            Me.TxtName.Tag = "2"
            CheckInput = False
        End If

        ' Err starts as Nothing, which VB compares equal to "", so nothing is shown or spoken when
        ' all input is valid.
        If Err <> "" Then
            If options.Sound = False Then
                Call clsMessageBox.MessageBoxOK(Err, "Input Error", Window.GetWindow(Me))
            End If
            speaker.Speak("" + Err)
        End If
    End Function

    Private Property MultipeAdd() As Boolean
        Get
            Return _MultipeAdd
        End Get
        Set(ByVal value As Boolean)
            _MultipeAdd = value
        End Set

    End Property

    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If save() = False Then Exit Sub
        ' The status stays Addnew after ShowForAddNew, so the next save adds another record with
        ' the defaults reapplied.
        MultipeAdd = True
        ShowForAddNew()

    End Sub

    'Events to close all the popus 
    Private Sub TxtName_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtName.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtConnectionString_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtConnectionString.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtAccesDatabase_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtAccesDatabase.GotFocus
        ClossPopups()
    End Sub


    Private Sub ChkDefaultValue_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkDefaultValue.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtEncryption_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtEncryption.GotFocus
        ClossPopups()
    End Sub


    Sub ClossPopups()

        Try

        Catch
        End Try

    End Sub

    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            ' Writes through to Connections, so setting this before Connections is assigned fails.
            Connections.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property

    Private Sub TxtConnectionString_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TxtConnectionString.TextChanged
        Try
            ' The encryption box mirrors the connection string on every keystroke; any exception
            ' is swallowed and the box keeps its previous text.
            Dim CryptoCore As New CommonLib.CryptoCore
            Me.TxtEncryption.Text = CryptoCore.EncryptString(Me.TxtConnectionString.Text)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Values start at 1, so an unset status field never equals either mode.
    ''' </summary>
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum


End Class
