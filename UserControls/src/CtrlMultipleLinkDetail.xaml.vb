' Hosts the editor for one ClsMultipleLink record in add or update mode. The caller assigns
' MultipleLink, then ConnectionString (whose setter passes the value on to MultipleLink),
' optionally fills DefaulValues, and calls ShowForAddNew or ShowForUpdate. Either call sets the
' mode, loads the object and copies its fields into the controls. The OK and New buttons run save,
' which validates with CheckInput, copies the controls back into the object, and calls Update or
' AddNew and then SaveAll. The outcome goes to the host through HideScreenOk or HideScreenCancel,
' and New keeps the form open for another record.
Imports Crm
Imports System.Windows
Imports System.Windows.Media.Effects
Imports APBusinessObjects
Imports APControls
Imports System.Data.SqlClient
Imports RsFeedreaderLight
Imports System.Speech.Synthesis
Imports System.IO.Packaging
Imports System.Windows.Controls.Primitives
Imports System.Security.Cryptography
Imports System.Windows.Threading

Partial Public Class CtrlMultipleLinkDetail
    ''' <summary>
    ''' Raised with the saved record's ID after OK, or with the last ID saved through New when
    ''' Cancel follows one or more New saves.
    ''' </summary>
    Public Event HideScreenOk(ByVal MutipleLinkID As Guid)
    Public Event HideScreenCancel()
    ''' <summary>
    ''' Chosen by ShowForAddNew or ShowForUpdate. save uses it to pick Update or AddNew, and
    ''' CheckInput uses it to limit the duplicate-name check to add mode.
    ''' </summary>
    Dim status As Mode
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
 ''' <summary>
 ''' Inserted into the title, for example "Add new Group" or "Update Group Sales".
 ''' </summary>
 Public WordObject As String = "Group"

    Private _MultipleLink As Crm.ClsMultipleLink
    Private _MutipleLinkID As Guid
    ''' <summary>
    ''' Keys are MultipleLink property names, and Correction applies only the keys that are present.
    ''' </summary>
    Public DefaulValues As New Hashtable

    Public Property MultipleLink() As Crm.ClsMultipleLink
        Get
            Return _MultipleLink
        End Get
        Set(ByVal value As Crm.ClsMultipleLink)
            _MultipleLink = value
        End Set
    End Property
    Public Property MutipleLinkID() As Guid
        Get
            Return _MutipleLinkID
        End Get
        Set(ByVal value As Guid)
            _MutipleLinkID = value
        End Set
    End Property
    ''' <summary>
    ''' Overwrites MultipleLink fields with any preset values. ShowForAddNew calls it right after
    ''' Clear, so the presets land on a blank object.
    ''' </summary>
    Public Sub Correction()

        ' Guid fields go through ToString and New Guid, so a Guid or its string form both work,
        ' and text not in Guid format throws FormatException.
        If DefaulValues.ContainsKey("MutipleLinkID") Then MultipleLink.MutipleLinkID = New Guid(DefaulValues("MutipleLinkID").ToString)
        If DefaulValues.ContainsKey("Name") Then MultipleLink.Name = DefaulValues("Name")
        If DefaulValues.ContainsKey("Description") Then MultipleLink.Description = DefaulValues("Description")
        If DefaulValues.ContainsKey("GroupID") Then MultipleLink.GroupID = New Guid(DefaulValues("GroupID").ToString)
        If DefaulValues.ContainsKey("PrivateItem") Then MultipleLink.PrivateItem = DefaulValues("PrivateItem")
        If DefaulValues.ContainsKey("UserID") Then MultipleLink.UserID = New Guid(DefaulValues("UserID").ToString)

        If DefaulValues.ContainsKey("DefaultValue") Then MultipleLink.DefaultValue = DefaulValues("DefaultValue")
        If DefaulValues.ContainsKey("Sequence") Then MultipleLink.Sequence = DefaulValues("Sequence")
        If DefaulValues.ContainsKey("RemoveTabs") Then MultipleLink.RemoveTabs = DefaulValues("RemoveTabs")
        If DefaulValues.ContainsKey("OneTabView") Then MultipleLink.OneTabView = DefaulValues("OneTabView")
        If DefaulValues.ContainsKey("OneTabItems") Then MultipleLink.OneTabItems = DefaulValues("OneTabItems")
        If DefaulValues.ContainsKey("FitOnePage") Then MultipleLink.FitOnePage = DefaulValues("FitOnePage")
        If DefaulValues.ContainsKey("LinksSameTab") Then MultipleLink.LinksSameTab = DefaulValues("LinksSameTab")
        If DefaulValues.ContainsKey("ImageBlock") Then MultipleLink.ImageBlock = DefaulValues("ImageBlock")
 
 
    End Sub
    Public Sub ShowForAddNew()
        status = Mode.Addnew
        ' Clear must run before Correction, because the reverse order would wipe out the presets.
        MultipleLink.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub
 
    Public Sub ShowForUpdate(ByVal MutipleLinkID As Guid)
        status = Mode.Update
        ' Kept so that save can fetch this same record again before writing to it.
        _MutipleLinkID = MutipleLinkID
        MultipleLink.Fetch(MutipleLinkID)
        ' Built after Fetch so the title shows the stored name.
        txtTitleForm.Text = "Update " & WordObject & " " & MultipleLink.Name
        PutInformationOnTheSreen()
    End Sub

    Public Sub PutInformationOnTheSreen()
        TxtName.Text = MultipleLink.Name
        TxtName.Focus()
        TxtDescription.Text = MultipleLink.Description
        Dim grp As New ClsGroups
        ' Refills the combo from ClsGroups with GroupName as the text and GroupID as the value,
        ' and preselects the record's group.
        CmbGroupID.Init(grp.DvwGroups, "GroupName", "GroupID", MultipleLink.GroupID)
        ChkDefaultValue.IsChecked = MultipleLink.DefaultValue
        ChkRemoveTabs.IsChecked = MultipleLink.RemoveTabs
        ChkOneTabView.IsChecked = MultipleLink.OneTabView
        TxtOneTabItems.Text = MultipleLink.OneTabItems
        ChkFitOnePage.IsChecked = MultipleLink.FitOnePage
        ChkLinksSameTab.IsChecked = MultipleLink.LinksSameTab
        TxtImageBlock.Text = MultipleLink.ImageBlock
 
    End Sub
    ''' <summary>
    ''' Returns False when validation fails or when Update or AddNew reports an error, after showing
    ''' ErrorMessage. Otherwise it returns True.
    ''' </summary>
    Public Function save() As Boolean
        If Not CheckInput() Then Return Nothing
        Refresh.Refresh_MultipleLink = True
        Save = True
        If status = Mode.Update Then
            ' Fetches again in update mode so fields with no control here keep their stored values
            ' before the edited fields are written over them.
            MultipleLink.Fetch(_MutipleLinkID)
        End If

        MultipleLink.Name = TxtName.Text
        MultipleLink.Description = TxtDescription.Text

        ' An empty combo selection leaves the existing GroupID unchanged.
        If CmbGroupID.SelectedValue <> "" Then MultipleLink.GroupID = New Guid(CmbGroupID.SelectedValue)
        MultipleLink.DefaultValue = ChkDefaultValue.IsChecked
        MultipleLink.RemoveTabs = ChkRemoveTabs.IsChecked
        MultipleLink.OneTabView = ChkOneTabView.IsChecked
        ' Blank input becomes "0" in both the textbox and the object, so the object never receives
        ' an empty string.
        If TxtOneTabItems.Text = "" Then TxtOneTabItems.Text = "0"
        MultipleLink.OneTabItems = TxtOneTabItems.Text
        MultipleLink.FitOnePage = ChkFitOnePage.IsChecked
        MultipleLink.LinksSameTab = ChkLinksSameTab.IsChecked
        MultipleLink.ImageBlock = TxtImageBlock.Text

        Select Case status
            Case Mode.Update
                If Not MultipleLink.Update() Then
                    MsgBox(MultipleLink.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    Save = False
                    Exit Function
                End If
            Case Mode.Addnew
                ' Owner and privacy come from the current user only when adding, and an update
                ' keeps the fetched values.
                MultipleLink.UserID = User.UserID
                MultipleLink.PrivateItem = User.PrivateItem

                If Not MultipleLink.AddNew() Then
                    MsgBox(MultipleLink.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    Save = False
                    Exit Function
                End If
        End Select
        ' Reached only when Update or AddNew succeeded, because both failure paths exit early.
        MultipleLink.SaveAll()
    End Function
    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then Exit Sub
        RaiseEvent HideScreenOk(MultipleLink.MutipleLinkID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' Once New has saved something, Cancel reports the last saved ID through HideScreenOk so
        ' the host still learns that records were created.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(_LastSavedMutipleLinkID)
        End If
    End Sub

    ''' <summary>
    ''' Gathers every problem into one message. With sound off, each part ends in a line break and
    ''' the whole text appears in a message box, and speaker.Speak receives the text either way. For
    ''' example, an empty name in add mode yields "Name is a required field. " followed by a line
    ''' break.
    ''' </summary>
    Public Function CheckInput() As Boolean
        CheckInput = True
        Dim sound = "" : If Not options.Sound Then sound = vbCrLf
        Dim msg As String : If status = Mode.Addnew AndAlso MultipleLink.ExistsName(TxtName.Text) Then
            msg = msg & "A record with the Name " & TxtName.Text & " already exists " & sound
            TxtName.Focus() : TxtName.Tag = "1" : TxtName.Tag = "2"
            CheckInput = False
        End If


        If TxtName.Text = "" Then msg = msg & "Name is a required field. " & sound : TxtName.Focus() _
            : TxtName.Tag = "1" : TxtName.Tag = "2" : CheckInput = False




        If msg <> "" Then
            If Not options.Sound Then clsMessageBox.MessageBoxOK(msg, "Input Error", Window.GetWindow(Me))
            speaker.Speak("" & msg)
        End If

    End Function

    Private _MultipeAdd As Boolean
    Private _LastSavedMutipleLinkID As System.Guid
    Private Property MultipeAdd() As Boolean
        Get
            Return _MultipeAdd
        End Get
        Set(ByVal value As Boolean)
            _MultipeAdd = value
        End Set
    End Property

    ''' <summary>
    ''' Saves, records the new ID for a later Cancel, and resets the form through ShowForAddNew,
    ''' which applies DefaulValues again.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        MultipeAdd = True
        _LastSavedMutipleLinkID = MultipleLink.MutipleLinkID
        ShowForAddNew()
    End Sub
    Private Sub TxtName_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtName.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtDescription_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtDescription.GotFocus
        ClossPopups()
    End Sub

    Private Sub CmbGroupID_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmbGroupID.GotFocus
        ClossPopups()
    End Sub
    Private Sub ChkDefaultValue_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkDefaultValue.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkRemoveTabs_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkRemoveTabs.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkOneTabView_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkOneTabView.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtOneTabItems_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtOneTabItems.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkFitOnePage_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkFitOnePage.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkLinksSameTab_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkLinksSameTab.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtImageBlock_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtImageBlock.GotFocus
        ClossPopups()
    End Sub
    Public Sub ClossPopups()
        Try
        Catch
        End Try
 
 
    End Sub

    ''' <summary>
    ''' Only administrators may open the group editor, and other users get a rights message.
    ''' </summary>
    Public Sub CmbGroupIDButtonClick() Handles CmbGroupID.ButtonClicked
        If User.Administrator Then
            Dim scr As New ScrGroupsGrid2
            Dim GroupID As Guid = MultipleLink.GroupID
            ' The current choice is read before the dialog opens so the reloaded list can keep it
            ' selected.
            If CmbGroupID.SelectedValue <> "" Then
                GroupID = New Guid(CmbGroupID.SelectedValue)
            End If
            scr.Owner = Window.GetWindow(Me)
            scr.ShowDialog()
            Dim grp As New ClsGroups
            ' Reloads the list so groups edited in the dialog appear. The selection comes from
            ' the combo's value before the dialog opened, or MultipleLink.GroupID if none.
            CmbGroupID.Init(grp.DvwGroups, "GroupName", "GroupID", GroupID)
        Else
            clsMessageBox.MessageBoxOK("You don't have the user rights to add new categories", "No User Rights", Window.GetWindow(Me))
        End If

      
    End Sub


    Private _connectionstring As String
    ''' <summary>
    ''' The setter writes to MultipleLink, so MultipleLink must be assigned before this property is
    ''' set.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)

            MultipleLink.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property

End Class
