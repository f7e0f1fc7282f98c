Imports Crm

''' <summary>
''' A user detail editor that fills its fields from a ClsUsers object and writes them back to it.
''' The host sets Users, then calls ShowForAddNew or ShowForUpdate, and listens for HideScreenOk or
''' HideScreenCancel to learn how the editor was closed.
''' </summary>
Public Class CtrlUsersDetail

#Region " Constructors "
    Sub New()

        ' This call required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region "Event "

    ''' <summary>
    ''' Raised by BtnOk after a successful save, carrying Users.UserID. It is also raised by
    ''' BtnCancel after at least one record was saved through BtnNew, and then it carries the id of
    ''' the last record saved.
    ''' </summary>
    Public Event HideScreenOk(ByVal UserID As System.Guid) 'Give Con.ID back
    ''' <summary>
    ''' Raised only by BtnCancel, and only while MultipeAdd is still False, so no record was saved
    ''' through BtnNew.
    ''' </summary>
    Public Event HideScreenCancel()


#End Region

#Region "Declaration "

    ''' <summary>
    ''' The mode decides whether save calls Users.Update or Users.AddNew. It also decides whether
    ''' CheckInput looks for a duplicate Logon.
    ''' </summary>
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    ''' <summary>
    ''' Set only by ShowForAddNew and ShowForUpdate. One of them must run before save, because
    ''' neither Select Case branch matches the default value 0.
    ''' </summary>
    Private status As Mode
    ''' <summary>
    ''' Inserted into the title text, for example "Add new User", or "Update User " followed by the
    ''' fetched Logon.
    ''' </summary>
    Public WordObject As String = "User"

    ''' <summary>
    ''' Every method here reads or writes through Users without a null check, so the host must
    ''' assign it first, before the ConnectionString setter too.
    ''' </summary>
    Private _Users As Crm.ClsUsers
    ''' <summary>
    ''' In update mode this is the id that was fetched. After BtnNew it holds the id of the user
    ''' just saved, which BtnCancel later passes on.
    ''' </summary>
    Private _UserID As Guid

    ''' <summary>
    ''' Keys are the ClsUsers property names as exact strings. Correction reads them, and
    ''' ShowForAddNew is the only caller in this code, so they affect new records only.
    ''' </summary>
    Public DefaulValues As New Hashtable


#End Region

#Region "Property"


    Public Property Users() As ClsUsers
        Get
            Return _Users
        End Get
        Set(ByVal Value As ClsUsers)
            _Users = Value
        End Set
    End Property


    Public Property UserID() As Guid
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Guid)
            _UserID = Value
        End Set
    End Property
#End Region

