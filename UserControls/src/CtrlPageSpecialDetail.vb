''' <summary>
''' Edits one Crm.ClsPageSpecial record, either as a new entry or as an update of a stored one. A
''' caller assigns PageSpecial, then calls ShowForAddNew or ShowForUpdate; each sets the mode, loads
''' the record and copies its fields into the screen controls. save copies the controls back, calls
''' AddNew or Update by mode, then SaveAll. OK raises HideScreenOk with the record's ID. New saves
''' and clears the screen for another entry. Cancel raises HideScreenCancel, or HideScreenOk once
''' something was added. The mode, the last saved ID and the multiple-add flag are state shared
''' between these steps.
''' </summary>
Public Class CtrlPageSpecialDetail
#Region "Event"
    ''' <summary>
    ''' Carries the ID of the saved record, or of the last record added through New when raised from
    ''' Cancel.
    ''' </summary>
    Public Event HideScreenOk(ByVal PageSpecialID As Guid)
    Public Event HideScreenCancel()
#End Region

#Region "Property"
    ''' <summary>
    ''' Set only by the two Show methods; until one runs it holds 0, which matches neither Mode
    ''' member, so save calls neither AddNew nor Update.
    ''' </summary>
    Private status As Mode
    ''' <summary>
    ''' Noun placed in the title, giving for example "Add new Special".
    ''' </summary>
    Public WordObject As String = "Special"
    Private _PageSpecial As Crm.ClsPageSpecial
    Private _PageSpecialID As Guid
    ''' <summary>
    ''' Hashtable keys are matched by exact name in Correction; keys it does not test are ignored.
    ''' </summary>
    Public DefaulValues As New Hashtable
#End Region
    Public Property PageSpecial() As Crm.ClsPageSpecial
        Get
            Return _PageSpecial
        End Get
        Set(ByVal value As Crm.ClsPageSpecial)
            _PageSpecial = value
        End Set
    End Property

    Public Property PageSpecialID() As Guid
        Get
            Return _PageSpecialID
        End Get
        Set(ByVal value As Guid)
            _PageSpecialID = value
        End Set
    End Property

    ''' <summary>
    ''' Overwrites only the fields whose key is present. The ID value goes through ToString and the
    ''' Guid constructor, so it may be a Guid or a Guid-formatted string; any other text throws.
    ''' </summary>
    Public Sub Correction()
        If DefaulValues.ContainsKey("PageSpecialID") Then
            PageSpecial.PageSpecialID = New Guid(DefaulValues("PageSpecialID").ToString)
        End If
        If DefaulValues.ContainsKey("Name") Then
            PageSpecial.Name = DefaulValues("Name")
        End If
        If DefaulValues.ContainsKey("Sequence") Then
            PageSpecial.Sequence = DefaulValues("Sequence")
        End If
        If DefaulValues.ContainsKey("Code") Then
            PageSpecial.Code = DefaulValues("Code")
        End If
        If DefaulValues.ContainsKey("Icon") Then
            PageSpecial.Icon = DefaulValues("Icon")
        End If
        If DefaulValues.ContainsKey("Rights") Then
            PageSpecial.Rights = DefaulValues("Rights")
        End If
        If DefaulValues.ContainsKey("Description") Then
            PageSpecial.Description = DefaulValues("Description")
        End If
    End Sub
    ''' <summary>
    ''' Order matters: Clear first so the defaults land on a blank record, then Correction, then the
    ''' copy to the controls.
    ''' </summary>
    Public Sub ShowForAddNew()
        status = Mode.Addnew
        MultipeAdd = False
        PageSpecial.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub
    ''' <summary>
    ''' The ID is kept so save can fetch the record again before writing.
    ''' </summary>
    Public Sub ShowForUpdate(ByVal PageSpecialID As Guid)
        status = Mode.Update
        MultipeAdd = False
        _PageSpecialID = PageSpecialID
        PageSpecial.Fetch(PageSpecialID)
        ' Built after Fetch, so the stored name appears, for example "Update Special Home".
        txtTitleForm.Text = "Update " & WordObject & " " & PageSpecial.Name
        PutInformationOnTheSreen()

    End Sub
    Public Sub PutInformationOnTheSreen()
        TxtName.Text = PageSpecial.Name
        TxtName.Focus()
        TxtSequence.Text = PageSpecial.Sequence
        TxtCode.Text = PageSpecial.Code
        TxtIcon.Text = PageSpecial.Icon
        ' Rights is held as text; the box is ticked only when it equals "True".
        ChkRights.IsChecked = (PageSpecial.Rights = "True")
        TxtDescription.Text = PageSpecial.Description
    End Sub
    ''' <summary>
    ''' Returns False when CheckInput fails, since Exit Function leaves the default, or when AddNew
    ''' or Update fails after its message; otherwise True.
    ''' </summary>
    Public Function save() As Boolean
        If Not CheckInput() Then
            Exit Function
        End If
        save = True
        If status = Mode.Update Then
            ' Re-fetching means fields not shown on screen keep their stored values rather than
            ' whatever the object held.
            PageSpecial.Fetch(_PageSpecialID)
        End If
        PageSpecial.Name = TxtName.Text
        PageSpecial.Sequence = TxtSequence.Text
        PageSpecial.Code = TxtCode.Text
        PageSpecial.Icon = TxtIcon.Text
        ' The checkbox state is read back in PutInformationOnTheSreen by comparison with "True".
        PageSpecial.Rights = ChkRights.IsChecked
        PageSpecial.Description = TxtDescription.Text

        Select Case status
            Case Mode.Update
                If PageSpecial.Update = False Then
                    Call MsgBox(PageSpecial.ErrorMessage, , "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                If PageSpecial.AddNew() = False Then
                    Call MsgBox(PageSpecial.ErrorMessage, , "Add new Error")
                    Return False
                End If
        End Select
        ' Reached only after AddNew or Update succeeded.
        PageSpecial.SaveAll()
    End Function
    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then Exit Sub
        RaiseEvent HideScreenOk(PageSpecial.PageSpecialID)
    End Sub
    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After at least one save-and-new, Cancel still reports OK so the caller knows records
        ' were added. The ID passed is the one of the last saved record.
        If MultipeAdd = False Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(_LastSavedPageSpecialID)
        End If
    End Sub
    Public Function CheckInput() As Boolean
        CheckInput = True
        Dim strTemp As String
        strTemp = ""
        ' strTemp holds a line break only when sound is off.
        If options.Sound = False Then strTemp = vbNewLine
        If status = Mode.Addnew Then

        End If

        Dim strMessage As String
        ' A non-empty message goes to a message box only with sound off; it is spoken in either
        ' case.
        If strMessage <> "" Then
            If options.Sound = False Then
                APControls.clsMessageBox.MessageBoxOK(strMessage, "Input Error", Window.GetWindow(Me))
            End If
            speaker.Speak("" & strMessage)

        End If
    End Function
    Private _LastSavedPageSpecialID As System.Guid
    Private Property MultipeAdd() As Boolean

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        ' Captured before ShowForAddNew clears the record, so Cancel can report it later.
        _LastSavedPageSpecialID = PageSpecial.PageSpecialID
        ' Set only after a successful save; ShowForAddNew and ShowForUpdate reset it, so it is set
        ' again after the screen is cleared.
        ShowForAddNew()
        MultipeAdd = True
    End Sub
#Region "Close popup"
    ''' <summary>
    ''' Each field's focus handler below calls ClossPopups.
    ''' </summary>
    Private Sub TxtPageSpecialID_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtPageSpecialID.GotFocus
        ClossPopups()

    End Sub

    Private Sub TxtName_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtName.GotFocus
        ClossPopups()

    End Sub
    Private Sub TxtSequence_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtSequence.GotFocus
        ClossPopups()

    End Sub
    Private Sub TxtCode_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtCode.GotFocus
        ClossPopups()

    End Sub
    Private Sub TxtIcon_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtIcon.GotFocus
        ClossPopups()

    End Sub
    Private Sub ChkRights_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkRights.GotFocus
        ClossPopups()

    End Sub
    Private Sub TxtDescription_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtDescription.GotFocus
        ClossPopups()

    End Sub
    Public Sub ClossPopups()
        Try

        Catch ex As Exception
        End Try
    End Sub
#End Region
#Region "Mode"
    ''' <summary>
    ''' Numbering starts at 1, so the default 0 of status is neither mode.
    ''' </summary>
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
#End Region

End Class
