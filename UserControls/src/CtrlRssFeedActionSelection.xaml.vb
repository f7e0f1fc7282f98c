' Shows the feeds matched by a filter as a stack of feed panels in the stpFeeds grid, and lets the
' user search, filter by group, add, edit and delete feeds. Load prepares the group list and the
' visibility rules, then loadFeeds queries the feeds, builds one panel and one splitter row per
' record, and routes each panel's events back to this control. Feeds marked to refresh on open are
' opened one at a time. RefrechByOpen opens the next pending panel and waits for that panel's
' jobDone event to call it again. When no feed is pending, it re-arms TmrStart for the next cycle.
' The startup flag, the RssStopRefresh option and each panel's RefreshDone flag together decide
' whether a load starts that chain at once, leaves it to the timer, or skips it.
Imports Interfaces
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Crm
Imports APControls
Imports RsFeedreaderLight

Partial Public Class CtrlRssFeedActionSelection
    Inherits System.Windows.Controls.UserControl
    Implements ISelection


    ''' <summary>
    ''' Read by IsItemSelected and GetRssFeedID to choose where the selected feed comes from;
    ''' setview sets it to Alfabet.
    ''' </summary>
    Public SelectionView As viewLayout
    ''' <summary>
    ''' Shared record object used by ConnectionString, loadAlfabet, PossibleToDo, deleteItem and the
    ''' add and update dialogs, so a Fetch in one of them changes what the others see.
    ''' </summary>
    Public rssfeed As New ClsRssFeed()
    Private _connectionstring As String

  ''' <summary>
  ''' Drives both the delayed first refresh and the periodic refresh cycle; RefrechByOpen and
  ''' hpStopAutoRefresh_Click use it without a Nothing check, which works because the constructor
  ''' always creates one.
  ''' </summary>
  Private TmrStart As DispatcherTimer
  ''' <summary>
  ''' True until the first loadFeeds ends, so that first load leaves starting the refresh chain to
  ''' the timer tick.
  ''' </summary>
  Private startup As Boolean = True

  ' Needed for startup to prevent multiple refreshes, possible when starting feedreader
  Public Sub Unload()

    Try

      ' Disabling the timer keeps a pending tick from running the refresh chain over panels that
      ' are about to be removed.
      If TmrStart IsNot Nothing Then
        TmrStart.IsEnabled = False
      End If

      ' Do not reload, free resources when gone
      Me.stpFeeds.Children.Clear()
      Me.stpFeeds.RowDefinitions.Clear()
      ColFeeds.Clear()

      ' The new record object does not carry the connection string set through ConnectionString;
      ' AddNewITem sets it again before use.
      rssfeed = New ClsRssFeed

    Catch ex As Exception

    End Try


  End Sub

  ''' <summary>
  ''' Set while Load or the alphabetic reset changes controls in code. GrpItems_SelectionChanged and
  ''' Expander1_Expanded ignore events while it is True, so those changes neither reload the feeds
  ''' nor write the options back.
  ''' </summary>
  Private _IsLoading As Boolean

  ''' <summary>
  ''' Filled only by loadAlfabet for non-administrators; loadFeeds declares its own local view with
  ''' the same name.
  ''' </summary>
  Dim dvw As DataView

  Public Sub itemMouseOver(sender As Object, e As System.Windows.Input.MouseEventArgs)
    ' Setframe with border and background
    ' Not used because of performance

  End Sub
  Private Sub LstRssFeed_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)

    If e.ChangedButton = Input.MouseButton.Left Then
      OkClick()
    End If

  End Sub



  Private Sub LstRssFeed_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)

  End Sub



  ''' <summary>
  ''' The setter also pushes the value into the shared rssfeed record, so its database calls use the
  ''' same connection.
  ''' </summary>
  Public Property ConnectionString() As Object Implements ISelection.ConnectionString

    Get
      ConnectionString = _connectionstring
    End Get
    Set(value As Object)
      _connectionstring = value
      rssfeed.ConnectionStringDatabase = value
    End Set
  End Property

  ''' <summary>
  ''' Each call stops the previous timer and creates a new one with its own Tick handler. The 2-second delay lets the first
  ''' loadFeeds finish, since that load skips the refresh chain.
  ''' </summary>
  Sub startTimer()

    If TmrStart IsNot Nothing Then
      TmrStart.Stop()
      RemoveHandler TmrStart.Tick, AddressOf RefrechByOpenStart
    End If
    TmrStart = New DispatcherTimer
    AddHandler TmrStart.Tick, AddressOf RefrechByOpenStart
    TmrStart.Interval = TimeSpan.FromMilliseconds(2000) ' wait for 2 seconds

    TmrStart.Start()
  End Sub

  ''' <summary>
  ''' A timer is created even when auto refresh is stopped, so later Stop, IsEnabled and Interval
  ''' calls never meet Nothing; when refresh is on, startTimer replaces it with the two-second
  ''' startup timer.
  ''' </summary>
  Public Sub New()

    ' This call is required by the designer.

    InitializeComponent()

    TmrStart = New DispatcherTimer
    If options.RssStopRefresh = False Then
      startTimer()

    End If

  End Sub



  ''' <summary>
  ''' Passes the panel's UrlClickedList and UrlClicked events on as the ISelection events the host
  ''' listens to.
  ''' </summary>
  Sub urlClickList(url As List(Of String))
    RaiseEvent ClickItemListUrl(url)
  End Sub
  Sub urlClick(url As String)
    RaiseEvent ClickFeedUrl(url)
  End Sub

#Region "Startup form"

  Sub Load() Implements ISelection.Load

    ' Set before the expander is changed, so Expander1_Expanded does not write the option back;
    ' initForm clears it again before loadFeeds runs.
    _IsLoading = True

    ' see if we can open expander
    If options.ViewRssFeed Then
      Me.Expander1.IsExpanded = True
    Else
      Me.Expander1.IsExpanded = False
    End If
    setLabel()

    initForm()

    ' An empty filter lists every feed in Sequence order; in page mode loadFeeds replaces it with
    ' the page's group filter.
    loadFeeds("", False)

  End Sub
#End Region



  Public Event ClickItemListUrl(ByVal url As List(Of String)) Implements ISelection.ClickItemListUrl

  ''' <summary>
  ''' Holds one panel per row of the last loaded view, in display order; each panel's mainindex
  ''' equals its position here, which fullscreenOne relies on.
  ''' </summary>
  Private WithEvents ColFeeds As New List(Of Global.RssFeed.MainPage)

  ''' <summary>
  ''' Entering full screen saves every row height, hides all splitter rows, zeroes every other feed
  ''' row and gives the chosen row the visible scroll height; with three feeds and index 1, rows of
  ''' feeds 0 and 2 become 0. Leaving restores the saved heights and sets every splitter row to 2.
  ''' </summary>
  Sub fullscreenOne(index As Integer, fullScreen As Boolean)

    If fullScreen Then
      For t As Integer = 0 To ColFeeds.Count - 1
        ColFeeds(t).PreviousHeight = ColFeeds(t).objRowDefinition.Height
        ColFeeds(t).objRowDefinitionSplitter.Height = New GridLength(0)
        If t <> index Then
          ColFeeds(t).objRowDefinition.Height = New GridLength(0)
        End If

      Next
      ColFeeds(index).objRowDefinition.Height = New GridLength(scrollFeeds.ActualHeight)
    Else

      For t As Integer = 0 To ColFeeds.Count - 1
        ColFeeds(t).objRowDefinition.Height = ColFeeds(t).PreviousHeight
        ColFeeds(t).objRowDefinitionSplitter.Height = New GridLength(2)

      Next
    End If

  End Sub

  ''' <summary>
  ''' Page mode hides the expander, the search box and the extra functions, because the feeds there
  ''' come from one fixed group.
  ''' </summary>
  Sub setLayout()

    If Me.FeedFromPage = True Then
      Me.Expander1.Visibility = Windows.Visibility.Collapsed
      Me.SearchAlfabet.Visibility = Windows.Visibility.Collapsed

      Me.txthpSwithToMyFavorites.Visibility = Windows.Visibility.Hidden
      stpExtrafunctions.Visibility = Windows.Visibility.Collapsed

    Else
      Me.Expander1.Visibility = System.Windows.Visibility.Visible
      Me.SearchAlfabet.Visibility = System.Windows.Visibility.Visible

      Me.txthpSwithToMyFavorites.Visibility = Windows.Visibility.Hidden
      stpExtrafunctions.Visibility = Windows.Visibility.Visible

    End If


  End Sub



  ''' <summary>
  ''' Opens the detail dialog for a new record prefilled from an existing feed, so the user can copy
  ''' it into the default group.
  ''' </summary>
  Sub addtoFavorites(RsfeedGuid As Guid)


    Dim X As New ClsRssFeed(ClsGlobal.ConnectionDatabase, False)
    ' If the source record cannot be fetched, nothing is shown.
    If X.Fetch(RsfeedGuid) Then

      Dim GroupSvc As New ClsGroups
      Dim GroupGuid As Guid = GroupSvc.GetDefaultID


      ' The dialog works on a fresh record, so X itself is never edited here.
      Dim NewRssFeed As New ClsRssFeed()
      Dim loWin As New ScrRssFeedDetail()
      loWin.RssFeed = NewRssFeed
      Dim ht As New Hashtable

      ht("Name") = X.Name
      ht("Url") = X.Url
      ht("GroupID") = GroupGuid
      ' A copy with RefreshByOpen set joins the open-refresh chain on later loads.
      ht("RefreshByOpen") = True

      loWin.DefaulValues = ht

      loWin.HideSaveAndNew = True
      loWin.StatusAddNew()
      loWin.Owner = Window.GetWindow(Me)
      loWin.ShowDialog()
      If loWin.Tag = "OK" Then

      End If

    End If

  End Sub

  Public Property FeedFromPage() As Boolean
    Get
      Return _FeedFromPage
    End Get
    Set(value As Boolean)
      _FeedFromPage = value
    End Set
  End Property

  ''' <summary>
  ''' Rebuilds the whole grid from a query. Sql is a row filter for GetListRssFeed, and Alfabetic
  ''' chooses Name order instead of Sequence order. It ends by starting or deferring the refresh
  ''' chain.
  ''' </summary>
  Sub loadFeeds(Sql As String, Alfabetic As Boolean)

    Connection.RssRefreshNoNeeded()
    setLayout()

    Dim RowIndex As Integer
    Dim dvw As DataView

    ' In page mode the Sql argument is ignored and only feeds of the group in UniqueIdentifier are
    ' listed.
    If Me.FeedFromPage Then

      Dim fc As New ClsRssFeed(ClsGlobal.ConnectionDatabase())

      dvw = fc.GetListRssFeed("GroupIdentifier= {guid {" & UniqueIdentifier.ToString & "}}")

    Else

      Dim fc As New ClsRssFeed
      dvw = fc.GetListRssFeed(Sql)

    End If

    If Alfabetic Then
      dvw.Sort = "Name"
    Else
      dvw.Sort = "Sequence"
    End If


    ' Children, row definitions and ColFeeds are cleared together, so row numbers and panel
    ' indexes restart at 0.
    stpFeeds.Children.Clear()
    stpFeeds.RowDefinitions.Clear()

    ColFeeds.Clear()

    Dim t As Integer

    For t = 0 To dvw.Count - 1

      Dim rss As New Global.RssFeed.ClsStateItems
      Dim x As New Global.RssFeed.MainPage(rss)
      x.FamilityCount = dvw.Count
      AddHandler x.UrlClicked, AddressOf urlClick
      AddHandler x.UrlClickedList, AddressOf urlClickList
      AddHandler x.FullScreen, AddressOf fullscreenOne
      AddHandler x.jobDone, AddressOf JobDone
      AddHandler x.AddToFavorites, AddressOf addtoFavorites

      x.Margin = New Thickness(0)
      ' The panel sends this index back through its FullScreen event to fullscreenOne.
      x.mainindex = t

      ' create new element

      x.FeedWebpage = FeedFromPage

      Dim S As New Global.RssFeed.ClsSetup
      Dim ro As New RowDefinition

      Dim ty As New Global.RssFeed.SetupItem

      ' Null columns get placeholder text, so a panel is still built for an incomplete record.
      If IsDBNull(dvw(t)("Url")) = False Then
        ty.FeedUrl = dvw(t)("Url")
      Else
        ty.FeedUrl = "No url received"
      End If

      If IsDBNull(dvw(t)("Name")) = False Then
        ty.feedName = dvw(t)("Name")
      Else
        ty.feedName = "Unknown name"
      End If
      If IsDBNull(dvw(t)("Encoding")) = False Then
        ty.Encoding = dvw(t)("Encoding")
      End If

      If dvw(t)("MaxState") = False Then
        ty.MinState = True
      Else
        ty.MinState = False
      End If

      ty.MinState = True
      S.ColSetup.Add(ty)

      ' Each record takes two grid rows: an Auto row for the panel at 2t and a zero-height
      ' splitter row at 2t+1. For example, the third record (t = 2) uses rows 4 and 5.
      ro.Height = GridLength.Auto
      stpFeeds.RowDefinitions.Add(ro)
      x.RssFeedID = dvw(t)("RssFeedID")
      ' Store row definition for height operation
      x.objRowDefinition = ro

      Dim MainSplitter As New RowDefinition

      MainSplitter.Height = New GridLength(0)

      stpFeeds.RowDefinitions.Add(MainSplitter)
      x.objRowDefinitionSplitter = MainSplitter

      ' S holds only this record's SetupItem, so index 0 is always the one just built.
      x.SetParameters(S.ColSetup(0))

      ' A NaN height lets the panel take its size from the Auto row.
      x.Height = Double.NaN
      stpFeeds.Children.Add(x)
      ColFeeds.Add(x)
      Grid.SetRow(x, RowIndex)

      ' When auto refresh is stopped, the feed is marked as already done, so RefrechByOpen skips
      ' it until a timer tick or Refresh All clears RefreshDone.
      If dvw(t)("RefreshByOpen") = True Then
        x.RefreshNeeded = True
        ' At startup only refresh if not stopped
        If options.RssStopRefresh = True Then
          x.RefreshDone = True

        End If
      End If

      RowIndex = RowIndex + 1

      ' The splitter sits in the odd row after its panel; because that row starts at height 0, it
      ' only shows once fullscreenOne has set the splitter rows to 2.
      Dim GridSplitter As New GridSplitter
      GridSplitter.Width = Double.NaN
      GridSplitter.Height = Double.NaN
      GridSplitter.VerticalAlignment = VerticalAlignment.Stretch
      GridSplitter.HorizontalAlignment = HorizontalAlignment.Stretch
      GridSplitter.ResizeDirection = GridResizeDirection.Rows
      stpFeeds.Children.Add(GridSplitter)
      Grid.SetRow(GridSplitter, RowIndex)

      Dim Height As Long = 0S

      ' A lone feed is loaded directly. It is switched open only if the control is already taller
      ' than 100; otherwise, for example when ActualHeight is still 0 before the first layout, the
      ' switch waits for SizeChanged.
      If dvw.Count = 1 Then
        Height = Me.ActualHeight

        x.Load()

        If Height > 100 Then

          x.switchstate()
        Else
          DoitByResize = True
        End If

      End If

      RowIndex = RowIndex + 1

      ' Check  application properties if we have to refresh
    Next
    ' Only loads after the first one start the chain here; the first one leaves it to TmrStart.
    If startup = False Then
      If options.RssStopRefresh = False Then
        RefrechByOpen()
      End If
    Else
      startup = False
    End If

  End Sub

  Sub initForm()

    loadAlfabet()

    ' Non-administrators lose the edit icon and edit footer, and keep the add image only with
    ' CanAddFavorites; administrators see all of them.
    If user.Administrator = False Then
      Me.imgEdit.Visibility = Windows.Visibility.Hidden
      GridEditInvisible()
    Else
      Me.imgEdit.Visibility = Windows.Visibility.Visible
    End If

    If user.Administrator = False Then
      GridEditInvisible()
    Else
      Me.SptExtendedEditFooter.Visibility = Windows.Visibility.Visible
      Me.BrdExtendedEditFooter.Visibility = Windows.Visibility.Visible

      visiblemenus(Visibility.Visible)
    End If

    Me.SetFocusText()

    _IsLoading = False

  End Sub

  Public Property RefreshSeconds As Integer


  Public Property RefreshTime As Date

  Private _RefreshNeeded As Boolean
  ''' <summary>
  ''' The getter recomputes the value from the clock on every read, so a value set through the
  ''' setter does not survive the next read. With RefreshSeconds 60 and RefreshTime 10:00:00, a read
  ''' at 10:01:01 gives 61 &gt; 60 and returns True, while a read at exactly 10:01:00 returns False.
  ''' </summary>
  Public Property RefreshNeeded() As Boolean
    Get
      _RefreshNeeded = False

      If RefreshNews Then
        Dim CurrentTime As Date = Date.Now

        If DateDiff(DateInterval.Second, RefreshTime, CurrentTime) > RefreshSeconds Then
          _RefreshNeeded = True
        End If

      End If

      Return _RefreshNeeded
    End Get
    Set(value As Boolean)
      _RefreshNeeded = value
    End Set
  End Property

  ''' <summary>
  ''' Runs when a panel finishes loading and moves the chain on to the next pending feed.
  ''' </summary>
  Sub JobDone()

    RefrechByOpen()

  End Sub

  Sub RefrechByOpen()

    ' This procedure will refresh all feeds that have refresh by open set to true 
    TmrStart.IsEnabled = False

    For t As Integer = 0 To ColFeeds.Count - 1
      ' Feeds are taken in list order, and each is marked done before opening, so the next call
      ' moves on to the following feed.
      If ColFeeds(t).RefreshNeeded = True And ColFeeds(t).RefreshDone = False Then
        ColFeeds(t).RefreshDone = True
        ColFeeds(t).openfeed()
        ' Leaving here keeps to one feed loading at a time; that panel's jobDone starts the next
        ' one.
        Exit Sub
      End If

    Next


    ' With zero seconds there is no periodic cycle; the timer stays disabled after the chain ends.
    If options.RssFeedRefreshSeconds = 0 Then
      Exit Sub
    End If


    ' restart 

    If options.RssStopRefresh = False Then
      ' The interval is given in seconds; for example, 300 becomes 300000 ms, after which
      ' RefrechByOpenStart starts a new cycle.
      TmrStart.Interval = TimeSpan.FromMilliseconds(options.RssFeedRefreshSeconds * 1000)
      TmrStart.IsEnabled = True
      TmrStart.Start()

    End If



  End Sub


#Region "Extended row"

  ''' <summary>
  ''' Hides the edit footer for non-administrators and shows the add image only when the user may
  ''' add favorites.
  ''' </summary>
  Sub GridEditInvisible()
    Me.SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
    Me.BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden

    If user.CanAddFavorites = False Then
      visiblemenus(Windows.Visibility.Collapsed)
    Else
      visiblemenus(Windows.Visibility.Visible)
    End If

  End Sub

#End Region

  Sub visiblemenus(vis As Visibility)
    Me.imgAddNew.Visibility = vis

  End Sub

  Private _UniqueIdentifier As Guid
  ''' <summary>
  ''' Setting it also puts the control into page mode, which setLayout and loadFeeds read.
  ''' </summary>
  Public Property UniqueIdentifier As Guid Implements ISelection.UniqueIdentifier
    Get
      Return _UniqueIdentifier
    End Get
    Set(value As Guid)
      FeedFromPage = True
      _UniqueIdentifier = value
    End Set
  End Property

