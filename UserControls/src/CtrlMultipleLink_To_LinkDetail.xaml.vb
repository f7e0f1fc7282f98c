' Hosts a WPF form that edits one link record held in a Crm.ClsMultipleLink_To_Link object. A
' caller assigns MultipleLink_To_Link and ConnectionString, may fill DefaulValues, then calls
' ShowForAddNew or ShowForUpdate, which load the object and copy its fields onto the controls.
' save copies the controls back onto the object, calls AddNew or Update according to the mode,
' then SaveAll. OK raises HideScreenOk with the saved id. New saves and restarts in add mode,
' remembering the id so a later Cancel reports HideScreenOk instead of HideScreenCancel.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports APControls

Public Class CtrlMultipleLink_To_LinkDetail

    Public Event HideScreenOk(ByVal MultipleToLinkID As Guid)  'khai bao dang 1
    Public Event HideScreenCancel()
    ''' <summary>
    ''' Set by ShowForAddNew or ShowForUpdate; save branches on it to choose AddNew or Update.
    ''' </summary>
    Private status As Mode
    ''' <summary>
    ''' Used in the form title, e.g. "Add new Group" or "Update Group " followed by the record name.
    ''' </summary>
    Public WordObject As String = "Group"
    Dim _MultipleLink_To_Link As Crm.ClsMultipleLink_To_Link
    Dim _MultipleToLinkID As Guid
    ''' <summary>
    ''' Keys read by Correction; values are converted through ToString or CLng, and a missing key
    ''' leaves that field unchanged.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Must be assigned before ConnectionString or any Show method is used, since they all
    ''' dereference it.
    ''' </summary>
    Public Property MultipleLink_To_Link() As Crm.ClsMultipleLink_To_Link
        Get
            Return _MultipleLink_To_Link
        End Get
        Set(ByVal value As Crm.ClsMultipleLink_To_Link)
            _MultipleLink_To_Link = value
        End Set
    End Property

    Public Property MultipleToLinkID() As Guid
        Get
            Return _MultipleToLinkID
        End Get
        Set(ByVal value As Guid)
            _MultipleToLinkID = value
        End Set
    End Property
    ''' <summary>
    ''' Copies preset values onto the record, so a new record can start with fixed ids; a Guid value
    ''' whose text does not parse raises FormatException.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("MultipleToLinkID") Then
            MultipleLink_To_Link.MultipleToLinkID = New Guid(DefaulValues("MultipleToLinkID").ToString)
        End If

        If DefaulValues.ContainsKey("MultipleLinkID") Then
            MultipleLink_To_Link.MultipleLinkID = New Guid(DefaulValues("MultipleLinkID").ToString)
        End If

        If DefaulValues.ContainsKey("ReferenceID") Then
            MultipleLink_To_Link.ReferenceID = New Guid(DefaulValues("ReferenceID").ToString)
        End If

        If DefaulValues.ContainsKey("Sequence") Then
            ' CLng converts the stored value, e.g. "3" becomes 3.
            MultipleLink_To_Link.Sequence = CLng(DefaulValues("Sequence"))
        End If

        If DefaulValues.ContainsKey("TypeLinkId") Then
            MultipleLink_To_Link.TypeLinkId = CLng(DefaulValues("TypeLinkId"))
        End If

        If DefaulValues.ContainsKey("Name") Then
            MultipleLink_To_Link.Name = CStr(DefaulValues("Name"))
        End If

    End Sub

    ''' <summary>
    ''' Clear runs before Correction, so the defaults replace the cleared values and then appear on
    ''' screen.
    ''' </summary>
    Public Sub ShowForAddNew()
        status = Mode.Addnew
        MultipleLink_To_Link.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = ("Add new " & WordObject)
    End Sub
    ''' <summary>
    ''' The record is fetched first because the title uses its Name.
    ''' </summary>
    Public Sub ShowForUpdate(ByVal MultipleToLinkID As Guid)
        status = Mode.Update
        _MultipleToLinkID = MultipleToLinkID
        MultipleLink_To_Link.Fetch(MultipleToLinkID)
        txtTitleForm.Text = "Update " & WordObject & " " & MultipleLink_To_Link.Name
        PutInformationOnTheSreen()
    End Sub

    'Hien thi thong tin len form thong qua cac text control
    Public Sub PutInformationOnTheSreen()
        TxtSequence.Text = CStr(MultipleLink_To_Link.Sequence)
        TxtSequence.Focus()

        Dim TypeLink As New Crm.ClsTypeLink
        ' Fills the combo from the type list, showing TypeLinkName, using TypeLinkId as the value
        ' and preselecting the record's current id as text.
        CmbTypeLinkId.Init(TypeLink.DvwTypeLink, "TypeLinkName", "TypeLinkId", CStr(MultipleLink_To_Link.TypeLinkId))
        TxtName.Text = MultipleLink_To_Link.Name
    End Sub

    ''' <summary>
    ''' Returns True only when every step passes; the early exit after CheckInput leaves the default
    ''' False.
    ''' </summary>
    Public Function save() As Boolean
        If Not CheckInput() Then
            Exit Function
        End If


        ' Set before any field is written; the failure paths below do not clear it.
        Refresh.Refresh_MultipleLink_To_Link = True
        save = True

        ' Reloads the stored record so fields with no control here keep their saved values before
        ' the screen values overwrite the rest.
        If status = Mode.Update Then
            MultipleLink_To_Link.Fetch(_MultipleToLinkID)
        End If
        Try
            ' "12" gives 12; text such as "abc" raises InvalidCastException and a value beyond
            ' Long range raises OverflowException, both ending with False.
            MultipleLink_To_Link.Sequence = CLng(TxtSequence.Text)
        Catch ex As InvalidCastException
            MsgBox("Sequence must be a number.", , "Input Error")
            save = False
            Exit Function
        Catch ex As OverflowException
            MsgBox("Sequence must be a number.", , "Input Error")
            save = False
            Exit Function
        End Try

        ' An empty selection keeps the TypeLinkId already on the record.
        If CmbTypeLinkId.SelectedValue.ToString <> "" Then
            MultipleLink_To_Link.TypeLinkId = CLng(CmbTypeLinkId.SelectedValue)
        End If
        MultipleLink_To_Link.Name = TxtName.Text

        Select Case status
            Case Mode.Update
                If Not Me.MultipleLink_To_Link.Update() Then
                    MsgBox(Me.MultipleLink_To_Link.ErrorMessage, , "Update Error")
                    save = False
                    Exit Function
                End If
            Case Mode.Addnew
                If Not Me.MultipleLink_To_Link.AddNew() Then
                    MsgBox(Me.MultipleLink_To_Link.ErrorMessage, , "Add new Error")
                    save = False
                    Exit Function
                End If
        End Select


        ' Reached only after AddNew or Update succeeded.
        Me.MultipleLink_To_Link.SaveAll()
    End Function

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then
            Exit Sub
        End If
        RaiseEvent HideScreenOk(MultipleLink_To_Link.MultipleToLinkID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' Once New has saved at least one record, Cancel still reports success with the last saved
        ' id.
        If MultipeAdd = False Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(_LastSavedID)
        End If
    End Sub


    ''' <summary>
    ''' Shows a message box only when options.Sound is False, while the speaker is called either
    ''' way.
    ''' </summary>
    Function CheckInput() As Boolean
        CheckInput = True
        Dim Message As String = ""
        If options.Sound = False Then
            Message = vbNewLine
        End If

        If status = Mode.Addnew Then
        End If

        Dim InputMessage As String
        If InputMessage <> "" Then

            If options.Sound = False Then
                clsMessageBox.MessageBoxOK(InputMessage, "Input Error", Window.GetWindow(Me))
            End If
            speaker.Speak("" & InputMessage)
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
    ''' Saves, stores the new id for a later Cancel, then clears the form and reapplies DefaulValues
    ''' through ShowForAddNew.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then
            Exit Sub
        End If
        MultipeAdd = True
        _LastSavedID = MultipleLink_To_Link.MultipleToLinkID
        ShowForAddNew()
    End Sub



    ''' <summary>
    ''' Every field's focus handler calls ClossPopups.
    ''' </summary>
    Private Sub TxtMultipleLinkID_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtMultipleLinkID.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtReferenceID_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtReferenceID.GotFocus
        ClossPopups()
    End Sub


    Private Sub TxtSequence_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtSequence.GotFocus
        ClossPopups()
    End Sub

    Private Sub CmbTypeLinkId_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CmbTypeLinkId.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtName_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtName.GotFocus
        ClossPopups()
    End Sub

    Sub ClossPopups()
        Try

        Catch
            'IGNORE
        End Try
    End Sub

    Private _connectionstring As String

    ''' <summary>
    ''' The setter also pushes the value onto MultipleLink_To_Link, so that object must exist first.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal Value As String)
            MultipleLink_To_Link.ConnectionStringDatabase = Value
            _connectionstring = Value
        End Set
    End Property


    ''' <summary>
    ''' Values start at 1, so an unset status (0) matches neither case in save.
    ''' </summary>
    Private Enum Mode
        Update = 1
        Addnew = 2

    End Enum
End Class
