' A WPF detail panel that adds or edits one favorite link held in a Crm.ClsFavorites object that
' the host must assign before use. The host sets Favorites and ConnectionString, may fill
' DefaulValues, then calls ShowForAddNew or ShowForUpdate. Each of these sets the shared mode,
' loads the record and copies it into the controls. OK and Save-and-new both run save, which
' validates with CheckInput, copies the controls back, then adds or updates the record. The result
' goes to the host through HideScreenOk or HideScreenCancel, and the mode decides the
' duplicate-name check, the refetch before saving, and whether AddNew or Update is called.
Option Strict Off
Option Explicit On
Imports System.Windows
Imports System.Windows.Controls
Imports APConstants
Partial Public Class CtrlFavoritesDetail

#Region "Declarations"
    ''' <summary>
    ''' Raised after a successful OK with the saved record's ID, or by Cancel after one or more
    ''' Save-and-new saves, carrying the last ID saved that way.
    ''' </summary>
    Public Event HideScreenOk(ByVal FavoriteID As Guid)
    Public Event HideScreenCancel()
    ''' <summary>
    ''' Starts at 0, which is neither Update nor Addnew, so until a Show method runs, save's Select
    ''' Case matches no branch and neither AddNew nor Update is called.
    ''' </summary>
    Private status As Mode
    ''' <summary>
    ''' Goes into the form title, e.g. "Add new Links" or "Update Links " followed by the record
    ''' name.
    ''' </summary>
    Public WordObject As String = "Links"
    Private _Favorites As Crm.ClsFavorites
    ''' <summary>
    ''' Set by ShowForUpdate and used by save to refetch that record before copying the screen
    ''' values over it.
    ''' </summary>
    Private _FavoriteID As Guid
    ''' <summary>
    ''' ID of the most recent record saved through Save-and-new, reported by Cancel in place of a
    ''' plain cancel.
    ''' </summary>
    Private _LastSavedID As Guid
    ''' <summary>
    ''' Keys must match the spellings checked in Correction exactly; entries with other keys are
    ''' ignored.
    ''' </summary>
    Public DefaulValues As New Hashtable

    Private Enum Mode As Integer
        Update = 1
        Addnew = 2
    End Enum
#End Region

