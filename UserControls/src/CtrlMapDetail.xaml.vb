' Edits one Crm.ClsMap record, either a new one or an existing one, in a detail form.
' ShowForAddNew clears Map and overlays DefaulValues through Correction, while ShowForUpdate
' fetches the record by id; both then copy Map into the controls with PutInformationOnTheSreen and
' record the mode in status. save validates through CheckInput, copies the controls back into Map,
' and then adds or updates the record. The OK and New buttons call save, and the host hears the
' outcome through HideScreenOk or HideScreenCancel. Map must be assigned before any of this,
' including before ConnectionString, whose setter writes through to it.
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Win32
Imports interfaces
Imports System.ComponentModel
Partial Public Class CtrlMapDetail
    Inherits System.Windows.Controls.UserControl


    Public Event HideScreenOk(ByVal MapID As Guid)
    Public Event HideScreenCancel()
    ''' <summary>
    ''' Holds its default value 0 until one of the Show methods runs, and 0 matches neither Mode
    ''' value. In that state save skips both the AddNew and Update branches but still calls SaveAll.
    ''' </summary>
    Private status As Mode
    ''' <summary>
    ''' Noun inserted into the form title, as in "Add new Folders" or "Update Folders &lt;name&gt;".
    ''' </summary>
    Public WordObject As String = "Folders"
    Dim _Map As Crm.ClsMap
    Dim _MapID As Guid
    ''' <summary>
    ''' Optional field presets for new records, keyed by ClsMap property name and applied by
    ''' Correction. Any key that is absent leaves the cleared value in place.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Set by BtnNew and never reset in this code, so after one save-and-new the Cancel button
    ''' reports success instead of cancel.
    ''' </summary>
    Dim _MultipeAdd As Boolean
    Private _connectionstring As String
    Public Property Map() As Crm.ClsMap
        Get
            Return _Map
        End Get
        Set(ByVal value As Crm.ClsMap)
            _Map = value
        End Set
    End Property

    Public Property MapID() As Guid
        Get
            Return _MapID
        End Get
        Set(ByVal value As Guid)
            _MapID = value
        End Set
    End Property

    Public Sub Correction()
        ' Guid-valued keys are rebuilt from ToString, so the stored value may be either a Guid or
        ' its string form. A string that does not parse throws here.
        If DefaulValues.ContainsKey("MapID") Then Map.MapID = New Guid(DefaulValues.Item("MapID").ToString)
        If DefaulValues.ContainsKey("Name") Then Map.Name = DefaulValues.Item("Name")
        If DefaulValues.ContainsKey("Map") Then Map.Map = DefaulValues.Item("Map")
        If DefaulValues.ContainsKey("SpecialMapID") Then Map.SpecialMapID = DefaulValues.Item("SpecialMapID")
        If DefaulValues.ContainsKey("UseSpecialMap") Then Map.UseSpecialMap = DefaulValues.Item("UseSpecialMap")
        If DefaulValues.ContainsKey("Description") Then Map.Description = DefaulValues.Item("Description")
        If DefaulValues.ContainsKey("GroupID") Then Map.GroupID = New Guid(DefaulValues.Item("GroupID").ToString)
        If DefaulValues.ContainsKey("NeverClose") Then Map.NeverClose = DefaulValues.Item("NeverClose")
        If DefaulValues.ContainsKey("PrivateItem") Then Map.PrivateItem = DefaulValues.Item("PrivateItem")
        If DefaulValues.ContainsKey("UserID") Then Map.UserID = New Guid(DefaulValues.Item("UserID").ToString)
        If DefaulValues.ContainsKey("Sequence") Then Map.Sequence = DefaulValues.Item("Sequence")
        If DefaulValues.ContainsKey("WidthTab") Then Map.WidthTab = DefaulValues.Item("WidthTab")
        If DefaulValues.ContainsKey("ImageBlock") Then Map.ImageBlock = DefaulValues.Item("ImageBlock")
        If DefaulValues.ContainsKey("Hidden") Then Map.Hidden = DefaulValues.Item("Hidden")
    End Sub
    Public Sub ShowForAddNew()
        status = Mode.Addnew
        ' Clear must run before Correction so that the presets land on an empty record rather than
        ' on the previous one.
        Map.Clear()
        Correction()
        PutInformationOnTheSreen()
        Me.txtTitleForm.Text = "Add new " & WordObject

    End Sub

    Public Sub ShowForUpdate(ByVal MapID As Guid)
        status = Mode.Update
        _MapID = MapID
        ' Fetch runs before the title is built so that Map.Name holds the stored name rather than
        ' a stale one.
        Map.Fetch(MapID)
        Me.txtTitleForm.Text = "Update " & WordObject & " " & Map.Name
        PutInformationOnTheSreen()

    End Sub

    Public Sub PutInformationOnTheSreen()

        Me.TxtName.Text = Map.Name
        TxtName.Focus()
        TxtMap.Text = Map.Map
        ' A new list source is created on each call, so every display of the form rebinds the
        ' combo to current data and preselects the record's value.
        Dim Maps As New Crm.ClsMapSpecial
        Me.CmbSpecialMapID.Init(Maps.DvwMapSpecial, "NameSpecialMap", "MapSpecialID", Map.SpecialMapID)

        Me.ChkUseSpecialMap.IsChecked = Map.UseSpecialMap
        TxtDescription.Text = Map.Description
        Dim Groups1 As New Crm.ClsGroups
        Me.CmbGroupID.Init(Groups1.DvwGroups, "GroupName", "GroupID", Map.GroupID)

        Me.ChkNeverClose.IsChecked = Map.NeverClose
        TxtWidthTab.Text = Map.WidthTab
        Me.TxtImageBlock.Text = Map.ImageBlock
        Me.ChkHidden.IsChecked = Map.Hidden
    End Sub

    Public Function save() As Boolean
        ' On failed validation the function exits with its default result False, and nothing is
        ' written to Map.
        If CheckInput() = False Then Exit Function
        Refresh.Refresh_Map = True
        save = True
        If status = Mode.Update Then
            ' Re-reads the stored record so that properties not shown on this form keep their
            ' saved values. Only the fields below are overwritten.
            Map.Fetch(_MapID)
        End If
        Map.Name = TxtName.Text
        Map.Map = TxtMap.Text
        ' An empty selection leaves the previous SpecialMapID (the fetched or preset value)
        ' unchanged. The same rule applies to GroupID below.
        If Me.CmbSpecialMapID.SelectedValue.ToString <> "" Then
            Map.SpecialMapID = CmbSpecialMapID.SelectedValue
        End If
        Map.UseSpecialMap = Me.ChkUseSpecialMap.IsChecked
        Map.Description = TxtDescription.Text
        If CmbGroupID.SelectedValue <> "" Then
            Map.GroupID = New Guid(CmbGroupID.SelectedValue)
        End If
        Map.NeverClose = Me.ChkNeverClose.IsChecked
        ' A blank width is written back as "0", so the user sees the value that was actually
        ' stored.
        If TxtWidthTab.Text = "" Then
            TxtWidthTab.Text = "0"
        End If
        Map.WidthTab = TxtWidthTab.Text
        Map.ImageBlock = Me.TxtImageBlock.Text
        Map.Hidden = Me.ChkHidden.IsChecked

        Select Case status
            Case Mode.Update
                If Map.Update = False Then
                    MsgBox(Map.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                ' Ownership and privacy of a new record always come from the current user, which
                ' overrides any UserID or PrivateItem presets.
                Map.UserID = user.UserID
                Map.PrivateItem = user.PrivateItem
                If Map.AddNew() = False Then
                    MsgBox(Map.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    Return False
                End If
        End Select
        ' Runs only after AddNew or Update succeeds, because each failure path returns False
        ' before this point. The return value stays True, as set above.
        Map.SaveAll()
    End Function

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If save() = False Then Exit Sub
        ' Map.MapID is read after save, so for a new record the host receives the id that AddNew
        ' left on Map.
        RaiseEvent HideScreenOk(Map.MapID)

    End Sub
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' Once a record has been saved through New, closing reports OK with the current Map.MapID,
        ' so the host treats the session as having changed data.
        If MultipeAdd = False Then


            RaiseEvent HideScreenCancel()

        Else
            RaiseEvent HideScreenOk(Map.MapID)
        End If
    End Sub
    Public Function CheckInput() As Boolean
        CheckInput = True
        ' Line breaks separate messages only when they will be shown in a box. When sound is on,
        ' the text is only spoken.
        Dim ReturnCharacter As String = ""
        If options.Sound = False Then
            ReturnCharacter = vbCrLf
        End If
        Dim ErrorMessage As String

        If status = Mode.Addnew Then

            ' The duplicate-name check applies only to new records, so renaming an existing record
            ' is not checked against other names.
            If Map.ExistsName(TxtName.Text) Then
                ErrorMessage = ErrorMessage & "A record with the Name " & TxtName.Text & " already exists " & ReturnCharacter
                TxtName.Focus()
                TxtName.Tag = "1"
                TxtName.Tag = "2"
                CheckInput = False
            End If
        End If
        If TxtName.Text = "" Then
            ErrorMessage = ErrorMessage & "Name is a required field. " & ReturnCharacter
            TxtName.Focus()
            TxtName.Tag = "1"
            TxtName.Tag = "2"
            CheckInput = False
        End If
        ' Both checks may fail together. An empty name that also matches an existing one yields
        ' two concatenated messages.
        If ErrorMessage <> "" Then
            If options.Sound = False Then

                APControls.clsMessageBox.MessageBoxOK(ErrorMessage, "Input Error", Window.GetWindow(Me))
            End If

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
    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        ' The current entry is saved first. On success the form is reset for another new record
        ' and the flag marks that data was saved.
        If save() = False Then Exit Sub
        MultipeAdd = True
        ShowForAddNew()

    End Sub

#Region "OnGotfocus"
    ''' <summary>
    ''' Every input control calls ClossPopups when it gains focus.
    ''' </summary>
    Private Sub TxtName_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtName.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtMap_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtMap.GotFocus
        ClossPopups()
    End Sub
    Private Sub CmbSpecialMapID_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmbSpecialMapID.GotFocus
        ClossPopups()
    End Sub
    Private Sub ChkUseSpecialMap_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkUseSpecialMap.GotFocus
        ClossPopups()
    End Sub
    Private Sub TxtDescription_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtDescription.GotFocus
        ClossPopups()
    End Sub
    Private Sub CmbGroupID_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmbGroupID.GotFocus
        ClossPopups()
    End Sub
    Private Sub ChkNeverClose_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkNeverClose.GotFocus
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
#End Region

    Public Sub ClossPopups()

        Try

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only administrators may open the groups screen. The reload reselects the on-screen group
    ''' choice, or Map.GroupID if none.
    ''' </summary>
    Public Sub CmbGroupIDButtonClick() Handles CmbGroupID.ButtonClicked
        If user.Administrator Then


            Dim frm = New ScrGroupsGrid2
            ' The selection is captured before the dialog runs, because the dialog may change the
            ' group list that Init reloads afterwards.
            Dim i As Guid = Map.GroupID
            If CmbGroupID.SelectedValue <> "" Then
                i = New Guid(CmbGroupID.SelectedValue)
            End If
            frm.Owner = Window.GetWindow(Me)
            frm.ShowDialog()
            Dim groups1 As New Crm.ClsGroups
            Me.CmbGroupID.Init(groups1.DvwGroups, "GroupName", "GroupID", i)
        Else
            APControls.clsMessageBox.MessageBoxOK("You don't have the user rights to add new categories", "No User Rights", Window.GetWindow(Me))


        End If
    End Sub

    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            ' Map must already be assigned, because the value is passed straight to it before
            ' being cached here.
            Map.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property

    ''' <summary>
    ''' Explicit values start at 1, so the default 0 of status means that no mode has been chosen
    ''' yet.
    ''' </summary>
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
End Class
