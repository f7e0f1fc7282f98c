' Edits one cloud-app record held in a ClsClouds object through a WPF form, in either add-new or
' update mode. The host assigns Clouds, may fill DefaulValues and ConnectionString, and then calls
' ShowForAddNew or ShowForUpdate; both fill the record and copy it into the controls through
' PutInformationOnTheSreen. On OK or New, save validates with CheckInput, copies the controls back
' onto the record, and calls Update or AddNew followed by SaveAll. The mode kept in status picks
' that branch, and the result reaches the host through the HideScreenOk and HideScreenCancel
' events.
Imports System.Windows
Imports System.Windows.Controls
Imports APBasic
Imports Crm

Partial Public Class CtrlCloudsDetail
    Inherits System.Windows.Controls.UserControl
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    ''' <summary>
    ''' Only ShowForAddNew and ShowForUpdate set this. It decides whether CheckInput looks for a
    ''' duplicate name and which branch save takes. Before either has run it holds 0, which matches
    ''' neither case, so save goes straight from copying the fields to SaveAll.
    ''' </summary>
    Private status As Mode
    ''' <summary>
    ''' Used in the form title: "Add new Clouds App" in add mode, or "Update Clouds App " followed
    ''' by the record's name in update mode.
    ''' </summary>
    Public WordObject As String = "Clouds App"
    ''' <summary>
    ''' No instance is created here, so the host must assign Clouds before setting ConnectionString
    ''' or calling any Show method. Every method in this control reads or writes through it.
    ''' </summary>
    Private _Clouds As ClsClouds
    ''' <summary>
    ''' Set by ShowForUpdate so that save can re-fetch the same record before overwriting its
    ''' fields.
    ''' </summary>
    Private _CloudID As Guid
    Public Property Clouds() As ClsClouds
        Get
            Return _Clouds
        End Get
        Set(ByVal value As ClsClouds)
            _Clouds = value
        End Set
    End Property
    Public Property CloudID() As Guid
        Get
            Return _CloudID
        End Get
        Set(ByVal value As Guid)
            _CloudID = value
        End Set
    End Property
    ''' <summary>
    ''' Preset values keyed by ClsClouds property name. Correction applies them to a new record. A
    ''' key that is absent leaves the value set by Clear.
    ''' </summary>
    Public DefaulValues As New System.Collections.Hashtable
    Public Sub Correction()
        ' The Guid fields, CloudID, GroupID and UserID, go through ToString and New Guid, so a
        ' Guid value or its string form both work. A string that is not a valid Guid throws here.
        ' The other keys are assigned directly and rely on VB's implicit conversion to the
        ' property type.
        If DefaulValues.ContainsKey("CloudID") Then
            Clouds.CloudID = New Guid(DefaulValues("CloudID").ToString)
        End If
        If DefaulValues.ContainsKey("Name") Then
            Clouds.Name = DefaulValues("Name")
        End If
        If DefaulValues.ContainsKey("Url") Then
            Clouds.Url = DefaulValues("Url")
        End If
        If DefaulValues.ContainsKey("Description") Then
            Clouds.Description = DefaulValues("Description")
        End If
        If DefaulValues.ContainsKey("GroupID") Then
            Clouds.GroupID = New Guid(DefaulValues("GroupID").ToString)
        End If
        If DefaulValues.ContainsKey("Logon") Then
            Clouds.Logon = DefaulValues("Logon")
        End If
        If DefaulValues.ContainsKey("PassWord") Then
            Clouds.PassWord = DefaulValues("PassWord")
        End If
        If DefaulValues.ContainsKey("Hint") Then
            Clouds.Hint = DefaulValues("Hint")
        End If
        If DefaulValues.ContainsKey("LogonHTMLFiekd") Then
            Clouds.LogonHTMLFiekd = DefaulValues("LogonHTMLFiekd")
        End If
        If DefaulValues.ContainsKey("PasswordHTMLFiekd") Then
            Clouds.PasswordHTMLFiekd = DefaulValues("PasswordHTMLFiekd")
        End If
        If DefaulValues.ContainsKey("PopupBlocker") Then
            Clouds.PopupBlocker = DefaulValues("PopupBlocker")
        End If
        If DefaulValues.ContainsKey("PopupInNewTab") Then
            Clouds.PopupInNewTab = DefaulValues("PopupInNewTab")
        End If
        If DefaulValues.ContainsKey("NeverClose") Then
            Clouds.NeverClose = DefaulValues("NeverClose")
        End If
        If DefaulValues.ContainsKey("ConfirmationBeforeClose") Then
            Clouds.ConfirmationBeforeClose = DefaulValues("ConfirmationBeforeClose")
        End If
        If DefaulValues.ContainsKey("NavigationHide") Then
            Clouds.NavigationHide = DefaulValues("NavigationHide")
        End If
        If DefaulValues.ContainsKey("PrivateItem") Then
            Clouds.PrivateItem = DefaulValues("PrivateItem")
        End If
        If DefaulValues.ContainsKey("UserID") Then
            Clouds.UserID = New Guid(DefaulValues("UserID").ToString)
        End If
        If DefaulValues.ContainsKey("Sequence") Then
            Clouds.Sequence = DefaulValues("Sequence")
        End If
        If DefaulValues.ContainsKey("ShowLogonScreen") Then
            Clouds.ShowLogonScreen = DefaulValues("ShowLogonScreen")
        End If
        If DefaulValues.ContainsKey("SecuredConnection") Then
            Clouds.SecuredConnection = DefaulValues("SecuredConnection")
        End If
        If DefaulValues.ContainsKey("DefaultBrowser") Then
            Clouds.DefaultBrowser = DefaulValues("DefaultBrowser")
        End If
        If DefaulValues.ContainsKey("WidthTab") Then
            Clouds.WidthTab = DefaulValues("WidthTab")
        End If
        If DefaulValues.ContainsKey("ImageBlock") Then
            Clouds.ImageBlock = DefaulValues("ImageBlock")
        End If
        If DefaulValues.ContainsKey("Hidden") Then
            Clouds.Hidden = DefaulValues("Hidden")
        End If
        If DefaulValues.ContainsKey("NewWindowSametab") Then
            Clouds.NewWindowSametab = DefaulValues("NewWindowSametab")
        End If
    End Sub
    Public Sub ShowForAddNew()
        ' Clear must run before Correction so the defaults land on an empty record. Both must run
        ' before PutInformationOnTheSreen, because that method only reads Clouds.
        status = Mode.Addnew
        Clouds.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " + WordObject
    End Sub

    Public Sub ShowForUpdate(ByVal CloudID As Guid)
        status = Mode.Update
        _CloudID = CloudID
        ' Fetch runs before the title is built, so the title shows the loaded record's Name rather
        ' than a previous one.
        Clouds.Fetch(CloudID)
        txtTitleForm.Text = "Update " + WordObject + " " + Clouds.Name
        PutInformationOnTheSreen()
    End Sub

    ''' <summary>
    ''' Reads only from Clouds, so the caller must load or reset it first. NeverClose, PrivateItem,
    ''' UserID and Sequence have no control on this form. save keeps their values only through the
    ''' re-fetch in update mode, or through the user data set in add mode.
    ''' </summary>
    Public Sub PutInformationOnTheSreen()
        TxtName.Text = Clouds.Name
        TxtName.Focus()
        TxtUrl.Text = Clouds.Url
        TxtDescription.Text = Clouds.Description
        Dim GroupWork As New ClsGroups
        ' A new ClsGroups supplies the list of groups, and the record's GroupID is passed as the
        ' item to select.
        CmbGroupID.Init(GroupWork.DvwGroups, "GroupName", "GroupID", Clouds.GroupID)
        TxtLogon.Text = Clouds.Logon
        TxtPassWord.Password = Clouds.PassWord
        TxtHint.Text = Clouds.Hint
        TxtLogonHTMLFiekd.Text = Clouds.LogonHTMLFiekd
        TxtPasswordHTMLFiekd.Text = Clouds.PasswordHTMLFiekd
        ChkPopupBlocker.IsChecked = Clouds.PopupBlocker
        ChkPopupInNewTab.IsChecked = Clouds.PopupInNewTab
        ChkConfirmationBeforeClose.IsChecked = Clouds.ConfirmationBeforeClose
        ChkNavigationHide.IsChecked = Clouds.NavigationHide
        ChkShowLogonScreen.IsChecked = Clouds.ShowLogonScreen
        ChkSecuredConnection.IsChecked = Clouds.SecuredConnection
        ChkDefaultBrowser.IsChecked = Clouds.DefaultBrowser
        TxtWidthTab.Text = Clouds.WidthTab
        TxtImageBlock.Text = Clouds.ImageBlock
        ChkHidden.IsChecked = Clouds.Hidden
        ChkNewWindowSametab.IsChecked = Clouds.NewWindowSametab
    End Sub

    Public Function save() As Boolean
        ' Failing validation leaves the function's default return value, False, so callers treat
        ' it as not saved.
        If Not CheckInput() Then Exit Function
        Refresh.Refresh_Clouds = True
        save = True

        ' Reloading the stored record means that fields with no control on the form keep their
        ' stored values. Only the fields below are overwritten from the screen.
        If status = Mode.Update Then
            Clouds.Fetch(_CloudID)
        End If

        Clouds.Name = TxtName.Text
        Clouds.Url = TxtUrl.Text
        Clouds.Description = TxtDescription.Text
        ' When no group is selected, GroupID keeps its fetched or defaulted value instead of being
        ' cleared.
        If CmbGroupID.SelectedValue <> "" Then
            Clouds.GroupID = New Guid(CmbGroupID.SelectedValue)
        End If

        Clouds.Logon = TxtLogon.Text
        Clouds.PassWord = TxtPassWord.Password
        Clouds.Hint = TxtHint.Text
        Clouds.LogonHTMLFiekd = TxtLogonHTMLFiekd.Text
        Clouds.PasswordHTMLFiekd = TxtPasswordHTMLFiekd.Text
        Clouds.PopupBlocker = ChkPopupBlocker.IsChecked
        Clouds.PopupInNewTab = ChkPopupInNewTab.IsChecked
        Clouds.ConfirmationBeforeClose = ChkConfirmationBeforeClose.IsChecked
        Clouds.NavigationHide = ChkNavigationHide.IsChecked
        Clouds.ShowLogonScreen = ChkShowLogonScreen.IsChecked
        Clouds.SecuredConnection = ChkSecuredConnection.IsChecked
        Clouds.DefaultBrowser = ChkDefaultBrowser.IsChecked
        ' An empty width becomes "0" both on screen and in the record, so that converting the text
        ' to the property's type does not fail on "".
        If TxtWidthTab.Text = "" Then TxtWidthTab.Text = "0"
        Clouds.WidthTab = TxtWidthTab.Text
        Clouds.ImageBlock = TxtImageBlock.Text
        Clouds.Hidden = ChkHidden.IsChecked
        Clouds.NewWindowSametab = ChkNewWindowSametab.IsChecked

        Select Case status
            Case Mode.Update
                If Not Clouds.Update Then
                    MsgBox(Clouds.ErrorMessage, , "Update Error")
                    save = False
                    Exit Function
                End If
            Case Mode.Addnew
                ' New records always take their owner and PrivateItem from the current user. This
                ' overrides any UserID or PrivateItem that Correction copied from DefaulValues.
                Clouds.UserID = user.UserID
                Clouds.PrivateItem = user.PrivateItem
                If Not Clouds.AddNew Then
                    MsgBox(Clouds.ErrorMessage, , "Add new Error")
                    save = False
                    Exit Function
                End If
        End Select
        ' Reached only after Update or AddNew succeeded, or when status matched neither mode. In
        ' the failure branches save returns False before this line.
        Clouds.SaveAll()
    End Function

    ''' <summary>
    ''' HideScreenOk carries the id of the record that was saved. HideScreenCancel carries nothing.
    ''' </summary>
    Public Event HideScreenOk(ByVal CloudID As Guid)
    Public Event HideScreenCancel()

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then Exit Sub
        RaiseEvent HideScreenOk(Clouds.CloudID)
    End Sub


    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After at least one Save-and-new, cancelling the blank form still reports success with
        ' the last saved id, because records were already written.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(_LastSavedCloudID)
        End If

    End Sub

    ''' <summary>
    ''' Collects every failing rule into one message instead of stopping at the first. Focus ends on
    ''' the last failing field: for example, an empty Name and an empty Url leave focus on TxtUrl.
    ''' The duplicate-name check runs only when adding.
    ''' </summary>
    Public Function CheckInput() As Boolean
        CheckInput = True
        Dim Commando As String
        Dim crlf As String = ""
        ' When sound is off, the messages are joined with line breaks for the message box. When
        ' sound is on, they run together as one spoken text.
        If options.Sound = False Then crlf = vbCrLf
        If status = Mode.Addnew Then
            If Clouds.ExistsName(TxtName.Text) Then
                Commando += "A record with the Name " + TxtName.Text + " already exists " + crlf
                TxtName.Focus()
                TxtName.Tag = "1"
                TxtName.Tag = "2"
                CheckInput = False
            End If
        End If

        If TxtName.Text = "" Then
            Commando += "Name is a required field. " + crlf
            TxtName.Focus()
            TxtName.Tag = "1"
            TxtName.Tag = "2"
            CheckInput = False
        End If
        If TxtUrl.Text = "" Then
            Commando += "Url is a required field. " + crlf
            TxtUrl.Focus()
            TxtUrl.Tag = "1"
            TxtUrl.Tag = "2"
            CheckInput = False
        End If
        ' Commando starts as Nothing, and VB compares Nothing as equal to "", so nothing is shown
        ' or spoken when all checks pass.
        If Commando <> "" Then
            If options.Sound = False Then
                APControls.clsMessageBox.MessageBoxOK(Commando, "Input Error", Window.GetWindow(Me))
            End If
            speaker.Speak("" + Commando)
        End If
    End Function

    Private _MultipeAdd As Boolean
    Private _LastSavedCloudID As System.Guid
    Private Property MultipeAdd() As Boolean
        Get
            Return _MultipeAdd
        End Get
        Set(ByVal value As Boolean)
            _MultipeAdd = value
        End Set
    End Property

    ''' <summary>
    ''' The record is saved first. Its id is kept for a later Cancel, and the form is reset to a
    ''' fresh add-new entry with the defaults applied again.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        MultipeAdd = True
        _LastSavedCloudID = Clouds.CloudID
        ShowForAddNew()
    End Sub

    Private Sub TxtName_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtName.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtUrl_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtUrl.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtDescription_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtDescription.GotFocus
        ClossPopups()
    End Sub

    Private Sub CmbGroupID_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmbGroupID.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtLogon_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtLogon.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtPassWord_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtPassWord.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtHint_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtHint.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtLogonHTMLFiekd_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtLogonHTMLFiekd.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtPasswordHTMLFiekd_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtPasswordHTMLFiekd.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkPopupBlocker_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkPopupBlocker.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkPopupInNewTab_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkPopupInNewTab.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkConfirmationBeforeClose_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkConfirmationBeforeClose.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkNavigationHide_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkNavigationHide.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkShowLogonScreen_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkShowLogonScreen.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkSecuredConnection_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkSecuredConnection.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkDefaultBrowser_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkDefaultBrowser.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtWidthTab_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtWidthTab.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtImageBlock_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtImageBlock.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkHidden_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkHidden.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkNewWindowSametab_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkNewWindowSametab.GotFocus
        ClossPopups()
    End Sub

    Public Sub ClossPopups()
        Try
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Only administrators may open the group editor. Afterwards the list is rebuilt so that added
    ''' or renamed groups appear, and it reselects the combo's value from before the dialog, or
    ''' the record's stored GroupID if none.
    ''' </summary>
    Public Sub CmbGroupIDButtonClick() Handles CmbGroupID.ButtonClicked
        If user.Administrator Then
            Dim ShowObjectDialog As New ScrGroupsGrid2
            Dim CloudID As Guid = Clouds.GroupID
            If CmbGroupID.SelectedValue <> "" Then
                CloudID = New Guid(CmbGroupID.SelectedValue)
            End If
            ShowObjectDialog.Owner = Windows.Window.GetWindow(Me)
            ShowObjectDialog.ShowDialog()
            Dim GroupWork As New Crm.ClsGroups
            CmbGroupID.Init(GroupWork.DvwGroups, "GroupName", "GroupID", CloudID)
        Else
            APControls.clsMessageBox.MessageBoxOK("You don't have the user rights to add new categories", "No User Rights", Window.GetWindow(Me))
        End If
    End Sub
#Region "Database"
    ''' <summary>
    ''' The setter passes the value to Clouds before storing it, so assigning this property while
    ''' Clouds is Nothing throws.
    ''' </summary>
    Private _connectionstring As String
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(value As String)
            Clouds.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property
#End Region

End Class
