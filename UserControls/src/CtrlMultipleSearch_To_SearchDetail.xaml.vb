' A data-entry panel for one link record of the ClsMultipleSearch_To_Search type, in which only
' Sequence is typed in by the user. A host assigns the MultipleSearch_To_Search object and then
' calls ShowForAddNew or ShowForUpdate. Those calls set the mode, load or clear the record and
' copy Sequence into TxtSequence. On OK or New, save copies the text back into the record, calls
' Update or AddNew depending on the mode, and then calls SaveAll. The HideScreenOk and
' HideScreenCancel events tell the host how the panel closed.
Option Strict Off
Imports System.Windows
Imports APControls
Imports Crm

Public Class CtrlMultipleSearch_To_SearchDetail
    Public Event HideScreenOk(ByVal MultipleSearch_To_SearchID As Guid)
    Public Event HideScreenCancel()

    ''' <summary>
    ''' Set only by ShowForAddNew and ShowForUpdate. Until one of them runs it holds 0, which
    ''' matches no Case in save.
    ''' </summary>
    Private status As Mode
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    ''' <summary>
    ''' Appended to the add-mode title, so "Search" gives "Add new Search".
    ''' </summary>
    Public WordObject As String = ""
    Private _MultipleSearch_To_Search As ClsMultipleSearch_To_Search
    Public Property MultipleSearch_To_Search() As ClsMultipleSearch_To_Search
        Get
            Return _MultipleSearch_To_Search
        End Get
        Set(ByVal value As ClsMultipleSearch_To_Search)
            _MultipleSearch_To_Search = value
        End Set
    End Property

    Private _MultipleSearch_To_SearchID As Guid
    Public Property MultipleSearch_To_SearchID() As Guid
        Get
            Return _MultipleSearch_To_SearchID
        End Get
        Set(ByVal value As Guid)
            _MultipleSearch_To_SearchID = value
        End Set
    End Property

    ''' <summary>
    ''' Read by Correction. Guid entries go through ToString and New Guid, so each must be a Guid or
    ''' its string form, or the constructor throws.
    ''' </summary>
    Public DefaulValues As New Hashtable

    ''' <summary>
    ''' Runs after Clear in add mode, so each key present overrides a cleared field and each absent
    ''' key leaves it cleared. Key spellings such as "MultipeSearchID" must match exactly.
    ''' </summary>
    Public Sub Correction()

        If DefaulValues.ContainsKey("MultipleSearch_To_SearchID") Then
            MultipleSearch_To_Search.MultipleSearch_To_SearchID = New Guid(DefaulValues("MultipleSearch_To_SearchID").ToString)
        End If

        If DefaulValues.ContainsKey("FavoriteID") Then
            MultipleSearch_To_Search.FavoriteID = New Guid(DefaulValues("FavoriteID").ToString)
        End If

        If DefaulValues.ContainsKey("MultipeSearchID") Then
            MultipleSearch_To_Search.MultipeSearchID = New Guid(DefaulValues("MultipeSearchID").ToString)
        End If

        If DefaulValues.ContainsKey("Sequence") Then
            MultipleSearch_To_Search.Sequence = DefaulValues("Sequence")
        End If

    End Sub

    Public Sub ShowForAddNew()
        status = Mode.Addnew
        MultipleSearch_To_Search.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " + WordObject
    End Sub

    ''' <summary>
    ''' The ID is kept so that save can fetch this same record again before writing.
    ''' </summary>
    Public Sub ShowForUpdate(ByVal MultipleSearch_To_SearchID As Guid)
        status = Mode.Update
        _MultipleSearch_To_SearchID = MultipleSearch_To_SearchID
        MultipleSearch_To_Search.Fetch(MultipleSearch_To_SearchID)
        PutInformationOnTheSreen()
    End Sub

    Public Sub PutInformationOnTheSreen()
        ' Under Option Strict Off, Sequence is converted to text implicitly.
        TxtSequence.Text = MultipleSearch_To_Search.Sequence
        TxtSequence.Focus()
    End Sub

    ''' <summary>
    ''' If CheckInput fails, Exit Function leaves the result at its default of False. Otherwise the
    ''' result is True unless Update or AddNew fails.
    ''' </summary>
    Public Function save() As Boolean
        If Not CheckInput() Then Exit Function
        ' The refresh flag is set before the write, so it stays set even when the write then
        ' fails.
        Refresh.Refresh_MultipleSearch_To_Search = True
        save = True
        If status = Mode.Update Then
            ' Reloading the stored record means only Sequence is taken from the screen and every
            ' other field keeps its stored value.
            MultipleSearch_To_Search.Fetch(_MultipleSearch_To_SearchID)
        End If
        MultipleSearch_To_Search.Sequence = TxtSequence.Text
        Select Case status
            Case Mode.Update
                If Not MultipleSearch_To_Search.Update Then
                    MsgBox(MultipleSearch_To_Search.ErrorMessage, , "Update Error")
                    Return False
                End If
            Case Mode.Addnew
                If Not MultipleSearch_To_Search.AddNew() Then
                    MsgBox(MultipleSearch_To_Search.ErrorMessage, , "Add new Error")
                    Return False
                End If
        End Select
        ' Reached only after Update or AddNew has succeeded.
        MultipleSearch_To_Search.SaveAll()
    End Function

