' A WPF form for adding or editing one RSS feed item, held in the shared RssFeedItem object. A
' caller picks a mode with ShowForAddNew or ShowForUpdate; each fills that object and copies its
' fields into the controls. save validates through CheckInput, copies the control values back, and
' calls AddNew or Update and then SaveAll. The OK, Cancel and New buttons end by raising
' HideScreenOk or HideScreenCancel, so the host decides when to close the form. RssFeedItem must
' be assigned before any of these calls or before ConnectionString is set, because each of them
' uses it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports crm
Imports Microsoft.VisualBasic
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Speech.Synthesis
Imports APcontrols


Partial Public Class CtrlRssFeedItemDetail
	Inherits System.Windows.Controls.UserControl


	''' <summary>
	''' The id is RssFeedItem.RssFeedItemID after a successful OK, or _LastSavedID when Cancel
	''' follows one or more New saves.
	''' </summary>
	Event HideScreenOk(ByVal RssFeedItemID As Long)
	Event HideScreenCancel()
	''' <summary>
	''' Chooses which persistence call save makes.
	''' </summary>
	Private Enum Mode
		Update = 1
		Addnew = 2
	End Enum
	''' <summary>
	''' Stays 0 until ShowForAddNew or ShowForUpdate runs, and 0 matches neither case in save's
	''' Select.
	''' </summary>
	Private status As Mode
	''' <summary>
	''' Inserted into the form title, for example "Add new " &amp; WordObject.
	''' </summary>
	Public WordObject As String = ""
	''' <summary>
	''' Nothing in this class creates the object, so it must be assigned before the Show methods,
	''' save or the ConnectionString setter are used.
	''' </summary>
	Private _RssFeedItem As ClsRssFeedItem
	Property RssFeedItem() As ClsRssFeedItem
		Get
			Return _RssFeedItem
		End Get
		Set(ByVal value As ClsRssFeedItem)
			_RssFeedItem = value
		End Set
	End Property
	''' <summary>
	''' ShowForUpdate sets this, and save reloads this id in update mode. Setting the property alone
	''' does not load anything.
	''' </summary>
	Private _RssFeedItemID As Long
	Property RssFeedItemID() As Long
		Get
			Return _RssFeedItemID
		End Get
		Set(ByVal value As Long)
			_RssFeedItemID = value
		End Set
	End Property
	''' <summary>
	''' Hashtable string keys are case-sensitive, so keys must be spelled exactly as Correction
	''' tests them, for example "title", "CVTime" and "Keep".
	''' </summary>
	Public DefaulValues As New System.Collections.Hashtable
	''' <summary>
	''' Overlays the caller's defaults onto a freshly cleared item. A missing key leaves the cleared
	''' value in place. Values are assigned late-bound, so a value that cannot convert to the
	''' property's type throws here.
	''' </summary>
	Public Sub Correction()
		If DefaulValues.ContainsKey("RssFeedItemID") = True Then
			RssFeedItem.RssFeedItemID = DefaulValues.Item("RssFeedItemID")
		End If
		If DefaulValues.ContainsKey("RssFeedRootID") = True Then
			RssFeedItem.RssFeedRootID = DefaulValues.Item("RssFeedRootID")
		End If
		If DefaulValues.ContainsKey("Read") = True Then
			RssFeedItem.Read = DefaulValues.Item("Read")
		End If
		If DefaulValues.ContainsKey("title") = True Then
			RssFeedItem.title = DefaulValues.Item("title")
		End If
		If DefaulValues.ContainsKey("link") = True Then
			RssFeedItem.link = DefaulValues.Item("link")
		End If
		If DefaulValues.ContainsKey("description") = True Then
			RssFeedItem.description = DefaulValues.Item("description")
		End If
		If DefaulValues.ContainsKey("author") = True Then
			RssFeedItem.author = DefaulValues.Item("author")
		End If
		If DefaulValues.ContainsKey("category") = True Then
			RssFeedItem.category = DefaulValues.Item("category")
		End If
		If DefaulValues.ContainsKey("comments") = True Then
			RssFeedItem.comments = DefaulValues.Item("comments")
		End If
		If DefaulValues.ContainsKey("enclosure") = True Then
			RssFeedItem.enclosure = DefaulValues.Item("enclosure")
		End If
		If DefaulValues.ContainsKey("guid") = True Then
			RssFeedItem.guid = DefaulValues.Item("guid")
		End If
		If DefaulValues.ContainsKey("pubDate") = True Then
			RssFeedItem.pubDate = DefaulValues.Item("pubDate")
		End If
		If DefaulValues.ContainsKey("source") = True Then
			RssFeedItem.source = DefaulValues.Item("source")
		End If
		If DefaulValues.ContainsKey("exists") = True Then
			RssFeedItem.exists = DefaulValues.Item("exists")
		End If
		If DefaulValues.ContainsKey("Keep") = True Then
			RssFeedItem.Keep = DefaulValues.Item("Keep")
		End If
		If DefaulValues.ContainsKey("CvDate") = True Then
			RssFeedItem.CvDate = DefaulValues.Item("CvDate")
		End If
		If DefaulValues.ContainsKey("CVTime") = True Then
			RssFeedItem.CVTime = DefaulValues.Item("CVTime")
		End If
		If DefaulValues.ContainsKey("Speak") = True Then
			RssFeedItem.Speak = DefaulValues.Item("Speak")
		End If
		If DefaulValues.ContainsKey("Sequence") = True Then
			RssFeedItem.Sequence = DefaulValues.Item("Sequence")
		End If
		If DefaulValues.ContainsKey("RssFeedID") = True Then
			' The value goes through ToString, so it may be a Guid or a Guid-formatted string. Any
			' other text makes New Guid throw a FormatException.
			RssFeedItem.RssFeedID = New Guid(DefaulValues.Item("RssFeedID").ToString)
		End If
		If DefaulValues.ContainsKey("FontColor") = True Then
			RssFeedItem.FontColor = DefaulValues.Item("FontColor")
		End If
		If DefaulValues.ContainsKey("FontSizeText") = True Then
			RssFeedItem.FontSizeText = DefaulValues.Item("FontSizeText")
		End If
		If DefaulValues.ContainsKey("ItemVisible") = True Then
			RssFeedItem.ItemVisible = DefaulValues.Item("ItemVisible")
		End If
		If DefaulValues.ContainsKey("ItemBorder") = True Then
			RssFeedItem.ItemBorder = DefaulValues.Item("ItemBorder")
		End If
		If DefaulValues.ContainsKey("ItemBorderColor") = True Then
			RssFeedItem.ItemBorderColor = DefaulValues.Item("ItemBorderColor")
		End If
		If DefaulValues.ContainsKey("ItemBorderBackground") = True Then
			RssFeedItem.ItemBorderBackground = DefaulValues.Item("ItemBorderBackground")
		End If
		If DefaulValues.ContainsKey("ItemImage") = True Then
			RssFeedItem.ItemImage = DefaulValues.Item("ItemImage")
		End If
		If DefaulValues.ContainsKey("TargetLink") = True Then
			RssFeedItem.TargetLink = DefaulValues.Item("TargetLink")
		End If
		If DefaulValues.ContainsKey("ImageSource") = True Then
			RssFeedItem.ImageSource = DefaulValues.Item("ImageSource")
		End If
		If DefaulValues.ContainsKey("FillUniform") = True Then
			RssFeedItem.FillUniform = DefaulValues.Item("FillUniform")
		End If

	End Sub

	''' <summary>
	''' The order matters: Clear first, then Correction, then the display. Calling Correction before
	''' Clear would wipe the defaults. This method also resets MultipeAdd, which is why BtnNew sets
	''' that flag only after calling it.
	''' </summary>
	Public Sub ShowForAddNew()
		status = Mode.Addnew
		MultipeAdd = False
		RssFeedItem.Clear()
		Correction()
		PutInformationOnTheSreen()
		txtTitleForm.Text = "Add new " & WordObject
	End Sub

	''' <summary>
	''' The title is built after Fetch so that it shows the loaded item's title.
	''' </summary>
	Public Sub ShowForUpdate(ByVal RssFeedItemID As Long)
		status = Mode.Update
		MultipeAdd = False
		_RssFeedItemID = RssFeedItemID
		RssFeedItem.Fetch(RssFeedItemID)
		txtTitleForm.Text = "Update " & WordObject & " " & RssFeedItem.title
		PutInformationOnTheSreen()
	End Sub

	Public Sub PutInformationOnTheSreen()
		Txttitle.Text = RssFeedItem.title
		' Focus starts on the title because it is the first field CheckInput requires.
		Txttitle.Focus()
		Txtlink.Text = RssFeedItem.link
		Txtdescription.Text = RssFeedItem.description
		Txtauthor.Text = RssFeedItem.author
		Txtcategory.Text = RssFeedItem.category
		Txtcomments.Text = RssFeedItem.comments
		Txtenclosure.Text = RssFeedItem.enclosure
		TxtpubDate.Text = RssFeedItem.pubDate
		Txtsource.Text = RssFeedItem.source

		ChkKeep.IsChecked = RssFeedItem.Keep
		TxtFontColor.SelectedValue = RssFeedItem.FontColor
		TxtFontSizeText.Text = RssFeedItem.FontSizeText
		ChkItemVisible.IsChecked = RssFeedItem.ItemVisible

		TxtItemBorder.Text = RssFeedItem.ItemBorder
		TxtItemBorderColor.SelectedValue = RssFeedItem.ItemBorderColor
		TxtItemBorderBackground.SelectedValue = RssFeedItem.ItemBorderBackground
		TxtItemImage.Text = RssFeedItem.ItemImage
		TxtTargetLink.SelectedValue = RssFeedItem.TargetLink
		TxtImageSource.Text = RssFeedItem.ImageSource
		ChkFillUniform.IsChecked = RssFeedItem.FillUniform
	End Sub

	''' <summary>
	''' Returns False when validation fails, because Exit Function leaves the default return value,
	''' or when AddNew or Update fails. It returns True otherwise.
	''' </summary>
	Public Function save() As Boolean
		If Not CheckInput() Then
			Exit Function
		End If
		Refresh.Refresh_RssFeedItem = True
		save = True
		' In update mode the item is reloaded before the form values are copied over it, so any
		' column this form does not show keeps its stored value.
		If status = Mode.Update Then
			RssFeedItem.Fetch(_RssFeedItemID)
		End If
		RssFeedItem.title = Txttitle.Text
		RssFeedItem.link = Txtlink.Text
		RssFeedItem.description = Txtdescription.Text
		RssFeedItem.author = Txtauthor.Text
		RssFeedItem.category = Txtcategory.Text
		RssFeedItem.comments = Txtcomments.Text
		RssFeedItem.enclosure = Txtenclosure.Text
		RssFeedItem.pubDate = TxtpubDate.Text
		RssFeedItem.source = Txtsource.Text

		RssFeedItem.Keep = ChkKeep.IsChecked
		RssFeedItem.FontColor = TxtFontColor.SelectedValue
		' An empty box is rewritten to "0" in the control itself, so the numeric property gets a
		' convertible value and the user sees 0 afterwards. For example, an empty font size is
		' saved as 0.
		If TxtFontSizeText.Text = "" Then
			TxtFontSizeText.Text = "0"
		End If
		RssFeedItem.FontSizeText = TxtFontSizeText.Text

		RssFeedItem.ItemVisible = ChkItemVisible.IsChecked
		' Same rule as the font size: an empty border width becomes "0".
		If TxtItemBorder.Text = "" Then
			TxtItemBorder.Text = "0"
		End If
		RssFeedItem.ItemBorder = TxtItemBorder.Text
		RssFeedItem.ItemBorderColor = TxtItemBorderColor.SelectedValue
		RssFeedItem.ItemBorderBackground = TxtItemBorderBackground.SelectedValue
		RssFeedItem.ItemImage = TxtItemImage.Text
		RssFeedItem.TargetLink = TxtTargetLink.SelectedValue
		RssFeedItem.ImageSource = TxtImageSource.Text
		RssFeedItem.FillUniform = ChkFillUniform.IsChecked
		Select Case status
			Case Mode.Update
				' On failure the item's ErrorMessage is shown, False is returned, and SaveAll is
				' skipped.
				If RssFeedItem.Update = False Then
					MsgBox(RssFeedItem.ErrorMessage, MsgBoxStyle.OkOnly, "Update Error")
					Return False
				End If
			Case Mode.Addnew
				If RssFeedItem.AddNew = False Then
					MsgBox(RssFeedItem.ErrorMessage, MsgBoxStyle.OkOnly, "Add new Error")
					Return False
				End If
		End Select
		' Runs only after a successful Update or AddNew.
		RssFeedItem.SaveAll()
	End Function

	''' <summary>
	''' The form reports OK only when save succeeds. A failed save leaves the form open with its
	''' input intact.
	''' </summary>
	Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnOK.Click
		If save() = False Then
			Exit Sub
		End If
		RaiseEvent HideScreenOk(RssFeedItem.RssFeedItemID)
	End Sub

	Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnCancel.Click
		' Once BtnNew has saved at least one item, Cancel reports OK with the last saved item's
		' id, so the caller still sees the new rows. Only BtnNew sets MultipeAdd; ShowForAddNew and
		' ShowForUpdate clear it.
		If Not MultipeAdd Then
			RaiseEvent HideScreenCancel()
		Else
			RaiseEvent HideScreenOk(_LastSavedID)
		End If
	End Sub
	''' <summary>
	''' Collects one message for each empty required field and returns False if any field is empty.
	''' Focus ends on the last failing field, so it lands on the link box when both fields are
	''' empty.
	''' </summary>
	Public Function CheckInput() As Boolean
		CheckInput = True
		Dim TextErr As String = ""
		' body starts as Nothing. In VB, & treats Nothing as "", and Nothing = "" is True, so the
		' message block runs only when a field failed.
		Dim body As String
		' The separator is a newline when sound is off, for the message box. With sound on it is
		' "", so the spoken text runs on. For example, with sound off and both fields empty, body
		' holds "Title is a required field. " + newline + "Link is a required field. " + newline.
		If options.Sound = False Then TextErr = System.Environment.NewLine
		If status = Mode.Addnew Then
		End If
		If Txttitle.Text = "" Then
			body = body & "Title is a required field. " & TextErr
			Txttitle.Focus()
			Txttitle.Tag = "1"
			Txttitle.Tag = "2"
			CheckInput = False
		End If
		If Txtlink.Text = "" Then
			body = body & "Link is a required field. " & TextErr
			Txtlink.Focus()
			Txtlink.Tag = "1"
			Txtlink.Tag = "2"
			CheckInput = False
		End If
		If Not body = "" Then
			' The message box appears only with sound off, but the text is passed to speaker.Speak
			' in both cases.
			If options.Sound = False Then

				clsMessageBox.MessageBoxOK(body, "Input Error", Window.GetWindow(Me))
			End If
			speaker.Speak("" & body)
		End If
	End Function

	''' <summary>
	''' Set only by BtnNew, and cleared by both Show methods. While it is set, Cancel reports OK
	''' instead of cancel.
	''' </summary>
	Private Property MultipeAdd() As Boolean
	''' <summary>
	''' Id of the most recent item saved through BtnNew. Cancel returns it while MultipeAdd is set.
	''' </summary>
	Private _LastSavedID As Long
	''' <summary>
	''' The id is read before ShowForAddNew clears the object. MultipeAdd is set after that call
	''' because ShowForAddNew resets it.
	''' </summary>
	Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnNew.Click
		If save() = False Then
			Exit Sub
		End If
		_LastSavedID = RssFeedItem.RssFeedItemID
		ShowForAddNew()
		MultipeAdd = True
	End Sub

	''' <summary>
	''' Every field's GotFocus handler below calls ClossPopups.
	''' </summary>
	Private Sub Txttitle_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Txttitle.GotFocus
		ClossPopups()
	End Sub
	Private Sub Txtlink_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Txtlink.GotFocus
		ClossPopups()
	End Sub
	Private Sub Txtdescription_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Txtdescription.GotFocus
		ClossPopups()
	End Sub
	Private Sub Txtauthor_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Txtauthor.GotFocus
		ClossPopups()
	End Sub
	Private Sub Txtcategory_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Txtcategory.GotFocus
		ClossPopups()
	End Sub
	Private Sub Txtcomments_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Txtcomments.GotFocus
		ClossPopups()
	End Sub
	Private Sub Txtenclosure_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Txtenclosure.GotFocus
		ClossPopups()
	End Sub
	Private Sub TxtpubDate_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles TxtpubDate.GotFocus
		ClossPopups()
	End Sub
	Private Sub Txtsource_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Txtsource.GotFocus
		ClossPopups()
	End Sub
	Private Sub ChkKeep_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles ChkKeep.GotFocus
		ClossPopups()
	End Sub
	Private Sub TxtFontColor_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles TxtFontColor.GotFocus
		ClossPopups()
	End Sub
	Private Sub TxtFontSizeText_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles TxtFontSizeText.GotFocus
		ClossPopups()
	End Sub
	Private Sub ChkItemVisible_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles ChkItemVisible.GotFocus
		ClossPopups()
	End Sub
	Private Sub TxtItemBorder_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles TxtItemBorder.GotFocus
		ClossPopups()
	End Sub
	Private Sub TxtItemBorderColor_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles TxtItemBorderColor.GotFocus
		ClossPopups()
	End Sub
	Private Sub TxtItemBorderBackground_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles TxtItemBorderBackground.GotFocus
		ClossPopups()
	End Sub
	Private Sub TxtItemImage_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles TxtItemImage.GotFocus
		ClossPopups()
	End Sub
	Private Sub TxtTargetLink_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles TxtTargetLink.GotFocus
		ClossPopups()
	End Sub
	Private Sub TxtImageSource_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles TxtImageSource.GotFocus
		ClossPopups()
	End Sub
	Private Sub ChkFillUniform_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles ChkFillUniform.GotFocus
		ClossPopups()
	End Sub
	Public Sub ClossPopups()
		Try
		Catch ex As Exception

		End Try
	End Sub

	Private _connectionstring As String
	''' <summary>
	''' The setter writes the value into RssFeedItem before storing it locally, so RssFeedItem must
	''' already be assigned.
	''' </summary>
	Public Property ConnectionString() As String
		Get
			Return _connectionstring
		End Get
		Set(ByVal value As String)
			RssFeedItem.ConnectionStringDatabase = value
			_connectionstring = value
		End Set
	End Property

End Class
