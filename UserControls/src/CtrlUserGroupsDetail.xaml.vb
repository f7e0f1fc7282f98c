' Edits a single user group held in a Crm.ClsUserGroups object, in either add-new or update mode.
' ShowForAddNew or ShowForUpdate sets the mode, loads the object and fills the fields through
' PutInformationOnTheSreen. save validates the input, copies the fields back, calls AddNew or
' Update, and then SaveAll. The OK, New and Cancel buttons report to the host by raising
' HideScreenOk with a group ID, or HideScreenCancel. UserGroups must be assigned before any of
' these calls, and before ConnectionString is set, because that setter writes through to it.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Resources
Imports APControls
Imports Crm.ClsUserGroups
Imports Interfaces


Partial Public Class CtrlUserGroupsDetail

  'changes for UI

#Region "Status"
  ''' <summary>
  ''' Set by ShowForAddNew or ShowForUpdate; save reads it to choose between AddNew and Update.
  ''' </summary>
  Private Enum Mode
    Update = 1
    Addnew = 2
  End Enum
  ''' <summary>
  ''' The ID is the group the host should treat as chosen: the one just saved on OK, or the last one
  ''' saved when Cancel follows one or more New clicks.
  ''' </summary>
  Public Delegate Sub HideScreenOkEventHandler(UserGroupID As Guid)
  Public Event HideScreenOk As HideScreenOkEventHandler
  Public Delegate Sub HideScreenCancelEventHandler()
  Public Event HideScreenCancel As HideScreenCancelEventHandler

  Private status As Mode

#End Region

#Region "Properties"
  Public WordObject As String = "User Group"
  Private _UserGroups As Crm.ClsUserGroups
  Public Property UserGroups() As Crm.ClsUserGroups
    Get
      Return _UserGroups
    End Get
    Set(value As Crm.ClsUserGroups)
      _UserGroups = value
    End Set
  End Property

  Private _UserGroupID As Guid
  Public Property UserGroupID() As Guid
    Get
      Return _UserGroupID
    End Get
    Set(value As Guid)
      _UserGroupID = value
    End Set
  End Property
  ''' <summary>
  ''' Keys are ClsUserGroups property names; Correction applies them after Clear when a new group is
  ''' started.
  ''' </summary>
  Public DefaulValues As New Collections.Hashtable
  ''' <summary>
  ''' Only keys present in DefaulValues are copied, so absent ones keep their cleared values.
  ''' UserGroupID goes through ToString and New Guid, so either a Guid or its string form works; the
  ''' other values are assigned as stored.
  ''' </summary>
  Public Sub Correction()
    If DefaulValues.ContainsKey("UserGroupID") Then
      UserGroups.UserGroupID = New Guid(DefaulValues("UserGroupID").ToString)
    End If

    If DefaulValues.ContainsKey("GroupName") Then
      UserGroups.GroupName = DefaulValues("GroupName")
    End If
    If DefaulValues.ContainsKey("Description") Then
      UserGroups.Description = DefaulValues("Description")
    End If
    If DefaulValues.ContainsKey("Administrator") Then
      UserGroups.Administrator = DefaulValues("Administrator")
    End If
    If DefaulValues.ContainsKey("UserCanAddPrivateLinks") Then
      UserGroups.UserCanAddPrivateLinks = DefaulValues("UserCanAddPrivateLinks")
    End If
    If DefaulValues.ContainsKey("ForbiddenIsAllowed") Then
      UserGroups.ForbiddenIsAllowed = DefaulValues("ForbiddenIsAllowed")
    End If
    If DefaulValues.ContainsKey("EveryThingExceptThis") Then
      UserGroups.EveryThingExceptThis = DefaulValues("EveryThingExceptThis")
    End If
    If DefaulValues.ContainsKey("Fixed") Then
      UserGroups.Fixed = DefaulValues("Fixed")
    End If
    If DefaulValues.ContainsKey("Guest") Then
      UserGroups.Guest = DefaulValues("Guest")
    End If

  End Sub
#End Region


