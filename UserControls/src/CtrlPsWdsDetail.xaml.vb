' Edits one password record through a WPF detail form, either creating it or updating an existing
' one. A host assigns PsWds and ConnectionString, then calls ShowForAddNew or ShowForUpdate, and
' both load the record into the boxes. OK runs save, which validates, copies the boxes back into
' PsWds, writes through Update or AddNew and SaveAll, then raises HideScreenOk with the record's
' ID. The New button saves and reopens the form empty; status and MultipeAdd carry the mode
' between these calls.
Imports Crm
Imports DataAccess
Imports Interfaces
Imports System.Windows
Imports System.Data.OleDb
Imports APCommonFunctions
Imports Settings
Imports APControls

''' <summary>
''' Interaction logic for CtrlPsWdsDetail.xaml
''' </summary>
Partial Public Class CtrlPsWdsDetail

    ''' <summary>
    ''' Set by ShowForAddNew or ShowForUpdate and read by save to choose AddNew or Update.
    ''' </summary>
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Event HideScreenOk(ByVal PsWdID As Guid)
    Event HideScreenCancel()

    Dim status As Mode
    Public WordObject As String = "Password"

    Private _PsWds As ClsPsWds
    Private _PsWdID As Guid

    Property PsWds() As ClsPsWds
        Get
            Return Me._PsWds
        End Get
        Set(ByVal Value As ClsPsWds)
            Me._PsWds = Value
        End Set
    End Property
    Property PsWdID() As Guid
        Get
            Return Me._PsWdID
        End Get
        Set(ByVal Value As Guid)
            Me._PsWdID = Value
        End Set
    End Property

    ''' <summary>
    ''' Preset values keyed by exact field name, applied by Correction after each Clear so a new
    ''' record starts with them.
    ''' </summary>
    Public DefaulValues As New Hashtable

    Public Sub Correction()
        If DefaulValues.ContainsKey("PsWdID") Then
            ' GUID entries are parsed from their string form, so a value that is not a GUID string
            ' throws here.
            PsWds.PsWdID = New Guid(DefaulValues.Item("PsWdID").ToString)
        End If
        If DefaulValues.ContainsKey("PassWordName") Then
            PsWds.PassWordName = DefaulValues.Item("PassWordName")
        End If
        If DefaulValues.ContainsKey("LogonID") Then
            PsWds.LogonID = DefaulValues.Item("LogonID")
        End If
        If DefaulValues.ContainsKey("Pswd") Then
            PsWds.Pswd = DefaulValues.Item("Pswd")
        End If
        If DefaulValues.ContainsKey("UserID") Then
            PsWds.UserID = New Guid(DefaulValues.Item("UserID").ToString)
        End If
        If DefaulValues.ContainsKey("Hint") Then
            PsWds.Hint = DefaulValues.Item("Hint")
        End If
    End Sub

    Public Sub ShowForAddNew()
        status = Mode.Addnew
        MultipeAdd = False

        ' Clear runs before Correction so the presets override the cleared values before they
        ' reach the screen.
        PsWds.Clear()
        Correction()
        PutInformationOnTheSreen()

        txtTitleForm.Text = "Add new " & WordObject
    End Sub
    Public Sub ShowForUpdate(ByVal PsWdID As Guid)
        status = Mode.Update
        MultipeAdd = False
        _PsWdID = PsWdID
        ' The record is fetched before the title is built, so the title shows its stored name.
        PsWds.Fetch(PsWdID)
        txtTitleForm.Text = "Update " & WordObject & " " & PsWds.PassWordName
        PutInformationOnTheSreen()

    End Sub

    Public Sub PutInformationOnTheSreen()
        TxtPassWordName.Text = PsWds.PassWordName
        TxtPassWordName.Focus()
        TxtLogonID.Text = PsWds.LogonID
        TxtPswd.Password = PsWds.Pswd
        TxtHint.Text = PsWds.Hint
    End Sub

    Public Function save() As Boolean
        If CheckInput() = False Then
            Return False
        End If
        ' The refresh flag is raised once input passes, so it stays set even if Update or AddNew
        ' then fails.
        Refresh.Refresh_PsWds = True
        save = True
        ' On update the record is refetched, so fields not on the form, such as UserID, keep their
        ' stored values and only the four edited fields are overwritten.
        If status = Mode.Update Then
            PsWds.Fetch(Me._PsWdID)
        End If
        PsWds.PassWordName = TxtPassWordName.Text
        PsWds.LogonID = TxtLogonID.Text
        PsWds.Pswd = TxtPswd.Password
        PsWds.Hint = TxtHint.Text

        ' A failure shows the data object's ErrorMessage and returns False, which keeps the form
        ' open because BtnOk_Click raises HideScreenOk only on True.
        Select Case status
            Case Mode.Update
                If PsWds.Update = False Then
                    MsgBox(PsWds.ErrorMessage, , "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                If PsWds.AddNew = False Then
                    MsgBox(PsWds.ErrorMessage, , "Add new Error")
                    Return False
                End If
        End Select
        PsWds.SaveAll()
    End Function

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If (save()) Then
            RaiseEvent HideScreenOk(PsWds.PsWdID)
        End If

    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After at least one save through New, cancelling still reports success with the last
        ' saved ID.
        If MultipeAdd = False Then
            RaiseEvent HideScreenCancel()

        Else
            RaiseEvent HideScreenOk(_LastSavedPsWdID)

        End If


    End Sub

    Public Function CheckInput() As Boolean
        CheckInput = True

        Dim message, newline As String
        newline = ""
        ' The message is always spoken; with sound off it is also shown in a box, each entry
        ' ending in a line break.
        If options.Sound = False Then
            newline = vbNewLine
        End If

        ' Name is the only required field; an empty name gives "Name is a required field. ", moves
        ' focus to that box and returns False.
        If TxtPassWordName.Text = "" Then
            message = message & "Name is a required field. " & newline
            TxtPassWordName.Focus()
            TxtPassWordName.Tag = "1"
            TxtPassWordName.Tag = "2"
            CheckInput = False
        End If

        If message <> "" Then
            If options.Sound = False Then
                clsMessageBox.MessageBoxOK(message, "Input Error", Window.GetWindow(Me))
            End If
            speaker.Speak("" & message)
        End If

    End Function

    Private _MultipeAdd As Boolean
    Private _LastSavedPsWdID As System.Guid
    Private Property MultipeAdd() As Boolean
        Get
            Return Me._MultipeAdd
        End Get
        Set(ByVal Value As Boolean)
            Me._MultipeAdd = Value
        End Set
    End Property

    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If save() = False Then
            Exit Sub
        End If

        ' The ID is kept before ShowForAddNew clears PsWds, and MultipeAdd is set after it because
        ' ShowForAddNew resets it to False.
        _LastSavedPsWdID = PsWds.PsWdID
        ShowForAddNew()
        MultipeAdd = True
    End Sub

    Private _connectionstring As String
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal Value As String)
            ' The value is pushed straight into PsWds, so PsWds must be assigned before this
            ' property is set.
            PsWds.ConnectionStringDatabase = Value
            _connectionstring = Value
        End Set
    End Property


    Private Sub TxtPassWordName_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtPassWordName.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtLogonID_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtLogonID.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtPswd_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtPswd.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtHint_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtHint.GotFocus
        ClossPopups()
    End Sub

    Public Sub ClossPopups()
        Try
        Catch : End Try
    End Sub
End Class
