' Provides a WPF form for adding or editing one contact detail record: name, URL, link type,
' description, group, image URL and two flags. The caller assigns ContactDetail and then
' ConnectionString, may fill DefaulValues and WordObject, and then calls ShowForAddNew or
' ShowForUpdate, which set the mode and fill the fields. OK runs CheckInput, copies the fields
' back into ContactDetail, calls Update or AddNew according to the mode, then calls SaveAll and
' raises HideScreenOk. New saves in the same way, remembers the saved ID and clears the form for
' another entry, so a later Cancel reports HideScreenOk with that ID.
Imports APSecurity
Imports Crm
Imports APControls
Imports APConstants
Imports ControlLibrary
Imports APFunctions
Imports System.Windows
Imports System.Windows.Controls


Partial Public Class CtrlContactDetailDetail
    Inherits UserControl

    ''' <summary>
    ''' Raised by OK after a successful save, carrying the saved record's ID, or by Cancel once New
    ''' has saved at least one record, carrying the last ID saved that way.
    ''' </summary>
    Public Event HideScreenOk(ByVal ContactDetailID As Guid)
    Public Event HideScreenCancel()

    ''' <summary>
    ''' The mode decides whether save calls Update (after re-fetching) or AddNew; only ShowForAddNew
    ''' and ShowForUpdate set it, so one of them must run before save.
    ''' </summary>
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Dim status As Mode
    ''' <summary>
    ''' Text placed in the title; for example, "link" gives "Add new link" or "Update link "
    ''' followed by the record's name.
    ''' </summary>
    Public WordObject As String = ""
    Private _ContactDetail As ClsContactDetail
    Public Property ContactDetail() As ClsContactDetail
        Get
            Return _ContactDetail
        End Get
        Set(ByVal value As ClsContactDetail)
            _ContactDetail = value
        End Set
    End Property
    Private _ContactDetailID As Guid
    Public Property ContactDetailID() As Guid
        Get
            Return _ContactDetailID
        End Get
        Set(ByVal value As Guid)
            _ContactDetailID = value
        End Set
    End Property
    ''' <summary>
    ''' Keys must match the property names used in Correction exactly; the two ID entries go through
    ''' ToString into a Guid, so either a Guid or its string form works.
    ''' </summary>
    Public DefaulValues As New Hashtable

    ''' <summary>
    ''' Only properties whose key is present are overwritten, and the rest keep whatever Clear left.
    ''' A value that CType cannot convert, such as "abc" for Sequence, throws.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("ContactDetailID") Then ContactDetail.ContactDetailID = New Guid(DefaulValues("ContactDetailID").ToString)
        If DefaulValues.ContainsKey("Name") Then ContactDetail.Name = CType(DefaulValues("Name"), String)
        If DefaulValues.ContainsKey("DetailUrl") Then ContactDetail.DetailUrl = CType(DefaulValues("DetailUrl"), String)
        If DefaulValues.ContainsKey("DetailType") Then ContactDetail.DetailType = CType(DefaulValues("DetailType"), Long)
        If DefaulValues.ContainsKey("Description") Then ContactDetail.Description = CType(DefaulValues("Description"), String)
        If DefaulValues.ContainsKey("ContactID") Then ContactDetail.ContactID = New Guid(DefaulValues("ContactID").ToString)
        If DefaulValues.ContainsKey("Sequence") Then ContactDetail.Sequence = CType(DefaulValues("Sequence"), Long)
        If DefaulValues.ContainsKey("GroupName") Then ContactDetail.GroupName = CType(DefaulValues("GroupName"), String)
        If DefaulValues.ContainsKey("ImageUrl") Then ContactDetail.ImageUrl = CType(DefaulValues("ImageUrl"), String)
        If DefaulValues.ContainsKey("ExcludeCloudWebsite") Then ContactDetail.ExcludeCloudWebsite = CType(DefaulValues("ExcludeCloudWebsite"), Boolean)
        If DefaulValues.ContainsKey("CloudNewWindow") Then ContactDetail.CloudNewWindow = CType(DefaulValues("CloudNewWindow"), Boolean)
    End Sub

    ''' <summary>
    ''' Clear must come before Correction so the defaults survive, and both must come before the
    ''' screen is filled.
    ''' </summary>
    Public Sub ShowForAddNew()
        status = Mode.Addnew
        ContactDetail.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Public Sub ShowForUpdate(ByVal ContactDetailID As Guid)
        status = Mode.Update
        ' The ID is kept so save can re-fetch the same record before writing the edits.
        _ContactDetailID = ContactDetailID
        ContactDetail.Fetch(ContactDetailID)
        txtTitleForm.Text = "Update " & WordObject & " " & ContactDetail.Name
        PutInformationOnTheSreen()
    End Sub

    Public Sub PutInformationOnTheSreen()
        TxtName.Text = ContactDetail.Name
        TxtName.Focus()
        TxtDetailUrl.Text = ContactDetail.DetailUrl
        Dim objClsContactLinkType As New ClsContactLinkType()
        ' The combo is rebuilt from the link-type list on every call, showing LinkType, keyed by
        ' ContactLinkTypeID, with the current DetailType preselected as a string.
        CmbDetailType.Init(objClsContactLinkType.DvwContactLinkType, "LinkType", "ContactLinkTypeID", CStr(ContactDetail.DetailType))
        TxtDescription.Text = ContactDetail.Description
        TxtGroupName.Text = ContactDetail.GroupName
        TxtImageUrl.Text = ContactDetail.ImageUrl
        ChkExcludeCloudWebsite.IsChecked = ContactDetail.ExcludeCloudWebsite
        ChkCloudNewWindow.IsChecked = ContactDetail.CloudNewWindow
    End Sub

    ''' <summary>
    ''' Returns False when validation fails or when Update or AddNew reports failure. The refresh
    ''' flag is set as soon as validation passes, even if the store step later fails.
    ''' </summary>
    Public Function save() As Boolean
        save = False
        If CheckInput() = False Then
            Exit Function
        End If
        Refresh.Refresh_ContactDetail = True
        save = True
        ' In update mode the record is re-fetched first, so any properties not shown on this form
        ' come from the stored record rather than from the copy loaded earlier.
        If status = Mode.Update Then ContactDetail.Fetch(_ContactDetailID)
        ContactDetail.Name = TxtName.Text
        ContactDetail.DetailUrl = TxtDetailUrl.Text
        ' An empty selected value leaves DetailType unchanged.
        If Not CmbDetailType.SelectedValue.ToString() = "" Then ContactDetail.DetailType = CLng(CmbDetailType.SelectedValue)
        ContactDetail.Description = TxtDescription.Text
        ContactDetail.GroupName = TxtGroupName.Text
        ContactDetail.ImageUrl = TxtImageUrl.Text
        ContactDetail.ExcludeCloudWebsite = CBool(ChkExcludeCloudWebsite.IsChecked)
        ContactDetail.CloudNewWindow = CBool(ChkCloudNewWindow.IsChecked)
        Select Case status
            Case Mode.Update
                Dim resultupdate As Boolean = ContactDetail.Update()
                ' On failure the stored error message is shown, save returns False and SaveAll is
                ' skipped.
                If resultupdate = False Then
                    MsgBox(ContactDetail.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    save = False
                    Exit Function
                End If
            Case Mode.Addnew
                Dim resultAddNew As Boolean = ContactDetail.AddNew()
                If resultAddNew = False Then
                    MsgBox(ContactDetail.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    save = False
                    Exit Function
                End If
        End Select

        ' Reached only after Update or AddNew returned True.
        ContactDetail.SaveAll()
    End Function

    Private Sub BtnOk_Click(sender As Object, e As RoutedEventArgs) Handles BtnOK.Click
        ' If save fails, the form stays open so the user can correct the input.
        If save() = False Then Exit Sub
        RaiseEvent HideScreenOk(ContactDetail.ContactDetailID)
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As RoutedEventArgs) Handles BtnCancel.Click
        ' After one or more New saves, Cancel still reports the last saved ID so the caller can
        ' react to the records that were added.
        If MultipeAdd = False Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(_LastSavedID)
        End If
    End Sub

    ''' <summary>
    ''' Both required fields are checked, so one message lists every missing field, and focus ends
    ''' on the last invalid one, which is the URL field when both are empty. When options.Sound is
    ''' False, Caption adds a line break between messages and a message box is shown.
    ''' </summary>
    Public Function CheckInput() As Boolean
        CheckInput = True
        Dim Caption As String = ""
        Dim ContentType As String = ""
        If options.Sound = False Then Caption = vbCrLf
        If status = Mode.Addnew Then
        End If
        Dim Warning As String
        If TxtName.Text = "" Then
            Warning = Warning & "Name is a required field. " & Caption
            TxtName.Focus()
            TxtName.Tag = "1"
            TxtName.Tag = "2"
            CheckInput = False
        End If
        If TxtDetailUrl.Text = "" Then
            Warning = Warning & "Url is a required field. " & Caption
            TxtDetailUrl.Focus()
            TxtDetailUrl.Tag = "1"
            TxtDetailUrl.Tag = "2"
            CheckInput = False
        End If
        If Not Warning = "" Then
            If options.Sound = False Then
                clsMessageBox.MessageBoxOK(Warning, "Input Error", Window.GetWindow(Me))
            End If
            ' The warning goes to the speaker whenever one exists, whatever the sound option.
            speaker.Speak(ContentType & Warning)
        End If
    End Function

    Private _MultipeAdd As Boolean
    Private _LastSavedID As Guid
    Private Property MultipeAdd() As Boolean
        Get
            Return _MultipeAdd
        End Get
        Set(ByVal value As Boolean)
            _MultipeAdd = value
        End Set
    End Property

    ''' <summary>
    ''' On a successful save, the form switches to add mode for the next entry, so even after
    ''' ShowForUpdate the following save calls AddNew.
    ''' </summary>
    Private Sub BtnNew_Click(sender As Object, e As RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        MultipeAdd = True
        _LastSavedID = ContactDetail.ContactDetailID
        ShowForAddNew()
    End Sub

    ''' <summary>
    ''' Each field's GotFocus handler calls ClossPopups.
    ''' </summary>
    Private Sub TxtName_GotFocus(sender As Object, e As RoutedEventArgs) Handles TxtName.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtDetailUrl_GotFocus(sender As Object, e As RoutedEventArgs) Handles TxtDetailUrl.GotFocus
        ClossPopups()
    End Sub

    Private Sub CmbDetailType_GotFocus(sender As Object, e As RoutedEventArgs) Handles CmbDetailType.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtDescription_GotFocus(sender As Object, e As RoutedEventArgs) Handles TxtDescription.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtGroupName_GotFocus(sender As Object, e As RoutedEventArgs) Handles TxtGroupName.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtImageUrl_GotFocus(sender As Object, e As RoutedEventArgs) Handles TxtImageUrl.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkExcludeCloudWebsite_GotFocus(sender As Object, e As RoutedEventArgs) Handles ChkExcludeCloudWebsite.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkCloudNewWindow_GotFocus(sender As Object, e As RoutedEventArgs) Handles ChkCloudNewWindow.GotFocus
        ClossPopups()
    End Sub

    Public Sub ClossPopups()
        Try
        Catch ex As Exception
        End Try

    End Sub

    Private _connectionstring As String

    ''' <summary>
    ''' The setter passes the value on to ContactDetail, so ContactDetail must be assigned before
    ''' this property is set. The getter returns the locally kept copy.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            ContactDetail.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property

End Class
