' Edits one multiple-search record and reports back to its host through the HideScreenOk and
' HideScreenCancel events. The host assigns MultipleSearch and then ConnectionString, may fill
' DefaulValues, and then calls ShowForAddNew or ShowForUpdate. Those calls set the mode and copy
' the record onto the controls. The OK and New buttons go through save, which validates the input,
' copies the controls back into the record and persists it as an add or an update according to the
' mode. The MultipleSearch object and the status field are the state shared by every step.
Imports Indigo
Imports APScreen.Refresh
Imports Crm
Imports APControls.clsMessageBox

''' <summary>
''' Interaction logic for CtrlMultipleSearchDetail.xaml
''' </summary>
Partial Public Class CtrlMultipleSearchDetail

#Region "Properties"

    ''' <summary>
    ''' Carries the record's MultipeSearchID so the host can select or reload the record that was
    ''' saved.
    ''' </summary>
    Public Event HideScreenOk(ByVal MultipeSearchID As Guid)
    Public Event HideScreenCancel()
    ''' <summary>
    ''' Set only by ShowForAddNew and ShowForUpdate, so one of them must run before save or
    ''' CheckInput, which both branch on it.
    ''' </summary>
    Private status As Mode

    Public WordObject As String = "Search Plus"
    Private _MultipleSearch As ClsMultipleSearch
    Private _MultipeSearchID As Guid

    ''' <summary>
    ''' Read only by Correction, which runs in add-new mode after the record is cleared, so these
    ''' values act as defaults for new records.
    ''' </summary>
    Public DefaulValues As New Collections.Hashtable

    Public Property MultipleSearch() As ClsMultipleSearch
        Get
            Return _MultipleSearch
        End Get
        Set(ByVal value As ClsMultipleSearch)
            _MultipleSearch = value
        End Set
    End Property

    Public Property MultipeSearchID() As Guid
        Get
            Return _MultipeSearchID
        End Get
        Set(ByVal value As Guid)
            _MultipeSearchID = value
        End Set
    End Property

#End Region

#Region "Start"

    ''' <summary>
    ''' Each key that is present overwrites one field and other keys are ignored; Guid fields go
    ''' through ToString, so a Guid or its string form both work, while the other values rely on
    ''' implicit conversion.
    ''' </summary>
    Public Sub Correction()

        If DefaulValues.ContainsKey("MultipeSearchID") Then MultipleSearch.MultipeSearchID = New Guid(DefaulValues("MultipeSearchID").ToString)
        If DefaulValues.ContainsKey("Name") Then MultipleSearch.Name = DefaulValues("Name")
        If DefaulValues.ContainsKey("Description") Then MultipleSearch.Description = DefaulValues("Description")
        If DefaulValues.ContainsKey("GroupID") Then MultipleSearch.GroupID = New Guid(DefaulValues("GroupID").ToString)
        If DefaulValues.ContainsKey("NeverClose") Then MultipleSearch.NeverClose = DefaulValues("NeverClose")
        If DefaulValues.ContainsKey("PrivateItem") Then MultipleSearch.PrivateItem = DefaulValues("PrivateItem")
        If DefaulValues.ContainsKey("UserID") Then MultipleSearch.UserID = New Guid(DefaulValues("UserID").ToString)
        If DefaulValues.ContainsKey("Sequence") Then MultipleSearch.Sequence = DefaulValues("Sequence")
        If DefaulValues.ContainsKey("RemoveTabs") Then MultipleSearch.RemoveTabs = DefaulValues("RemoveTabs")
        If DefaulValues.ContainsKey("ImageBlock") Then MultipleSearch.ImageBlock = DefaulValues("ImageBlock")
        If DefaulValues.ContainsKey("Hidden") Then MultipleSearch.Hidden = DefaulValues("Hidden")

    End Sub

    ''' <summary>
    ''' Clear runs before Correction so the defaults land on a blank record before the controls are
    ''' filled from it.
    ''' </summary>
    Public Sub ShowForAddNew()
        status = Mode.Addnew
        MultipleSearch.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    ''' <summary>
    ''' The record is fetched before the title is built so the title shows the stored Name.
    ''' </summary>
    Public Sub ShowForUpdate(ByVal MultipeSearchID As Guid)
        status = Mode.Update
        _MultipeSearchID = MultipeSearchID
        MultipleSearch.Fetch(MultipeSearchID)
        txtTitleForm.Text = "Update " & WordObject & " " & MultipleSearch.Name

        PutInformationOnTheSreen()
    End Sub

    Public Sub PutInformationOnTheSreen()
        TxtName.Text = MultipleSearch.Name
        TxtName.Focus()
        TxtDescription.Text = MultipleSearch.Description

        ' A new ClsGroups is built on each call so the combo lists the current groups and
        ' preselects the record's GroupID.
        Dim Groups As New Crm.ClsGroups()
        CmbGroupID.Init(Groups.DvwGroups, "GroupName", "GroupID", MultipleSearch.GroupID)
        ChkNeverClose.IsChecked = MultipleSearch.NeverClose
        ChkRemoveTabs.IsChecked = MultipleSearch.RemoveTabs

        TxtImageBlock.Text = MultipleSearch.ImageBlock
        ChkHidden.IsChecked = MultipleSearch.Hidden

    End Sub

    ''' <summary>
    ''' Returns False without a message when CheckInput fails, because the function exits before its
    ''' return value is set.
    ''' </summary>
    Public Function save() As Boolean

        If Not CheckInput() Then
            Exit Function
        End If

        Refresh.Refresh_MultipleSearch = True
        save = True

        ' Fetching again discards stale changes, so fields that are not on screen, such as UserID,
        ' PrivateItem and Sequence, keep their stored values.
        If status = Mode.Update Then
            MultipleSearch.Fetch(_MultipeSearchID)
        End If

        MultipleSearch.Name = TxtName.Text
        MultipleSearch.Description = TxtDescription.Text

        ' An empty selection leaves GroupID as fetched, cleared or defaulted.
        If CmbGroupID.SelectedValue <> "" Then MultipleSearch.GroupID = New Guid(CmbGroupID.SelectedValue)
        MultipleSearch.NeverClose = ChkNeverClose.IsChecked
        MultipleSearch.RemoveTabs = ChkRemoveTabs.IsChecked

        MultipleSearch.ImageBlock = TxtImageBlock.Text
        MultipleSearch.Hidden = ChkHidden.IsChecked


        Select Case status
            Case Mode.Update
                If Not MultipleSearch.Update Then
                    MsgBox(MultipleSearch.ErrorMessage, , "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                ' Owner and privacy come from the current user only on add, so an update keeps the
                ' original owner.
                MultipleSearch.UserID = user.UserID
                MultipleSearch.PrivateItem = user.PrivateItem
                If (Not MultipleSearch.AddNew()) Then
                    MsgBox(MultipleSearch.ErrorMessage, , "Add new Error")
                    Return False
                End If
        End Select
        ' Reached only when Update or AddNew succeeded.
        MultipleSearch.SaveAll()
    End Function

#End Region

#Region "Buttons"

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        ' The host is told to close only after a successful save.
        If Not save() Then Exit Sub
        RaiseEvent HideScreenOk(MultipleSearch.MultipeSearchID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' Once BtnNew has saved a record, Cancel reports OK so the host still picks up the records
        ' already added.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(MultipleSearch.MultipeSearchID)
        End If
    End Sub

#End Region

#Region "Check Input"

    Public Function CheckInput() As Boolean
        Dim MessageText As String
        CheckInput = True

        Dim sPoint As String = ""
        ' A line break separates messages only when they are shown in a box rather than only
        ' spoken.
        If options.Sound = False Then sPoint = vbCrLf

        ' Update mode skips the duplicate check, so renaming a record onto an existing name is not
        ' caught here.
        If status = Mode.Addnew Then    ' only on addnew we will check if the record already exists
            If MultipleSearch.ExistsName(TxtName.Text) Then
                MessageText = MessageText & "A record with the Name " & TxtName.Text & " already exists " & sPoint
                TxtName.Focus()
                TxtName.Tag = "1"
                TxtName.Tag = "2"
                CheckInput = False
            End If
        End If


        ' An empty MessageText means every check passed; otherwise the text is always spoken and
        ' also boxed when sound is off.
        If MessageText <> "" Then
            If options.Sound = False Then MessageBoxOK(MessageText, "Input Error", Window.GetWindow(Me))
            speaker.Speak("" & MessageText)
        End If

    End Function

#End Region

#Region "Add"

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    Private Property MultipeAdd() As Boolean
    ''' <summary>
    ''' Saves the current record and then resets the form for another new one, keeping the screen
    ''' open.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub

        MultipeAdd = True
        ShowForAddNew()
    End Sub

