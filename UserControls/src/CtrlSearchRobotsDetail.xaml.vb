' Shows one search robot record from a ClsSearchRobots object in a WPF form so the user can add or
' edit it. The caller assigns SearchRobots and ConnectionString, may fill DefaulValues, then calls
' ShowForAddNew or ShowForUpdate. Those methods set the status field, load the object and copy it
' onto the controls. OK runs CheckInput and save, which copy the controls back to the object, add
' or update it, and raise HideScreenOk with the record's ID. Cancel raises HideScreenCancel,
' unless New has already saved a record.
Imports Crm.ClsSearchRobots.SearchRobotsFields
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class CtrlSearchRobotsDetail
    Inherits UserControl

    'Standard zaken voor ieder detail scherm
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    ''' <summary>
    ''' Raised by OK with the ID of the record just saved. Cancel also raises it, with the last ID
    ''' saved through New, once New has been used.
    ''' </summary>
    Public Event HideScreenOk(ByVal SearchRobotsID As Guid)
    Public Event HideScreenCancel()

    ''' <summary>
    ''' Set only by the Show methods. It decides whether save adds or updates and whether CheckInput
    ''' runs the duplicate-name check.
    ''' </summary>
    Private status As Mode
    ''' <summary>
    ''' Used in the form title, for example "Add new Search Robot".
    ''' </summary>
    Public WordObject As String = "Search Robot"
  
    Private _SearchRobots As Crm.ClsSearchRobots
    Private _SearchRobotsID As Guid

    ''' <summary>
    ''' Keys are field names of the record, such as "Name" or "GroupID". Correction reads them each
    ''' time the form is shown for adding.
    ''' </summary>
    Public DefaulValues As New Collections.Hashtable

    ''' <summary>
    ''' Both are set by BtnNew_Click and change what Cancel reports. Nothing here sets the flag back
    ''' to False.
    ''' </summary>
    Private _MultipeAdd As Boolean
    Private _LastSavedID As Guid

    Private _connectionstring As String

#Region "Initialisation and Definitions"

    ''' <summary>
    ''' Must be assigned before ConnectionString is set and before any Show or save call, because
    ''' all of them dereference it.
    ''' </summary>
    Public Property SearchRobots() As Crm.ClsSearchRobots
        Get
            Return _SearchRobots
        End Get
        Set(ByVal value As Crm.ClsSearchRobots)
            _SearchRobots = value
        End Set
    End Property

    Public Property SearchRobotsID() As Guid
        Get
            Return _SearchRobotsID
        End Get
        Set(ByVal value As Guid)
            _SearchRobotsID = value
        End Set
    End Property

    ''' <summary>
    ''' Copies each key that is present onto the record and leaves every other field as it was. For
    ''' example, a table holding only "Name" and "Hidden" changes just those two fields. Guid fields
    ''' go through ToString and New Guid, so the value may be a Guid or a Guid string. The other
    ''' fields are assigned directly and rely on implicit conversion.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("SearchRobotsID") Then
            SearchRobots.SearchRobotsID = New Guid(DefaulValues("SearchRobotsID").ToString)
        End If
        If DefaulValues.ContainsKey("Name") Then
            SearchRobots.Name = DefaulValues("Name")
        End If
        If DefaulValues.ContainsKey("Url") Then
            SearchRobots.Url = DefaulValues("Url")
        End If
        If DefaulValues.ContainsKey("DualView") Then
            SearchRobots.DualView = DefaulValues("DualView")
        End If
        If DefaulValues.ContainsKey("GroupID") Then
            SearchRobots.GroupID = New Guid(DefaulValues("GroupID").ToString)
        End If
        If DefaulValues.ContainsKey("RemoveTabs") Then
            SearchRobots.RemoveTabs = DefaulValues("RemoveTabs")
        End If
        If DefaulValues.ContainsKey("AutoLoad") Then
            SearchRobots.AutoLoad = DefaulValues("AutoLoad")
        End If
        If DefaulValues.ContainsKey("OpenLinksNewScreen") Then
            SearchRobots.OpenLinksNewScreen = DefaulValues("OpenLinksNewScreen")
        End If
        If DefaulValues.ContainsKey("TitleTag") Then
            SearchRobots.TitleTag = DefaulValues("TitleTag")
        End If
        If DefaulValues.ContainsKey("NeverClose") Then
            SearchRobots.NeverClose = DefaulValues("NeverClose")
        End If
        If DefaulValues.ContainsKey("PrivateItem") Then
            SearchRobots.PrivateItem = DefaulValues("PrivateItem")
        End If
        If DefaulValues.ContainsKey("UserID") Then
            SearchRobots.UserID = New Guid(DefaulValues("UserID").ToString)
        End If
        If DefaulValues.ContainsKey("Sequence") Then
            SearchRobots.Sequence = DefaulValues("Sequence")
        End If
        If DefaulValues.ContainsKey("Description") Then
            SearchRobots.Description = DefaulValues("Description")
        End If
        If DefaulValues.ContainsKey("ImageBlock") Then
            SearchRobots.ImageBlock = DefaulValues("ImageBlock")
        End If
        If DefaulValues.ContainsKey("DefaultValue") Then
            SearchRobots.DefaultValue = DefaulValues("DefaultValue")
        End If
        If DefaulValues.ContainsKey("WidthTab") Then
            SearchRobots.WidthTab = DefaulValues("WidthTab")
        End If
        If DefaulValues.ContainsKey("Hidden") Then
            SearchRobots.Hidden = DefaulValues("Hidden")
        End If
        If DefaulValues.ContainsKey("DualWidth") Then
            SearchRobots.DualWidth = DefaulValues("DualWidth")
        End If
        If DefaulValues.ContainsKey("OpenRssFeeds") Then
            SearchRobots.OpenRssFeeds = DefaulValues("OpenRssFeeds")
        End If
    End Sub

