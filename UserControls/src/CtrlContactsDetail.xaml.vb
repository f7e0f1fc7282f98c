Imports System.ComponentModel
Imports System.Windows.Interop
Imports Interfaces
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Effects

Public Class CtrlContactsDetail
    ''' <summary>
    ''' Chooses whether save calls Contacts.Update or Contacts.AddNew, and whether it re-fetches the
    ''' record first.
    ''' </summary>
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    Public Event HideScreenOk(ContactID As Guid)
    Public Event HideScreenCancel()

    Private status As Mode
    ''' <summary>
    ''' Noun placed in the title text, for example "Add new Contacts" or "Update Contacts
    ''' &lt;name&gt;".
    ''' </summary>
    Public WordObject As String = "Contacts"
    Private _Contacts As Crm.ClsContacts
    Private _ContactID As Guid
    ''' <summary>
    ''' Prefilled values keyed by contact property name; Correction applies them only in add-new
    ''' mode, and any absent key leaves that field as Clear left it.
    ''' </summary>
    Public DefaulValues As New Hashtable
    Private _MultipeAdd As Boolean
    Private _connectionstring As String

    Public Property Contacts() As Crm.ClsContacts
        Get
            Return _Contacts
        End Get
        Set(ByVal value As Crm.ClsContacts)
            _Contacts = value
        End Set
    End Property

    Public Property ContactID() As Guid
        Get
            Return _ContactID
        End Get
        Set(ByVal value As Guid)
            _ContactID = value
        End Set
    End Property

    ''' <summary>
    ''' GroupId, GuidSender, GuidReceiver and ContactID are parsed through ToString, so a Guid or a
    ''' Guid string both work, but any other string throws a FormatException; the other keys rely on
    ''' implicit conversion.
    ''' </summary>
    Public Sub Correction()

        If DefaulValues.ContainsKey("ContactID") Then
            Contacts.ContactID = New Guid(DefaulValues("ContactID").ToString)
        End If
        If DefaulValues.ContainsKey("Name") Then
            Contacts.Name = DefaulValues("Name")
        End If
        If DefaulValues.ContainsKey("Description") Then
            Contacts.Description = DefaulValues("Description")
        End If
        If DefaulValues.ContainsKey("CloudWebSite") Then
            Contacts.CloudWebSite = DefaulValues("CloudWebSite")
        End If
        If DefaulValues.ContainsKey("ViewWebCloud") Then
            Contacts.ViewWebCloud = DefaulValues("ViewWebCloud")
        End If
        If DefaulValues.ContainsKey("Startpage") Then
            Contacts.Startpage = DefaulValues("Startpage")
        End If
        If DefaulValues.ContainsKey("GroupId") Then
            Contacts.GroupId = New Guid(DefaulValues("GroupId").ToString)
        End If
        If DefaulValues.ContainsKey("GuidSender") Then
            Contacts.GuidSender = New Guid(DefaulValues("GuidSender").ToString)
        End If
        If DefaulValues.ContainsKey("GuidReceiver") Then
            Contacts.GuidReceiver = New Guid(DefaulValues("GuidReceiver").ToString)
        End If
        If DefaulValues.ContainsKey("Sequence") Then
            Contacts.Sequence = DefaulValues("Sequence")
        End If
        If DefaulValues.ContainsKey("ExcludeCloudWebsite") Then
            Contacts.ExcludeCloudWebsite = CBool(DefaulValues("ExcludeCloudWebsite"))
        End If
        If DefaulValues.ContainsKey("ImageBlock") Then
            Contacts.ImageBlock = DefaulValues("ImageBlock")
        End If
    End Sub

    Public Sub ShowForAddNew()
        status = Mode.Addnew
        ' Clear must run before Correction so that the defaults land on an empty record instead of
        ' being wiped.
        Contacts.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Public Sub ShowForUpdate(ByVal ContactID As Guid)
        status = Mode.Update
        _ContactID = ContactID
        ' The fetch comes before the title so that the title shows the stored Name.
        Contacts.Fetch(ContactID)
        txtTitleForm.Text = "Update " & WordObject & " " & Contacts.Name
        PutInformationOnTheSreen()
    End Sub

    Public Sub PutInformationOnTheSreen()
        TxtName.Text = Contacts.Name
        TxtName.Focus()
        TxtDescription.Text = Contacts.Description
        TxtStartpage.Text = Contacts.Startpage

        Dim ClsGroups As New Crm.ClsGroups
        ' Fills the combo from a freshly created group list, with GroupName as display text and
        ' GroupID as value, preselecting the record's GroupId.
        CmbGroupId.Init(ClsGroups.DvwGroups, "GroupName", "GroupID", Contacts.GroupId)
        ChkExcludeCloudWebsite.IsChecked = Contacts.ExcludeCloudWebsite
        TxtImageBlock.Text = Contacts.ImageBlock
    End Sub

    Public Function save() As Boolean
        ' If validation fails, the function exits with its default result of False, so the caller
        ' stops.
        If CheckInput() = False Then Exit Function
        ' The refresh flag is raised once input is valid, even if the database call below then
        ' fails.
        Refresh.Refresh_Contacts = True
        save = True
        If status = Mode.Update Then
            ' Reloading the stored record means fields that have no control keep their saved
            ' values; only the on-screen fields are overwritten.
            Contacts.Fetch(_ContactID)
        End If
        Contacts.Name = TxtName.Text
        Contacts.Description = TxtDescription.Text
        Contacts.Startpage = TxtStartpage.Text
        ' With no selection, the GroupId already on the record, whether fetched or defaulted, is
        ' kept.
        If Not CmbGroupId.SelectedValue = "" Then
            Contacts.GroupId = New Guid(CmbGroupId.SelectedValue)
        End If
        Contacts.ExcludeCloudWebsite = ChkExcludeCloudWebsite.IsChecked
        Contacts.ImageBlock = TxtImageBlock.Text
        Select Case status
            Case Mode.Update
                If Not Contacts.Update Then
                    MsgBox(Contacts.ErrorMessage, , "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                If Not Contacts.AddNew Then
                    MsgBox(Contacts.ErrorMessage, , "Add new Error")
                    Return False
                End If
        End Select
        ' Reached only after Update or AddNew succeeds, so the True set earlier stays as the
        ' result.
        Contacts.SaveAll()
    End Function

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If save() = False Then Exit Sub
        RaiseEvent HideScreenOk(Contacts.ContactID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After New has saved at least one record, Cancel still reports success with the last
        ' saved ID, so the host can react to the records already added.
        If MultipeAdd = False Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(_ContactID)
        End If
    End Sub

    Function CheckInput() As Boolean
        CheckInput = True
        Dim sInputError As String
        Dim sNoSound As String = ""
        ' With sound off, the messages shown in the box are separated by line breaks; with sound
        ' on, they are only spoken.
        If options.Sound = False Then sNoSound = vbCrLf
        If (TxtName.Text = "") Then
            sInputError = sInputError & "Name" & " is a required field. " & sNoSound
            TxtName.Focus()
            TxtName.Tag = "1"
            TxtName.Tag = "2"
            CheckInput = False
        End If
        If (sInputError <> "") Then
            If options.Sound = False Then
                APControls.clsMessageBox.MessageBoxOK(sInputError, "Input Error", Window.GetWindow(Me))
            End If
            ' The error text goes to the speaker whatever the Sound option is.
            speaker.Speak("" & sInputError)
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
    ''' Saves the current entry, remembers its ID for a later Cancel, and then resets the form for
    ''' another add while the form stays open.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If save() = False Then Exit Sub
        MultipeAdd = True
        _ContactID = Contacts.ContactID
        ShowForAddNew()
    End Sub

    ''' <summary>
    ''' Every field's GotFocus handler routes to ClossPopups.
    ''' </summary>
    Private Sub TxtName_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtName.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtDescription_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtDescription.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtStartpage_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtStartpage.GotFocus
        ClossPopups()
    End Sub

    Private Sub CmbGroupId_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles CmbGroupId.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkExcludeCloudWebsite_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ChkExcludeCloudWebsite.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtImageBlock_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles TxtImageBlock.GotFocus
        ClossPopups()
    End Sub


    Sub ClossPopups()
        Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only administrators may open the group grid; other users get a rights message instead.
    ''' </summary>
    Sub CmbGroupIdButtonClick() Handles CmbGroupId.ButtonClicked
        If user.Administrator Then
            Dim ScrGroupsGrid2 As New ScrGroupsGrid2

            If CmbGroupId.SelectedValue <> "" Then
                Dim nGroupId As Guid = New Guid(CmbGroupId.SelectedValue)
            End If
            ScrGroupsGrid2.Owner = Window.GetWindow(Me)
            ' The grid is modal, so the combo reload below runs only after it closes, and groups
            ' added there then appear in the list.
            ScrGroupsGrid2.ShowDialog()
            Dim ClsGroups = New Crm.ClsGroups
            ' Reselects the record's stored GroupId, not the value chosen on screen before the
            ' grid was opened.
            CmbGroupId.Init(ClsGroups.DvwGroups, "GroupName", "GroupID", Contacts.GroupId)
        Else
            APControls.clsMessageBox.MessageBoxOK("You don't have the user rights to add new categories", "No User Rights", Window.GetWindow(Me))
        End If
    End Sub

    Public Property ConnectionString As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            ' Contacts must already be assigned before this property is set, because the value is
            ' pushed straight into it.
            Contacts.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property
End Class
