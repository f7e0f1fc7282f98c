' Edits one Windows program record in a WPF form, either as a new record or as a change to an
' existing one, working on the ClsWindowsProgram held in WindowsProgram. A host calls
' ShowForAddNew or ShowForUpdate to load the record and fill the controls. save then validates
' with CheckInput, copies the controls back onto the record, and calls AddNew or Update followed
' by SaveAll. The status field set by the Show methods decides which branch save takes, so one of
' them must run before save. The two events tell the host to close the form, and on OK they pass
' the ID of the saved record.
Imports System.Windows
Imports Crm

Partial Public Class CtrlWindowsProgramDetail

    ''' <summary>
    ''' Raised after a successful OK save, and also by Cancel after one or more saves through the
    ''' New button, carrying the ID of the saved record.
    ''' </summary>
    Public Event HideScreenOk(ByVal WindowProgramID As Guid)
    Public Event HideScreenCancel()

    ''' <summary>
    ''' Set by ShowForAddNew and ShowForUpdate; save and CheckInput branch on it.
    ''' </summary>
    Private status As Mode

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    ''' <summary>
    ''' Noun placed into the form title, so the title reads "Add new Windows", or "Update Windows "
    ''' followed by the record's Name.
    ''' </summary>
    Public WordObject As String = "Windows"

    Public Property WindowsProgram() As ClsWindowsProgram

    Public Property WindowProgramID() As Guid

    ''' <summary>
    ''' Field name to value pairs that Correction applies to a freshly cleared record when adding;
    ''' only keys that are present are copied.
    ''' </summary>
    Public DefaulValues As New Hashtable


    ''' <summary>
    ''' Overwrites fields of WindowsProgram with any matching DefaulValues entries. The
    ''' WindowProgramID, UserID and GroupID values are rebuilt by passing their text to the Guid
    ''' constructor, so those entries must hold text in a Guid format. The other values are assigned
    ''' as stored, so their runtime types must convert to the property types.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("WindowProgramID") Then WindowsProgram.WindowProgramID = New Guid(DefaulValues("WindowProgramID").ToString)
        If DefaulValues.ContainsKey("Name") Then WindowsProgram.Name = DefaulValues("Name")
        If DefaulValues.ContainsKey("FileName") Then WindowsProgram.FileName = DefaulValues("FileName")
        If DefaulValues.ContainsKey("Description") Then WindowsProgram.Description = DefaulValues("Description")
        If DefaulValues.ContainsKey("StartUpMap") Then WindowsProgram.StartUpMap = DefaulValues("StartUpMap")
        If DefaulValues.ContainsKey("Arguments") Then WindowsProgram.Arguments = DefaulValues("Arguments")
        If DefaulValues.ContainsKey("Action") Then WindowsProgram.Action = DefaulValues("Action")
        If DefaulValues.ContainsKey("InstallationFile") Then WindowsProgram.InstallationFile = DefaulValues("InstallationFile")
        If DefaulValues.ContainsKey("InstallationKey") Then WindowsProgram.InstallationKey = DefaulValues("InstallationKey")
        If DefaulValues.ContainsKey("PrivateItem") Then WindowsProgram.PrivateItem = DefaulValues("PrivateItem")
        If DefaulValues.ContainsKey("UserID") Then WindowsProgram.UserID = New Guid(DefaulValues("UserID").ToString)
        If DefaulValues.ContainsKey("GroupID") Then WindowsProgram.GroupID = New Guid(DefaulValues("GroupID").ToString)
        If DefaulValues.ContainsKey("Sequence") Then WindowsProgram.Sequence = DefaulValues("Sequence")
        If DefaulValues.ContainsKey("ImageBlock") Then WindowsProgram.ImageBlock = DefaulValues("ImageBlock")
        If DefaulValues.ContainsKey("Hidden") Then WindowsProgram.Hidden = DefaulValues("Hidden")
        If DefaulValues.ContainsKey("FavoriteID") Then WindowsProgram.FavoriteID = DefaulValues("FavoriteID")
    End Sub

    Public Sub ShowForAddNew()

        Me.status = Mode.Addnew
        ' Clearing before defaults are applied keeps values from a previous edit from carrying
        ' over, which lets the New button reuse the form for the next record.
        WindowsProgram.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Public Sub ShowForUpdate(ByVal WindowProgramID As Guid)

        Me.status = Mode.Update
        ' Stored so that save can reload the same record before copying the edited values onto it.
        _WindowProgramID = WindowProgramID
        WindowsProgram.Fetch(WindowProgramID)
        txtTitleForm.Text = "Update " & WordObject & " " & WindowsProgram.Name
        PutInformationOnTheSreen()
    End Sub

    Public Sub PutInformationOnTheSreen()
        ' UserID, PrivateItem, Sequence and FavoriteID have no control here and stay only on the
        ' record.
        TxtName.Text = WindowsProgram.Name
        TxtName.Focus()
        TxtFileName.Text = WindowsProgram.FileName
        TxtDescription.Text = WindowsProgram.Description
        TxtStartUpMap.Text = WindowsProgram.StartUpMap
        TxtArguments.Text = WindowsProgram.Arguments
        TxtAction.Text = WindowsProgram.Action
        TxtInstallationFile.Text = WindowsProgram.InstallationFile
        TxtInstallationKey.Text = WindowsProgram.InstallationKey
        Dim grs As New ClsGroups

        ' A new ClsGroups supplies the group list on each call; the combo shows GroupName, uses
        ' GroupID as its value, and preselects the record's group.
        CmbGroupID.Init(grs.DvwGroups, "GroupName", "GroupID", WindowsProgram.GroupID)

        TxtImageBlock.Text = WindowsProgram.ImageBlock
        ChkHidden.IsChecked = WindowsProgram.Hidden

    End Sub

    ''' <summary>
    ''' Returns False when validation or the database call fails. When CheckInput fails, Exit
    ''' Function runs before save is assigned, so the result stays at the Boolean default of False.
    ''' </summary>
    Public Function save() As Boolean
        If Not CheckInput() Then
            Exit Function
        End If
        ' The refresh flag is raised before the write, so it stays set even if Update or AddNew
        ' later fails.
        Refresh.Refresh_WindowsProgram = True
        save = True
        ' In update mode the stored record is reloaded first, so fields without a control keep
        ' their stored values and only the on-screen fields are overwritten.
        If status = Mode.Update Then WindowsProgram.Fetch(Me._WindowProgramID)
        WindowsProgram.Name = TxtName.Text
        WindowsProgram.FileName = TxtFileName.Text
        WindowsProgram.Description = TxtDescription.Text
        WindowsProgram.StartUpMap = TxtStartUpMap.Text
        WindowsProgram.Arguments = TxtArguments.Text
        WindowsProgram.Action = TxtAction.Text
        WindowsProgram.InstallationFile = TxtInstallationFile.Text
        WindowsProgram.InstallationKey = TxtInstallationKey.Text
        ' An empty selection leaves GroupID unchanged instead of clearing it.
        If CmbGroupID.SelectedValue <> "" Then WindowsProgram.GroupID = New Guid(CmbGroupID.SelectedValue)

        WindowsProgram.ImageBlock = TxtImageBlock.Text
        WindowsProgram.Hidden = ChkHidden.IsChecked

        Select Case status
            Case Mode.Update
                If Not WindowsProgram.Update Then
                    MsgBox(WindowsProgram.ErrorMessage, , "Update Error")
                    save = False
                    Exit Function
                End If

            Case Mode.Addnew
                ' New records take their owner and privacy flag from the current user object, so
                ' any DefaulValues entries for UserID and PrivateItem are replaced here.
                WindowsProgram.UserID = user.UserID
                WindowsProgram.PrivateItem = user.PrivateItem
                If Not WindowsProgram.AddNew Then
                    MsgBox(WindowsProgram.ErrorMessage, , "Add new Error")
                    save = False
                    Exit Function
                End If
        End Select
        ' Reached only after a successful Update or AddNew, because both failure paths exit first.
        WindowsProgram.SaveAll()
    End Function

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then Exit Sub
        ' The ID read here is the one the record holds after save.
        RaiseEvent HideScreenOk(WindowsProgram.WindowProgramID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After at least one save through New, Cancel reports OK with the last saved ID so the
        ' host can react to the saved records; otherwise it reports a plain cancel.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(_LastSavedWindowProgramID)
        End If
    End Sub

    ''' <summary>
    ''' Collects every failed check into one message instead of stopping at the first. With sound
    ''' off, each message ends in a line break and a message box is shown; in both cases the text is
    ''' also passed to speaker.Speak. Focus ends on the last failing field, for example FileName
    ''' when both Name and FileName are empty.
    ''' </summary>
    Public Function CheckInput() As Boolean
        CheckInput = True
        Dim separator As String = ""
        If options.Sound = False Then separator = vbNewLine
        Dim info As String
        ' The duplicate-name check runs only when adding, so a rename during an update is not
        ' checked here.
        If status = Mode.Addnew AndAlso WindowsProgram.ExistsName(TxtName.Text) Then
            info &= "A record with the Name " & TxtName.Text & " already exists " & separator
            TxtName.Focus()
            TxtName.Tag = "1"

            TxtName.Tag = "2"
            CheckInput = False
        End If

        If TxtName.Text = "" Then
            info &= "Name is a required field. " & separator
            TxtName.Focus()
            TxtName.Tag = "1"
            TxtName.Tag = "2"
            CheckInput = False
        End If

        If TxtFileName.Text = "" Then
            info &= "FileName is a required field. " & separator
            TxtFileName.Focus()
            TxtFileName.Tag = "1"
            TxtFileName.Tag = "2"
            CheckInput = False
        End If


        If info <> "" Then
            If options.Sound = False Then APControls.clsMessageBox.MessageBoxOK(info, "Input Error", Window.GetWindow(Me))
            speaker.Speak("" & info)
        End If

    End Function

    Private _LastSavedWindowProgramID As System.Guid
    Private Property MultipeAdd() As Boolean

    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        ' A failed save leaves the form with its input. A successful one remembers the new ID for
        ' Cancel and resets the form for another record.
        If Not save() Then Exit Sub
        MultipeAdd = True
        _LastSavedWindowProgramID = WindowsProgram.WindowProgramID
        ShowForAddNew()
    End Sub

    Private Sub TxtName_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtName.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtFileName_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtFileName.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtDescription_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtDescription.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtStartUpMap_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtStartUpMap.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtArguments_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtArguments.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtAction_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtAction.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtInstallationFile_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtInstallationFile.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtInstallationKey_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtInstallationKey.GotFocus
        ClossPopups()
    End Sub

    Private Sub CmbGroupID_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmbGroupID.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtImageBlock_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtImageBlock.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkHidden_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkHidden.GotFocus
        ClossPopups()
    End Sub

    Public Sub ClossPopups()
        Try
        Catch ex As Exception
            'ignore
        End Try
    End Sub

    ''' <summary>
    ''' Only administrators may open the groups dialog. The current choice is captured before
    ''' ShowDialog, which blocks until the dialog closes.
    ''' </summary>
    Public Sub CmbGroupIDButtonClick() Handles CmbGroupID.ButtonClicked

        If user.Administrator Then
            Dim ScrGroupsGrid As New ScrGroupsGrid2
            Dim gro As ClsGroups
            Dim id As Guid = WindowsProgram.GroupID
            If CmbGroupID.SelectedValue <> "" Then id = New Guid(CmbGroupID.SelectedValue)
            ScrGroupsGrid.Owner = Window.GetWindow(Me)
            ScrGroupsGrid.ShowDialog()
            gro = New ClsGroups
            ' The categories are reloaded after the dialog so added ones appear. The selection is
            ' kept as chosen on screen, or the record's GroupID when nothing was chosen.
            CmbGroupID.Init(gro.DvwGroups, "GroupName", "GroupID", id)

        Else
            APControls.clsMessageBox.MessageBoxOK("You don't have the user rights to add new categories", "No User Rights", Window.GetWindow(Me))
        End If
    End Sub


    Private _connectionstring As String
    ''' <summary>
    ''' Setting this also passes the value to WindowsProgram, so the record object must exist before
    ''' the property is set.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            WindowsProgram.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property

End Class
