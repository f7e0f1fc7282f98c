' A WPF detail form adds or updates one Crm.ClsForbidden record made of a name and a URL. The host
' assigns Forbidden, then ConnectionString, then calls ShowForAddNew or ShowForUpdate. Each of
' these sets the mode, clears or loads the record and copies it into the text boxes. OK and New
' both go through save, which validates the boxes, writes them back and calls Update or AddNew for
' the current mode, then SaveAll. The host learns the outcome through HideScreenOk, which carries
' a record ID, or through HideScreenCancel.
Imports System.Windows
Imports APControls

Partial Public Class CtrlForbiddenDetail

#Region "Events"
    Public Event HideScreenOk(ForBiddenID As Guid)
    Public Event HideScreenCancel()
#End Region
    ''' <summary>
    ''' Chooses whether save calls Update or AddNew, and is set only by the two Show methods.
    ''' </summary>
    Dim status As Mode
#Region "Enums"
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

#End Region

#Region "Public Fields"
    ''' <summary>
    ''' Inserted into the title text, so "Site" gives "Add new Site" or "Update Site " followed by
    ''' the record name.
    ''' </summary>
    Public WordObject As String = ""
#End Region

#Region "Property"

    Dim _Forbidden As Crm.ClsForbidden
    Public Property Forbidden() As Crm.ClsForbidden
        Get
            Return _Forbidden
        End Get
        Set(ByVal value As Crm.ClsForbidden)
            _Forbidden = value
        End Set
    End Property

#End Region

#Region "PublicFields"
    Private _ForBiddenID As Guid
    ''' <summary>
    ''' Correction reads only the keys "ForBiddenID", "Name" and "Url" and ignores any other key.
    ''' </summary>
    Public DefaulValues As New Hashtable
#End Region


#Region "Property"

    Public Property ForBiddenID() As Guid
        Get
            Return _ForBiddenID
        End Get
        Set(ByVal value As Guid)
            _ForBiddenID = value
        End Set
    End Property

#End Region

#Region "Correction"

    Public Sub Correction()
        If DefaulValues.ContainsKey("ForBiddenID") Then
            ' Going through ToString accepts either a Guid or its text form, but any text that is
            ' not a GUID makes New Guid throw.
            Forbidden.ForBiddenID = New Guid(DefaulValues.Item("ForBiddenID").ToString)
        End If
        If DefaulValues.ContainsKey("Name") Then
            Forbidden.Name = DefaulValues.Item("Name")
        End If
        If DefaulValues.ContainsKey("Url") Then
            Forbidden.Url = DefaulValues.Item("Url")
        End If
    End Sub

#End Region

#Region "Show"

    Public Sub ShowForAddNew()

        status = Mode.Addnew
        ' Reset so that Cancel raises HideScreenCancel, unless BtnNew sets the flag again after
        ' this call.
        MultipeAdd = False
        Forbidden.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Public Sub ShowForUpdate(ForBiddenID As Guid)
        status = Mode.Update
        MultipeAdd = False
        ' Kept so that save can fetch the record again before it writes the edited fields.
        _ForBiddenID = ForBiddenID
        Forbidden.Fetch(ForBiddenID)
        txtTitleForm.Text = "Update " & WordObject & " " & Forbidden.Name

        PutInformationOnTheSreen()
    End Sub

#End Region

#Region "PutInformationOnTheSreen"
    Public Sub PutInformationOnTheSreen()

        TxtName.Text = Forbidden.Name
        TxtName.Focus()
        TxtUrl.Text = Forbidden.Url

    End Sub
#End Region

#Region "Save"
    Public Function save() As Boolean
        ' Exiting before save has been assigned returns False, so invalid input counts as a failed
        ' save.
        If CheckInput() = False Then Exit Function
        Refresh.Refresh_Forbidden = True
        save = True
        If status = Mode.Update Then
            ' Fetching again gives a current copy, so that only Name and Url are overwritten.
            Forbidden.Fetch(_ForBiddenID)
        End If

        Forbidden.Name = TxtName.Text
        Forbidden.Url = TxtUrl.Text

        Select Case status
            Case Mode.Update
                If Forbidden.Update() = False Then
                    MsgBox(Forbidden.ErrorMessage, , "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                If Forbidden.AddNew() = False Then
                    MsgBox(Forbidden.ErrorMessage, , "Add new Error")
                    Return False
                End If
        End Select
        ' Reached only when Update or AddNew succeeded.
        Forbidden.SaveAll()

    End Function
#End Region

#Region "Button_Click"
    Private Sub BtnOk_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then Exit Sub
        RaiseEvent HideScreenOk(Forbidden.ForBiddenID)
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        If MultipeAdd = False Then
            RaiseEvent HideScreenCancel()
        Else
            ' After New has been used, at least one record is already saved, so Cancel reports the
            ' last saved ID through HideScreenOk.
            RaiseEvent HideScreenOk(_ForBiddenID)
        End If

    End Sub

#End Region

#Region "CheckInput"
    Public Function CheckInput() As Boolean
        Dim thereIsNoError As Boolean = True
        Dim Cr As String = ""
        Dim strErrors As String

        ' With sound off, each message ends with a line break for the dialog; with sound on, the
        ' messages run together for speech.
        If options.Sound = False Then Cr = vbCrLf

        If status = Mode.Addnew Then
        End If

        ' Both fields are checked so that every error is reported at once, and the focus ends on
        ' the last empty box.
        If TxtName.Text = "" Then
            strErrors = strErrors & "" & "Name is a required field. " & Cr
            TxtName.Focus()
            TxtName.Tag = "1"
            TxtName.Tag = "2"
            thereIsNoError = False
        End If

        If TxtUrl.Text = "" Then
            strErrors = strErrors & "" & "Url is a required field. " & Cr
            TxtUrl.Focus()
            TxtUrl.Tag = "1"
            TxtUrl.Tag = "2"
            thereIsNoError = False
        End If

        If strErrors <> "" Then
            If options.Sound = False Then
                clsMessageBox.MessageBoxOK(strErrors, "Input Error", Window.GetWindow(Me))
            End If
            ' Errors are spoken whether or not sound is on.
            speaker.Speak("" & strErrors)
        End If

        Return thereIsNoError
    End Function
#End Region

#Region "MultipeAdd"
    Dim _MultipeAdd As Boolean
    Private Property MultipeAdd() As Boolean
        Get
            Return _MultipeAdd
        End Get
        Set(ByVal value As Boolean)
            _MultipeAdd = value
        End Set
    End Property

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If save() = False Then Exit Sub
        ' The saved record's ID is kept before ShowForAddNew clears the record, and MultipeAdd is
        ' set afterwards because ShowForAddNew resets it to False.
        _ForBiddenID = Forbidden.ForBiddenID
        ShowForAddNew()
        MultipeAdd = True
    End Sub
#End Region

#Region "GotFocus"
    Private Sub TxtName_GotFocus(sender As Object, e As RoutedEventArgs) Handles TxtName.GotFocus

        ClossPopups()

    End Sub
    Private Sub TxtUrl_GotFocus(sender As Object, e As RoutedEventArgs) Handles TxtUrl.GotFocus

        ClossPopups()

    End Sub
#End Region

#Region "ClossPopups"
    Public Sub ClossPopups()
        Try

        Catch

        End Try
    End Sub
#End Region

#Region "Property"

    Private _connectionstring As String
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            ' Forbidden must already be assigned, or this setter throws a NullReferenceException.
            Forbidden.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property

#End Region

End Class