#Region " Toolbar"
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then
            Exit Sub
        End If
        ' The ID is read after save, so in add mode it is whatever AddNew left on the record.
        RaiseEvent HideScreenOk(MultipleSearch_To_Search.MultipleSearch_To_SearchID)
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ' MultipeAdd is only ever set to True, so once New has saved an entry, Cancel reports OK
        ' with the last saved ID for as long as the control lives.
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(_LastSavedMultipleSearch_To_SearchID)
        End If
    End Sub
#End Region

#Region "Input Checking"
    Public Function CheckInput() As Boolean
        CheckInput = True
        Dim NewLine As String = ""
        ' Message lines are separated by vbCrLf only when sound is off.
        If Not options.Sound Then NewLine = vbCrLf
        If status = Mode.Addnew Then
        End If
        Dim ErrorString As String
        If ErrorString <> "" Then
            ' With sound off the error is shown in a box and also spoken. With sound on it is only
            ' spoken.
            If Not options.Sound Then
                clsMessageBox.MessageBoxOK(ErrorString, "Input Error", Window.GetWindow(Me))
            End If
            speaker.Speak("" & ErrorString)
        End If
    End Function
#End Region

#Region "Multiple Add"
    Private Property MultipeAdd() As Boolean
        Get
            Return _MultipeAdd
        End Get
        Set(ByVal value As Boolean)
            _MultipeAdd = value
        End Set
    End Property
    Private _MultipeAdd As Boolean
    Private _LastSavedMultipleSearch_To_SearchID As System.Guid

    ''' <summary>
    ''' Saves the current entry, remembers its ID for Cancel, and then resets the panel for another
    ''' new entry.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then
            Exit Sub
        End If
        MultipeAdd = True
        _LastSavedMultipleSearch_To_SearchID = MultipleSearch_To_Search.MultipleSearch_To_SearchID
        ShowForAddNew()
    End Sub

#End Region

#Region " IsOpen control"
    ''' <summary>
    ''' Each input box calls ClossPopups when it gains focus.
    ''' </summary>
    Private Sub TxtMultipleSearch_To_SearchID_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtMultipleSearch_To_SearchID.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtFavoriteID_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtFavoriteID.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtMultipeSearchID_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtMultipeSearchID.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtSequence_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtSequence.GotFocus
        ClossPopups()
    End Sub

    Public Sub ClossPopups()
        Try

        Catch
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' The setter writes through to MultipleSearch_To_Search, so that object must be assigned
    ''' first, or the setter throws on Nothing.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(value As String)
            MultipleSearch_To_Search.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property
    Private _connectionstring As String
End Class