#End Region

#Region "Show"

    ''' <summary>
    ''' Clear runs first, then Correction, so the defaults overwrite the cleared values before
    ''' PutInformationOnTheSreen copies them to the controls.
    ''' </summary>
    Public Sub ShowForAddNew()
        'Standard zaken voor ieder detail scherm
        status = Mode.Addnew
        SearchRobots.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    ''' <summary>
    ''' The ID is kept in _SearchRobotsID so that save can fetch the record again. The fetch comes
    ''' before the title so the title shows the stored name.
    ''' </summary>
    Public Sub ShowForUpdate(ByVal SearchRobotsID As Guid)
        'Standard zaken voor ieder detail scherm
        status = Mode.Update
        _SearchRobotsID = SearchRobotsID
        SearchRobots.Fetch(SearchRobotsID)
        txtTitleForm.Text = "Update " & WordObject & " " & SearchRobots.Name
        PutInformationOnTheSreen()
    End Sub

    ''' <summary>
    ''' Copies the object onto the controls in one direction only. Fields such as UserID,
    ''' PrivateItem, Sequence, TitleTag, OpenLinksNewScreen and DualWidth have no control here.
    ''' </summary>
    Public Sub PutInformationOnTheSreen()
        TxtName.Text = SearchRobots.Name
        TxtName.Focus()
        TxtUrl.Text = SearchRobots.Url
        ChkDualView.IsChecked = SearchRobots.DualView
        Dim groups As New Crm.ClsGroups
        ' The group list is rebuilt from a new ClsGroups on each call, with the record's current
        ' GroupID preselected.
        CmbGroupID.Init(groups.DvwGroups, "GroupName", "GroupID", SearchRobots.GroupID)
        ChkRemoveTabs.IsChecked = SearchRobots.RemoveTabs
        ChkAutoLoad.IsChecked = SearchRobots.AutoLoad
        ChkNeverClose.IsChecked = SearchRobots.NeverClose
        TxtDescription.Text = SearchRobots.Description
        TxtImageBlock.Text = SearchRobots.ImageBlock
        ChkDefaultValue.IsChecked = SearchRobots.DefaultValue
        ' The numeric width is converted implicitly to text for the box.
        TxtWidthTab.Text = SearchRobots.WidthTab
        ChkHidden.IsChecked = SearchRobots.Hidden
        ChkOpenRssFeeds.IsChecked = SearchRobots.OpenRssFeeds
    End Sub