#End Region

#Region "Got Focus"

    ''' <summary>
    ''' Each editable control calls ClossPopups when it gains focus.
    ''' </summary>
    Private Sub TxtName_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtName.GotFocus
        ClossPopups()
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

    Private Sub ChkRemoveTabs_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkRemoveTabs.GotFocus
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

        Catch : End Try
    End Sub

#End Region

    
    ''' <summary>
    ''' Only administrators may open the group editor. Afterward the list is reloaded so new groups
    ''' appear, reselecting the on-screen choice, or the stored GroupID when none was chosen.
    ''' </summary>
    Public Sub CmbGroupIDButtonClick() Handles CmbGroupID.ButtonClicked
        If user.Administrator Then
            Dim scrd As New ScrGroupsGrid2
            Dim selectedgroup As Guid = MultipleSearch.GroupID
            If CmbGroupID.SelectedValue <> "" Then selectedgroup = New Guid(CmbGroupID.SelectedValue)
            ' Setting Owner keeps the modal group editor tied to this control's window.
            scrd.Owner = Window.GetWindow(Me)
            scrd.ShowDialog()
            Dim Groups As New Crm.ClsGroups()
            CmbGroupID.Init(Groups.DvwGroups, "GroupName", "GroupID", selectedgroup)
        Else
            MessageBoxOK("You don't have the user rights to add new categories", "No User Rights", Window.GetWindow(Me))
        End If
    End Sub


#Region "Modules"


    Private _connectionstring As String
    ''' <summary>
    ''' The setter forwards the value to MultipleSearch, so MultipleSearch must be assigned before
    ''' this property is set, or the assignment fails on Nothing.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            MultipleSearch.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property

#End Region

End Class