#Region "Public Properties"

    Public Property Favorites() As Crm.clsFavorites
        Get
            Return _Favorites
        End Get
        Set(ByVal value As Crm.clsFavorites)
            _Favorites = value
        End Set
    End Property

    Public Property FavoriteID() As Guid
        Get
            Return _FavoriteID
        End Get
        Set(ByVal value As Guid)
            _FavoriteID = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Copies each present key of DefaulValues onto the cleared record, leaving absent keys at
    ''' whatever Clear set. GUID keys go through ToString, so the value may be a Guid or its text;
    ''' text that is not a valid GUID makes the Guid constructor throw. Several of these fields
    ''' (FavoriteID, NeverClose, PrivateItem, UserID, Sequence, Checked, ExcludeMultiSearh) have no
    ''' control on screen, so a default is the only way this panel sets them before an add. With
    ''' Option Strict Off, the other values are converted implicitly to each property's type.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("FavoriteID") Then Favorites.FavoriteID = New Guid(DefaulValues("FavoriteID").ToString)
        If DefaulValues.ContainsKey("Name") Then Favorites.Name = DefaulValues("Name")
        If DefaulValues.ContainsKey("Url") Then Favorites.Url = DefaulValues("Url")
        If DefaulValues.ContainsKey("Description") Then Favorites.Description = DefaulValues("Description")
        If DefaulValues.ContainsKey("GroupID") Then Favorites.GroupID = New Guid(DefaulValues("GroupID").ToString)
        If DefaulValues.ContainsKey("Logon") Then Favorites.Logon = DefaulValues("Logon")
        If DefaulValues.ContainsKey("PassWord") Then Favorites.PassWord = DefaulValues("PassWord")
        If DefaulValues.ContainsKey("Hint") Then Favorites.Hint = DefaulValues("Hint")
        If DefaulValues.ContainsKey("LogonHTMLFiekd") Then Favorites.LogonHTMLFiekd = DefaulValues("LogonHTMLFiekd")
        If DefaulValues.ContainsKey("PasswordHTMLFiekd") Then Favorites.PasswordHTMLFiekd = DefaulValues("PasswordHTMLFiekd")
        If DefaulValues.ContainsKey("PopupBlocker") Then Favorites.PopupBlocker = DefaulValues("PopupBlocker")
        If DefaulValues.ContainsKey("PopupInNewTab") Then Favorites.PopupInNewTab = DefaulValues("PopupInNewTab")
        If DefaulValues.ContainsKey("ConfirmationBeforeClose") Then Favorites.ConfirmationBeforeClose = DefaulValues("ConfirmationBeforeClose")
        If DefaulValues.ContainsKey("NeverClose") Then Favorites.NeverClose = DefaulValues("NeverClose")
        If DefaulValues.ContainsKey("NavigationHide") Then Favorites.NavigationHide = DefaulValues("NavigationHide")
        If DefaulValues.ContainsKey("PrivateItem") Then Favorites.PrivateItem = DefaulValues("PrivateItem")
        If DefaulValues.ContainsKey("UserID") Then Favorites.UserID = New Guid(DefaulValues("UserID").ToString)
        If DefaulValues.ContainsKey("Sequence") Then Favorites.Sequence = DefaulValues("Sequence")
        If DefaulValues.ContainsKey("ShowLogonScreen") Then Favorites.ShowLogonScreen = DefaulValues("ShowLogonScreen")
        If DefaulValues.ContainsKey("SecuredConnection") Then Favorites.SecuredConnection = DefaulValues("SecuredConnection")
        If DefaulValues.ContainsKey("DefaultBrowser") Then Favorites.DefaultBrowser = DefaulValues("DefaultBrowser")
        If DefaulValues.ContainsKey("ExcludeCloudWeb") Then Favorites.ExcludeCloudWeb = DefaulValues("ExcludeCloudWeb")
        If DefaulValues.ContainsKey("ImageBlock") Then Favorites.ImageBlock = DefaulValues("ImageBlock")
        If DefaulValues.ContainsKey("CloudNewWindow") Then Favorites.CloudNewWindow = DefaulValues("CloudNewWindow")
        If DefaulValues.ContainsKey("WidthTab") Then Favorites.WidthTab = DefaulValues("WidthTab")
        If DefaulValues.ContainsKey("Hidden") Then Favorites.Hidden = DefaulValues("Hidden")
        If DefaulValues.ContainsKey("Checked") Then Favorites.Checked = DefaulValues("Checked")
        If DefaulValues.ContainsKey("SearchInSite") Then Favorites.SearchInSite = DefaulValues("SearchInSite")
        If DefaulValues.ContainsKey("NewWindowSametab") Then Favorites.NewWindowSametab = DefaulValues("NewWindowSametab")
        If DefaulValues.ContainsKey("ExcludeMultiSearh") Then Favorites.ExcludeMultiSearh = DefaulValues("ExcludeMultiSearh")
        If DefaulValues.ContainsKey("OpenRssFeeds") Then Favorites.OpenRssFeeds = DefaulValues("OpenRssFeeds")
    End Sub

    ''' <summary>
    ''' Order matters: Clear must come before Correction or it would wipe the defaults, and both
    ''' must precede PutInformationOnTheSreen so the controls show the defaulted record. Setting the
    ''' mode first makes CheckInput run the duplicate-name test.
    ''' </summary>
    Public Sub ShowForAddNew()
        status = Mode.Addnew
        Favorites.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    ''' <summary>
    ''' The record is fetched before the title is built, so the title shows the stored name rather
    ''' than the previous record's.
    ''' </summary>
    Public Sub ShowForUpdate(ByVal FavoriteID As Guid)
        status = Mode.Update
        _FavoriteID = FavoriteID
        Favorites.Fetch(FavoriteID)
        txtTitleForm.Text = "Update " & WordObject & " " & Favorites.Name
        PutInformationOnTheSreen()
    End Sub

    ''' <summary>
    ''' A new ClsGroups is created on each call to bind the group list, with GroupName displayed,
    ''' GroupID as the value and the record's GroupID preselected. Fields without a control keep
    ''' their values only in the Favorites object.
    ''' </summary>
    Public Sub PutInformationOnTheSreen()
        TxtName.Text = Favorites.Name
        TxtName.Focus()
        TxtUrl.Text = Favorites.Url
        TxtDescription.Text = Favorites.Description
        Dim mgrGroups As New Crm.ClsGroups
        ' The combo's value is later read as text and parsed as a GUID in save and in
        ' CmbGroupIDButtonClick.
        CmbGroupID.Init(mgrGroups.DvwGroups, "GroupName", "GroupID", Favorites.GroupID)

        TxtLogon.Text = Favorites.Logon
        TxtPassWord.Password = Favorites.PassWord
        TxtHint.Text = Favorites.Hint
        TxtLogonHTMLFiekd.Text = Favorites.LogonHTMLFiekd
        TxtPasswordHTMLFiekd.Text = Favorites.PasswordHTMLFiekd
        ChkPopupBlocker.IsChecked = Favorites.PopupBlocker
        ChkPopupInNewTab.IsChecked = Favorites.PopupInNewTab
        ChkConfirmationBeforeClose.IsChecked = Favorites.ConfirmationBeforeClose
        ChkNavigationHide.IsChecked = Favorites.NavigationHide
        ChkShowLogonScreen.IsChecked = Favorites.ShowLogonScreen
        ChkSecuredConnection.IsChecked = Favorites.SecuredConnection
        ChkDefaultBrowser.IsChecked = Favorites.DefaultBrowser
        ChkExcludeCloudWeb.IsChecked = Favorites.ExcludeCloudWeb
        TxtImageBlock.Text = Favorites.ImageBlock
        ChkCloudNewWindow.IsChecked = Favorites.CloudNewWindow
        TxtWidthTab.Text = Favorites.WidthTab
        ChkHidden.IsChecked = Favorites.Hidden
        TxtSearchInSite.Text = Favorites.SearchInSite
        ChkNewWindowSametab.IsChecked = Favorites.NewWindowSametab
        ChkOpenRssFeeds.IsChecked = Favorites.OpenRssFeeds
    End Sub

    ''' <summary>
    ''' The return value starts as False, so failed validation returns False through Exit Function.
    ''' Once Save = True is set, only a failed AddNew or Update turns it back to False. In Update
    ''' mode, refetching first means fields with no control keep their stored values and only
    ''' on-screen fields are overwritten. On an add, those fields keep what Clear and Correction
    ''' set, except UserID and PrivateItem, which are taken from the current user.
    ''' </summary>
    Public Function save() As Boolean
        If CheckInput() = False Then Exit Function
        ' Set as soon as input passes, before the add or update is attempted.
        Refresh.Refresh_Favorites = True
        Save = True

        If status = Mode.Update Then Favorites.Fetch(_FavoriteID)
        Favorites.Name = TxtName.Text
        Favorites.Url = TxtUrl.Text
        Favorites.Description = TxtDescription.Text
        ' An empty selection leaves GroupID untouched, so an update keeps the stored group and an
        ' add keeps the cleared or defaulted one.
        If CmbGroupID.SelectedValue <> "" Then Favorites.GroupID = New Guid(CmbGroupID.SelectedValue)
        Favorites.Logon = TxtLogon.Text
        Favorites.PassWord = TxtPassWord.Password
        Favorites.Hint = TxtHint.Text
        Favorites.LogonHTMLFiekd = TxtLogonHTMLFiekd.Text
        Favorites.PasswordHTMLFiekd = TxtPasswordHTMLFiekd.Text
        ' Under Option Strict Off the nullable IsChecked values convert implicitly to the Boolean
        ' properties.
        Favorites.PopupBlocker = ChkPopupBlocker.IsChecked
        Favorites.PopupInNewTab = ChkPopupInNewTab.IsChecked
        Favorites.ConfirmationBeforeClose = ChkConfirmationBeforeClose.IsChecked
        Favorites.NavigationHide = ChkNavigationHide.IsChecked
        Favorites.ShowLogonScreen = ChkShowLogonScreen.IsChecked
        Favorites.SecuredConnection = ChkSecuredConnection.IsChecked
        Favorites.DefaultBrowser = ChkDefaultBrowser.IsChecked
        Favorites.ExcludeCloudWeb = ChkExcludeCloudWeb.IsChecked
        Favorites.ImageBlock = TxtImageBlock.Text
        Favorites.CloudNewWindow = ChkCloudNewWindow.IsChecked
        ' An empty or non-numeric width is written back to the screen as "0" before assignment,
        ' so the field shows the value that was stored.
        If Not IsNumeric(TxtWidthTab.Text) Then TxtWidthTab.Text = "0"
        Favorites.WidthTab = TxtWidthTab.Text
        Favorites.Hidden = ChkHidden.IsChecked
        Favorites.SearchInSite = TxtSearchInSite.Text
        Favorites.NewWindowSametab = ChkNewWindowSametab.IsChecked
        Favorites.OpenRssFeeds = ChkOpenRssFeeds.IsChecked

        Select Case status
            Case Mode.Update
                If Favorites.Update = False Then
                    MsgBox(Favorites.ErrorMessage, , "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                Favorites.UserID = user.UserID
                Favorites.PrivateItem = user.PrivateItem
                If Favorites.AddNew = False Then
                    MsgBox(Favorites.ErrorMessage, , "Add new Error")
                    Return False
                End If
        End Select
        ' Reached only when the add or update succeeded; both failure branches return before it.
        Favorites.SaveAll()
    End Function

    ''' <summary>
    ''' The panel asks to be hidden only after a successful save; on failure the form stays open
    ''' with the error shown.
    ''' </summary>
    Private Sub BtnOk_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If save() = False Then Exit Sub
        RaiseEvent HideScreenOk(Favorites.FavoriteID)
    End Sub

    ''' <summary>
    ''' After a Save-and-new, Cancel reports HideScreenOk with the last saved ID so the host can
    ''' react to records already stored. MultipeAdd is set in BtnNew_Click and is not cleared
    ''' anywhere in this class.
    ''' </summary>
    Private Sub BtnCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        If MultipeAdd = False Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(_LastSavedID)
        End If
    End Sub

    ''' <summary>
    ''' All three checks always run and their messages accumulate, so one pass reports every
    ''' problem. Focus is moved in check order, so the last failing field keeps it: an empty Name
    ''' and Url give two messages and leave the caret in TxtUrl. The duplicate-name test runs only
    ''' in Addnew mode, so renaming during an update is not checked here.
    ''' </summary>
    Public Function CheckInput() As Boolean
        CheckInput = True
        Dim ErrorDecription As String = ""
        Dim crlf As String = ""
        ' Line breaks are added only when a message box will be shown; with sound on, the messages
        ' run together for the speaker alone.
        If options.Sound = False Then crlf = vbCrLf
        If status = Mode.Addnew AndAlso Favorites.ExistsName(TxtName.Text) Then
            ErrorDecription += "A record with the Name " & TxtName.Text & " already exists " & crlf
            TxtName.Focus()
            TxtName.Tag = "1"
            TxtName.Tag = "2"
            CheckInput = False
        End If
        If TxtName.Text = "" Then
            ErrorDecription += "Name is a required field. " & crlf
            TxtName.Focus()
            TxtName.Tag = "1"
            TxtName.Tag = "2"
            CheckInput = False
        End If
        If TxtUrl.Text = "" Then
            ErrorDecription += "Url is a required field. " & crlf
            TxtUrl.Focus()
            TxtUrl.Tag = "1"
            TxtUrl.Tag = "2"
            CheckInput = False
        End If
        ' The box is shown only when sound is off, but the text is passed to the speaker either
        ' way.
        If ErrorDecription <> "" Then
            If options.Sound = False Then APControls.clsMessageBox.MessageBoxOK(ErrorDecription, "Input Error", Window.GetWindow(Me))
            speaker.Speak("" & ErrorDecription)
        End If
    End Function

    ''' <summary>
    ''' True once a Save-and-new has saved a record; it changes how Cancel reports back.
    ''' </summary>
    Private Property MultipeAdd() As Boolean

    ''' <summary>
    ''' Saves the current entry, remembers its ID for Cancel, then reopens the form blank in Addnew
    ''' mode with defaults reapplied through ShowForAddNew.
    ''' </summary>
    Private Sub BtnNew_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If save() = False Then Exit Sub
        MultipeAdd = True
        _LastSavedID = Favorites.FavoriteID
        ShowForAddNew()
    End Sub

    ''' <summary>
    ''' Every input field's GotFocus handler below calls ClossPopups, so anything added there
    ''' applies to all fields at once.
    ''' </summary>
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

    Private Sub ChkExcludeCloudWeb_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkExcludeCloudWeb.GotFocus
        ClossPopups()

    End Sub

    Private Sub TxtImageBlock_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtImageBlock.GotFocus
        ClossPopups()

    End Sub

    Private Sub ChkCloudNewWindow_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkCloudNewWindow.GotFocus
        ClossPopups()

    End Sub

    Private Sub TxtWidthTab_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtWidthTab.GotFocus
        ClossPopups()

    End Sub

    Private Sub ChkHidden_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkHidden.GotFocus
        ClossPopups()

    End Sub

    Private Sub TxtSearchInSite_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtSearchInSite.GotFocus
        ClossPopups()

    End Sub

    Private Sub ChkNewWindowSametab_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkNewWindowSametab.GotFocus
        ClossPopups()

    End Sub


    Private Sub ChkOpenRssFeeds_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkOpenRssFeeds.GotFocus
        ClossPopups()

    End Sub
    Public Sub ClossPopups()
        Try
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Only administrators can open the group editor; others get a message and the list is left
    ''' alone. The current choice is captured before the dialog because Init rebuilds the list. The
    ''' rebuild uses a new ClsGroups after the dialog closes so groups added in it appear.
    ''' </summary>
    Public Sub CmbGroupIDButtonClick() Handles CmbGroupID.ButtonClicked
        If user.Administrator Then
            Dim mWindow As New ScrGroupsGrid2()
            Dim mGroupID As Guid = Favorites.GroupID
            If CmbGroupID.SelectedValue <> "" Then mGroupID = New Guid(CmbGroupID.SelectedValue)
            mWindow.Owner = Window.GetWindow(Me)
            mWindow.ShowDialog()
            Dim mgrGroups As New Crm.ClsGroups
            ' The list reselects the entry chosen on screen before the dialog opened, or
            ' Favorites.GroupID when none was chosen.
            CmbGroupID.Init(mgrGroups.DvwGroups, "GroupName", "GroupID", mGroupID)
        Else
            APControls.clsMessageBox.MessageBoxOK("You don't have the user rights to add new categories", "No User Rights", Window.GetWindow(Me))
        End If
    End Sub


#Region "Connection String"
    Private _connectionstring As String
    ''' <summary>
    ''' The setter passes the value to Favorites before storing it, so Favorites must be assigned
    ''' first or the setter throws a NullReferenceException.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(value As String)
            Favorites.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property
#End Region

End Class
