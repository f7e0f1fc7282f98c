' A WPF detail form for adding or editing a single ClsRssFeedRoot record, with one input per feed
' field plus an encoding picker. The host must assign RssFeedRoot first, then call ShowForAddNew
' (which clears the record and applies DefaulValues) or ShowForUpdate (which fetches by ID);
' either one fills the controls through PutInformationOnTheSreen. Save checks the input, copies
' the controls back into the record and persists it in the current mode, so the whole class works
' against one shared record object. OK, Cancel and "Save and new" end in HideScreenOk or
' HideScreenCancel, which tell the host to close the form.
Imports System.ComponentModel
Imports Interfaces
Imports Crm
Imports Settings
Imports System.Windows
Imports System.Windows.Controls
Partial Public Class CtrlRssFeedRootDetail

    ''' <summary>
    ''' Raised when the form closes after a save; the argument is the ID of the saved record, or of
    ''' the last record saved with "Save and new" when leaving through Cancel.
    ''' </summary>
    Public Event HideScreenOk(ByVal RssFeedRootID As Long)
    ''' <summary>
    ''' Raised only when Cancel is pressed and no "Save and new" has happened on this control.
    ''' </summary>
    Public Event HideScreenCancel()

    ''' <summary>
    ''' Picks the persistence call in save. Before any Show method runs, status holds 0, which
    ''' matches neither member.
    ''' </summary>
    Private Enum Mode As Integer
        Update = 1
        Addnew = 2
    End Enum

    Private status As Mode
    ''' <summary>
    ''' Noun used in the heading, for example "Add new Rss Feed" or "Update Rss Feed &lt;title&gt;".
    ''' </summary>
    Public WordObject As String = "Rss Feed"

    ''' <summary>
    ''' Record shared by every method here; it must be assigned before ConnectionString, the Show
    ''' methods or save are used, because each of them dereferences it.
    ''' </summary>
    Private _RssFeedRoot As ClsRssFeedRoot
    Private _RssFeedRootID As Long
    ''' <summary>
    ''' Keyed by field name (Hashtable keys are case-sensitive by default); read only by Correction,
    ''' so the entries only take effect in add-new mode.
    ''' </summary>
    Public DefaulValues As New Hashtable


    Public Property RssFeedRoot() As ClsRssFeedRoot
        Get
            Return _RssFeedRoot
        End Get
        Set(ByVal value As ClsRssFeedRoot)
            _RssFeedRoot = value
        End Set
    End Property

    Public Property RssFeedRootID() As Long
        Get
            Return _RssFeedRootID
        End Get
        Set(ByVal value As Long)
            _RssFeedRootID = value
        End Set
    End Property

    ''' <summary>
    ''' Copies each DefaulValues entry onto the matching record field. A field whose key is absent
    ''' keeps the value Clear gave it, and fields with no text box, such as RssFeedID and Sequence,
    ''' can only get a value here.
    ''' </summary>
    Public Sub Correction()
        'in this place you can make correction for some defaul values
        If DefaulValues.ContainsKey("RssFeedRootID") Then
            ' Value is converted with CType, so an entry that cannot become a Long throws here
            ' instead of being skipped.
            Me.RssFeedRoot.RssFeedRootID = CType(DefaulValues.Item("RssFeedRootID"), Long)
        End If
        If DefaulValues.ContainsKey("title") Then
            Me.RssFeedRoot.title = CType(DefaulValues.Item("title"), String)
        End If
        If DefaulValues.ContainsKey("link") Then
            Me.RssFeedRoot.link = CType(DefaulValues.Item("link"), String)
        End If
        If DefaulValues.ContainsKey("description") Then
            Me.RssFeedRoot.description = CType(DefaulValues.Item("description"), String)
        End If
        If DefaulValues.ContainsKey("language") Then
            Me.RssFeedRoot.language = CType(DefaulValues.Item("language"), String)
        End If
        If DefaulValues.ContainsKey("managingEditor") Then
            Me.RssFeedRoot.managingEditor = CType(DefaulValues.Item("managingEditor"), String)
        End If
        If DefaulValues.ContainsKey("webMaster") Then
            Me.RssFeedRoot.webMaster = CType(DefaulValues.Item("webMaster"), String)
        End If
        If DefaulValues.ContainsKey("pubDate") Then
            Me.RssFeedRoot.pubDate = CType(DefaulValues.Item("pubDate"), String)
        End If
        If DefaulValues.ContainsKey("lastBuildDate") Then
            Me.RssFeedRoot.lastBuildDate = CType(DefaulValues.Item("lastBuildDate"), String)
        End If
        If DefaulValues.ContainsKey("category") Then
            Me.RssFeedRoot.category = CType(DefaulValues.Item("category"), String)
        End If
        If DefaulValues.ContainsKey("generator") Then
            Me.RssFeedRoot.generator = CType(DefaulValues.Item("generator"), String)
        End If
        If DefaulValues.ContainsKey("docs") Then
            Me.RssFeedRoot.docs = CType(DefaulValues.Item("docs"), String)
        End If
        If DefaulValues.ContainsKey("cloud") Then
            Me.RssFeedRoot.cloud = CType(DefaulValues.Item("cloud"), String)
        End If
        If DefaulValues.ContainsKey("ttl") Then
            Me.RssFeedRoot.ttl = CType(DefaulValues.Item("ttl"), String)
        End If
        If DefaulValues.ContainsKey("image_url") Then
            Me.RssFeedRoot.image_url = CType(DefaulValues.Item("image_url"), String)
        End If
        If DefaulValues.ContainsKey("image_link") Then
            Me.RssFeedRoot.image_link = CType(DefaulValues.Item("image_link"), String)
        End If
        If DefaulValues.ContainsKey("image_description") Then
            Me.RssFeedRoot.image_description = CType(DefaulValues.Item("image_description"), String)
        End If
        If DefaulValues.ContainsKey("image_title") Then
            Me.RssFeedRoot.image_title = CType(DefaulValues.Item("image_title"), String)
        End If
        If DefaulValues.ContainsKey("rating") Then
            Me.RssFeedRoot.rating = CType(DefaulValues.Item("rating"), String)
        End If
        If DefaulValues.ContainsKey("textInput") Then
            Me.RssFeedRoot.textInput = CType(DefaulValues.Item("textInput"), String)
        End If
        If DefaulValues.ContainsKey("skipHours") Then
            Me.RssFeedRoot.skipHours = CType(DefaulValues.Item("skipHours"), String)
        End If
        If DefaulValues.ContainsKey("skipDays") Then
            Me.RssFeedRoot.skipDays = CType(DefaulValues.Item("skipDays"), String)
        End If
        If DefaulValues.ContainsKey("RssFeedID") Then
            ' The entry goes through ToString and the Guid constructor, so a Guid value or a
            ' Guid-formatted string both work; any other text throws a FormatException.
            Me.RssFeedRoot.RssFeedID = New Guid(DefaulValues.Item("RssFeedID").ToString())
        End If
        If DefaulValues.ContainsKey("Sequence") Then
            Me.RssFeedRoot.Sequence = CType(DefaulValues.Item("Sequence"), Long)
        End If
        If DefaulValues.ContainsKey("Encoding") Then
            Me.RssFeedRoot.Encoding = CType(DefaulValues.Item("Encoding"), String)
        End If

    End Sub

    Public Sub ShowForAddNew()
        Me.status = Mode.Addnew
        ' Clear runs before Correction so that defaults overwrite the cleared values, not the
        ' other way round.
        Me.RssFeedRoot.Clear()
        Correction()
        PutInformationOnTheSreen()
        txtTitleForm.Text = "Add new " & WordObject
    End Sub

    Public Sub ShowForUpdate(ByVal RssFeedRootID As Long)
        Me.status = Mode.Update
        ' Kept so save can fetch the same record again before writing the edits.
        _RssFeedRootID = RssFeedRootID
        Me.RssFeedRoot.Fetch(RssFeedRootID)
        ' Heading uses the freshly fetched title, so Fetch must come first.
        txtTitleForm.Text = "Update " & WordObject & " " & Me.RssFeedRoot.title
        PutInformationOnTheSreen()

    End Sub

    ''' <summary>
    ''' One-way copy from record to controls; save does the reverse, field for field.
    ''' </summary>
    Public Sub PutInformationOnTheSreen()
        Txttitle.Text = Me.RssFeedRoot.title
        ' Focus lands on the only required field, the one CheckInput checks.
        Txttitle.Focus()
        Txtlink.Text = Me.RssFeedRoot.link
        Txtdescription.Text = Me.RssFeedRoot.description
        Txtlanguage.Text = Me.RssFeedRoot.language
        TxtmanagingEditor.Text = Me.RssFeedRoot.managingEditor
        TxtwebMaster.Text = Me.RssFeedRoot.webMaster
        TxtpubDate.Text = Me.RssFeedRoot.pubDate
        TxtlastBuildDate.Text = Me.RssFeedRoot.lastBuildDate
        Txtcategory.Text = Me.RssFeedRoot.category
        Txtgenerator.Text = Me.RssFeedRoot.generator
        Txtdocs.Text = Me.RssFeedRoot.docs
        Txtcloud.Text = Me.RssFeedRoot.cloud
        Txtttl.Text = Me.RssFeedRoot.ttl
        Txtimage_url.Text = Me.RssFeedRoot.image_url
        Txtimage_link.Text = Me.RssFeedRoot.image_link
        Txtimage_description.Text = Me.RssFeedRoot.image_description
        Txtimage_title.Text = Me.RssFeedRoot.image_title
        Txtrating.Text = Me.RssFeedRoot.rating
        TxttextInput.Text = Me.RssFeedRoot.textInput
        TxtskipHours.Text = Me.RssFeedRoot.skipHours
        TxtskipDays.Text = Me.RssFeedRoot.skipDays
        ' Encoding goes through SelectedValue, so the stored value must equal one item's value for
        ' anything to be selected; otherwise save reads back whatever SelectedValue then holds.
        TxtEncoding.SelectedValue = Me.RssFeedRoot.Encoding

    End Sub

    ''' <summary>
    ''' Returns True once the record has been persisted, and False when validation or the
    ''' Update/AddNew call fails; callers close or reset the form only on True.
    ''' </summary>
    Public Function save() As Boolean
        ' Nothing converted to Boolean is False, so a failed validation reports failure just as
        ' the error paths below do.
        If Not CheckInput() Then Return Nothing

        ' This flag is set before the database call, so it is already True even when the update or
        ' insert below fails.
        Refresh.Refresh_RssFeedRoot = True

        save = True

        ' In update mode the record is fetched again so that fields with no control, such as
        ' RssFeedID and Sequence, keep their stored values while the on-screen fields are
        ' overwritten.
        If status = Mode.Update Then
            Me.RssFeedRoot.Fetch(_RssFeedRootID)
        End If
        Me.RssFeedRoot.title = Txttitle.Text
        Me.RssFeedRoot.link = Txtlink.Text
        Me.RssFeedRoot.description = Txtdescription.Text
        Me.RssFeedRoot.language = Txtlanguage.Text
        Me.RssFeedRoot.managingEditor = TxtmanagingEditor.Text
        Me.RssFeedRoot.webMaster = TxtwebMaster.Text
        Me.RssFeedRoot.pubDate = TxtpubDate.Text
        Me.RssFeedRoot.lastBuildDate = TxtlastBuildDate.Text
        Me.RssFeedRoot.category = Txtcategory.Text
        Me.RssFeedRoot.generator = Txtgenerator.Text
        Me.RssFeedRoot.docs = Txtdocs.Text
        Me.RssFeedRoot.cloud = Txtcloud.Text
        Me.RssFeedRoot.ttl = Txtttl.Text
        Me.RssFeedRoot.image_url = Txtimage_url.Text
        Me.RssFeedRoot.image_link = Txtimage_link.Text
        Me.RssFeedRoot.image_description = Txtimage_description.Text
        Me.RssFeedRoot.image_title = Txtimage_title.Text
        Me.RssFeedRoot.rating = Txtrating.Text
        Me.RssFeedRoot.textInput = TxttextInput.Text
        Me.RssFeedRoot.skipHours = TxtskipHours.Text
        Me.RssFeedRoot.skipDays = TxtskipDays.Text
        Me.RssFeedRoot.Encoding = TxtEncoding.SelectedValue

        ' If status is still 0 (no Show method called), neither case matches, no Update or AddNew
        ' happens, and the function still goes on to SaveAll and returns True.
        Select Case status
            Case Mode.Update
                If Not Me.RssFeedRoot.Update() Then
                    MsgBox(Me.RssFeedRoot.ErrorMessage, , "Update Error")
                    save = False
                    Exit Function
                End If
            Case Mode.Addnew
                If Not Me.RssFeedRoot.AddNew() Then
                    MsgBox(Me.RssFeedRoot.ErrorMessage, , "Add new Error")
                    save = False
                    Exit Function
                End If
        End Select
        ' Reached only after a successful Update or AddNew (or no mode); its result is not
        ' checked, so save still returns True.
        RssFeedRoot.SaveAll()
    End Function

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        If Not save() Then Exit Sub
        ' Sends whatever RssFeedRootID the record holds after saving.
        RaiseEvent HideScreenOk(RssFeedRoot.RssFeedRootID)
    End Sub

    ''' <summary>
    ''' After a "Save and new", records have already been saved, so Cancel reports OK to the host
    ''' instead of a plain cancel. The ID sent is that of the last record saved with "Save and new".
    ''' </summary>
    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        If Not MultipeAdd Then
            RaiseEvent HideScreenCancel()
        Else
            RaiseEvent HideScreenOk(_LastSavedID)
        End If
    End Sub

    ''' <summary>
    ''' Only the title is required. The message is shown in a box only when Options.Sound is False,
    ''' and it is passed to Speaker in every case.
    ''' </summary>
    Public Function CheckInput() As Boolean

        Dim ok As Boolean = True
        Dim br As String = ""
        ' Line breaks are added only for the message box; the spoken text gets none.
        If Options.Sound = False Then br = Chr(13) & Chr(10)

        Dim msg As String
        If Txttitle.Text = "" Then
            msg = msg & "Title is a required field. " & br
            Txttitle.Focus()
            Txttitle.Tag = "1"
            Txttitle.Tag = "2"
            ok = False
        End If
        If msg <> "" Then
            If Options.Sound = False Then APControls.clsMessageBox.MessageBoxOK(msg, "Input Error", Window.GetWindow(Me))
            Speaker.Speak("" & msg)
        End If

        Return ok

    End Function

    ''' <summary>
    ''' Set by "Save and new" and read by Cancel to decide between HideScreenOk and
    ''' HideScreenCancel; nothing in this class sets it back to False.
    ''' </summary>
    Private _MultipeAdd As Boolean
    ''' <summary>
    ''' ID of the most recent record saved through "Save and new", sent by Cancel in place of a
    ''' plain cancel.
    ''' </summary>
    Private _LastSavedID As Long

    Private Property MultipeAdd() As Boolean
        Get
            Return _MultipeAdd
        End Get
        Set(ByVal value As Boolean)
            _MultipeAdd = value
        End Set
    End Property

    ''' <summary>
    ''' Saves, records that at least one record now exists, then resets the form for the next entry
    ''' without closing it.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Not save() Then Exit Sub
        MultipeAdd = True
        ' Read before ShowForAddNew, because that call clears the record and its ID.
        _LastSavedID = RssFeedRoot.RssFeedRootID
        ShowForAddNew()
    End Sub


#Region "Handles"

    ''' <summary>
    ''' Every field's GotFocus handler below does the same thing: it calls ClossPopups.
    ''' </summary>
    Private Sub Txttitle_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txttitle.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtlink_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtlink.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtdescription_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtdescription.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtlanguage_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtlanguage.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtmanagingEditor_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtmanagingEditor.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtwebMaster_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtwebMaster.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtpubDate_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtpubDate.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtlastBuildDate_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtlastBuildDate.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtcategory_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtcategory.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtgenerator_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtgenerator.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtdocs_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtdocs.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtcloud_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtcloud.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtttl_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtttl.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtimage_url_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtimage_url.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtimage_link_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtimage_link.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtimage_description_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtimage_description.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtimage_title_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtimage_title.GotFocus
        ClossPopups()
    End Sub

    Private Sub Txtrating_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txtrating.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxttextInput_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxttextInput.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtskipHours_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtskipHours.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtskipDays_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtskipDays.GotFocus
        ClossPopups()
    End Sub

    Private Sub TxtEncoding_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TxtEncoding.GotFocus
        ClossPopups()
    End Sub

    Public Sub ClossPopups()
        Try
        Catch
        End Try
    End Sub

#End Region

    Private _connectionstring As String

    ''' <summary>
    ''' The setter passes the value on to RssFeedRoot, so RssFeedRoot must be assigned before this
    ''' property is set or the setter fails.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _connectionstring
        End Get
        Set(ByVal value As String)
            ' Written to the record first; if RssFeedRoot is Nothing this line throws and
            ' _connectionstring is left unchanged.
            Me.RssFeedRoot.ConnectionStringDatabase = value
            _connectionstring = value
        End Set
    End Property

End Class