#Region "Methodes"

    ''' <summary>
    ''' Copies each key that is present into Users and leaves the others as they were. Keys absent
    ''' from DefaulValues keep the values left by Users.Clear. UserID and UserGroupID go through
    ''' ToString and New Guid, so the value may be a Guid or a GUID-formatted string, and any other
    ''' text throws FormatException. The other values are assigned as they are, so they must convert
    ''' to the type of the target property.
    ''' </summary>
    Public Sub Correction()

        If DefaulValues.ContainsKey("UserID") Then
            Users.UserID = New Guid(DefaulValues("UserID").ToString)
        End If

        If DefaulValues.ContainsKey("Logon") Then
            Users.Logon = DefaulValues("Logon")
        End If

        If DefaulValues.ContainsKey("Name") Then
            Users.Name = DefaulValues("Name")
        End If

        If DefaulValues.ContainsKey("FirstName") Then
            Users.FirstName = DefaulValues("FirstName")
        End If

        If DefaulValues.ContainsKey("PassWord") Then
            Users.PassWord = DefaulValues("PassWord")
        End If


        If DefaulValues.ContainsKey("UserGroupID") Then
            Users.UserGroupID = New Guid(DefaulValues("UserGroupID").ToString)
        End If

        If DefaulValues.ContainsKey("Fixed") Then
            Users.Fixed = DefaulValues("Fixed")
        End If


        If DefaulValues.ContainsKey("Email") Then
            Users.Email = DefaulValues("Email")
        End If

        If DefaulValues.ContainsKey("SecondEmail") Then
            Users.SecondEmail = DefaulValues("SecondEmail")
        End If

        If DefaulValues.ContainsKey("Street") Then
            Users.Street = DefaulValues("Street")
        End If

        If DefaulValues.ContainsKey("Zip") Then
            Users.Zip = DefaulValues("Zip")
        End If

        If DefaulValues.ContainsKey("City") Then
            Users.City = DefaulValues("City")
        End If

        If DefaulValues.ContainsKey("State") Then
            Users.State = DefaulValues("State")
        End If

        If DefaulValues.ContainsKey("Country") Then
            Users.Country = DefaulValues("Country")
        End If

        If DefaulValues.ContainsKey("MobilePhone") Then
            Users.MobilePhone = DefaulValues("MobilePhone")
        End If

        If DefaulValues.ContainsKey("PhoneWork") Then
            Users.PhoneWork = DefaulValues("PhoneWork")
        End If

        If DefaulValues.ContainsKey("PhoneHome") Then
            Users.PhoneHome = DefaulValues("PhoneHome")
        End If

        If DefaulValues.ContainsKey("Fax") Then
            Users.Fax = DefaulValues("Fax")
        End If

        If DefaulValues.ContainsKey("Free1") Then
            Users.Free1 = DefaulValues("Free1")
        End If

        If DefaulValues.ContainsKey("Free2") Then
            Users.Free2 = DefaulValues("Free2")
        End If

        If DefaulValues.ContainsKey("Free3") Then
            Users.Free3 = DefaulValues("Free3")
        End If

        If DefaulValues.ContainsKey("Free4") Then
            Users.Free4 = DefaulValues("Free4")
        End If

        If DefaulValues.ContainsKey("Free5") Then
            Users.Free5 = DefaulValues("Free5")
        End If

        If DefaulValues.ContainsKey("WebsiteProf") Then
            Users.WebsiteProf = DefaulValues("WebsiteProf")
        End If

        If DefaulValues.ContainsKey("WebsiteHome") Then
            Users.WebsiteHome = DefaulValues("WebsiteHome")
        End If

        If DefaulValues.ContainsKey("CompanyName") Then
            Users.CompanyName = DefaulValues("CompanyName")
        End If

        If DefaulValues.ContainsKey("JobTitle") Then
            Users.JobTitle = DefaulValues("JobTitle")
        End If

        If DefaulValues.ContainsKey("DefaultValue") Then
            Users.DefaultValue = DefaulValues("DefaultValue")
        End If

    End Sub

    ''' <summary>
    ''' The order matters: Clear resets the object first, then Correction lays the defaults over it,
    ''' and only then are the controls filled. Calling Correction before Clear would lose the
    ''' defaults.
    ''' </summary>
    Public Sub ShowForAddNew()

        status = Mode.Addnew
        Users.Clear()
        Correction()

        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    ''' <summary>
    ''' Fetch runs before the title is built, so the title shows the Logon loaded for this UserID
    ''' and not a value left from an earlier record.
    ''' </summary>
    Public Sub ShowForUpdate(ByVal UserID As Guid)

        status = Mode.Update
        Me._UserID = UserID

        Users.Fetch(UserID)

        txtTitleForm.Text = "Update " & WordObject & " " & Users.Logon

        PutInformationOnTheSreen()

    End Sub
    ''' <summary>
    ''' Copies every Users field into its control; save later reads them back in the same field
    ''' order. Focus goes to TxtLogon each time the screen is filled.
    ''' </summary>
    Public Sub PutInformationOnTheSreen()
        TxtLogon.Text = Users.Logon
        TxtLogon.Focus()
        TxtName.Text = Users.Name
        TxtFirstName.Text = Users.FirstName
        TxtPassWord.Password = Users.PassWord

        'type users
        Dim DvTypeUsers As New ClsUserGroups
        ' A new ClsUserGroups is created on every call to supply the group list. The combo shows
        ' GroupName, uses UserGroupID as the value and preselects the user's current group.
        CmbUserGroupID.Init(DvTypeUsers.DvwUserGroups, "GroupName", "UserGroupID", Users.UserGroupID)

        TxtEmail.Text = Users.Email
        TxtSecondEmail.Text = Users.SecondEmail
        TxtStreet.Text = Users.Street
        TxtZip.Text = Users.Zip
        TxtCity.Text = Users.City
        TxtState.Text = Users.State
        TxtCountry.Text = Users.Country
        TxtMobilePhone.Text = Users.MobilePhone
        TxtPhoneWork.Text = Users.PhoneWork
        TxtPhoneHome.Text = Users.PhoneHome
        TxtFax.Text = Users.Fax
        TxtFree1.Text = Users.Free1
        TxtFree2.Text = Users.Free2
        TxtFree3.Text = Users.Free3
        TxtFree4.Text = Users.Free4
        TxtFree5.Text = Users.Free5

        TxtWebsiteProf.Text = Users.WebsiteProf
        TxtWebsiteHome.Text = Users.WebsiteHome
        TxtCompanyName.Text = Users.CompanyName
        TxtJobTitle.Text = Users.JobTitle

        ChkDefaultValue.IsChecked = Users.DefaultValue

        ' Users who are not administrators cannot change the group, the default flag or the logon.
        ' No code here sets these controls back to enabled, so they stay disabled for the life of
        ' this control.
        If user.Administrator = False Then
            CmbUserGroupID.IsEnabled = False
            ChkDefaultValue.IsEnabled = False
            TxtLogon.IsEnabled = False
        End If

    End Sub
    ''' <summary>
    ''' Returns False when CheckInput fails, because the function value has not been assigned yet at
    ''' Exit Function. It also returns False when Update or AddNew fails. Otherwise it returns True,
    ''' from the assignment to save below.
    ''' </summary>
    Public Function save() As Boolean

        If CheckInput() = False Then
            Exit Function
        End If

        ' The users refresh flag is raised before the database call, so it stays set even when
        ' Update or AddNew later fails.
        Refresh.Refresh_Users = True

        save = True

        ' Fetching again in update mode reloads the stored record, so any properties that have no
        ' control on this screen keep their saved values and are not left as they were in memory.
        If status = Mode.Update Then
            ''''' Update dependences
            Users.Fetch(_UserID)
        End If

        Users.Logon = TxtLogon.Text
        Users.Name = TxtName.Text
        Users.FirstName = TxtFirstName.Text
        Users.PassWord = TxtPassWord.Password

        ' An empty selection leaves UserGroupID unchanged: the fetched group in update mode, or
        ' the cleared or default value in add mode.
        If CmbUserGroupID.SelectedValue <> "" Then
            Users.UserGroupID = New Guid(CmbUserGroupID.SelectedValue)
        End If


        Users.Email = TxtEmail.Text
        Users.SecondEmail = TxtSecondEmail.Text
        Users.Street = TxtStreet.Text
        Users.Zip = TxtZip.Text
        Users.City = TxtCity.Text
        Users.State = TxtState.Text
        Users.Country = TxtCountry.Text
        Users.MobilePhone = TxtMobilePhone.Text
        Users.PhoneWork = TxtPhoneWork.Text
        Users.PhoneHome = TxtPhoneHome.Text
        Users.Fax = TxtFax.Text
        Users.Free1 = TxtFree1.Text
        Users.Free2 = TxtFree2.Text
        Users.Free3 = TxtFree3.Text
        Users.Free4 = TxtFree4.Text
        Users.Free5 = TxtFree5.Text

        Users.WebsiteProf = TxtWebsiteProf.Text
        Users.WebsiteHome = TxtWebsiteHome.Text
        Users.CompanyName = TxtCompanyName.Text
        Users.JobTitle = TxtJobTitle.Text
        Users.DefaultValue = ChkDefaultValue.IsChecked

        ' Picks the database call from the mode set by the Show methods. On failure the message
        ' from Users is shown and save returns False before SaveAll.
        Select Case status
            Case Mode.Update
                If Users.Update() = False Then
                    MsgBox(Users.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    Return False
                End If

            Case Mode.Addnew
                If Users.AddNew() = False Then
                    MsgBox(Users.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    Return False
                End If
        End Select

        ' Reached only after Update or AddNew succeeded.
        Users.SaveAll()


    End Function

    ''' <summary>
    ''' The host hears HideScreenOk only after a successful save, with the id Users holds after
    ''' saving.
    ''' </summary>
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If save() = False Then
            Exit Sub
        End If
        RaiseEvent HideScreenOk(Users.UserID)
    End Sub

    ''' <summary>
    ''' After a save through BtnNew, cancel reports the last saved id through HideScreenOk instead
    ''' of HideScreenCancel, so the host still learns that a record was added.
    ''' </summary>
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        If MultipeAdd = False Then
            RaiseEvent HideScreenCancel()
        Else
            ' IF can add more f.exampel in kalender
            RaiseEvent HideScreenOk(_UserID)
        End If
    End Sub

    ''' <summary>
    ''' All three checks always run and their messages add up in msg. Each failing check moves
    ''' focus, so focus ends on the last failing field. When Logon and Name are both empty, focus
    ''' ends on TxtName.
    ''' </summary>
    Public Function CheckInput() As Boolean

        CheckInput = True

        Dim msg As String
        Dim lenChar As String = ""

        ' When sound is off, messages are separated by line breaks for the message box. For
        ' example, with both fields empty msg becomes "Logon is a required field. " + vbCrLf +
        ' "Name is a required field. " + vbCrLf. When sound is on, the messages run together with
        ' no separator.
        If options.Sound = False Then
            lenChar = vbCrLf
        End If

        ' The duplicate Logon check runs only when adding. In update mode the Logon is not checked
        ' against other records.
        If status = Mode.Addnew Then
            If Users.ExistsLogon(TxtLogon.Text) = True Then
                msg = msg & "A record with the Logon " & TxtLogon.Text & " already exists " & lenChar
                TxtLogon.Focus()
                TxtLogon.Tag = "1"
                TxtLogon.Tag = "2"
                CheckInput = False
            End If
        End If

        If TxtLogon.Text = "" Then
            msg = msg & "Logon is a required field. " & lenChar
            TxtLogon.Focus()
            TxtLogon.Tag = "1"
            TxtLogon.Tag = "2"
            CheckInput = False
        End If

        If TxtName.Text = "" Then
            msg = msg & "Name is a required field. " & lenChar
            TxtName.Focus()
            TxtName.Tag = "1"
            TxtName.Tag = "2"
            CheckInput = False
        End If

        ' With sound off, the user sees a message box owned by the window that holds this control.
        ' speaker.Speak is called whenever msg is not empty, whatever the sound setting.
        If msg <> "" Then
            If options.Sound = False Then
                APControls.clsMessageBox.MessageBoxOK(msg, "Input Error", System.Windows.Window.GetWindow(Me))
            End If

            speaker.Speak("" & msg)
        End If

    End Function

#Region "Multiple Add"

    Private _MultipeAdd As Boolean
    ''' <summary>
    ''' Set to True by BtnNew. It switches BtnCancel from raising HideScreenCancel to raising
    ''' HideScreenOk with the last saved id. No code here sets it back to False.
    ''' </summary>
    Private Property MultipeAdd() As Boolean
        Get
            Return _MultipeAdd
        End Get
        Set(ByVal value As Boolean)
            _MultipeAdd = value
        End Set
    End Property

    ''' <summary>
    ''' Saves the current entry, remembers its id, then clears the form for another new entry.
    ''' ShowForAddNew keeps status at Addnew and applies DefaulValues again.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If save() = False Then
            Exit Sub
        End If
        MultipeAdd = True 'so event wil not raise
        _UserID = Users.UserID
        ShowForAddNew()
    End Sub

#End Region

#Region "close popups"
    ''' <summary>
    ''' Every field's GotFocus handler in this region calls ClossPopups, so moving into any field
    ''' runs the same code.
    ''' </summary>
    Private Sub TxtLogon_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtLogon.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtName_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtName.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtFirstName_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtFirstName.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtPassWord_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtPassWord.GotFocus
        ClossPopups()
    End Sub

    Private Sub CmbUserGroupID_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles CmbUserGroupID.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtEmail_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtEmail.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtSecondEmail_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtSecondEmail.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtStreet_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtStreet.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtZip_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtZip.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtCity_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtCity.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtState_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtState.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtCountry_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtCountry.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtMobilePhone_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtMobilePhone.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtPhoneWork_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtPhoneWork.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtPhoneHome_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtPhoneHome.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtFax_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtFax.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtFree1_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtFree1.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtFree2_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtFree2.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtFree3_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtFree3.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtFree4_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtFree4.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtFree5_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtFree5.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtWebsiteProf_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtWebsiteProf.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtWebsiteHome_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtWebsiteHome.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtCompanyName_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtCompanyName.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtJobTitle_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtJobTitle.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkDefaultValue_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkDefaultValue.GotFocus
        ClossPopups()
    End Sub

    Public Sub ClossPopups()
        Try

        Catch

        End Try
    End Sub

#End Region

#Region "property"

    Private _connectionstring As String
    ''' <summary>
    ''' The setter hands the value to Users before storing it, so Users must already be assigned, or
    ''' the setter throws NullReferenceException. The getter returns only the locally stored copy.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            Me.Users.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property


#End Region

#End Region

End Class