#Region "NoHidden"
  ' New functionality make items hidden
  Private _NoHidden As Boolean
  ''' <summary>
  ''' Backed by _NoHidden; when True, ExtraFilter adds a clause that leaves out hidden feeds.
  ''' </summary>
  Public Property Hidden As Boolean Implements ISelection.Hidden
    Get
      Return _NoHidden
    End Get
    Set(value As Boolean)
      _NoHidden = value

    End Set
  End Property

  Private _ExtraFilter As String = ""
  ''' <summary>
  ''' With Hidden True and a stored filter "GroupName = 'News'", the getter returns "GroupName =
  ''' 'News' and Hidden = False"; with an empty stored filter it returns " Hidden = False".
  ''' </summary>
  Public Property ExtraFilter As String Implements ISelection.ExtraFilter
    Get
      If Hidden = True Then
        If _ExtraFilter = "" Then
          Return " Hidden = False"
        Else
          Return _ExtraFilter & " and Hidden = False"
        End If

      End If
      Return _ExtraFilter
    End Get
    Set(value As String)
      _ExtraFilter = value
    End Set
  End Property

#End Region

  Dim blockGuid As Guid

  ''' <summary>
  ''' Fills the group combobox and resets the block selection; the group list is shown only when
  ''' more than one group exists.
  ''' </summary>
  Public Function loadAlfabet()

    blockGuid = Guid.Empty
    ' First fill groupname combobox
    GrpItems.Items.Clear()

    Dim dvw As DataView
    dvw = rssfeed.GetGroupName(Me.Hidden)

    If dvw.Count > 1 Then

      GrpItems.Items.Clear()


      ' Index 0 is a plain string rather than a ListBoxItem; openselection treats it as no group
      ' filter.
      GrpItems.Items.Add("Everything")

      ' New item


      If user.Administrator = True Then
        For t As Integer = 0 To dvw.Count - 1
          Dim X As New ListBoxItem
          X.FontWeight = FontWeights.Normal
          X.Foreground = Brushes.Blue

          X.Content = dvw(t)("GroupName")
          GrpItems.Items.Add(X)
        Next
      Else
        ' Get possible groups for this user
        Dim clssvc As New ClsRssFeed
        ' Non-administrators get only the groups of the feeds GetListRssFeed returns to them, in
        ' order of first appearance.
        Me.dvw = clssvc.GetListRssFeed("")
        Dim Grouplist As String
        For z As Integer = 0 To Me.dvw.Count - 1
          ' Duplicates are found by looking for the starred name in the running list; after News
          ' and Sport the list is "*News**Sport*", so a second News is skipped. Grouplist starts
          ' as Nothing, which InStr and + treat as empty.
          If InStr(1, Grouplist, "*" + Me.dvw(z)("GroupsGroupName") + "*") = 0 Then
            Dim W As New ListBoxItem
            W.Foreground = Brushes.Blue
            W.Content = Me.dvw(z)("GroupsGroupName")
            GrpItems.Items.Add(W)

            Grouplist += "*" + Me.dvw(z)("GroupsGroupName") + "*"
          End If

        Next
      End If

      ' This raises SelectionChanged. During Load it is ignored because _IsLoading is True, but
      ' when loadAlfabet runs from the context menu or image handlers it reloads all feeds through
      ' openselection.
      GrpItems.SelectedIndex = 0
      GrpItems.Visibility = Windows.Visibility.Visible
      Expander1.Visibility = Windows.Visibility.Visible
    Else
      Expander1.Visibility = Windows.Visibility.Collapsed
      GrpItems.Visibility = Windows.Visibility.Collapsed
    End If

    setview(viewLayout.Alfabet)


  End Function



  ''' <summary>
  ''' Administrators may always edit or delete; others get a message and False unless the selected
  ''' record is private and their own.
  ''' </summary>
  Function PossibleToDo() As Boolean

    If user.Administrator = True Then
      Return True
    End If

    ' Only normal user case
    rssfeed.Fetch(GetRssFeedID)
    ' The Fetch above loads the selected record into the shared rssfeed, which deleteItem and
    ' UptdateItem then reuse.
    If rssfeed.UserID = user.UserID And rssfeed.PrivateItem = True Then
      Return True
    End If

    clsMessageBox.MessageBoxOK("You don't have the user rights to edit or delete this record", "Albatross Rss", Window.GetWindow(Me))
    Return False

  End Function

  Sub SetVisibility(VisState As Visibility) Implements ISelection.SetVisibility

    Me.Visibility = VisState

  End Sub

  Sub SetFocusText() Implements ISelection.SetFocusText

    Me.SearchAlfabet.Focus()
    Me.SearchAlfabet.setFocusText()


  End Sub

#Region "Selectionview"

  Private Event ClickFeedUrl(ByVal url As String) Implements ISelection.ClickItemUrl

  Public Event ClickItem(ByVal Guid As System.Guid) Implements ISelection.ClickItem

  Public Event ClickItemLong(ByVal Guid As System.Guid) Implements ISelection.ClickItemLong

  Public Event ClickEdit() Implements ISelection.ClickEdit

  Public Event ClickClose() Implements ISelection.ClickClose

#End Region


#Region "Selection item available?"

  ''' <summary>
  ''' Only the Block view with a guid stored by stpClicl counts as a selection; the Alfabet and Tree
  ''' cases end without a Return and give the default False.
  ''' </summary>
  Function IsItemSelected() As Boolean Implements ISelection.IsItemSelected

    Select Case SelectionView

      Case viewLayout.Alfabet

      Case viewLayout.Tree


      Case viewLayout.Block

        If blockGuid <> Guid.Empty Then
          Return True
        End If

        Return False


    End Select


  End Function

#End Region

#Region "Get selected item"

  ''' <summary>
  ''' Returns Guid.Empty unless the Block view has a stored guid.
  ''' </summary>
  Function GetRssFeedID() As Guid

    Select Case SelectionView

      Case viewLayout.Alfabet

      Case viewLayout.Tree

      Case viewLayout.Block
        If blockGuid <> Guid.Empty Then
          GetRssFeedID = blockGuid
        End If

    End Select

  End Function

