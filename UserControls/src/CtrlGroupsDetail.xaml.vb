' Edits one group record in a WPF panel, either adding a new one or updating an existing one, and
' reports the outcome through HideScreenOk or HideScreenCancel. A host assigns Groups, then
' ConnectionString, whose setter writes into Groups, and then calls ShowForAddNew or
' ShowForUpdate, which set the mode, load Groups and copy its fields onto the screen. OK and New
' both run save, which validates input, copies the screen back into Groups and calls AddNew or
' Update according to the mode, then SaveAll. New keeps the panel open for another entry.
Imports System.Windows
Imports System.Windows.Controls
Imports Crm

Partial Public Class CtrlGroupsDetail
    Inherits UserControl

    ''' <summary>
    ''' Raised after a successful save with the ID now held in Groups, or on Cancel with the last ID
    ''' saved through New.
    ''' </summary>
    Public Event HideScreenOk(ByVal GroupID As Guid)
    Public Event HideScreenCancel()

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    ''' <summary>
    ''' Set only by ShowForAddNew and ShowForUpdate; save and CheckInput branch on it, so one of
    ''' those must run first.
    ''' </summary>
    Private status As Mode
    Public WordObject As String = "Catagory"
    Private _Groups As ClsGroups
    Private _GroupID As Guid
    ''' <summary>
    ''' Entries whose keys match field names override the cleared record when adding; see
    ''' Correction.
    ''' </summary>
    Public DefaulValues As New Hashtable

#Region "Public Property"
    Public Property Groups As ClsGroups
        Get
            Return _Groups
        End Get
        Set(ByVal value As ClsGroups)
            _Groups = value
        End Set
    End Property

    Public Property GroupID As Guid
        Get
            Return _GroupID
        End Get
        Set(ByVal value As Guid)
            _GroupID = value
        End Set
    End Property

    ''' <summary>
    ''' Copies any matching DefaulValues entries onto Groups after Clear so a host can prefill a new
    ''' record; the GroupID entry goes through ToString and is parsed into a Guid.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("GroupID") Then _
             Groups.GroupID = New Guid(DefaulValues("GroupID").ToString)

        If DefaulValues.ContainsKey("GroupName") Then _
            Groups.GroupName = DefaulValues("GroupName")

        If DefaulValues.ContainsKey("Description") Then _
            Groups.Description = DefaulValues("Description")

        If DefaulValues.ContainsKey("Fixed") Then _
            Groups.Fixed = DefaulValues("Fixed")

        If DefaulValues.ContainsKey("DefaultValue") Then _
            Groups.DefaultValue = DefaulValues("DefaultValue")
    End Sub


#End Region

#Region " Show / Addnew /Update "
    Public Sub ShowForAddNew()
        status = Mode.Addnew
        Groups.Clear()
        Correction()
        PutInformationOnTheSreen()
        Me.txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Public Sub ShowForUpdate(ByVal GroupID As Guid)
        status = Mode.Update
        _GroupID = GroupID
        Groups.Fetch(GroupID)
        Me.txtTitleForm.Text = "Update " & WordObject & " " & Groups.GroupName
        PutInformationOnTheSreen()
    End Sub

    Public Sub PutInformationOnTheSreen()
        TxtGroupName.Text = Groups.GroupName
        TxtGroupName.Focus()

        TxtDescription.Text = Groups.Description

        ChkDefaultValue.IsChecked = Groups.DefaultValue
    End Sub
#End Region

#Region " save / BtnOk / BtnCancel / CheckInput "
    Public Function save() As Boolean
        ' Returning Nothing from a Boolean function yields False, so callers stop without saving.
        If Not CheckInput() Then Return Nothing

        Refresh.Refresh_Groups = True
        save = True

        ' Reloads the stored record so fields not shown on screen keep their saved values before
        ' the edited ones overwrite them.
        If status = Mode.Update Then
            Groups.Fetch(_GroupID)
        End If

        Groups.GroupName = TxtGroupName.Text
        Groups.Description = TxtDescription.Text
        Groups.DefaultValue = ChkDefaultValue.IsChecked

        Select Case status
            Case Mode.Update

                If Not Groups.Update Then
                    MsgBox(Groups.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
                    Return False
                End If

            Case Mode.Addnew
                If Not Groups.AddNew Then
                    MsgBox(Groups.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
                    Return False
                End If
        End Select

        ' Reached only when AddNew or Update succeeded, so the function returns the True assigned
        ' above.
        Groups.SaveAll()
    End Function

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click

        If Not save() Then Exit Sub

        RaiseEvent HideScreenOk(Groups.GroupID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' Once New has saved at least one record, Cancel still reports success with the last saved
        ' ID so the host can use it.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(_LastSavedGroupID)
        End If
    End Sub

    Public Function CheckInput() As Boolean
    
        CheckInput = True
        Dim newLine As String = ""
        Dim message As String
        ' Line breaks are added only for the on-screen message box, which appears only when sound
        ' is off; the text is spoken in either case.
        If Not options.Sound Then newLine = vbCrLf

        ' Duplicate names are checked only when adding, so an update may keep the group's own
        ' name.
        If status = Mode.Addnew Then
            If Groups.ExistsGroupName(TxtGroupName.Text) Then
                message += "A record with the GroupName " & TxtGroupName.Text & " already exists " & newLine
                TxtGroupName.Focus()
                TxtGroupName.Tag = "1"
                TxtGroupName.Tag = "2"
                CheckInput = False
            End If
        End If

        If TxtGroupName.Text = "" Then
            message += "Name is a required field. " & newLine
            TxtGroupName.Focus()
            TxtGroupName.Tag = "1"
            TxtGroupName.Tag = "2"
            CheckInput = False
        End If

        If message <> "" Then
            If Not options.Sound Then APControls.clsMessageBox.MessageBoxOK(message, "Input Error", Window.GetWindow(Me))

            speaker.Speak("" & message)
        End If

    End Function
#End Region

#Region "Add New"
    Private Property MultipeAdd() As Boolean
    Private _LastSavedGroupID As Guid

#End Region
   
    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        ' The ID is recorded before ShowForAddNew clears Groups, since Cancel later reports it.
        MultipeAdd = True
        _LastSavedGroupID = Groups.GroupID
        ShowForAddNew()
    End Sub

    Private Sub TxtGroupName_GotFocus(ByVal sender As System.Object, ByVal e As  _
    System.Windows.RoutedEventArgs) Handles TxtGroupName.GotFocus

        ClossPopups()

    End Sub

    Private Sub TxtDescription_GotFocus(ByVal sender As System.Object, ByVal e As  _
    System.Windows.RoutedEventArgs) Handles TxtDescription.GotFocus
        ClossPopups()
    End Sub

    Private Sub ChkDefaultValue_GotFocus(ByVal sender As System.Object, ByVal e As  _
System.Windows.RoutedEventArgs) Handles ChkDefaultValue.GotFocus
        ClossPopups()
    End Sub


    Public Sub ClossPopups()
        Try
            
        Catch
        End Try


    End Sub

    Private _connectionstring As String
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            ' Groups must already be assigned, because the setter forwards the value into it.
            Groups.ConnectionStringDatabase = value
            _connectionstring = value
        End Set


    End Property
End Class