#End Region

#Region "Save"

    ''' <summary>
    ''' Returns False (the default value) when CheckInput fails. It returns False after showing the
    ''' error message when Update or AddNew fails. Otherwise it returns True.
    ''' </summary>
    Public Function save() As Boolean
        If Not CheckInput() Then Exit Function

        ' The refresh flag is set before the write, so it stays set even when Update or AddNew
        ' then fails.
        Refresh.Refresh_SearchRobots = True
        save = True
        ' In update mode the record is fetched again first, so fields with no control keep their
        ' stored values while the shown fields are overwritten.
        If status = Mode.Update Then SearchRobots.Fetch(_SearchRobotsID)
        SearchRobots.Name = TxtName.Text
        SearchRobots.Url = TxtUrl.Text
        SearchRobots.DualView = CBool(ChkDualView.IsChecked)
        ' With nothing selected, GroupID keeps the value it already had: the fetched one, or the
        ' one left by Clear and Correction when adding.
        If CmbGroupID.SelectedValue <> "" Then
            SearchRobots.GroupID = New Guid(CmbGroupID.SelectedValue)
        End If
        SearchRobots.RemoveTabs = CBool(ChkRemoveTabs.IsChecked)
        SearchRobots.AutoLoad = CBool(ChkAutoLoad.IsChecked)
        SearchRobots.NeverClose = CBool(ChkNeverClose.IsChecked)
        SearchRobots.Description = TxtDescription.Text
        SearchRobots.ImageBlock = TxtImageBlock.Text
        SearchRobots.DefaultValue = CBool(ChkDefaultValue.IsChecked)
        ' An empty width is written back into the box as "0" before conversion. Any other text
        ' has already been checked by CheckInput.
        If TxtWidthTab.Text = "" Then TxtWidthTab.Text = "0"
        ' For example, "250" becomes 250, and a blank box becomes 0 through the line above.
        SearchRobots.WidthTab = CLng(TxtWidthTab.Text)
        SearchRobots.Hidden = CBool(ChkHidden.IsChecked)
        SearchRobots.OpenRssFeeds = CBool(ChkOpenRssFeeds.IsChecked)
        Select Case status
            Case Mode.Update
                If SearchRobots.Update = False Then
                    MsgBox(SearchRobots.ErrorMessage, MsgBoxStyle.OkOnly + MsgBoxStyle.OkOnly, "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                ' Only new records are stamped with the current user's ID and PrivateItem setting.
                ' Updates leave the stored values.
                SearchRobots.UserID = user.UserID
                SearchRobots.PrivateItem = user.PrivateItem
                If Not SearchRobots.AddNew() Then
                    MsgBox(SearchRobots.ErrorMessage, MsgBoxStyle.OkOnly + MsgBoxStyle.OkOnly, "Add new Error")
                    Return False
                End If
        End Select
        ' Reached only after Update or AddNew has succeeded.
        SearchRobots.SaveAll()
    End Function

#End Region

#Region "Buttons"

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        ' The ID is read from the object after saving and passed to the event.
        If Not save() Then Exit Sub
        RaiseEvent HideScreenOk(SearchRobots.SearchRobotsID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After New has saved at least one record, Cancel reports the last saved ID through
        ' HideScreenOk instead of a plain cancel.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(_LastSavedID)
        End If
    End Sub

    ''' <summary>
    ''' Runs every check and gathers all failures into one message instead of stopping at the first.
    ''' Each failing control takes focus, so the last failing one keeps it.
    ''' </summary>
    Public Function CheckInput() As Boolean
        CheckInput = True
        ' With sound on, the messages are joined without line breaks, for speech.
        Dim CrLf As String = ""
        If Not options.Sound Then CrLf = vbCrLf
        Dim ErrorMessage As String
        ' Only in add mode, so an update may keep the record's existing name.
        If status = Mode.Addnew AndAlso SearchRobots.ExistsName(TxtName.Text) Then
            ErrorMessage &= "A record with the Name " & TxtName.Text & " already exists " & CrLf
            TxtName.Focus()
            TxtName.Tag = "1"
            TxtName.Tag = "2"
            CheckInput = False
        End If
        If TxtName.Text = "" Then
            ErrorMessage &= "Name is a required field. " & CrLf
            TxtName.Focus()
            TxtName.Tag = "1"
            TxtName.Tag = "2"
            CheckInput = False
        End If
        If TxtUrl.Text = "" Then
            ErrorMessage &= "Url is a required field. " & CrLf
            TxtUrl.Focus()
            TxtUrl.Tag = "1"
            TxtUrl.Tag = "2"
            CheckInput = False
        End If
        ' Only non-empty text is tested. CLng throws for text such as "abc", which is reported as
        ' an error. An empty box is turned into "0" later by save.
        If TxtWidthTab.Text <> "" Then
            Try
                Dim WidthValue As Long = CLng(TxtWidthTab.Text)
            Catch ex As Exception
                ErrorMessage &= "Width must be a number. " & CrLf
                TxtWidthTab.Focus()
                TxtWidthTab.Tag = "1"
                TxtWidthTab.Tag = "2"
                CheckInput = False
            End Try
        End If

        ' ErrorMessage starts as Nothing, and VB compares Nothing as equal to "", so nothing is
        ' shown or spoken when every check passes.
        If ErrorMessage <> "" Then
            ' The message box appears only when sound is off. The message is spoken either way.
            If Not options.Sound Then APControls.clsMessageBox.MessageBoxOK(ErrorMessage, "Input Error", Window.GetWindow(Me))
            speaker.Speak("" & ErrorMessage)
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

    ''' <summary>
    ''' Saves, remembers the new ID for Cancel, then clears the form back to add mode so another
    ''' record can be entered with the same defaults.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        _LastSavedID = SearchRobots.SearchRobotsID
        MultipeAdd = True
        ShowForAddNew()
    End Sub

#End Region

#Region "Got Focus"

    ''' <summary>
    ''' Each GotFocus handler in this region does the same thing: it calls ClossPopups.
    ''' </summary>
    Private Sub TxtName_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtName.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtUrl_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtUrl.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkDualView_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkDualView.GotFocus
        ClossPopups()
    End Sub

    Private Sub CmbGroupID_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmbGroupID.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkRemoveTabs_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkRemoveTabs.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkAutoLoad_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkAutoLoad.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkNeverClose_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkNeverClose.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtDescription_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtDescription.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtImageBlock_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtImageBlock.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkDefaultValue_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkDefaultValue.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtWidthTab_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtWidthTab.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkHidden_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkHidden.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkOpenRssFeeds_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkOpenRssFeeds.GotFocus
        ClossPopups()
    End Sub


#End Region

#Region "Closs other popups"

    Public Sub ClossPopups()
        Try
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "DropDownData"

    ''' <summary>
    ''' Only administrators may open the group editor. Afterwards the list is reloaded so groups
    ''' added there appear, and the selection is the combo's value before the dialog opened, or
    ''' the record's GroupID if none.
    ''' </summary>
    Public Sub CmbGroupIDButtonClick() Handles CmbGroupID.ButtonClicked
        If user.Administrator = True Then
            Dim CustomerDetail As New ScrGroupsGrid2
            ' The selection is captured before the dialog opens because Init rebuilds the combo
            ' list afterwards.
            Dim SelectedGuid As Guid = SearchRobots.GroupID
            If CmbGroupID.SelectedValue <> "" Then
                SelectedGuid = New Guid(CmbGroupID.SelectedValue)
            End If
            CustomerDetail.Owner = Window.GetWindow(Me)
            CustomerDetail.ShowDialog()
            Dim uc As New Crm.ClsGroups
            CmbGroupID.Init(uc.DvwGroups, "GroupName", "GroupID", SelectedGuid)
        Else
            APControls.clsMessageBox.MessageBoxOK("You don't have the user rights to add new categories", "No User Rights", Window.GetWindow(Me))
        End If
    End Sub
#End Region

    ''' <summary>
    ''' The setter passes the value to SearchRobots before storing its own copy, so SearchRobots
    ''' must already be assigned. The getter returns only the stored copy.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            SearchRobots.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property


End Class
