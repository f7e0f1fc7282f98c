' A WPF user control for adding or editing one Crm.ClsSearch record. The host assigns Search and
' ConnectionString, then calls ShowForAddNew or ShowForUpdate; either call sets the shared status
' field and copies the record onto the screen. The OK and New buttons run save, which validates
' the input, copies the screen back into Search and calls Update or AddNew depending on status.
' The host is told the outcome through the HideScreenOk or HideScreenCancel event.
Imports System.Windows.Controls.UserControl
Imports System.Speech.Synthesis

Public Class CtrlSearchDetail
  ''' <summary>
  ''' Set by ShowForAddNew or ShowForUpdate and read in save to choose between Search.Update and
  ''' Search.AddNew.
  ''' </summary>
  Private Enum Mode 'Objectstate
    Update = 1
    AddNew = 2
  End Enum
  ''' <summary>
  ''' Carries the ID of the record just saved. After the New button has been used, Cancel also
  ''' raises it with the last saved ID.
  ''' </summary>
  Public Event HideScreenOk(ByVal SearchID As Guid)
  Public Event HideScreenCancel()
  Dim status As Mode
  ''' <summary>
  ''' Used in the title text, for example "Add new Search" or "Update Search " followed by the name.
  ''' </summary>
  Public WordObject As String = "Search"
  Dim _Search As Crm.ClsSearch
  Public Property Search() As Crm.ClsSearch
    Get
      Return _Search
    End Get
    Set(ByVal value As Crm.ClsSearch)
      _Search = value
    End Set
  End Property
  Private _SearchID As Guid
  Public Property SearchID() As Guid
    Get
      Return _SearchID
    End Get
    Set(ByVal value As Guid)
      _SearchID = value
    End Set
  End Property
  ''' <summary>
  ''' Keys must match the names tested in Correction exactly. The "SearchID" value goes through
  ''' ToString into New Guid, so a value that is not in Guid format throws.
  ''' </summary>
  Public DefaulValues As New Hashtable
  ''' <summary>
  ''' Overwrites only the properties whose key is present, so every other property keeps the value
  ''' Clear left. Checked has no control on screen, so this is the only place it is set here.
  ''' </summary>
  Public Sub Correction()

    If DefaulValues.ContainsKey("SearchID") Then Search.SearchID = New Guid(DefaulValues("SearchID").ToString)
    If DefaulValues.ContainsKey("Name") Then Search.Name = DefaulValues("Name")
    If DefaulValues.ContainsKey("Url") Then Search.Url = DefaulValues("Url")
    If DefaulValues.ContainsKey("Google") Then Search.Google = DefaulValues("Google")
    If DefaulValues.ContainsKey("Description") Then Search.Description = DefaulValues("Description")
    If DefaulValues.ContainsKey("Logon") Then Search.Logon = DefaulValues("Logon")
    If DefaulValues.ContainsKey("PassWord") Then Search.PassWord = DefaulValues("PassWord")
    If DefaulValues.ContainsKey("Hint") Then Search.Hint = DefaulValues("Hint")
    If DefaulValues.ContainsKey("LogonHTMLFiekd") Then Search.LogonHTMLFiekd = DefaulValues("LogonHTMLFiekd")
    If DefaulValues.ContainsKey("PasswordHTMLFiekd") Then Search.PasswordHTMLFiekd = DefaulValues("PasswordHTMLFiekd")
    If DefaulValues.ContainsKey("ShowLogonScreen") Then Search.ShowLogonScreen = DefaulValues("ShowLogonScreen")
    If DefaulValues.ContainsKey("Checked") Then Search.Checked = DefaulValues("Checked")

  End Sub

  Public Sub ShowForAddNew()
    status = Mode.AddNew
    ' Clear runs before Correction so the supplied defaults are not wiped.
    Search.Clear()
    Correction()
    PutInformationOnTheSreen()
    txtTitleForm.Text = "Add new " & WordObject
  End Sub
  Public Sub ShowForUpdate(ByVal SearchID As Guid)
    status = Mode.Update
    ' Kept so that save can fetch the same record again before writing.
    _SearchID = SearchID
    Search.Fetch(SearchID)
    txtTitleForm.Text = "Update " & WordObject & " " & Search.Name
    PutInformationOnTheSreen()
  End Sub
  ''' <summary>
  ''' Neither SearchID nor Checked is shown, so those values reach save only through Search itself.
  ''' </summary>
  Public Sub PutInformationOnTheSreen()
    TxtName.Text = Search.Name
    TxtName.Focus()
    TxtUrl.Text = Search.Url
    ChkGoogle.IsChecked = Search.Google
    TxtDescription.Text = Search.Description
    TxtLogon.Text = Search.Logon
    TxtPassWord.Password = Search.PassWord
    TxtHint.Text = Search.Hint
    TxtLogonHTMLFiekd.Text = Search.LogonHTMLFiekd
    TxtPasswordHTMLFiekd.Text = Search.PasswordHTMLFiekd
    ChkShowLogonScreen.IsChecked = Search.ShowLogonScreen
  End Sub
  ''' <summary>
  ''' When CheckInput fails, Return Nothing yields False for a Boolean. The refresh flag is set as
  ''' soon as the input passes, before Update or AddNew runs.
  ''' </summary>
  Public Function save() As Boolean
    If CheckInput() = False Then Return Nothing
    Refresh.Refresh_Search = True
    save = True
    If status = Mode.Update Then
      ' Fetching again means that any fields not taken from the screen, such as Checked, keep
      ' their stored values instead of whatever Search held before.
      Search.Fetch(_SearchID)
    End If
    Search.Name = TxtName.Text
    Search.Url = TxtUrl.Text
    Search.Google = ChkGoogle.IsChecked
    Search.Description = TxtDescription.Text
    Search.Logon = TxtLogon.Text
    Search.PassWord = TxtPassWord.Password
    Search.Hint = TxtHint.Text
    Search.LogonHTMLFiekd = TxtLogonHTMLFiekd.Text
    Search.PasswordHTMLFiekd = TxtPasswordHTMLFiekd.Text
    Search.ShowLogonScreen = ChkShowLogonScreen.IsChecked

    Select Case status
      Case Mode.Update
        If Search.Update = False Then
          MsgBox(Search.ErrorMessage, , "Update Error")
          save = False
          Exit Function
        End If
      Case Mode.AddNew
        If Search.AddNew = False Then
          MsgBox(Search.ErrorMessage, , "Add new Error")
          save = False
          Exit Function
        End If
    End Select
    ' Reached only after Update or AddNew succeeded, because each failure exits the function
    ' first.
    Search.SaveAll()
  End Function
  Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
    If save() = False Then Exit Sub
    RaiseEvent HideScreenOk(Search.SearchID)
  End Sub
  Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
    ' After New has saved at least one record, Cancel still reports success so the host sees the
    ' records that were already stored.
    If MultipeAdd = False Then
      RaiseEvent HideScreenCancel()
    Else
      RaiseEvent HideScreenOk(_LastSavedSearchID)
    End If
  End Sub

  ''' <summary>
  ''' Url is the only required field. NewLine is set only when sound is off, so a message that is
  ''' spoken has no line breaks. The message box appears only when sound is off, while Speak is
  ''' called in both cases.
  ''' </summary>
  Function CheckInput() As Boolean
    CheckInput = True
    Dim NewLine As String = ""
    If options.Sound = False Then
      NewLine = vbNewLine
    End If
    Dim strError As String
    If TxtUrl.Text = "" Then
      strError = strError & "Url is a required field. " & NewLine
      TxtUrl.Focus()
      TxtUrl.Tag = "1"
      TxtUrl.Tag = "2"
      CheckInput = False
    End If
    If strError <> "" Then
      If options.Sound = False Then
        APControls.clsMessageBox.MessageBoxOK(strError, "Input Error", Window.GetWindow(Me))
      End If
      speaker.Speak("" & strError)
    End If
  End Function

  Private _MultipeAdd As Boolean
  Private _LastSavedSearchID As System.Guid
  Private Property MultipeAdd() As Boolean
    Get
      Return _MultipeAdd
    End Get
    Set(ByVal value As Boolean)
      _MultipeAdd = value
    End Set
  End Property
  ''' <summary>
  ''' Saves, remembers the ID, and resets the form for the next record. status becomes AddNew even
  ''' if the form was opened for update.
  ''' </summary>
  Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
    If save() = False Then Exit Sub
    MultipeAdd = True
    _LastSavedSearchID = Search.SearchID
    ShowForAddNew()
  End Sub
  ''' <summary>
  ''' Every input control's GotFocus handler below calls ClossPopups.
  ''' </summary>
  Private Sub TxtName_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtName.GotFocus
    ClossPopups()
  End Sub

  Private Sub TxtUrl_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtUrl.GotFocus
    ClossPopups()
  End Sub

  Private Sub ChkGoogle_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkGoogle.GotFocus
    ClossPopups()
  End Sub

  Private Sub TxtDescription_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtDescription.GotFocus
    ClossPopups()
  End Sub

  Private Sub TxtLogon_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtLogon.GotFocus
    ClossPopups()
  End Sub

  Private Sub TxtPassWord_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtPassWord.GotFocus
    ClossPopups()
  End Sub

  Private Sub TxtHint_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtHint.GotFocus
    ClossPopups()
  End Sub

  Private Sub TxtLogonHTMLFiekd_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtLogonHTMLFiekd.GotFocus
    ClossPopups()
  End Sub

  Private Sub TxtPasswordHTMLFiekd_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtPasswordHTMLFiekd.GotFocus
    ClossPopups()
  End Sub

  Private Sub ChkShowLogonScreen_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkShowLogonScreen.GotFocus
    ClossPopups()
  End Sub

  Sub ClossPopups()
    Try

    Catch
    End Try
  End Sub
  Private _connectionstring As String
  ''' <summary>
  ''' The setter forwards the value to Search, so Search must be assigned before ConnectionString is
  ''' set.
  ''' </summary>
  Public Property ConnectionString() As String
    Get
      Return _connectionstring
    End Get
    Set(ByVal Value As String)
      Search.ConnectionStringDatabase = Value
      _connectionstring = Value
    End Set
  End Property
End Class