#Region "Fetch Data From Client"

  ''' <summary>
  ''' Clear must run before Correction, or the defaults would be wiped; the screen is filled last so
  ''' it shows them.
  ''' </summary>
  Public Sub ShowForAddNew()
    status = Mode.Addnew
    UserGroups.Clear()
    Correction()
    PutInformationOnTheSreen()
    txtTitleForm.Text = "Add new " & WordObject

  End Sub

  ''' <summary>
  ''' The ID is kept so save can fetch the record again before writing.
  ''' </summary>
  Public Sub ShowForUpdate(ByVal UserGroupID As Guid)
    status = Mode.Update
    _UserGroupID = UserGroupID
    UserGroups.Fetch(UserGroupID)
    txtTitleForm.Text = "Update " & WordObject & " " & UserGroups.GroupName
    PutInformationOnTheSreen()
  End Sub

  ''' <summary>
  ''' Only five properties are shown; ForbiddenIsAllowed, Fixed and Guest stay as loaded or
  ''' defaulted, and save never overwrites them.
  ''' </summary>
  Public Sub PutInformationOnTheSreen()
    TxtGroupName.Text = UserGroups.GroupName
    TxtGroupName.Focus()
    TxtDescription.Text = UserGroups.Description
    ChkAdministrator.IsChecked = UserGroups.Administrator
    ChkUserCanAddPrivateLinks.IsChecked = UserGroups.UserCanAddPrivateLinks
    ChkEveryThingExceptThis.IsChecked = UserGroups.EveryThingExceptThis
  End Sub

#End Region

#Region "SaveData"
  ''' <summary>
  ''' Returns False when validation fails or AddNew/Update fails, in which case the object's
  ''' ErrorMessage is shown. Refresh_UserGroups is set before the database call, so it stays set
  ''' even after a failed save.
  ''' </summary>
  Public Function save() As Boolean
    If Not CheckInput() Then Return False
    Refresh.Refresh_UserGroups = True
    save = True

    ' Re-fetching loads the stored row, so unshown properties keep their saved values and only the
    ' five edited fields change.
    If status = Mode.Update Then UserGroups.Fetch(_UserGroupID)

    UserGroups.GroupName = TxtGroupName.Text
    UserGroups.Description = TxtDescription.Text
    UserGroups.Administrator = ChkAdministrator.IsChecked
    UserGroups.UserCanAddPrivateLinks = ChkUserCanAddPrivateLinks.IsChecked
    UserGroups.EveryThingExceptThis = ChkEveryThingExceptThis.IsChecked

    Select Case status
      Case Mode.Update
        If Not UserGroups.Update() Then
          MsgBox(UserGroups.ErrorMessage, , "Update Error")
          save = False
          Exit Function
        End If
      Case Mode.Addnew
        If Not UserGroups.AddNew() Then
          MsgBox(UserGroups.ErrorMessage, , "Add new Error")
          save = False
          Exit Function
        End If
    End Select
    ' Reached only after a successful AddNew or Update, because each failure branch exits first.
    UserGroups.SaveAll()

  End Function

  Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
    If Not save() Then Return

    RaiseEvent HideScreenOk(UserGroups.UserGroupID)
  End Sub
  Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
    ' After New has saved at least one group, Cancel still reports success, using the last saved
    ' ID.
    If Not MultipeAdd Then
      RaiseEvent HideScreenCancel()
    Else
      RaiseEvent HideScreenOk(_LastSavedUserGroupID)
    End If
  End Sub
  ''' <summary>
  ''' Collects messages in sError; the only rule is that the group name is not empty. For example,
  ''' an empty name focuses TxtGroupName and returns False.
  ''' </summary>
  Public Function CheckInput() As Boolean
    CheckInput = True
    Dim sError As String
    Dim endofline As String = ""
    ' With sound off, each message ends with a newline so that several messages stack in the
    ' message box.
    If options.Sound = False Then endofline = vbNewLine


    If status = Mode.Addnew Then
    End If

    If TxtGroupName.Text = "" Then
      sError &= "Group Name is a required field. " & endofline
      TxtGroupName.Focus()
      TxtGroupName.Tag = "1"
      TxtGroupName.Tag = "2"
      CheckInput = False
    End If


    If sError <> "" Then
      If options.Sound = False Then clsMessageBox.MessageBoxOK(sError, "Input Error", Window.GetWindow(Me))
      ' Speaking happens whenever there is an error, whatever options.Sound is; the box appears
      ' only with sound off.
      speaker.Speak("" & sError)
    End If
  End Function

  Private _MultipeAdd As Boolean
  Private _LastSavedUserGroupID As Guid
  Private Property MultipeAdd() As Boolean
    Get
      Return _MultipeAdd
    End Get
    Set(ByVal value As Boolean)
      _MultipeAdd = value
    End Set
  End Property

  ''' <summary>
  ''' Saves the current group, then remembers its ID for a later Cancel and resets the form. Because
  ''' ShowForAddNew sets Addnew mode, the next save adds a new group, even if this one was being
  ''' updated.
  ''' </summary>
  Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
     If Not save() Then Return
     MultipeAdd = True
     _LastSavedUserGroupID = UserGroups.UserGroupID
     ShowForAddNew()
  End Sub
#End Region

#Region "ClossPopups"
  ''' <summary>
  ''' Each editable field calls ClossPopups when it gains focus.
  ''' </summary>
  Private Sub TxtGroupName_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles TxtGroupName.GotFocus
    ClossPopups()
  End Sub

  Private Sub TxtDescription_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles TxtDescription.GotFocus
    ClossPopups()
  End Sub

  Private Sub ChkAdministrator_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles ChkAdministrator.GotFocus
    ClossPopups()
  End Sub
  Private Sub ChkUserCanAddPrivateLinks_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles ChkUserCanAddPrivateLinks.GotFocus
    ClossPopups()
  End Sub

  Private Sub ChkEveryThingExceptThis_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles ChkEveryThingExceptThis.GotFocus
    ClossPopups()
  End Sub
  Public Sub ClossPopups()
    Try

    Catch
    End Try
  End Sub

#End Region

#Region "Properities"
  Private _connectionstring As String
  ''' <summary>
  ''' The value is forwarded to UserGroups first, so UserGroups must not be Nothing when this is
  ''' set.
  ''' </summary>
  Public Property ConnectionString() As String
    Get
      Return _connectionstring
    End Get
    Set(value As String)
      UserGroups.ConnectionStringDatabase = value
      _connectionstring = value
    End Set
  End Property
#End Region

End Class