#End Region

#Region "Ok Selected"

  Sub OkClick()

  End Sub

#End Region

#Region "ReturnOk"

  Private _ReturnOk As Boolean
  Public Property ReturnOk() As Boolean Implements ISelection.ReturnOk
    Get
      Return _ReturnOk
    End Get
    Set(value As Boolean)
      _ReturnOk = value
    End Set
  End Property

#End Region

#Region "Properties available to change"


#Region "Rssfeedid"

  Private _rssfeedid As Guid
  Public Property RssFeedID() As Guid
    Get
      Return _rssfeedid
    End Get
    Set(value As Guid)
      _rssfeedid = value
    End Set
  End Property

#End Region

#End Region
#Region "Searchalfabet"

  Private Sub AlfabetsearchcLICK(ByVal txt As String) Handles SearchAlfabet.EnterClick

    Me.dosearch(txt)
  End Sub

  Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged

  End Sub

  ''' <summary>
  ''' Single quotes are doubled for the row filter; a search for O'Reilly becomes Name like
  ''' '%O''Reilly%', joined with " and " to any ExtraFilter.
  ''' </summary>
  Sub dosearch(txt As String)

    If Me.ExtraFilter = "" Then
      loadFeeds("Name like '%" & Replace(txt, "'", "''") & "%'", False)
    Else
      loadFeeds("Name like '%" & Replace(txt, "'", "''") & "%' and " & Me.ExtraFilter, False)
    End If


  End Sub

  ''' <summary>
  ''' Holding _IsLoading keeps the reset of the combobox from reloading the feeds in Sequence order
  ''' before the alphabetic load.
  ''' </summary>
  Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
    Me._IsLoading = True
    If GrpItems.Items.Count > 0 Then
      GrpItems.SelectedIndex = 0
    End If

    loadFeeds("", True)

    _IsLoading = False

  End Sub

