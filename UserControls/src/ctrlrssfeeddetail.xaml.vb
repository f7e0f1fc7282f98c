' A WPF user control for adding or editing one RSS feed record through a Crm.ClsRssFeed object.
' The caller assigns RssFeed, then ConnectionString, optionally fills DefaulValues, and calls
' ShowForAddNew or ShowForUpdate. Those methods set the mode, load or clear the record and copy it
' into the form. OK and New both run save, which validates with CheckInput, copies the form back
' and adds or updates. The outcome reaches the host through HideScreenOk or HideScreenCancel, and
' after any New-save, Cancel also reports HideScreenOk with the last saved ID.
Imports System.Windows
Imports System.Windows.Controls
Imports APControls

Partial Public Class CtrlRssFeedDetail
    Inherits UserControl


#Region "Dim"
    ''' <summary>
    ''' Raised by OK after a successful save, or by Cancel once New has saved at least one record,
    ''' with that record's ID.
    ''' </summary>
    Public Event HideScreenOk(ByVal RssFeedID As Guid)
    Public Event HideScreenCancel()
    ''' <summary>
    ''' Set only by ShowForAddNew and ShowForUpdate. One of them must run before save, because the
    ''' default 0 matches neither Mode member.
    ''' </summary>
    Dim status As Mode
    ''' <summary>
    ''' Inserted into the title text, e.g. "Add new RssFeed" or "Update RssFeed " followed by the
    ''' feed name.
    ''' </summary>
    Public WordObject As String = "RssFeed"
    Private _RssFeed As Crm.ClsRssFeed
    Private _RssFeedID As Guid
    ''' <summary>
    ''' Keys that match a record field name are copied onto a freshly cleared record by Correction.
    ''' Lookups use exact, case-sensitive key strings.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Set to True by BtnNew and not reset anywhere in this class, so later Cancel clicks keep
    ''' reporting _LastSavedRssFeedID.
    ''' </summary>
    Private _MultipeAdd As Boolean
    Private _LastSavedRssFeedID As System.Guid
    Private _connectionstring As String
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Must be assigned before ConnectionString, the Show methods or save, since all of them
    ''' dereference it.
    ''' </summary>
    Public Property RssFeed() As Crm.ClsRssFeed
        Get
            Return _RssFeed
        End Get
        Set(ByVal value As Crm.ClsRssFeed)
            _RssFeed = value
        End Set
    End Property

    Public Property RssFeedID() As Guid
        Get
            Return _RssFeedID
        End Get
        Set(ByVal value As Guid)
            _RssFeedID = value
        End Set
    End Property
#End Region

    Public Sub Correction()
        ' Each key is applied only if present. Guid fields are parsed from ToString, so a Guid or
        ' its text both work, but malformed text throws FormatException.
        If DefaulValues.ContainsKey("RssFeedID") Then RssFeed.RssFeedID = New Guid(DefaulValues("RssFeedID").ToString)
        If DefaulValues.ContainsKey("Name") Then RssFeed.Name = DefaulValues("Name")
        If DefaulValues.ContainsKey("Url") Then RssFeed.Url = DefaulValues("Url")
        If DefaulValues.ContainsKey("Website") Then RssFeed.Website = DefaulValues("Website")
        If DefaulValues.ContainsKey("Description") Then RssFeed.Description = DefaulValues("Description")
        If DefaulValues.ContainsKey("GroupID") Then RssFeed.GroupID = New Guid(DefaulValues("GroupID").ToString)
        If DefaulValues.ContainsKey("NeverClose") Then RssFeed.NeverClose = CBool(DefaulValues("NeverClose"))
        If DefaulValues.ContainsKey("PrivateItem") Then RssFeed.PrivateItem = CBool(DefaulValues("PrivateItem"))
        If DefaulValues.ContainsKey("UserID") Then RssFeed.UserID = New Guid(DefaulValues("UserID").ToString)
        ' CLng and CBool throw InvalidCastException for values they cannot convert, e.g. the
        ' string "abc".
        If DefaulValues.ContainsKey("Sequence") Then RssFeed.Sequence = CLng(DefaulValues("Sequence"))
        If DefaulValues.ContainsKey("RefreshByOpen") Then RssFeed.RefreshByOpen = CBool(DefaulValues("RefreshByOpen"))

        If DefaulValues.ContainsKey("Refresh") Then RssFeed.Refresh = CBool(DefaulValues("Refresh"))
        If DefaulValues.ContainsKey("RefreshSeconds") Then RssFeed.RefreshSeconds = CLng(DefaulValues("RefreshSeconds"))
        If DefaulValues.ContainsKey("LastUpdate") Then RssFeed.LastUpdate = DefaulValues("LastUpdate")
        If DefaulValues.ContainsKey("WidthTab") Then RssFeed.WidthTab = CLng(DefaulValues("WidthTab"))
        If DefaulValues.ContainsKey("AutoOpenlinks") Then RssFeed.AutoOpenlinks = CBool(DefaulValues("AutoOpenlinks"))
        If DefaulValues.ContainsKey("ImageBlock") Then RssFeed.ImageBlock = DefaulValues("ImageBlock")
        If DefaulValues.ContainsKey("Hidden") Then RssFeed.Hidden = CBool(DefaulValues("Hidden"))
        If DefaulValues.ContainsKey("MaxState") Then RssFeed.MaxState = CBool(DefaulValues("MaxState"))
        If DefaulValues.ContainsKey("heightScreen") Then RssFeed.heightScreen = CLng(DefaulValues("heightScreen"))
        If DefaulValues.ContainsKey("Encoding") Then RssFeed.Encoding = DefaulValues("Encoding")
        If DefaulValues.ContainsKey("GroupIdentifier") Then RssFeed.GroupIdentifier = New Guid(DefaulValues("GroupIdentifier").ToString)

    End Sub

    ''' <summary>
    ''' Clear must come before Correction so defaults survive, and Correction before
    ''' PutInformationOnTheSreen so the defaults appear in the form.
    ''' </summary>
    Public Sub ShowForAddNew()
        status = Mode.Addnew
        RssFeed.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " + WordObject
    End Sub

    Public Sub ShowForUpdate(ByVal RssFeedID As Guid)
        status = Mode.Update
        ' Stored so save can refetch the same record before overwriting it.
        _RssFeedID = RssFeedID
        RssFeed.Fetch(RssFeedID)
        ' Built after Fetch so the title shows the loaded Name.
        txtTitleForm.Text = "Update " + WordObject + " " + RssFeed.Name
        PutInformationOnTheSreen()

    End Sub

    ''' <summary>
    ''' Copies only the fields the form edits. Others, such as Sequence or RefreshSeconds, stay on
    ''' the record untouched.
    ''' </summary>
    Public Sub PutInformationOnTheSreen()
        Me.TxtName.Text = RssFeed.Name
        TxtName.Focus()
        Me.TxtUrl.Text = RssFeed.Url
        Me.TxtWebsite.Text = RssFeed.Website
        Me.TxtDescription.Text = RssFeed.Description
        Dim froup As New Crm.ClsGroups()
        ' Reloads the group list on every call and preselects the record's GroupID.
        Me.CmbGroupID.Init(froup.DvwGroups, "GroupName", "GroupID", RssFeed.GroupID)
        Me.ChkNeverClose.IsChecked = RssFeed.NeverClose
        Me.ChkRefreshByOpen.IsChecked = RssFeed.RefreshByOpen
        Me.TxtImageBlock.Text = RssFeed.ImageBlock
        Me.ChkHidden.IsChecked = RssFeed.Hidden
        Me.TxtEncoding.SelectedValue = RssFeed.Encoding
    End Sub

    ''' <summary>
    ''' Returns False when validation fails or when AddNew or Update fails, after showing the
    ''' record's ErrorMessage. Otherwise it calls SaveAll and returns True.
    ''' </summary>
    Public Function save() As Boolean
        If Not CheckInput() Then
            Return False
        End If
        ' Set before the add or update runs, so the flag is raised even when that step later
        ' fails.
        Refresh.Refresh_RssFeed = True
        Dim returnvalue As Boolean = True

        If status = Mode.Update Then
            ' Refetching in update mode gives the stored record a fresh start, so fields absent
            ' from the form keep their database values.
            RssFeed.Fetch(Me._RssFeedID)
        End If
        RssFeed.Name = TxtName.Text
        RssFeed.Url = TxtUrl.Text
        RssFeed.Website = TxtWebsite.Text
        RssFeed.Description = TxtDescription.Text
        ' An empty selection leaves GroupID as it was, e.g. a GroupID default from Correction or
        ' the fetched value.
        If Me.CmbGroupID.SelectedValue <> "" Then RssFeed.GroupID = New Guid(Me.CmbGroupID.SelectedValue)
        RssFeed.NeverClose = Me.ChkNeverClose.IsChecked
        RssFeed.RefreshByOpen = Me.ChkRefreshByOpen.IsChecked
        RssFeed.ImageBlock = Me.TxtImageBlock.Text
        RssFeed.Hidden = Me.ChkHidden.IsChecked
        RssFeed.Encoding = Me.TxtEncoding.SelectedValue
        Select Case status
            Case Mode.Update
                If Not RssFeed.Update Then
                    MsgBox(RssFeed.ErrorMessage, , "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                ' Owner and privacy come from the current user only when adding. Updates keep the
                ' stored values.
                RssFeed.UserID = user.UserID
                RssFeed.PrivateItem = user.PrivateItem
                If Not RssFeed.AddNew() Then
                    MsgBox(RssFeed.ErrorMessage, , "Add new Error")
                    Return False
                End If
        End Select
        ' Reached only after the chosen add or update branch succeeded.
        RssFeed.SaveAll()

        Return returnvalue
    End Function


    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then Exit Sub
        ' Reports the ID read from the record after save has finished.
        RaiseEvent HideScreenOk(RssFeed.RssFeedID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After one or more New-saves, Cancel reports OK with the last saved ID so the host still
        ' learns that records were added.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(_LastSavedRssFeedID)
        End If

    End Sub

    ''' <summary>
    ''' Gathers every failed rule into one message before reporting. The duplicate-name check runs
    ''' only when adding, so an update to an existing name passes this check.
    ''' </summary>
    Public Function CheckInput() As Boolean
        Dim returnvalue As Boolean = True
        Dim strErrores As String = ""

        Dim nl As String = ""
        ' Messages are separated by line breaks only when sound is off. With sound on, they are
        ' spoken as one run of text.
        If Not options.Sound Then nl = vbNewLine
        If status = Mode.Addnew AndAlso RssFeed.ExistsName(Me.TxtName.Text) Then
            strErrores += "A record with the Name " + Me.TxtName.Text + " already exists " & nl
            TxtName.Focus()
            TxtName.Tag = "1"
            TxtName.Tag = "2"
            returnvalue = False
        End If
        ' Runs after the duplicate check, so an empty name in add mode is still passed to
        ' ExistsName first.
        If TxtName.Text = "" Then
            strErrores += "Name is a required field. " + nl
            TxtName.Focus()
            TxtName.Tag = "1"
            TxtName.Tag = "2"
            returnvalue = False
        End If

        If strErrores <> "" Then
            ' With sound on, no box is shown and the errors are only spoken. Speak is called in
            ' both cases.
            If Not options.Sound Then clsMessageBox.MessageBoxOK(strErrores, "Input Error", Window.GetWindow(Me))
            speaker.Speak("" + strErrores)
        End If
        Return returnvalue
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
    ''' Saves the current record, remembers its ID, then resets the form for another add. status
    ''' stays Addnew, so the next OK or New also adds.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        MultipeAdd = True
        _LastSavedRssFeedID = RssFeed.RssFeedID
        ShowForAddNew()
    End Sub


#Region "Click Have no security Information"

    Private Sub TxtName_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtName.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtUrl_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtUrl.GotFocus
        ClossPopups()
    End Sub

    Private Sub HPUrl_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles HPUrl.Click
        ' Passes the raw text box contents, so unsaved edits are what gets opened.
        CommonLib.CommonFunctions.NavigateTo(TxtUrl.Text)
    End Sub
    Private Sub TxtWebsite_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtWebsite.GotFocus
        ClossPopups()
    End Sub

    Private Sub HPWebsite_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles HPWebsite.Click
        CommonLib.CommonFunctions.NavigateTo(TxtWebsite.Text)
    End Sub

    Private Sub TxtDescription_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtDescription.GotFocus
        ClossPopups()
    End Sub

    Private Sub CmbGroupID_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmbGroupID.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkNeverClose_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkNeverClose.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkRefreshByOpen_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkRefreshByOpen.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtImageBlock_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtImageBlock.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkHidden_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkHidden.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtEncoding_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtEncoding.GotFocus
        ClossPopups()
    End Sub

    ''' <summary>
    ''' Called whenever any field gains focus, so the URL and website popups never stay open while
    ''' another field is edited. Any exception from closing them is swallowed.
    ''' </summary>
    Public Sub ClossPopups()
        Try
            PopUrl.IsOpen = False
            PopWebsite.IsOpen = False
        Catch
        End Try
    End Sub
#End Region


#Region "Click Have Security Information"



    ''' <summary>
    ''' Only administrators can open the groups dialog. Others get a message and the combo is left
    ''' as it was.
    ''' </summary>
    Public Sub CmbGroupIDButtonClick() Handles CmbGroupID.ButtonClicked

        If user.Administrator Then
            Dim scr As New ScrGroupsGrid2
            ' The selection is captured before the dialog opens because the combo is rebuilt
            ' afterwards.
            Dim selectedValue As Guid = RssFeed.GroupID
            If CmbGroupID.SelectedValue <> "" Then
                selectedValue = New Guid(CmbGroupID.SelectedValue)
            End If
            scr.Owner = Window.GetWindow(Me)
            scr.ShowDialog()
            Dim g As New Crm.ClsGroups
            ' Reloads the list so groups added in the dialog appear, then selects the value
            ' selected before the dialog opened, or the record's GroupID if none was selected.
            Me.CmbGroupID.Init(g.DvwGroups, "GroupName", "GroupID", selectedValue)
        Else
            clsMessageBox.MessageBoxOK("You don't have the user rights to add new categories", "No User Rights", Window.GetWindow(Me))
        End If

    End Sub

#End Region


    ''' <summary>
    ''' The getter returns only the local copy. The setter also forwards the value to RssFeed, so
    ''' RssFeed must already be assigned.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal Value As String)

            RssFeed.ConnectionStringDatabase = Value
            _connectionstring = Value
        End Set
    End Property


    ''' <summary>
    ''' Values start at 1, so an unset status of 0 falls outside both members.
    ''' </summary>
    Private Enum Mode As Integer
        Update = 1
        Addnew = 2
    End Enum

End Class
