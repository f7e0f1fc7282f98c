' Edits one browser record (name, registry key, executable, download link) held in a
' Crm.ClsBrowsers object. The caller assigns Browsers, then ConnectionString, then calls
' ShowForAddNew or ShowForUpdate to set the mode and fill the text boxes. OK saves and raises
' HideScreenOk with the record's ID. New saves, remembers that ID and clears the form for another
' entry. Cancel raises HideScreenCancel, unless a record was already saved through New, in which
' case it raises HideScreenOk with the last saved ID.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Partial Public Class CtrlBrowsersDetail
    Inherits System.Windows.Controls.UserControl
    Public Event HideScreenOk(ByVal BrowserID As System.Guid)
    Public Event HideScreenCancel()
    ''' <summary>
    ''' Only ShowForAddNew and ShowForUpdate set this, so one of them must run before save. Left at
    ''' its default of 0, save matches neither Select Case branch but still calls SaveAll.
    ''' </summary>
    Private status As Mode
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Public WordObject As String = "Browser"
    Private _Browsers As Crm.ClsBrowsers
    Public Property Browsers() As Crm.ClsBrowsers
        Get
            Return _Browsers
        End Get
        Set(ByVal value As Crm.ClsBrowsers)
            _Browsers = value
        End Set
    End Property

    Private _BrowserID As System.Guid
    Public Property BrowserID() As System.Guid
        Get
            Return _BrowserID
        End Get
        Set(ByVal value As System.Guid)
            _BrowserID = value
        End Set
    End Property
    ''' <summary>
    ''' Preset field values applied on every add-new. The default Hashtable compares keys
    ''' case-sensitively, and only the five keys checked in Correction have any effect.
    ''' </summary>
    Public DefaulValues As Collections.Hashtable = New Collections.Hashtable
    Public Sub Correction()

        If DefaulValues.ContainsKey("BrowserID") Then
            ' The stored value goes through ToString into the Guid constructor, so it must be a
            ' Guid or a Guid-formatted string; anything else throws.
            Me.Browsers.BrowserID = New System.Guid(DefaulValues("BrowserID").ToString)
        End If

        If DefaulValues.ContainsKey("BrowserName") Then
            Browsers.BrowserName = DefaulValues("BrowserName")
        End If

        If DefaulValues.ContainsKey("RegistryKey") Then
            Browsers.RegistryKey = DefaulValues("RegistryKey")
        End If

        If DefaulValues.ContainsKey("Executable") Then
            Browsers.Executable = DefaulValues("Executable")
        End If

        If DefaulValues.ContainsKey("Download") Then
            Browsers.Download = DefaulValues("Download")
        End If
    End Sub
    Public Sub ShowForAddNew()
        Me.status = Mode.Addnew
        ' Clear has to run before Correction, or the preset values would be wiped.
        Browsers.Clear()
        Me.Correction()
        PutInformationOnTheSreen()
        ' With the default WordObject the title reads "Add new Browser".
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Public Sub ShowForUpdate(ByVal BrowserID As System.Guid)
        Me.status = Mode.Update
        ' Kept so save can fetch the same record again before writing.
        Me._BrowserID = BrowserID
        ' The record is fetched before the title is built so that the title can include the
        ' browser name.
        Browsers.Fetch(BrowserID)
        txtTitleForm.Text = "Update " & WordObject & " " & Browsers.BrowserName
        PutInformationOnTheSreen()
    End Sub
    Public Sub PutInformationOnTheSreen()

        Me.TxtBrowserName.Text = Browsers.BrowserName
        Me.TxtBrowserName.Focus()

        Me.TxtRegistryKey.Text = Browsers.RegistryKey
        Me.TxtExecutable.Text = Browsers.Executable
        Me.TxtDownload.Text = Browsers.Download

    End Sub
    Public Function save() As Boolean
        If Me.CheckInput = False Then
            Exit Function
        Else
            ' The refresh flag is set before the save attempt, so it stays set even when Update or
            ' AddNew fails.
            Refresh.Refresh_Browsers = True
            save = True
            If Me.status = Mode.Update Then
                ' In update mode the record is reloaded, then the four text box values overwrite
                ' its fields.
                Browsers.Fetch(_BrowserID)
            End If

            Browsers.BrowserName = Me.TxtBrowserName.Text
            Browsers.RegistryKey = Me.TxtRegistryKey.Text
            Browsers.Executable = Me.TxtExecutable.Text
            Browsers.Download = Me.TxtDownload.Text

            Select Case status
                Case Mode.Update
                    If Not Browsers.Update() Then
                        MsgBox(Browsers.ErrorMessage, , "Update Error")
                        Return False
                    End If
                Case Mode.Addnew
                    If Not Browsers.AddNew() Then
                        MsgBox(Browsers.ErrorMessage, , "Add new Error")
                        Return False
                    End If
            End Select
            ' Reached only after Update or AddNew succeeds, because either failure returns False
            ' first.
            Browsers.SaveAll()
        End If


    End Function
    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click

        If save() = False Then
            Return
        End If
        RaiseEvent HideScreenOk(Browsers.BrowserID)

    End Sub
    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' MultipeAdd is set only by BtnNew and never cleared here, so after one New the cancel
        ' button reports the last saved ID, which tells the caller that a record was added.
        If MultipeAdd = False Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(_LastSavedBrowserID)
        End If

    End Sub


    Public Function CheckInput() As Boolean
        CheckInput = True
        Dim message = ""
        If options.Sound = False Then
            message = Chr(13) + Chr(10)
        End If
        If Me.status = Mode.Addnew Then

        End If

        Dim inputMessage As String
        '' Check message
        If inputMessage <> "" Then
            ' The message box appears only when options.Sound is False, while speaker.Speak runs
            ' in either case.
            If options.Sound = False Then
                APControls.clsMessageBox.MessageBoxOK(inputMessage, "Input Error", Window.GetWindow(Me))
            End If
            speaker.Speak("" & inputMessage)

        End If
    End Function

    Private _MultipeAdd As Boolean
    Private _LastSavedBrowserID As System.Guid
    Private Property MultipeAdd() As Boolean
        Get
            Return _MultipeAdd
        End Get
        Set(ByVal value As Boolean)
            _MultipeAdd = value
        End Set
    End Property

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If save() = False Then
            Return
        End If

        Me.MultipeAdd = True
        ' The ID is captured before ShowForAddNew clears Browsers.
        _LastSavedBrowserID = Browsers.BrowserID
        Me.ShowForAddNew()
    End Sub

    Private Sub TxtBrowserName_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtBrowserName.GotFocus
        Me.ClossPopups()

    End Sub
    Private Sub TxtRegistryKey_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtRegistryKey.GotFocus
        Me.ClossPopups()

    End Sub
    Private Sub TxtExecutable_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtExecutable.GotFocus
        Me.ClossPopups()

    End Sub
    Private Sub TxtDownload_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtDownload.GotFocus
        Me.ClossPopups()

    End Sub
    Sub ClossPopups()
        Try

        Catch ex As Exception

        End Try

    End Sub
    Private _connectionstring As String
    ''' <summary>
    ''' The setter writes through to Browsers, so Browsers must already be assigned or a
    ''' NullReferenceException is thrown.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            Browsers.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property

End Class