#End Region


#Region "Alfabetic"
  Private Sub hpEditForm_Close(sender As Object, e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown

    RaiseEvent ClickClose()

  End Sub


  Private Sub HpExtendededit_Click(sender As Object, e As System.Windows.RoutedEventArgs)
    RaiseEvent ClickEdit()
  End Sub

  Private Sub SptExtendedEdit1_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
    RaiseEvent ClickEdit()
  End Sub


  Private Sub imgUpdateExt2_MouseLeftButtonDown2(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
    RaiseEvent ClickEdit()
  End Sub


  Private Sub GrpItems_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles GrpItems.SelectionChanged

    ' The combobox is changed in code during loading, and those changes must not start a second
    ' loadFeeds.
    If _IsLoading Then
      Exit Sub
    End If

    openselection()


  End Sub

  Public Sub openselection()

    ' Index 0 is the plain string "Everything" and must be handled before the ListBoxItem cast
    ' below.
    If GrpItems.SelectedIndex = 0 Then
      loadFeeds("", False)
    Else

      Dim item As New ListBoxItem
      item = CType(GrpItems.SelectedItem, ListBoxItem)

      options.ViewRssFeed = GrpItems.SelectedIndex

      ' A missing item ends the method before SetFocusText.
      If item Is Nothing Then
        Exit Sub
      End If

      If Me.ExtraFilter = "" Then
        ' A group named Tom's gives " GroupName = 'Tom''s'", with " And " and ExtraFilter appended
        ' when a filter is set.
        loadFeeds(" GroupName = '" + Replace(Convert.ToString(item.Content.ToString()), "'", "''") + "'", False)
      Else
        loadFeeds(" GroupName = '" + Replace(Convert.ToString(item.Content.ToString()), "'", "''") + "'" & " And " & Me.ExtraFilter, False)

      End If

    End If

    Me.SetFocusText()

  End Sub

  Private Sub CtrlRssFeedSelection_IsEnabledChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsEnabledChanged

  End Sub

  Private Sub CtrlRssFeedSelection_IsHitTestVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsHitTestVisibleChanged

  End Sub

  Private Sub CtrlRssFeedSelection_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
  End Sub

  ''' <summary>
  ''' Re-enables the timer with whatever interval it last had: two seconds after startTimer, or the
  ''' periodic interval set by RefrechByOpen.
  ''' </summary>
  Private Sub CtrlRssFeedSelection_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
    Me.SetFocusText()
    If Not options.RssStopRefresh Then
      If Not TmrStart Is Nothing Then
        TmrStart.IsEnabled = True
        TmrStart.Start()
      End If
    End If

  End Sub

  Sub Addnew() Handles imgAddNew.MouseDown

    Me.AddNewITem()

  End Sub

  ''' <summary>
  ''' The connection string is applied again because Unload may have replaced rssfeed; an OK result
  ''' runs Load, which rebuilds groups and feeds.
  ''' </summary>
  Sub AddNewITem()

    Dim win As New ScrRssFeedDetail
    Dim grp As New ClsGroups

    win.DefaulValues.Add("GroupID", grp.GetDefaultID)

    rssfeed.ConnectionStringDatabase = ConnectionString

    win.RssFeed = rssfeed

    win.Owner = Window.GetWindow(Me)
    win.StatusAddNew()
    win.ShowDialog()

    If win.Tag = "OK" Then
      Load()
    End If

  End Sub

  Sub Delete()
    Me.deleteItem()

  End Sub
  ''' <summary>
  ''' Needs a selection and edit rights, fetches the record again for its name, asks for
  ''' confirmation, then either shows the error text or reloads everything.
  ''' </summary>
  Sub deleteItem()
    Dim Res As Boolean

    If IsItemSelected() = False Then
      Exit Sub
    End If

    If PossibleToDo() = False Then
      Exit Sub
    End If

    rssfeed.Fetch(GetRssFeedID)

    If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " + rssfeed.Name + "?", "Albatross Rss", Window.GetWindow(Me)) = True Then
      Res = rssfeed.Delete

      If Res = False Then
        MsgBox(rssfeed.ErrorMessage)
      Else
        Me.Load()
      End If
    End If

  End Sub

  Sub update()
    Me.UptdateItem()

  End Sub
  ''' <summary>
  ''' Uses the same selection and rights checks as deleteItem and reloads everything after an OK
  ''' result.
  ''' </summary>
  Sub UptdateItem()
    Dim win As ScrRssFeedDetail

    If IsItemSelected() = False Then
      Exit Sub
    End If

    If PossibleToDo() = False Then
      Exit Sub
    End If

    win = New ScrRssFeedDetail
    win.RssFeed = rssfeed
    win.StatusUpdate(GetRssFeedID)
    win.Owner = Window.GetWindow(Me)
    win.ShowDialog()

    If win.Tag = "OK" Then
      Load()
    End If
  End Sub

#Region "Keys"

  ''' <summary>
  ''' Modifiers must equal Control alone, so Ctrl+Shift+U and similar combinations do nothing.
  ''' </summary>
  Private Sub CtrlRssFeedSelection_PreviewKeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown

    If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Input.Key.U Then
      UptdateItem()
    End If
    If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Input.Key.A Then
      AddNewITem()
    End If

    If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Input.Key.D Then
      deleteItem()
    End If
    If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Input.Key.L Then
      RaiseEvent ClickEdit()
    End If

  End Sub

#End Region

  Private Sub EnterClickSearch()

  End Sub


#End Region

#Region "Context menus"

  Private Sub RmLayAlfabet_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    loadAlfabet()
  End Sub

  Private Sub RmLayTree_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

  End Sub

  Private Sub RmLayIcon_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

  End Sub

  Private Sub RmTRLayAlfabet_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    loadAlfabet()
  End Sub

  Private Sub RmICOLayAlfabet_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    loadAlfabet()
  End Sub

  Sub BlockMouseEnter(Gd As Guid)
    ' This function displays better the current area always by mouseover

  End Sub

  Sub treeitemMouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs)

    Dim x As TreeViewItem = CType(sender, TreeViewItem)

    If x IsNot Nothing Then
      Dim Y As Boolean = Not x.Tag = Nothing
    End If


  End Sub

  ''' <summary>
  ''' Stores the guid that IsItemSelected and GetRssFeedID read in the Block view, then tells the
  ''' host.
  ''' </summary>
  Sub stpClicl(T As Guid)

    blockGuid = T
    RaiseEvent ClickItem(T)

  End Sub

  ''' <summary>
  ''' Shows the search and group panels and sets SelectionView to Alfabet.
  ''' </summary>
  Function setview(Tp As viewLayout)

    ' Show alfabet panel
    Me.SearchAlfabet.Visibility = Visibility.Visible
    Me.PanelGroups.Visibility = Visibility.Visible

    SelectionView = viewLayout.Alfabet

  End Function

  Private Sub imgAlfabet_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
    loadAlfabet()
  End Sub

  Private Sub imgIcon_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)


  End Sub

  Private Sub imgTree_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)


  End Sub

