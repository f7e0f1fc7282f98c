' A WPF user control that adds or edits one forbidden word through a ClsForbiddenWords object that
' the host supplies. The host sets ForbiddenWords first, then ConnectionString, whose setter
' writes into that object. It then calls ShowForAddNew or ShowForUpdate, which record the mode,
' clear or load the object and copy its Word into the text box. Save checks the input, fetches the
' record again when updating, copies the text back and calls Update or AddNew, then SaveAll. The
' OK, Cancel and New buttons raise the hide events, and MultipeAdd tracks whether New has already
' saved a record.
Imports System.Windows
Imports System.Windows.Controls
Imports APBase
Imports Crm
Imports APControls

Public Class CtrlForbiddenWordsDetail
    Inherits UserControl

    ''' <summary>
    ''' Carries the ID of a saved record; OK raises it after a successful save, and Cancel raises it
    ''' after New has saved at least one record.
    ''' </summary>
    Public Event HideScreenOk(ByVal ForbiddenWordID As Guid)
    Public Event HideScreenCancel()
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private status As Mode
    Public WordObject As String = "Forbidden"
    Private _ForbiddenWords As ClsForbiddenWords
    Private _ForbiddenWordID As Guid
    ''' <summary>
    ''' Correction reads only the keys "ForbiddenWordID" and "Word"; any other key is ignored.
    ''' </summary>
    Public DefaulValues As New Hashtable

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        ' Fügen Sie Initialisierungen nach dem Aufruf InitializeComponent() hinzu.
        InitializeComponent()
    End Sub

    Public Property ForbiddenWords() As ClsForbiddenWords
        Get
            Return _ForbiddenWords
        End Get
        Set(ByVal value As ClsForbiddenWords)
            _ForbiddenWords = value
        End Set
    End Property

    Public Property ForbiddenWordID() As Guid
        Get
            Return _ForbiddenWordID
        End Get
        Set(ByVal value As Guid)
            _ForbiddenWordID = value
        End Set
    End Property
    Public Sub Correction()
        If DefaulValues.ContainsKey("ForbiddenWordID") Then
            ' The value goes through ToString into the Guid constructor, so either a Guid or a
            ' string in Guid format works; any other text throws.
            ForbiddenWords.ForbiddenWordID = New Guid(DefaulValues.Item("ForbiddenWordID").ToString())
        End If

        If DefaulValues.ContainsKey("Word") Then
            ForbiddenWords.Word = DefaulValues.Item("Word")
        End If
    End Sub

    Public Sub ShowForAddNew()
        status = Mode.Addnew
        ' Clear runs before Correction, so the default values are applied to the cleared object
        ' instead of being wiped out by it.
        ForbiddenWords.Clear()
        Correction()
        PutInformationOnTheSreen()

        txtTitleForm.Text = "Add new " & WordObject
    End Sub
    Public Sub ShowForUpdate(ByVal ForbiddenWordID As Guid)
        status = Mode.Update
        ' The ID is stored so that save can fetch this same record again before it writes.
        _ForbiddenWordID = ForbiddenWordID
        ForbiddenWords.Fetch(ForbiddenWordID)
        txtTitleForm.Text = "Update " & WordObject & " " & ForbiddenWords.Word
        PutInformationOnTheSreen()
    End Sub
    '---------------------------------------------------------------------------------
    'Put the retrieved information from the business object on the screen
    '--------------------------------------------------------------------------------
    Public Sub PutInformationOnTheSreen()
        Me.TxtWord.Text = ForbiddenWords.Word
        TxtWord.Focus()
    End Sub
    '------------------------------------------------------------------------------
    'Save the information on the screen to the BO
    '-----------------------------------------------------------------------------
    Public Function save() As Boolean

        If Not CheckInput() Then
            ' Nothing in a Boolean function gives False, so failed validation reports the record
            ' as not saved.
            Return Nothing
        End If
        ' The refresh flag is set once validation passes, before the outcome of Update or AddNew
        ' is known.
        Refresh.Refresh_ForbiddenWords = True
        save = True
        If status = Mode.Update Then
            ' Fetching again reloads the stored record, so only Word from the screen is laid over
            ' it.
            ForbiddenWords.Fetch(_ForbiddenWordID)
        End If

        ForbiddenWords.Word = Me.TxtWord.Text

        Select Case status
            Case Mode.Update
                If Not ForbiddenWords.Update Then
                    MsgBox(ForbiddenWords.ErrorMessage, Title:="Update Error")
                    Return False
                End If
            Case Mode.Addnew
                If Not ForbiddenWords.AddNew Then
                    MsgBox(ForbiddenWords.ErrorMessage, Title:="Add new Error")
                    save = False
                    Return False
                End If
        End Select

        ' This is reached only after Update or AddNew has succeeded, and the function then returns
        ' the True set above.
        ForbiddenWords.SaveAll()

    End Function
    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click

        If Not save() Then Exit Sub
        RaiseEvent HideScreenOk(ForbiddenWords.ForbiddenWordID)
        MultipeAdd = False

    End Sub
    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' After New has saved a record, Cancel still reports the last saved ID, so the host treats
        ' the session as having saved something.
        If MultipeAdd = False Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(_ForbiddenWordID)
        End If
        MultipeAdd = False
    End Sub
    Public Function CheckInput() As Boolean
        'Check the input on the screen
        CheckInput = True
        Dim Linechange As String = ""
        ' With Sound off, messages are split by newlines and shown in a box; with it on, they run
        ' together and go only to Speaker.
        If options.Sound = False Then
            Linechange = vbNewLine
        End If
        Dim returnstring As String

        ' Duplicates are checked when adding, and on update when the word was changed.
        If status = Mode.Addnew OrElse Not String.Equals(TxtWord.Text, ForbiddenWords.Word, StringComparison.OrdinalIgnoreCase) Then
            If ForbiddenWords.ExistsWord(TxtWord.Text) = True Then
                returnstring &= "A record with the Word " & Me.TxtWord.Text & " already exists " & Linechange
                Me.TxtWord.Focus()
                Me.TxtWord.Tag = "1"
                Me.TxtWord.Tag = "2"
                CheckInput = False
            End If
        End If
        ' This is separate from the duplicate check, so one run can add both messages to
        ' returnstring.
        If Me.TxtWord.Text = "" Then
            returnstring &= "Word is a required field. " & Linechange
            Me.TxtWord.Focus()
            Me.TxtWord.Tag = "1"
            Me.TxtWord.Tag = "2"
            CheckInput = False
        End If

        ' returnstring stays Nothing when every check passes, and in VB Nothing = "" is True, so
        ' no message is produced.
        If Not returnstring = "" Then
            If options.Sound = False Then
                clsMessageBox.MessageBoxOK(returnstring, "Input Error", Window.GetWindow(Me))
            End If
            Speaker.Speak("" & returnstring)
        End If

    End Function

    Private Property MultipeAdd() As Boolean

    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        ' Keeps the ID of the record just saved, so that Cancel can report it later.
        _ForbiddenWordID = ForbiddenWords.ForbiddenWordID
        ' This stays True until OK or Cancel closes the screen.
        MultipeAdd = True
        ShowForAddNew()
    End Sub

    Private Sub TxtWord_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtWord.GotFocus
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
            ' The setter dereferences ForbiddenWords, so that object must be assigned before
            ' ConnectionString is set.
            ForbiddenWords.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property
End Class
