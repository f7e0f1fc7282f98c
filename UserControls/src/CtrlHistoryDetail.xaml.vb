' Edit form for one history record, opened either to add a new record or to update an existing
' one. The caller assigns History (and then ConnectionString, which forwards to it), may fill
' DefaulValues, and calls ShowForAddNew or ShowForUpdate; both load History and copy its fields
' onto the screen. save copies the controls back and writes through Update or AddNew and then
' SaveAll. OK, New and Cancel end by raising HideScreenOk or HideScreenCancel. After New has saved
' at least once, Cancel reports the last saved ID instead of cancelling.
Imports System.Windows
Imports System.Windows.Controls
Imports ControlLibrary
Imports APClass
Imports Crm
Imports System
Public Class CtrlHistoryDetail

    Public Event HideScreenOk(ByVal HistoryID As System.Guid)
    Public Event HideScreenCancel()

#Region " Declaration "

    ''' <summary>
    ''' The mode chosen by the Show methods decides whether save calls Update or AddNew.
    ''' </summary>
    Private Enum Mode As Integer
        Update = 1
        Addnew = 2
    End Enum

    Private status As Mode

#End Region 'Declarations

    ''' <summary>
    ''' Inserted into the form title, e.g. "Add new " &amp; WordObject.
    ''' </summary>
    Public WordObject As String = ""

    Private _History As clsHistory
    Public Property History() As clsHistory
        Get
            Return _History
        End Get
        Set(ByVal value As clsHistory)
            _History = value
        End Set
    End Property

    Private _HistoryID As Guid
    Public Property HistoryID() As Guid
        Get
            Return _HistoryID
        End Get
        Set(ByVal value As Guid)
            _HistoryID = value
        End Set
    End Property

    ''' <summary>
    ''' Keys must match the names tested in Correction exactly, e.g. "Url" sets History.Url; missing
    ''' keys leave the field as Clear or Fetch left it.
    ''' </summary>
    Public DefaulValues As New Hashtable

    ''' <summary>
    ''' HistoryID and UserID go through ToString and New Guid, so either a Guid or its string form
    ''' is accepted; the other values are assigned as stored.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("HistoryID") Then
            History.HistoryID = New Guid(DefaulValues("HistoryID").ToString)
        End If
        If DefaulValues.ContainsKey("NavigateDate") Then
            History.NavigateDate = DefaulValues("NavigateDate")
        End If
        If DefaulValues.ContainsKey("NavigateDateBack") Then
            History.NavigateDateBack = DefaulValues("NavigateDateBack")
        End If
        If DefaulValues.ContainsKey("Icon") Then
            History.Icon = DefaulValues("Icon")
        End If
        If DefaulValues.ContainsKey("NameUrl") Then
            History.NameUrl = DefaulValues("NameUrl")
        End If
        If DefaulValues.ContainsKey("Name") Then
            History.Name = DefaulValues("Name")
        End If
        If DefaulValues.ContainsKey("Url") Then
            History.Url = DefaulValues("Url")
        End If
        If DefaulValues.ContainsKey("UserID") Then
            History.UserID = New Guid(DefaulValues("UserID").ToString)
        End If
    End Sub

    Public Sub ShowForAddNew()
        status = Mode.Addnew
        ' Clear runs before Correction, so the defaults land on an empty record and are not wiped.
        History.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Public Sub ShowForUpdate(ByVal HistoryID As Guid)
        status = Mode.Update
        _HistoryID = HistoryID
        ' Fetch fills the shared History object, so the title below can read History.Icon.
        History.Fetch(HistoryID)
        txtTitleForm.Text = "Update " & WordObject & " " & History.Icon
        PutInformationOnTheSreen()
    End Sub

    Public Sub PutInformationOnTheSreen()
        ' A NavigateDate equal to New Date, the unset default, is replaced by today before it
        ' reaches the date box.
        If Not History.NavigateDate <> New Date Then
            History.NavigateDate = Date.Today
        End If
        TxtNavigateDate.Value = History.NavigateDate
        TxtNameUrl.Text = History.NameUrl
        TxtNameUrl.Focus()
        TxtUrl.Text = History.Url


        Dim users As New clsUsers
        ' The combo lists users showing Logon, stores UserID, and preselects History.UserID.
        CmbUserID.Init(users.DvwUsers, "Logon", "UserID", History.UserID)

    End Sub

    ''' <summary>
    ''' Returns False when CheckInput fails or when Update or AddNew reports failure; otherwise True
    ''' once the write has gone through.
    ''' </summary>
    Public Function save() As Boolean
        If CheckInput() = False Then
        Else
            Refresh.Refresh_History = True
            save = True
            If status = Mode.Update Then
                ' In update mode the record is re-read first, so fields not shown on screen keep
                ' their stored values while the screen values overwrite the rest.
                History.Fetch(_HistoryID)
            End If

            History.NavigateDate = TxtNavigateDate.Value
            History.NameUrl = TxtNameUrl.Text
            History.Url = TxtUrl.Text
            ' With no user chosen in the combo, UserID keeps the value History already holds.
            If CmbUserID.SelectedValue <> "" Then
                History.UserID = New Guid(CmbUserID.SelectedValue)
            End If
            Select Case status
                Case Mode.Update
                    If Not History.Update Then
                        MsgBox(History.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                        save = False
                        Exit Function
                    End If
                Case Mode.Addnew
                    If Not History.AddNew() Then
                        MsgBox(History.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                        save = False
                        Exit Function
                    End If
            End Select
            History.SaveAll()
        End If

    End Function

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then
            Exit Sub
        End If
        RaiseEvent HideScreenOk(History.HistoryID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' MultipeAdd is set only by BtnNew_Click, so after New has saved a record, Cancel raises
        ' HideScreenOk with that record's ID instead of HideScreenCancel.
        If MultipeAdd = False Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(_LastSavedHistoryID)
        End If
    End Sub

    Public Function CheckInput() As Boolean
        CheckInput = True
        Dim CloseWith As String = ""
        If options.Sound = False Then
            CloseWith = vbCrLf
        End If
        If status = Mode.Addnew Then
        End If
        Dim Message As String

        If Message <> "" Then
            ' The message box is shown only with sound off; the message is spoken in both cases.
            If options.Sound = False Then
                APControls.clsMessageBox.MessageBoxOK(Message, "Input Error", Window.GetWindow(Me))
            End If
            speaker.Speak("" & Message)
        End If
    End Function

    Private _MultipeAdd As Boolean
    Private _LastSavedHistoryID As System.Guid
    Private Property MultipeAdd() As Boolean
        Get
            Return _MultipeAdd
        End Get
        Set(ByVal value As Boolean)
            _MultipeAdd = value
        End Set
    End Property

    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then
            Exit Sub
        End If
        MultipeAdd = True
        ' The ID is kept before ShowForAddNew clears History, since Clear would otherwise lose it.
        _LastSavedHistoryID = History.HistoryID
        ShowForAddNew()
    End Sub
    ''' <summary>
    ''' Every input field's GotFocus handler calls ClossPopups.
    ''' </summary>
    Private Sub TxtNavigateDate_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtNavigateDate.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtNameUrl_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtNameUrl.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtUrl_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtUrl.GotFocus
        ClossPopups()
    End Sub

    Private Sub CmbUserID_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmbUserID.GotFocus
        ClossPopups()
    End Sub

    Public Sub ClossPopups()
        Try
        Catch ex As Exception
        End Try
    End Sub

    Private _connectionstring As String
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            ' The value is written straight into History, so History must be assigned before this
            ' property is set.
            History.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property

End Class