#Region "Working menus"

  Private Sub RmAddNew_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    AddNewITem()
  End Sub

  Private Sub RmUpdate_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    UptdateItem()
  End Sub

  Private Sub RmDelete_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    deleteItem()
  End Sub

  Private Sub RmTRAddNew_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    AddNewITem()
  End Sub

  Private Sub RmTRUpdate_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    UptdateItem()
  End Sub

  Private Sub RmTRDelete_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    deleteItem()
  End Sub

  Private Sub RmICOAddNew_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    AddNewITem()
  End Sub

  Private Sub Rmatagrid_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    RaiseEvent ClickEdit()
  End Sub

  Private Sub RmTRatagrid_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    RaiseEvent ClickEdit()
  End Sub

  Private Sub RmICOatagrid_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    RaiseEvent ClickEdit()
  End Sub

  Private Sub RmHid_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    setHide()
  End Sub

  Private Sub RmIcohid_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    setHide()
  End Sub

  Private Sub RmTRhid_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    setHide()
  End Sub

#End Region


  Private Sub cm_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs)

  End Sub

  Private Sub cmTR_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs)

    If options.HidePanels Then

    End If
  End Sub

  Private Sub cmICO_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs)

    If options.HidePanels Then

    End If

  End Sub

  ''' <summary>
  ''' Toggles the HidePanels option that the context menu visibility handlers read.
  ''' </summary>
  Sub setHide()

    If options.HidePanels = True Then
      options.HidePanels = False
    Else
      options.HidePanels = True
    End If


  End Sub

  Private Sub IMGCorner_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
    Load()

  End Sub

  Sub Refresh() Implements ISelection.Refresh

  End Sub

  ''' <summary>
  ''' A timer tick stops the timer, marks every refresh-on-open feed as pending again and starts the
  ''' chain; RefrechByOpen restarts the timer when the chain ends.
  ''' </summary>
  Private Sub RefrechByOpenStart(sender As Object, e As EventArgs)

    TmrStart.Stop()

    ' Reset all to have to be done
    For t As Integer = 0 To ColFeeds.Count - 1

      If ColFeeds(t).RefreshNeeded = True Then
        ColFeeds(t).RefreshDone = False

      End If

    Next


    RefrechByOpen()

  End Sub



  ''' <summary>
  ''' Does the same reset as a timer tick on demand; RefrechByOpen disables the timer itself, so a
  ''' pending tick does not run alongside.
  ''' </summary>
  Private Sub hpRefreshAll_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles hpRefreshAll.Click

    ' Reset all to have to be done
    For t As Integer = 0 To ColFeeds.Count - 1
      If ColFeeds(t).RefreshNeeded = True Then
        ColFeeds(t).RefreshDone = False
      End If
    Next
    RefrechByOpen()

  End Sub

  ''' <summary>
  ''' Both the stored state and the displayed state are set for each panel.
  ''' </summary>
  Private Sub hpClossAll_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles hpClossAll.Click
    For t As Integer = 0 To ColFeeds.Count - 1

      ColFeeds(t).StateCurrent = Global.RssFeed.controlstate.Csclose
      ColFeeds(t).SetState(Global.RssFeed.controlstate.Csclose, False)
    Next

  End Sub

  Private Sub hpOpenAll_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles hpOpenAll.Click
    For t As Integer = 0 To ColFeeds.Count - 1

      ColFeeds(t).StateCurrent = Global.RssFeed.controlstate.CsMax
      ColFeeds(t).SetState(Global.RssFeed.controlstate.CsMax, False)
      ' Forces a layout pass after each panel is opened.
      stpFeeds.UpdateLayout()
    Next

  End Sub

  Private Sub Expander1_Collapsed(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Expander1.Collapsed
    options.ViewRssFeed = False

  End Sub

  ''' <summary>
  ''' Load sets IsExpanded from the option, so writing it back during loading is skipped.
  ''' </summary>
  Private Sub Expander1_Expanded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Expander1.Expanded
    If _IsLoading = False Then
      options.ViewRssFeed = True
    End If

  End Sub

  ''' <summary>
  ''' Stopping marks every feed done, so a chain already running finds nothing left when the current
  ''' panel's jobDone arrives, and does not restart the timer. Starting arms a new two-second timer
  ''' whose tick marks the feeds pending again.
  ''' </summary>
  Private Sub hpStopAutoRefresh_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles hpStopAutoRefresh.Click

    If options.RssStopRefresh = False Then
      options.RssStopRefresh = True
      TmrStart.Stop()

      For t As Integer = 0 To ColFeeds.Count - 1

        ColFeeds(t).RefreshDone = True

      Next

    Else
      startTimer()
      options.RssStopRefresh = False
    End If
    setLabel()

  End Sub

  ''' <summary>
  ''' The link text names the action a click would take, not the current state.
  ''' </summary>
  Sub setLabel()

    If options.RssStopRefresh = False Then

      Dim run As New Documents.Run("Stop Auto Refresh")

      Me.hpStopAutoRefresh.Inlines.Clear()
      Me.hpStopAutoRefresh.Inlines.Add(run)
    Else

      Dim run As New Documents.Run("Start Auto Refresh")
      Me.hpStopAutoRefresh.Inlines.Clear()
      Me.hpStopAutoRefresh.Inlines.Add(run)

    End If
  End Sub

  Function LayoutSelectionScreen()

  End Function

  Private _FeedFromPage As Boolean

  ''' <summary>
  ''' Clears the auto-load option, then reloads groups and feeds.
  ''' </summary>
  Private Sub hpSwithToMyFavorites_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles hpSwithToMyFavorites.Click

    GeneralRssFeed.RssAutoLoad = False
    Load()

  End Sub


  ''' <summary>
  ''' Runs the switch that loadFeeds deferred for a single feed, once, on the first resize after
  ''' that load.
  ''' </summary>
  Private Sub CtrlRssFeedActionSelection_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
    If DoitByResize = True Then
      DoitByResize = False
      If ColFeeds.Count = 1 Then
        ColFeeds(0).switchstate()
      End If
    End If
  End Sub

  Private DoitByResize As Boolean

#End Region

  ''' <summary>
  ''' Only Block changes what IsItemSelected and GetRssFeedID return.
  ''' </summary>
  Enum viewLayout
    Alfabet
    Tree
    Block
  End Enum

  ''' <summary>
  ''' Checked by the RefreshNeeded getter; this class never changes it from True.
  ''' </summary>
  Private RefreshNews As Boolean = True

End Class
