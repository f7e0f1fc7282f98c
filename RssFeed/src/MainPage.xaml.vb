' Shows one RSS feed as a list panel inside a browser-hosted Silverlight page. Settings arrive
' either from a ClsSetup item or from the host's application resources (readparameters), and
' SetParameters applies them. Load then opens the read-history file for the feed URL, and openfeed
' fetches the XML, either directly through WebClient or through the service client. Every
' completed fetch reaches startJob, which parses the feed into FeedRoot, drops links already in
' FeedHistory, copies the panel's display settings onto each item, binds LstWebCloud and raises
' jobDone. Clicking an item records it as read and opens it in the browser or hands it out through
' UrlClicked, while the min/max state is stored per feed URL in ClsState.
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description
Imports System.Net
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Text


Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.Animation
Imports System.Windows.Browser


Partial Public Class MainPage
    Inherits UserControl
    ''' <summary>
    ''' Links already opened for this feed, read by Load from a local file whose name is derived
    ''' from FeedUrl; startJob filters against it and clicks append to it.
    ''' </summary>
    Dim FeedHistory As ClsFeedHistory
    ''' <summary>
    ''' The parsed feed whose ColRssFeed list is bound to LstWebCloud; it stays Nothing until
    ''' startJob has run once.
    ''' </summary>
    Dim FeedRoot As ClsRssFeed
    ''' <summary>
    ''' When True, SetState also resizes the hosting HTML element and Updatestate re-reads the
    ''' stored state file before each update; initForSolor sets it.
    ''' </summary>
    Public Property SoloState() As Boolean
        Get
            Return _solostate
        End Get
        Set(ByVal value As Boolean)
            _solostate = value
        End Set
    End Property

    Private _solostate As Boolean

    ''' <summary>
    ''' Id of the HTML element that hosts the plugin; GetWidthHost, setHeigtControl and
    ''' setWidthControl look it up in the page.
    ''' </summary>
    Property HostID() As String
        Get
            ' In Visual Basic, Nothing compares equal to "", so an unset id and an empty id both
            ' fall back to "host".
            If _HostID = "" Then
                _HostID = "host"
            End If
            Return _HostID
        End Get
        Set(ByVal value As String)
            _HostID = value
        End Set
    End Property

    Private _HostID As String

    ''' <summary>
    ''' Browser window target used by CloudNaviage2 when an item supplies none; unset or empty
    ''' becomes "_Blank", which CloudNaviage2 matches case-insensitively to open a new window.
    ''' </summary>
    Property TargetLink() As String
        Get
            If _TargetLink = "" Then
                _TargetLink = "_Blank"
            End If
            Return _TargetLink
        End Get
        Set(ByVal value As String)
            _TargetLink = value
        End Set
    End Property

    Private _TargetLink As String

    ''' <summary>
    ''' Only the first entry of Setup.ColSetup configures the panel. initForSolor has already set
    ''' SoloState to True, so the feed is fetched at once unless SetParameters left the panel
    ''' minimized; a minimized panel is fetched later by switchstate.
    ''' </summary>
    Public Sub New(ByVal Setup As ClsSetup, ByVal tmpState As ClsStateItems)
        InitializeComponent()
        ClsState = tmpState
        initForSolor()
        SetParameters(Setup.ColSetup(0))
        If SoloState Then
            ' StateCurrent was just set by SetParameters from the saved state, or from the setup
            ' when no state is saved.
            If StateCurrent <> controlstate.Minstate Then
                Load()
            End If

        End If
    End Sub
    Public Sub New(ByVal Url As String, ByVal FromHtml As Boolean, ByVal tmpstate As ClsStateItems)
        InitializeComponent()
        ClsState = tmpstate
        initForSolor()
        ' readparameters collects every setting from application resources and ends by calling
        ' SetParameters.
        readparameters()

        ' FeedUrl is replaced only after SetParameters has run. The min/max state was therefore
        ' looked up and written under the FEEDURL resource value, while Load fetches Url and names
        ' its history file after it.
        If FromHtml Then
            FeedUrl = Url
        End If
        If StateCurrent <> controlstate.Minstate Then
            Load()
        Else
            ' A minimized panel is not fetched; SetState collapses it and raises statechange so
            ' the host can react.
            SetState(StateCurrent, True)
        End If


    End Sub
    ''' <summary>
    ''' Every setting is optional, and a key that is absent leaves the SetupItem default in place.
    ''' Keys are looked up in upper case, so the host must register them that way, for example
    ''' "FEEDURL" or "MINSTATE".
    ''' </summary>
    Public Sub readparameters()

        Dim param As New SetupItem
        Dim res As Boolean

        Dim tmp = Application.Current.Resources.Contains("MinState".ToUpper)
        If tmp Then
            Dim tmpstring As String = Application.Current.Resources("MinState".ToUpper()).ToString
            ' MinState is switched on only when the text converts to true; any other value leaves
            ' it at its default.
            res = FeedTextHelpers.ConvertToBoolaen(tmpstring)
            If res Then
                param.MinState = True
            End If
        End If

        tmp = (Application.Current.Resources.Contains("feedName".ToUpper))
        If tmp Then

            param.feedName = Application.Current.Resources("feedName".ToUpper()).ToString
        End If
        tmp = (Application.Current.Resources.Contains("FeedUrl".ToUpper))
        If tmp Then
            param.FeedUrl = Application.Current.Resources("FeedUrl".ToUpper()).ToString
        End If
        tmp = (Application.Current.Resources.Contains("HeightItem".ToUpper))
        If tmp Then
            param.HeightItem = Application.Current.Resources("HeightItem".ToUpper()).ToString
        End If

        tmp = (Application.Current.Resources.Contains("SchemaColors".ToUpper))
        If tmp Then
            param.SchemaColors = Application.Current.Resources("SchemaColors".ToUpper()).ToString
        End If

        tmp = (Application.Current.Resources.Contains("FeedBackGroundPicture".ToUpper))
        If tmp Then
            param.FeedBackGroundPicture = Application.Current.Resources("FeedBackGroundPicture".ToUpper()).ToString
        End If

        tmp = (Application.Current.Resources.Contains("FeedPicture".ToUpper))
        If tmp Then
            param.FeedPicture = Application.Current.Resources("FeedPicture".ToUpper()).ToString
        End If

        tmp = (Application.Current.Resources.Contains("VisibleAutor".ToUpper))
        If tmp Then
            param.VisibleAutor = Application.Current.Resources("VisibleAutor".ToUpper()).ToString
        End If

        tmp = (Application.Current.Resources.Contains("VisibleDate".ToUpper))
        If tmp Then
            ' A true value stores 200 as the date setting; any other value is stored as the raw
            ' resource text, so a number such as "0" passes straight through. startJob treats any
            ' value above 0 as "show dates".
            res = FeedTextHelpers.ConvertToBoolaen(Application.Current.Resources("VisibleDate".ToUpper()))
            If res Then
                param.VisibleDate = 200
            Else
                param.VisibleDate = Application.Current.Resources("VisibleDate".ToUpper()).ToString
            End If
        End If

        ' This value goes straight to the control rather than into param. initForSolor has already
        ' cleared NavigateToFrame, so a missing key keeps links opening in the browser.
        tmp = (Application.Current.Resources.Contains("FrameLayout".ToUpper))
        If tmp Then
            res = FeedTextHelpers.ConvertToBoolaen(Application.Current.Resources("FrameLayout".ToUpper()))
            If res Then
                NavigateToFrame = True
            Else
                NavigateToFrame = False
            End If
        End If

        tmp = (Application.Current.Resources.Contains("Hiddenmenu".ToUpper))
        If tmp Then
            res = FeedTextHelpers.ConvertToBoolaen(Application.Current.Resources("Hiddenmenu".ToUpper()))
            If res Then
                param.HiddenMenu = True
            Else
                param.HiddenMenu = False
            End If
        End If

        tmp = (Application.Current.Resources.Contains("Local".ToUpper))
        If tmp Then
            res = FeedTextHelpers.ConvertToBoolaen(Application.Current.Resources("Local".ToUpper()))
            If res Then
                param.Local = True
            Else
                param.Local = False
            End If
        End If

        tmp = (Application.Current.Resources.Contains("FontSize".ToUpper))
        If tmp Then
            param.FontSize = Application.Current.Resources("FontSize".ToUpper()).ToString
        End If

        tmp = (Application.Current.Resources.Contains("DescriptionVisible".ToUpper))
        If tmp Then
            res = FeedTextHelpers.ConvertToBoolaen(Application.Current.Resources("DescriptionVisible".ToUpper()).ToString)
            If res Then
                param.DescriptionVisible = True
            End If
        End If


        tmp = (Application.Current.Resources.Contains("ItemBorder".ToUpper))
        If tmp Then
            res = FeedTextHelpers.ConvertToBoolaen(Application.Current.Resources("ItemBorder".ToUpper()).ToString())
            If res Then
                param.ItemBorder = True
            End If
        End If

        tmp = (Application.Current.Resources.Contains("TargetLink".ToUpper))
        If tmp Then
            param.TargetLink = Application.Current.Resources("TargetLink".ToUpper()).ToString()
        End If

        tmp = (Application.Current.Resources.Contains("Encoding".ToUpper))
        If tmp Then
            param.Encoding = Application.Current.Resources("Encoding".ToUpper()).ToString()
        End If

        tmp = (Application.Current.Resources.Contains("HostID".ToUpper))
        If tmp Then
            param.HostID = Application.Current.Resources("HostID".ToUpper()).ToString()
        End If

        ' HeightTarget is set on the control before SetParameters runs, so the state logic there
        ' already sees it; without the key the expanded height is 400.
        tmp = (Application.Current.Resources.Contains("HeightTarget".ToUpper))
        If tmp Then
            HeightTarget = Application.Current.Resources("HeightTarget".ToUpper()).ToString
        Else
            HeightTarget = 400
        End If

        SetParameters(param)
    End Sub
    ''' <summary>
    ''' Defaults for a panel that stands alone on the page: links go to the browser instead of the
    ''' UrlClicked event, the host element is resized with the panel, and the wait animation is
    ''' stopped until a fetch starts.
    ''' </summary>
    Public Sub initForSolor()
        NavigateToFrame = False
        SoloState = True
        Me.waitcontrol.StopAn()
    End Sub
    ''' <summary>
    ''' Order matters here. FeedUrl must be assigned before StateCurrent, because the StateCurrent
    ''' setter saves the state under the current FeedUrl; the visual settings come first so that
    ''' SetState works with final values.
    ''' </summary>
    Public Sub SetParameters(ByVal SetupItem As SetupItem)
        TargetLink = SetupItem.TargetLink
        SetbackgroundPicture(SetupItem.FeedBackGroundPicture)
        SetfeedPicture(SetupItem.FeedPicture)
        SetFeedName(SetupItem.feedName)
        setColors(SetupItem.SchemaColors)
        ' Without the flag, ItemBorder keeps its default zero Thickness, so items draw no border.
        If SetupItem.ItemBorder Then
            Me.ItemBorder = New Thickness(1)
        End If
        VisibleAutor = SetupItem.VisibleAutor
        VisibleDate = SetupItem.VisibleDate
        HostID = SetupItem.HostID
        ' A font size of 0 means "not given" and becomes 11.
        If SetupItem.FontSize = 0 Then
            Me.FontSizeText = 11
        Else
            Me.FontSizeText = SetupItem.FontSize
        End If

        ' DescriptionVisible holds a Visibility value, where 0 is Visible and 1 is Collapsed, so a
        ' true setting shows descriptions.
        If SetupItem.DescriptionVisible Then
            DescriptionVisible = 0
        Else
            DescriptionVisible = 1
        End If


        FeedUrl = SetupItem.FeedUrl

        ' A saved state for this URL takes precedence over the setup's MinState.
        Dim ID As Integer = FeedTextHelpers.GetStateID(SetupItem.FeedUrl, ClsState)
        If ID = -1 Then 'Not included in State screen
            ' No state has been saved yet, so the setup decides. Assigning StateCurrent saves that
            ' choice through Updatestate, so the next run takes the other branch.
            If FeedTextHelpers.ConvertToBoolaen(SetupItem.MinState) Then
                Me.StateCurrent = controlstate.Minstate
                SetState(controlstate.Minstate, True)
            Else
                Me.StateCurrent = controlstate.MaxState
            End If
        Else
            ' Saved as open: the height falls back to 400 when none was given. A setup that asks
            ' for a minimized panel is overridden, and the panel is expanded explicitly; otherwise
            ' no SetState call is made.
            If (Not ClsState.ColStateItems(ID).MinState) Then
                StateCurrent = controlstate.MaxState
                If HeightTarget = 0 Then
                    HeightTarget = 400
                End If
                If (SetupItem.MinState) Then
                    Me.StateCurrent = controlstate.MaxState
                    SetState(controlstate.MaxState, True)
                End If
            Else
                Me.StateCurrent = controlstate.Minstate
                SetState(controlstate.Minstate, True)
            End If
        End If


        ' Local selects a direct WebClient download in openfeed instead of the service client.
        Local = True
        If Not SetupItem.Local Then
            Local = False
        End If

        ' Full screen among several panels, and adding a web page's feed to the user's own.
        If FamilityCount > 1 Then hpFullScreen.Visibility = Visibility.Visible
        ' FamilityCount and FeedWebpage are read only here, so they take effect only if they are
        ' set before SetParameters runs.
        If FeedWebpage Then hpAddToFavorites.Visibility = Visibility.Visible
        ' A hidden menu turns off read tracking and collapses the extra-functions row (Visibility
        ' value 1 is Collapsed); getunread and startJob then leave the unread count alone.
        If SetupItem.HiddenMenu Then

            SaveHistory = False
            HiddenMenu = True
            stpextra.Visibility = 1
            stpextra.Height = 0
            RowExtraFunctons.Height = New GridLength(0)
        End If

        ' Encoding names are compared in upper case, so "utf8" and "UTF8" are the same; any
        ' unrecognised name falls through to UTF8.
        Dim tmp As String = SetupItem.Encoding.ToUpper


        If tmp = "UTF8" Then
            Encoding = RssFeed.encoding.UTF8
        ElseIf tmp = "UTF7" Then
            Encoding = RssFeed.encoding.UTF7
        ElseIf tmp = "UTF32" Then
            Encoding = RssFeed.encoding.UTF32
        ElseIf tmp = "Unicode".ToUpper Then
            Encoding = RssFeed.encoding.Unicode
        ElseIf tmp = "ASCII" Then
            Encoding = RssFeed.encoding.ASCII
        ElseIf tmp = "NoEncoding".ToUpper Then
            Encoding = RssFeed.encoding.NoEncoding
        Else
            Encoding = RssFeed.encoding.UTF8
        End If

        ' A NaN width lets layout size the panel, and setwidth then works from ActualWidth.
        Me.Margin = New Thickness(5)
        Me.Width = Double.NaN

    End Sub

    ''' <summary>
    ''' Applies no settings and fetches nothing. SoloState stays False, so SetState leaves the host
    ''' HTML element alone, and NavigateToFrame keeps its default True.
    ''' </summary>
    Public Sub New(ByVal tmpState As ClsStateItems)
        Me.InitializeComponent()
        ClsState = tmpState
        Me.waitcontrol.StopAn()
    End Sub
    ''' <summary>
    ''' Starts the wait indicator, and every path ends in startJob through a completion handler.
    ''' Each service branch creates its own client, attaches the DownloadComplete overload for that
    ''' operation before issuing the asynchronous call, and then queues CloseAsync. The encoding
    ''' picks which service operation returns the feed text.
    ''' </summary>
    Public Sub openfeed()
        waitcontrol.Start()

        If Local Then
            DownloadLocal(FeedUrl)
        Else
            Select Case Encoding
                Case RssFeed.encoding.ASCII
                    With New RssFeed.ServiceReference1.Service1Client()
                        AddHandler .GetFeedXmlAsciiCompleted, AddressOf DownloadComplete

                        .GetFeedXmlAsciiAsync(FeedUrl, "")
                        .CloseAsync()
                    End With
                Case RssFeed.encoding.NoEncoding

                    With New RssFeed.ServiceReference1.Service1Client()
                        AddHandler .GetFeedXmlStandardCompleted, AddressOf DownloadComplete
                        .GetFeedXmlStandardAsync(FeedUrl, "")
                        .CloseAsync()
                    End With
                Case RssFeed.encoding.Unicode

                    With New RssFeed.ServiceReference1.Service1Client()
                        AddHandler .GetFeedXmlUnicodeCompleted, AddressOf DownloadComplete
                        .GetFeedXmlUnicodeAsync(FeedUrl, "")
                        .CloseAsync()
                    End With
                Case RssFeed.encoding.UTF32
                    With New RssFeed.ServiceReference1.Service1Client()
                        AddHandler .GetFeedXmlUTF32Completed, AddressOf DownloadComplete
                        .GetFeedXmlUTF32Async(FeedUrl, "")
                        .CloseAsync()
                    End With
                Case RssFeed.encoding.UTF7
                    With New RssFeed.ServiceReference1.Service1Client()
                        AddHandler .GetFeedXmlUTF7Completed, AddressOf DownloadComplete
                        .GetFeedXmlUTF7Async(FeedUrl, "")
                        .CloseAsync()
                    End With
                Case RssFeed.encoding.UTF8

                    With New RssFeed.ServiceReference1.Service1Client()
                        AddHandler .GetFeedXmlUTF8Completed, AddressOf DownloadComplete
                        .GetFeedXmlUTF8Async(FeedUrl, "")
                        .CloseAsync()
                    End With


            End Select
        End If


    End Sub
    ''' <summary>
    ''' Defaults to True but is cleared by initForSolor. When True, an item without its own target
    ''' is handed out through UrlClicked instead of being opened by the browser.
    ''' </summary>
    Public Property NavigateToFrame() As Boolean
        Get
            Return _NavigateToFrame
        End Get
        Set(ByVal value As Boolean)
            _NavigateToFrame = value
        End Set
    End Property

    Private _NavigateToFrame As Boolean = True

    ''' <summary>
    ''' Load turns this on unless the menu is hidden. While it is on, startJob hides links found in
    ''' FeedHistory and clicks are recorded there.
    ''' </summary>
    Public Property SaveHistory() As Boolean
        Get
            Return _SaveHistory
        End Get
        Set(ByVal value As Boolean)
            _SaveHistory = value
        End Set
    End Property

    Private _SaveHistory As Boolean

    ''' <summary>
    ''' Set by startJob after a successful parse; switchstate uses it to fetch a panel the first
    ''' time it is opened.
    ''' </summary>
    Public Property Isloaded() As Boolean
        Get
            Return _isloaded
        End Get
        Set(ByVal value As Boolean)
            _isloaded = value
        End Set
    End Property

    Private _isloaded As Boolean

    ''' <summary>
    ''' Derived from FeedUrl by FeedTextHelpers in Load, and used as the name of the local history
    ''' file.
    ''' </summary>
    Public Property NameHistoryFile() As String
        Get
            Return _NameHistoryFile
        End Get
        Set(ByVal value As String)
            _NameHistoryFile = value
        End Set
    End Property

    Private _NameHistoryFile As String

    ''' <summary>
    ''' Scans every item, so the last item with a matching link wins. A match without its own target
    ''' returns "". With no match at all the result is the function's default Nothing, which
    ''' navigate's "" check treats the same as "".
    ''' </summary>
    Public Function GetTarget(ByVal url As String) As String
        Dim i As Integer
        For i = 0 To FeedRoot.ColRssFeed.Count - 1
            If FeedRoot.ColRssFeed(i).i_link = url Then
                If FeedRoot.ColRssFeed(i).TargetLink <> "" Then
                    GetTarget = FeedRoot.ColRssFeed(i).TargetLink
                Else
                    GetTarget = ""
                End If

            End If
        Next
    End Function

    ''' <summary>
    ''' Returns True only when every item with this link is marked Keep; the first matching item
    ''' that is not kept returns False at once, and no match returns the default False.
    ''' additemtoHistoryIfNeeded uses it so that kept items are never recorded as read and keep
    ''' appearing after a refresh.
    ''' </summary>
    Public Function KeepITem(ByVal url As String) As Boolean

        Dim i As Integer
        For i = 0 To FeedRoot.ColRssFeed.Count - 1
            If FeedRoot.ColRssFeed(i).i_link = url Then
                If FeedRoot.ColRssFeed(i).Keep Then
                    KeepITem = True

                Else
                    KeepITem = False
                    Exit Function
                End If

            End If
        Next

    End Function
    ''' <summary>
    ''' Linear search of history entries, whose Guid field holds an item link. A miss returns the
    ''' untyped default Nothing, which the callers' "= True" treats as false and their "= False"
    ''' treats as true.
    ''' </summary>
    Public Function existinHistory(ByVal url As String)
        Dim i As Integer
        For i = 0 To FeedHistory.ColFeedHistory.Count - 1
            If FeedHistory.ColFeedHistory(i).Guid = url Then
                Return True

            End If
        Next
    End Function

    ''' <summary>
    ''' e.Result throws when the service call failed; startJob then does not run, so the wait
    ''' indicator is stopped and jobDone raised here, and the screen goes on to its next feed.
    ''' </summary>
    Public Sub DownloadComplete(ByVal sender As Object, ByVal e As RssFeed.ServiceReference1.GetFeedXmlUnicodeCompletedEventArgs)
        Try
            startJob(e.Result.ToString)

        Catch ex As Exception
            waitcontrol.StopAn()
            RaiseEvent jobDone()
        End Try

    End Sub
    ''' <summary>
    ''' Same handling as the Unicode overload; openfeed attaches each overload to its matching
    ''' service operation.
    ''' </summary>
    Public Sub DownloadComplete(ByVal sender As Object, ByVal e As RssFeed.ServiceReference1.GetFeedXmlUTF32CompletedEventArgs)
        Try

            startJob(e.Result.ToString)

        Catch ex As Exception
            waitcontrol.StopAn()
            RaiseEvent jobDone()
        End Try

    End Sub

    Public Sub DownloadComplete(ByVal sender As Object, ByVal e As RssFeed.ServiceReference1.GetFeedXmlUTF8CompletedEventArgs)
        Try

            startJob(e.Result.ToString)

        Catch ex As Exception
            waitcontrol.StopAn()
            RaiseEvent jobDone()
        End Try
    End Sub
    Public Sub DownloadComplete(ByVal sender As Object, ByVal e As RssFeed.ServiceReference1.GetFeedXmlUTF7CompletedEventArgs)
        Try

            startJob(e.Result.ToString)

        Catch ex As Exception
            waitcontrol.StopAn()
            RaiseEvent jobDone()
        End Try
    End Sub
    Public Sub DownloadComplete(ByVal sender As Object, ByVal e As RssFeed.ServiceReference1.GetFeedXmlAsciiCompletedEventArgs)
        Try

            startJob(e.Result.ToString)

        Catch ex As Exception
            waitcontrol.StopAn()
            RaiseEvent jobDone()
        End Try
    End Sub
    Public Sub DownloadComplete(ByVal sender As Object, ByVal e As RssFeed.ServiceReference1.GetFeedXmlStandardCompletedEventArgs)
        Try

            startJob(e.Result.ToString)

        Catch ex As Exception
            waitcontrol.StopAn()
            RaiseEvent jobDone()
        End Try
    End Sub
    ''' <summary>
    ''' Handles the generic operation's completion in the same way as the encoding-specific
    ''' overloads.
    ''' </summary>
    Public Sub DownloadComplete(ByVal sender As Object, ByVal e As RssFeed.ServiceReference1.GetfeedXMLCompletedEventArgs)
        Try

            startJob(e.Result.ToString)

        Catch ex As Exception
            waitcontrol.StopAn()
            RaiseEvent jobDone()
        End Try
    End Sub

    Public Property WidthHost() As Integer
        Get
            Return _WidthHost
        End Get
        Set(ByVal value As Integer)
            _WidthHost = value
        End Set
    End Property

    Private _WidthHost As Integer

    ''' <summary>
    ''' Parses the downloaded XML and prepares every item for display. Whatever happens, jobDone is
    ''' raised once at the end so the host can move on.
    ''' </summary>
    Public Sub startJob(ByVal txt As String)

        Try
            Dim tmphaveDescription As Boolean
            Dim dateUpdated As Boolean
            dateUpdated = False

            FeedRoot = New ClsRssFeed(txt, SourceXML.XMLString)
            ' The loop walks backwards because it removes items by position. Removing index 3 of 5
            ' shifts the old item 4 into slot 3, which has already been visited, so nothing is
            ' skipped.
            For j As Integer = FeedRoot.ColRssFeed.Count - 1 To 0 Step -1
                ' The description and date probes run before removal, so items already read still
                ' count toward them.
                If FeedRoot.ColRssFeed(j).Description2 <> "" Then
                    tmphaveDescription = True
                End If

                If VisibleDate > 0 Then
                    If FeedRoot.ColRssFeed(j).i_pubDate <> "" Then
                        dateUpdated = True
                    End If
                End If

                ' Items are filtered by history only while SaveHistory is on; with a hidden menu
                ' every item is kept.
                If Not SaveHistory Then
                ElseIf existinHistory(FeedRoot.ColRssFeed(j).i_link) = True Then
                    FeedRoot.ColRssFeed.Remove(FeedRoot.ColRssFeed(j))
                End If
            Next

            ' If no item has a description, descriptions are collapsed even when they were
            ' requested, so that no empty space is drawn.
            If (Not tmphaveDescription) And DescriptionVisible = 0 Then
                DescriptionVisible = 1
            End If
            ' If dates are wanted but no item carries a publication date, the date column is
            ' switched off for this feed.
            If (Not dateUpdated) And VisibleDate > 0 Then
                VisibleDate = 0
            End If

            For i As Integer = 0 To FeedRoot.ColRssFeed.Count - 1

                FeedRoot.ColRssFeed(i).ColorDescription = New SolidColorBrush(Colors.Orange)

                ' Palette brushes and display flags from setColors and SetParameters are copied
                ' onto each item here, so a palette change shows only after the next fetch.
                FeedRoot.ColRssFeed(i).ColorLink = Me.ColorLink
                FeedRoot.ColRssFeed(i).ColorAutor = Me.ColorAutor
                FeedRoot.ColRssFeed(i).ColorDate = Me.ColorDate
                FeedRoot.ColRssFeed(i).ColorDescription = Me.ColorDescription

                FeedRoot.ColRssFeed(i).FontColor = Me.FontColor
                FeedRoot.ColRssFeed(i).ItemBorderColor = Me.ItemBorderColor

                FeedRoot.ColRssFeed(i).VisibleAutor = Me.VisibleAutor
                FeedRoot.ColRssFeed(i).VisibleDate = Me.VisibleDate
                FeedRoot.ColRssFeed(i).ItemBorder = Me.ItemBorder
                FeedRoot.ColRssFeed(i).FontSizeText = Me.FontSizeText

                ' A height of 0 hides the description; NaN lets it size to its text.
                If DescriptionVisible = 1 Then
                    FeedRoot.ColRssFeed(i).Descriptionheight = 0
                Else
                    FeedRoot.ColRssFeed(i).Descriptionheight = Double.NaN
                End If

                If Me.LstWebCloud.Width = Double.NaN Then
                    FeedRoot.ColRssFeed(i).ItemWidth = GetWidthHost() - 50
                Else
                    ' When the list has been measured wider than 200, items are 50 narrower than
                    ' it, so 480 gives 430. Otherwise the width attribute of the host element
                    ' minus 50 is used, or 250 when GetWidthHost falls back to 300.
                    If Me.LstWebCloud.ActualWidth > 200 Then
                        FeedRoot.ColRssFeed(i).ItemWidth = Me.LstWebCloud.ActualWidth - 50
                    Else
                        FeedRoot.ColRssFeed(i).ItemWidth = GetWidthHost() - 50

                    End If
                End If
                FeedRoot.ColRssFeed(i).DescriptionVisible = DescriptionVisible

                FeedRoot.ColRssFeed(i).FillinExtraField()

                ' This reads the item's own DescriptionVisible after FillinExtraField has run.
                ' Visible descriptions get a semi-bold title and auto height.
                If FeedRoot.ColRssFeed(i).DescriptionVisible = 0 Then
                    FeedRoot.ColRssFeed(i).FontBold = FontWeights.SemiBold
                    FeedRoot.ColRssFeed(i).Descriptionheight = Double.NaN
                Else
                    FeedRoot.ColRssFeed(i).FontBold = FontWeights.Normal
                End If

                ' An item image with no size given is auto-sized (NaN). An item without an image
                ' but marked Keep shows key.png at 10 by 10 unless it already has a size.
                If FeedRoot.ColRssFeed(i).ItemImage <> "" Then
                    If FeedRoot.ColRssFeed(i).ItemImageHeight = 0 Then
                        FeedRoot.ColRssFeed(i).ItemImageHeight = Double.NaN
                    End If
                    If FeedRoot.ColRssFeed(i).ItemImageWidth = 0 Then
                        FeedRoot.ColRssFeed(i).ItemImageWidth = Double.NaN
                    End If

                Else
                    If FeedRoot.ColRssFeed(i).Keep Then
                        FeedRoot.ColRssFeed(i).ItemImage = "key.png"
                        If FeedRoot.ColRssFeed(i).ItemImageHeight = 0 Then
                            FeedRoot.ColRssFeed(i).ItemImageHeight = 10
                        End If
                        If FeedRoot.ColRssFeed(i).ItemImageWidth = 0 Then
                            FeedRoot.ColRssFeed(i).ItemImageWidth = 10
                        End If
                    End If

                End If
                ' Any ImageSource makes the image visible (Visibility value 0) with a margin of 7.
                If FeedRoot.ColRssFeed(i).ImageSource <> "" Then
                    FeedRoot.ColRssFeed(i).ImageMargin = 7
                    FeedRoot.ColRssFeed(i).ImageVisible = 0
                End If

                If FeedRoot.ColRssFeed(i).FillUniform Then
                    FeedRoot.ColRssFeed(i).ImageStretch = Stretch.UniformToFill

                End If


            Next
            Me.LstWebCloud.ItemsSource = FeedRoot.ColRssFeed

            ' A name from the setup takes precedence; the feed's own title fills the header only
            ' when the header is still empty.
            If Me.TblName.Text = "" Then
                Me.TblName.Text = FeedRoot.title
            End If

            setwidth()

            waitcontrol.StopAn()
            Isloaded = True

            If Not HiddenMenu Then
                ' Nothing has been opened yet in this session, so the unread count equals the
                ' number of items left after history filtering.
                txtUnread.Text = "(" + FeedRoot.ColRssFeed.Count.ToString + ")"
            End If
        Catch ex As Exception
            ' A parse or binding error only stops the indicator; the jobDone that follows lets the
            ' host carry on with its other feeds.
            waitcontrol.StopAn()
        End Try
        RaiseEvent jobDone()

    End Sub

    ''' <summary>
    ''' Resetting ItemsSource to Nothing and back makes the ListBox regenerate its rows from the
    ''' items' current property values. That is how the code here refreshes the display after item
    ''' properties change.
    ''' </summary>
    Public Function updateLayoutScreen()
        If Not FeedRoot Is Nothing Then

            Me.LstWebCloud.ItemsSource = Nothing
            Me.LstWebCloud.ItemsSource = FeedRoot.ColRssFeed

        End If

        Scroll.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
    End Function


    ''' <summary>
    ''' Reads the width attribute of the host element. A missing element or a non-numeric value such
    ''' as a percentage fails CInt and gives 300.
    ''' </summary>
    Private Function GetWidthHost() As Integer
        Try
            Dim el As HtmlElement = HtmlPage.Document.GetElementById(HostID)
            Return CInt(el.GetAttribute("width"))

        Catch ex As Exception
            Return 300
        End Try

    End Function
    ''' <summary>
    ''' FeedHistory must exist before openfeed because startJob filters through existinHistory.
    ''' FeedLoaded is set as soon as the request has been sent; Isloaded marks completion. Calling
    ''' Load again, as Refresh does, re-reads the history file and fetches again.
    ''' </summary>
    Public Sub Load()
        If Not HiddenMenu Then
            SaveHistory = True
        End If

        NameHistoryFile = FeedTextHelpers.getnameHistoryfile(FeedUrl)
        FeedHistory = New ClsFeedHistory(NameHistoryFile, SourceXML.localFile)
        openfeed()
        FeedLoaded = True
    End Sub
    ''' <summary>
    ''' Position of this panel, passed back with the statechange and FullScreen events.
    ''' </summary>
    Public mainindex As Integer
    Public FeedLoaded As Boolean

    Public Property FeedUrl() As String
        Get
            Return _FeedURl
        End Get
        Set(ByVal value As String)
            _FeedURl = value

        End Set
    End Property
    Private _FeedURl As String
    ''' <summary>
    ''' Accepts relative or absolute URIs. A picture that cannot be used is ignored, and an empty
    ''' value keeps the current background.
    ''' </summary>
    Public Sub SetbackgroundPicture(ByVal Picure As String)
        If Picure <> "" Then
            Try
                Dim myPictureFile As New BitmapImage(New Uri(Picure, UriKind.RelativeOrAbsolute))
                backgroundImageBrush.ImageSource = myPictureFile


            Catch ex As Exception
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Fills the header only while it is empty, so the first name given wins, and startJob's feed
    ''' title is used only when no name was set.
    ''' </summary>
    Public Sub SetFeedName(ByVal name As String)
        If name <> "" Then
            Try
                If Me.TblName.Text = "" Then
                    Me.TblName.Text = name
                End If
            Catch ex As Exception
            End Try


        End If

    End Sub
    ''' <summary>
    ''' An empty value leaves the feed picture unchanged. A non-empty one is shown at its natural
    ''' size in a 20-pixel column.
    ''' </summary>
    Public Sub SetfeedPicture(ByVal Picure As String)


        If Picure = "" Then
        ElseIf Picure <> "" Then
            Dim myBitmapImage1 As New BitmapImage(New Uri(Picure, UriKind.RelativeOrAbsolute))
            Me.ImageFeed.Source = myBitmapImage1
            ImageFeed.Width = Double.NaN
            ImageFeed.Height = Double.NaN
            Me.ColImage.Width = New GridLength(20)
        Else
            ImageFeed.Width = 0
            ImageFeed.Height = 0
            Me.ColImage.Width = New GridLength(0)
        End If

    End Sub


    ''' <summary>
    ''' The hyperlink's Tag holds the item link. After navigating, the clicked item turns green and
    ''' is marked read, and the list is rebuilt with that item selected.
    ''' </summary>
    Private Sub HP_Name_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim txt As HyperlinkButton = sender

        txt.TargetName = "_Blank"
        GotoItem(txt.Tag, GetTarget(txt.Tag.ToString))

        For i As Integer = 0 To FeedRoot.ColRssFeed.Count - 1
            If FeedRoot.ColRssFeed(i).i_link = txt.Tag.ToString Then
                FeedRoot.ColRssFeed(i).FontColor = New SolidColorBrush(Colors.Green)
                FeedRoot.ColRssFeed(i).Read = True
                ' busy keeps LstWebCloud_SelectionChanged from opening the item a second time.
                busy = True
                Me.LstWebCloud.ItemsSource = Nothing
                Me.LstWebCloud.ItemsSource = FeedRoot.ColRssFeed
                Me.LstWebCloud.SelectedIndex = i
                busy = False
                Exit For

            End If
        Next
        getunread()
    End Sub
    ''' <summary>
    ''' The link is recorded before navigating, so it counts as read even when navigate finds it
    ''' unusable and returns early.
    ''' </summary>
    Public Sub GotoItem(ByVal url As String, ByVal ReftargetLink As String)


        additemtoHistoryIfNeeded(url)


        navigate(url, ReftargetLink)


    End Sub


    ''' <summary>
    ''' Appends the link and rewrites the history file on every click. A link clicked twice is added
    ''' twice, which is harmless because existinHistory needs only one match.
    ''' </summary>
    Public Function additemtoHistoryIfNeeded(ByVal url As String)
        If SaveHistory Then

            If Not KeepITem(url) Then
                Dim fh As New FeedHistoryItem
                fh.Guid = url
                FeedHistory.ColFeedHistory.Add(fh)
                FeedHistory.Save()

            End If
        End If
    End Function

    ''' <summary>
    ''' With frame navigation on and no item target, the resolved absolute link is passed to the
    ''' host. Everything else opens through CloudNaviage2 in browser mode (ChromeComp False,
    ''' newWindow True).
    ''' </summary>
    Public Sub navigate(ByVal url As String, ByVal TargetLink As String)
        If NavigateToFrame And TargetLink = "" Then
            Dim target As Uri = ToNavigableUri(url)
            If target Is Nothing Then
                Return
            End If
            ' The frame is the screen that hosts the panel; it receives the resolved link.
            RaiseEvent UrlClicked(target.AbsoluteUri)

        Else
            CloudNaviage2(url, False, True, TargetLink)

            Return
        End If


    End Sub

    ''' <summary>
    ''' Resolves a relative link against the hosting page's address, so "item.html" lands beside the
    ''' page. Only http, https or the page's own scheme pass; any other scheme, a Nothing link or an
    ''' unparsable one returns Nothing.
    ''' </summary>
    Private Function ToNavigableUri(ByVal url As String) As Uri
        Dim target As Uri = Nothing
        If url Is Nothing OrElse Not Uri.TryCreate(HtmlPage.Document.DocumentUri, url, target) Then
            Return Nothing
        End If
        If target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps OrElse target.Scheme = HtmlPage.Document.DocumentUri.Scheme Then
            Return target
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Keeps the header and list widths in step with the panel's measured width.
    ''' </summary>
    Private Sub MainPage_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        setwidth()
    End Sub
    ''' <summary>
    ''' Height of the expanded panel used by SetState; readparameters defaults it to 400, and
    ''' setheight ignores 0.
    ''' </summary>
    Private _HeightTarget As Integer
    Public Property HeightTarget() As Integer
        Get
            Return _HeightTarget
        End Get
        Set(ByVal value As Integer)
            _HeightTarget = value
        End Set
    End Property
    ''' <summary>
    ''' Saves the min/max flag for a feed URL. In solo mode it first reloads the state file named
    ''' "State", replacing the object given to the constructor. A new URL gets a new entry; a known
    ''' one is saved only when the flag actually changes.
    ''' </summary>
    Public Function Updatestate(ByVal url As String, ByVal state As controlstate)
        If SoloState Then
            ClsState = New ClsStateItems("State", SourceXML.localFile)
        End If
        Dim index As Integer = FeedTextHelpers.GetStateID(url, ClsState)
        If index = -1 Then
            Dim sti As New StateItemsItem
            If state = controlstate.Minstate Then
                sti.MinState = True
            Else
                sti.MinState = False
            End If
            sti.FeedUrl = url
            ClsState.ColStateItems.Add(sti)
            ClsState.Save()
        Else
            If state = controlstate.Minstate Then
                ' Example: the entry is already stored as minimized and Minstate is requested, so
                ' the function returns without writing the file.
                If state = controlstate.Minstate And ClsState.ColStateItems(index).MinState Then
                    Exit Function
                Else
                    ClsState.ColStateItems(index).MinState = True
                End If
            Else
                If state = controlstate.MaxState And Not ClsState.ColStateItems(index).MinState Then
                    Exit Function

                Else
                    ClsState.ColStateItems(index).MinState = False

                End If
            End If
            ClsState.Save()
        End If

    End Function

    ''' <summary>
    ''' The setter persists the state before storing it and relabels the toggle link: "Close" while
    ''' expanded, "Open" while collapsed. It does not resize anything, so callers pair it with
    ''' SetState.
    ''' </summary>
    Public Property StateCurrent() As controlstate
        Get
            Return _StateCurrent
        End Get
        Set(ByVal value As controlstate)
            Updatestate(FeedUrl, value)
            If value = controlstate.MaxState Then
                Me.hpminmax.Content = "Close"

            Else
                Me.hpminmax.Content = "Open"
            End If

            _StateCurrent = value
        End Set
    End Property
    Private _StateCurrent As controlstate = controlstate.MaxState
    ''' <summary>
    ''' Toggles the panel. Opening a panel that has never finished loading triggers Load, so
    ''' minimized panels fetch their feed only when first opened.
    ''' </summary>
    Public Sub switchstate()
        If StateCurrent = controlstate.MaxState Then
            StateCurrent = controlstate.Minstate
            SetState(controlstate.Minstate, True)
        Else
            StateCurrent = controlstate.MaxState
            SetState(controlstate.MaxState, True)
            If Not Isloaded Then
                Load()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Per-feed list of saved min/max flags, written by Updatestate and read by SetParameters
    ''' through GetStateID.
    ''' </summary>
    Dim ClsState As ClsStateItems

    Public Event statechange(ByVal state As controlstate, ByVal mainIndex As Integer)

    Public Function setmaxHeight(ByVal maxHeight)
        Me.Height = maxHeight
    End Function
    ''' <summary>
    ''' Applies HeightTarget only when it is positive, so an unset 0 leaves the height alone.
    ''' </summary>
    Public Function setheight()
        If HeightTarget > 0 Then
            Me.Height = HeightTarget
        End If
    End Function
    ''' <summary>
    ''' Collapsed panels are 30 high, and in solo mode the host element is set to 40. Expanded
    ''' panels take HeightTarget, both the panel itself and, in solo mode, the host element. Widths
    ''' are recomputed in both cases.
    ''' </summary>
    Public Sub SetState(ByVal state As controlstate, ByVal raiseChangeEvent As Boolean)
        Select Case state
            Case controlstate.Minstate
                setwidth()
                Me.stpextra.Visibility = Visibility.Collapsed
                Me.LstWebCloud.Visibility = Visibility.Collapsed

                Me.Height = 30
                If SoloState Then
                    setHeigtControl(40)

                End If
            Case Else
                Me.stpextra.Visibility = Visibility.Visible
                Me.LstWebCloud.Visibility = Visibility.Visible

                Me.Height = HeightTarget
                If SoloState Then
                    setHeigtControl(HeightTarget)

                End If

                setwidth()
        End Select
        If raiseChangeEvent Then
            RaiseEvent statechange(state, mainindex)
        End If
    End Sub

    ''' <summary>
    ''' Sizes from a width given by the caller: the panel is 20 narrower, the header 40 narrower and
    ''' each item 50 narrower, so 500 gives 480, 460 and 450. Before the first layout pass only the
    ''' header copies Width.
    ''' </summary>
    Public Sub setwidth2(ByVal width As Integer)
        If Me.ActualWidth <> 0 Then
            Me.Width = width - 20
            Me.BrdTop.Width = width - 20 - 20
            Me.LstWebCloud.Width = Me.ActualWidth
        Else
            Me.BrdTop.Width = Me.Width
        End If
        If Not FeedRoot Is Nothing Then
            For i As Integer = 0 To FeedRoot.ColRssFeed.Count - 1
                FeedRoot.ColRssFeed(i).ItemWidth = width - 50
            Next
            Me.LstWebCloud.ItemsSource = Nothing
            Me.LstWebCloud.ItemsSource = FeedRoot.ColRssFeed
        End If

    End Sub
    ''' <summary>
    ''' When set, setwidth also fits the list's height inside the panel instead of leaving the
    ''' list's height unchanged.
    ''' </summary>
    Public Property noFit() As Boolean
        Get
            Return _noFit
        End Get
        Set(ByVal value As Boolean)
            _noFit = value
        End Set
    End Property
    Private _noFit As Boolean
    ''' <summary>
    ''' Before the first layout pass ActualWidth is 0, so the header just copies Width and the rest
    ''' waits for SizeChanged. Afterwards the header is 40 narrower than the panel, so 500 gives
    ''' 460.
    ''' </summary>
    Public Sub setwidth()

        If Me.ActualWidth = 0 Then
            Me.BrdTop.Width = Me.Width
            Return

        End If


        Me.BrdTop.Width = Me.ActualWidth - 20 - 20
        Me.LstWebCloud.Width = Me.ActualWidth
        If noFit Then
            Try

                ' In noFit mode a panel 400 high gets a list 330 high and 35 narrower than the
                ' panel; panels of 100 or less are left alone.
                If Me.ActualHeight > 100 Then
                    Me.LstWebCloud.Height = Me.ActualHeight - 70
                    Me.LstWebCloud.Width = Me.ActualWidth - 35
                    Me.Scroll.Height = Me.LstWebCloud.Height
                End If

            Catch ex As Exception

            End Try

        End If

    End Sub


    ''' <summary>
    ''' Opens a link in the browser. Resolution goes through ToNavigableUri, so relative links work
    ''' and other schemes are refused. An empty refTarget falls back to the panel's TargetLink, and
    ''' any browser error is swallowed.
    ''' </summary>
    Public Function CloudNaviage2(ByVal Url As String, ByVal ChromeComp As Boolean, ByVal newWindow As Boolean, ByVal refTarget As String) As Boolean
        Dim IsSafari As Boolean
        Dim DirectDownload As Boolean
        Try
            If refTarget = "" Then
                refTarget = TargetLink
            End If


            ' The "IMAGE:" prefix is matched in any case, and Mid starting at 7 drops its six
            ' characters, so "image:pic.png" becomes "pic.png".
            If Url.ToUpper.StartsWith("IMAGE:") Then
                Url = Mid(Url, 7)
            End If
            Dim target As Uri = ToNavigableUri(Url)
            If target Is Nothing Then
                Return False
            End If
            Url = target.AbsoluteUri
            ' Links ending in .exe or .zip, in any case, replace the current page instead of
            ' opening in the target window.
            If Url.ToUpper.EndsWith(".EXE") Or Url.ToUpper.EndsWith(".ZIP") Or DirectDownload Then
                If IsSafari Then
                    HtmlPage.Window.Navigate(New Uri(Url, UriKind.RelativeOrAbsolute))

                ElseIf ChromeComp Then
                    CType(HtmlPage.Window.GetProperty("location"), ScriptObject).SetProperty("href", Url)

                Else

                    HtmlPage.Window.Navigate(New Uri(Url, UriKind.RelativeOrAbsolute))

                End If
            Else
                ' In ChromeComp mode a new window is opened by script; otherwise the link is
                ' loaded into the page element with id "webalbatross" by setting its src.
                If ChromeComp Then
                    If newWindow Then
                        HtmlPage.Window.Invoke("open", Url, refTarget)

                    Else
                        Dim el As HtmlElement = HtmlPage.Document.GetElementById("webalbatross")
                        el.SetAttribute("src", Url)
                    End If

                Else
                    'NAvigation over the browser
                    If refTarget.ToUpper = "_blank".ToUpper Then
                        HtmlPage.Window.Invoke("open", Url, refTarget)
                    Else
                        HtmlPage.Window.Navigate(New Uri(Url, UriKind.RelativeOrAbsolute), refTarget)
                    End If

                End If
            End If
        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' Records every listed link not yet in history, rewriting the file after each one, then
    ''' empties the list so the unread count drops to 0. History is written here even when
    ''' SaveHistory is off.
    ''' </summary>
    Private Sub hpAllRead_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpAllRead.Click
        If FeedRoot Is Nothing Then
            Return

        End If

        For i As Integer = 0 To FeedRoot.ColRssFeed.Count - 1
            If existinHistory(FeedRoot.ColRssFeed(i).i_link) = False Then
                Dim fh As New FeedHistoryItem
                fh.Guid = FeedRoot.ColRssFeed(i).i_link
                FeedHistory.ColFeedHistory.Add(fh)
                FeedHistory.Save()

            End If
        Next
        FeedRoot.ColRssFeed.Clear()
        Me.LstWebCloud.ItemsSource = Nothing
        Me.LstWebCloud.ItemsSource = FeedRoot.ColRssFeed
        getunread()
    End Sub

    ''' <summary>
    ''' Forgets every read link and fetches again, so all items of the feed show up once more.
    ''' </summary>
    Private Sub hpAllFull_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpAllFull.Click
        If Not FeedHistory Is Nothing Then
            FeedHistory.ColFeedHistory.Clear()
            FeedHistory.Save()
        End If

        openfeed()

    End Sub

    ''' <summary>
    ''' The bounds check only stops when the current selection is the last row. The search itself
    ''' starts from the top and picks the first item whose link is not in history, not the one after
    ''' the selection.
    ''' </summary>
    Private Sub hpNext_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpNext.Click
        Dim index As Integer = Me.LstWebCloud.SelectedIndex
        index = index + 1
        If index > LstWebCloud.Items.Count - 1 Then
            Return
        End If

        For i As Integer = 0 To FeedRoot.ColRssFeed.Count - 1
            If existinHistory(FeedRoot.ColRssFeed(i).i_link) = False Then
                ' Setting SelectedIndex raises LstWebCloud_SelectionChanged, which opens the item; an
                ' item that is already selected raises no change and is opened here.
                If LstWebCloud.SelectedIndex <> i Then
                    LstWebCloud.SelectedIndex = i
                Else
                    GotoItem(FeedRoot.ColRssFeed(i).i_link, FeedRoot.ColRssFeed(i).TargetLink)
                End If
                Me.LstWebCloud.ScrollIntoView(LstWebCloud.Items(i))
                Exit Sub

            End If
        Next
        ' Reached when every listed link is already in history.
        MessageBox.Show("All Items are read", "No Items to Read", MessageBoxButton.OK)
    End Sub
    Private Sub hpMin_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpminmax.Click
        switchstate()

    End Sub
    ''' <summary>
    ''' Rebuilds the header gradient from three stops at offsets 0, 0.5 and 1 and sets the brushes
    ''' that startJob copies onto items. Palette names match in any case, and empty means ORANGE. A
    ''' name that matches no case leaves the gradient colors at the default Color value and the item
    ''' brushes at whatever they held before.
    ''' </summary>
    Public Sub setColors(ByVal Pallette As String)
        Me.GrdBrush.GradientStops.Clear()
        FontColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.Black))
        Dim bs1, m1, bs2 As GradientStop
        Dim clBrdTOp1 As Color
        Dim clBrdTOp2 As Color
        Dim clBrdTOp3 As Color

        ' Link buttons are blue unless a dark palette (BLACK or DARK BLUE) switches them to white.
        Dim ColorHypertext As New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.Blue))
        If Pallette = "" Then
            Pallette = "ORANGE"
        End If
        Select Case Pallette.ToUpper
            Case "ORANGE"
                clBrdTOp1 = System.Windows.Media.Colors.White
                clBrdTOp2 = System.Windows.Media.Colors.White
                clBrdTOp3 = System.Windows.Media.Colors.White

                FontColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.Black))
                ColorLink = New SolidColorBrush(System.Windows.Media.Colors.Blue)
                ColorAutor = New SolidColorBrush(System.Windows.Media.Colors.Gray)
                ColorDate = New SolidColorBrush(System.Windows.Media.Colors.Green)
                ColorDescription = New SolidColorBrush(System.Windows.Media.Colors.Black)

                ItemBorderColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.Black))
                BrdTop.Background = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                Me.BrdTop.BorderBrush = (New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.Orange)))
                TblName.Foreground = (New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.DarkBlue)))

            Case "WHITE"
                clBrdTOp1 = System.Windows.Media.Colors.White
                clBrdTOp2 = System.Windows.Media.Colors.White
                clBrdTOp3 = System.Windows.Media.Colors.White


                FontColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.Black))
                ColorLink = New SolidColorBrush(System.Windows.Media.Colors.Blue)
                ColorAutor = New SolidColorBrush(System.Windows.Media.Colors.Gray)
                ColorDate = New SolidColorBrush(System.Windows.Media.Colors.Green)
                ColorDescription = New SolidColorBrush(System.Windows.Media.Colors.Black)

                ItemBorderColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.Black))
                BrdTop.Background = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))


                TblName.Foreground = (New SolidColorBrush(System.Windows.Media.Colors.Black))

            Case "BLACK"
                clBrdTOp1 = System.Windows.Media.Colors.Black
                clBrdTOp2 = System.Windows.Media.Colors.Black
                clBrdTOp3 = System.Windows.Media.Colors.Black


                FontColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                ColorLink = New SolidColorBrush(System.Windows.Media.Colors.Blue)
                ColorAutor = New SolidColorBrush(System.Windows.Media.Colors.LightGray)
                ColorDate = New SolidColorBrush(System.Windows.Media.Colors.LightGray)
                ColorDescription = New SolidColorBrush(System.Windows.Media.Colors.White)

                ItemBorderColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                BrdTop.Background = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                TblName.Foreground = (New SolidColorBrush(System.Windows.Media.Colors.Black))


                ColorHypertext = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
            Case "DARK BLUE".ToUpper
                clBrdTOp1 = ColorName.GetColorFromHexa(ColorName.Navy)
                clBrdTOp2 = ColorName.GetColorFromHexa(ColorName.Navy)
                clBrdTOp3 = ColorName.GetColorFromHexa(ColorName.Navy)


                FontColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                ColorLink = New SolidColorBrush(System.Windows.Media.Colors.Blue)
                ColorAutor = New SolidColorBrush(System.Windows.Media.Colors.LightGray)
                ColorDate = New SolidColorBrush(System.Windows.Media.Colors.LightGray)
                ColorDescription = New SolidColorBrush(System.Windows.Media.Colors.White)

                ItemBorderColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                BrdTop.Background = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                TblName.Foreground = (New SolidColorBrush(System.Windows.Media.Colors.Blue))


                ColorHypertext = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
            Case "LIGHT BLUE"
                clBrdTOp1 = ColorName.GetColorFromHexa(ColorName.LightBlue)
                clBrdTOp2 = ColorName.GetColorFromHexa(ColorName.LightBlue)
                clBrdTOp3 = ColorName.GetColorFromHexa(ColorName.LightBlue)


                FontColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.Black))

                ColorLink = New SolidColorBrush(System.Windows.Media.Colors.Blue)
                ColorAutor = New SolidColorBrush(System.Windows.Media.Colors.Gray)
                ColorDate = New SolidColorBrush(System.Windows.Media.Colors.Gray)
                ColorDescription = New SolidColorBrush(System.Windows.Media.Colors.Black)

                ItemBorderColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))

                BrdTop.Background = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                TblName.Foreground = (New SolidColorBrush(System.Windows.Media.Colors.Blue))


            Case "GRAY"
                clBrdTOp1 = System.Windows.Media.Colors.LightGray
                clBrdTOp2 = System.Windows.Media.Colors.LightGray
                clBrdTOp3 = System.Windows.Media.Colors.LightGray

                FontColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.Black))

                ColorLink = New SolidColorBrush(System.Windows.Media.Colors.Blue)
                ColorAutor = New SolidColorBrush(System.Windows.Media.Colors.Green)
                ColorDate = New SolidColorBrush(System.Windows.Media.Colors.Green)
                ColorDescription = New SolidColorBrush(System.Windows.Media.Colors.Black)

                ItemBorderColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                BrdTop.Background = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                TblName.Foreground = (New SolidColorBrush(System.Windows.Media.Colors.Black))


            Case "GRADIENT BLACK"
                clBrdTOp1 = System.Windows.Media.Colors.Gray
                clBrdTOp2 = ColorName.GetColorFromHexa(ColorName.DarkGray)
                clBrdTOp3 = System.Windows.Media.Colors.Black

                FontColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                ColorLink = New SolidColorBrush(System.Windows.Media.Colors.Blue)
                ColorAutor = New SolidColorBrush(System.Windows.Media.Colors.Green)
                ColorDate = New SolidColorBrush(System.Windows.Media.Colors.Green)
                ColorDescription = New SolidColorBrush(System.Windows.Media.Colors.White)

                ItemBorderColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))

                BrdTop.Background = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                TblName.Foreground = (New SolidColorBrush(System.Windows.Media.Colors.Black))

            ' The gradient palettes from here on leave ItemBorderColor as it was before this call.
            Case "GRADIENT GRAY"
                clBrdTOp1 = System.Windows.Media.Colors.LightGray
                clBrdTOp2 = ColorName.GetColorFromHexa(ColorName.Gray)
                clBrdTOp3 = System.Windows.Media.Colors.DarkGray

                FontColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.Black))
                ColorLink = New SolidColorBrush(System.Windows.Media.Colors.Blue)
                ColorAutor = New SolidColorBrush(System.Windows.Media.Colors.Gray)
                ColorDate = New SolidColorBrush(System.Windows.Media.Colors.Green)
                ColorDescription = New SolidColorBrush(System.Windows.Media.Colors.Black)


                BrdTop.Background = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                TblName.Foreground = (New SolidColorBrush(System.Windows.Media.Colors.Black))

            Case "GRADIENT BLUE"
                clBrdTOp1 = ColorName.GetColorFromHexa(ColorName.LightBlue)
                clBrdTOp2 = ColorName.GetColorFromHexa(ColorName.Blue)
                clBrdTOp3 = ColorName.GetColorFromHexa(ColorName.DarkBlue)


                FontColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                ColorLink = New SolidColorBrush(System.Windows.Media.Colors.Blue)

                ColorAutor = New SolidColorBrush(System.Windows.Media.Colors.White)
                ColorDate = New SolidColorBrush(System.Windows.Media.Colors.White)
                ColorDescription = New SolidColorBrush(System.Windows.Media.Colors.White)


                BrdTop.Background = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                TblName.Foreground = (New SolidColorBrush(System.Windows.Media.Colors.Blue))


            Case "GRADIENT GREEN"
                clBrdTOp1 = ColorName.GetColorFromHexa(ColorName.LightGreen)
                clBrdTOp2 = ColorName.GetColorFromHexa(ColorName.Green)
                clBrdTOp3 = ColorName.GetColorFromHexa(ColorName.DarkGreen)

                FontColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                ColorLink = New SolidColorBrush(System.Windows.Media.Colors.Blue)

                ColorAutor = New SolidColorBrush(System.Windows.Media.Colors.White)
                ColorDate = New SolidColorBrush(System.Windows.Media.Colors.White)
                ColorDescription = New SolidColorBrush(System.Windows.Media.Colors.White)


                BrdTop.Background = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                TblName.Foreground = (New SolidColorBrush(System.Windows.Media.Colors.Blue))


            Case "GRADIENT RED"
                clBrdTOp1 = ColorName.GetColorFromHexa(ColorName.Pink)
                clBrdTOp2 = ColorName.GetColorFromHexa(ColorName.Red)
                clBrdTOp3 = ColorName.GetColorFromHexa(ColorName.DarkRed)


                FontColor = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                ColorLink = New SolidColorBrush(System.Windows.Media.Colors.Blue)

                ColorAutor = New SolidColorBrush(System.Windows.Media.Colors.White)
                ColorDate = New SolidColorBrush(System.Windows.Media.Colors.White)
                ColorDescription = New SolidColorBrush(System.Windows.Media.Colors.White)

                BrdTop.Background = New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.White))
                TblName.Foreground = (New SolidColorBrush(ColorName.GetColorFromHexa(ColorName.Blue)))


        End Select
        bs1 = New GradientStop
        bs1.Color = clBrdTOp1
        bs1.Offset = 0

        m1 = New GradientStop
        m1.Color = clBrdTOp2
        m1.Offset = 0.5

        bs2 = New GradientStop
        bs2.Color = clBrdTOp3
        bs2.Offset = 1

        GrdBrush.GradientStops.Add(bs1)

        GrdBrush.GradientStops.Add(m1)
        GrdBrush.GradientStops.Add(bs2)

        hpAllFull.Foreground = ColorHypertext

        hpAllRead.Foreground = ColorHypertext
        hpNext.Foreground = ColorHypertext
        hpRefresh.Foreground = ColorHypertext

        hpAllFull.FontWeight = FontWeights.SemiBold

        hpAllRead.FontWeight = FontWeights.SemiBold
        hpNext.FontWeight = FontWeights.SemiBold
        hpRefresh.FontWeight = FontWeights.SemiBold
    End Sub
    ''' <summary>
    ''' Uses the panel that hosts the first generated row. Its VerticalOffset and ViewportHeight are
    ''' read as item counts, so an offset of 4 and a viewport of 6 treat indexes 4 to 10 as visible.
    ''' Any failure, such as no row generated yet, returns the default False.
    ''' </summary>
    Public Function IsItemVisible(ByVal lb As ListBox, ByVal Index As Integer) As Boolean
        Try
            If lb.Items.Count = 0 Then
                Return False
            End If

            Dim item As ListBoxItem = lb.ItemContainerGenerator.ContainerFromIndex(0)
            Dim itemsHost As VirtualizingStackPanel = VisualTreeHelper.GetParent(item)
            Dim Start As Integer
            Start = CInt(itemsHost.VerticalOffset)

            Dim ViewPortHeight As Integer = CInt(itemsHost.ViewportHeight)
            If Index >= Start And Index <= Start + ViewPortHeight Then
                Return True

            Else
                Return False

            End If

        Catch ex As Exception

        End Try

    End Function
    Private Sub LstWebCloud_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles LstWebCloud.MouseWheel

    End Sub


    ''' <summary>
    ''' Scrolls by five thirds of the wheel delta, so one notch of 120 moves 200. A positive delta
    ''' (wheel up) lowers the offset. Marking the event handled stops outer containers from
    ''' scrolling it again.
    ''' </summary>
    Private Sub Scroll_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles Scroll.MouseWheel
        If e.Handled Then Return

        Dim scrollVieWer As ScrollViewer = sender
        Dim amountToScroll As Integer = 5 * e.Delta / 3

        If scrollVieWer.ComputedVerticalScrollBarVisibility = Visibility.Visible Then
            scrollVieWer.ScrollToVerticalOffset(Math.Min(scrollVieWer.ScrollableHeight, scrollVieWer.VerticalOffset - amountToScroll))
            e.Handled = True
        End If
        If scrollVieWer.ComputedHorizontalScrollBarVisibility = Visibility.Visible Then
            scrollVieWer.ScrollToHorizontalOffset(Math.Min(scrollVieWer.ScrollableWidth, scrollVieWer.HorizontalOffset - amountToScroll))
            e.Handled = True

        End If
    End Sub

    ''' <summary>
    ''' Writes the pixel height onto the host HTML element, then copies the list's height onto the
    ''' panel. A missing element is ignored.
    ''' </summary>
    Private Sub setHeigtControl(ByVal Height As Integer)
        Try
            Dim el As HtmlElement = HtmlPage.Document.GetElementById(HostID)

            el.SetAttribute("height", Height.ToString)
            Me.Height = LstWebCloud.Height

        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Same as setHeigtControl but for width: the element gets the new width attribute and the
    ''' panel copies the list's width.
    ''' </summary>
    Private Sub setWidthControl(ByVal width As Integer)
        Try


            Dim el As HtmlElement = HtmlPage.Document.GetElementById(HostID)

            el.SetAttribute("width", width.ToString)
            Me.Width = LstWebCloud.Width

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Chosen in SetParameters. It picks the service operation in openfeed and the text decoding in
    ''' DownloadLocal.
    ''' </summary>
    Property Encoding() As encoding
        Get
            Return _Encoding
        End Get
        Set(ByVal value As encoding)
            _Encoding = value
        End Set
    End Property

    Private _Encoding As encoding

    Property HiddenMenu() As Boolean
        Get
            Return _HiddenMenu
        End Get
        Set(ByVal value As Boolean)
            _HiddenMenu = value
        End Set
    End Property

    Private _HiddenMenu As Boolean
    Public Property Local() As Boolean
        Get
            Return _Local
        End Get
        Set(ByVal value As Boolean)
            _Local = value
        End Set
    End Property

    Private _Local As Boolean
    ''' <summary>
    ''' Unicode decodes as UTF-16, NoEncoding keeps WebClient's default, and every other choice
    ''' decodes as UTF-8. The request is built from FeedUrl.
    ''' </summary>
    Public Function DownloadLocal(ByVal FileNameDownload As String)


        FileNameDownload = FileNameDownload
        Dim wc As New WebClient

        Select Case Encoding
            Case RssFeed.encoding.ASCII

                wc.Encoding = System.Text.Encoding.UTF8
            Case RssFeed.encoding.NoEncoding

            Case RssFeed.encoding.Unicode
                wc.Encoding = System.Text.Encoding.Unicode


            Case RssFeed.encoding.UTF32

                wc.Encoding = System.Text.Encoding.UTF8
            Case RssFeed.encoding.UTF7


                wc.Encoding = System.Text.Encoding.UTF8
            Case RssFeed.encoding.UTF8
                wc.Encoding = System.Text.Encoding.UTF8
        End Select

        AddHandler wc.DownloadStringCompleted, AddressOf DownloadCompleteLocal
        wc.DownloadStringAsync(New Uri(FeedUrl))

    End Function

    ''' <summary>
    ''' A failed download shows the exception message. startJob is not reached, so the wait
    ''' indicator is not stopped there and jobDone is not raised for this fetch.
    ''' </summary>
    Public Sub DownloadCompleteLocal(ByVal sender As Object, ByVal e As System.Net.DownloadStringCompletedEventArgs)

        Try

            startJob(e.Result)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Opening an item marks it read in green, records it, and rebuilds the list. Rebuilding clears
    ''' the selection and raises this event again, which busy suppresses; the saved index is then
    ''' restored.
    ''' </summary>
    Private Sub LstWebCloud_SelectionChanged(ByVal sender As System.Object, ByVal e As SelectionChangedEventArgs) Handles LstWebCloud.SelectionChanged
        If busy Then Return
        Dim r As New RssFeedItem
        r = LstWebCloud.SelectedItem

        If r Is Nothing Then
            Exit Sub
        End If

        r.FontColor = New SolidColorBrush(Colors.Green)
        r.Read = True
        GotoItem(r.i_link, r.TargetLink)

        busy = True
        Dim tmp = LstWebCloud.SelectedIndex
        Me.LstWebCloud.ItemsSource = Nothing
        Me.LstWebCloud.ItemsSource = FeedRoot.ColRssFeed
        Me.LstWebCloud.SelectedIndex = tmp
        busy = False
        getunread()

    End Sub

    ''' <summary>
    ''' Counts items not marked Read. Items read in earlier sessions were already filtered out by
    ''' startJob, so this is what remains unopened; nothing is shown when the menu is hidden.
    ''' </summary>
    Public Sub getunread()
        Dim cptRead As Integer

        If HiddenMenu Then
            Return
        End If

        For i As Integer = 0 To FeedRoot.ColRssFeed.Count - 1
            If Not FeedRoot.ColRssFeed(i).Read Then
                cptRead = cptRead + 1
            End If
        Next

        txtUnread.Text = "(" + cptRead.ToString + ")"

    End Sub
    ''' <summary>
    ''' True while the list is being rebound by code, so that selection changes made by the code do
    ''' not open items.
    ''' </summary>
    Private busy As Boolean
    ''' <summary>
    ''' Refresh re-reads the history file and fetches the feed again.
    ''' </summary>
    Private Sub hpRefresh_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpRefresh.Click
        Load()

    End Sub

    ''' <summary>
    ''' Expands every item's description at once: visible, auto height and semi-bold title, then the
    ''' list is rebuilt to show it.
    ''' </summary>
    Private Sub hpplus_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpplus.Click

        Me.DescriptionVisible = 0

        For i As Integer = 0 To FeedRoot.ColRssFeed.Count - 1


            If DescriptionVisible = 1 Then
                FeedRoot.ColRssFeed(i).Descriptionheight = 0
            Else
                FeedRoot.ColRssFeed(i).Descriptionheight = Double.NaN
            End If


            FeedRoot.ColRssFeed(i).DescriptionVisible = DescriptionVisible
            FeedRoot.ColRssFeed(i).FontBold = FontWeights.SemiBold

        Next
        Me.LstWebCloud.ItemsSource = Nothing
        Me.LstWebCloud.ItemsSource = FeedRoot.ColRssFeed

    End Sub

    Public Property Keep() As Boolean
        Get
            Return _Keep
        End Get
        Set(ByVal value As Boolean)
            _Keep = value
        End Set
    End Property

    Private _Keep As Boolean = False
    ''' <summary>
    ''' Set by setColors and copied to every item by startJob.
    ''' </summary>
    Public Property FontColor() As System.Windows.Media.SolidColorBrush
        Get
            Return _FontColor
        End Get
        Set(ByVal value As System.Windows.Media.SolidColorBrush)
            _FontColor = value
        End Set
    End Property

    Private _FontColor As System.Windows.Media.SolidColorBrush
    ''' <summary>
    ''' Copied unchanged onto each item by startJob.
    ''' </summary>
    Public Property VisibleAutor() As Double
        Get
            Return _VisibleAutor
        End Get
        Set(ByVal value As Double)
            _VisibleAutor = value
        End Set
    End Property

    Private _VisibleAutor As Double = 0
    ''' <summary>
    ''' A value above 0 means dates are shown; startJob resets it to 0 for feeds without any
    ''' publication date.
    ''' </summary>
    Public Property VisibleDate() As Double
        Get
            Return _VisibleDate
        End Get
        Set(ByVal value As Double)
            _VisibleDate = value
        End Set
    End Property

    Private _VisibleDate As Double = 0
    ''' <summary>
    ''' Copied to each item; SetParameters replaces 0 with 11.
    ''' </summary>
    Public Property FontSizeText() As Double
        Get
            Return _FontSizeText
        End Get
        Set(ByVal value As Double)
            _FontSizeText = value
        End Set
    End Property

    Private _FontSizeText As Double = 11
    Public Property ItemVisible() As Visibility
        Get
            Return _ItemVisible
        End Get
        Set(ByVal value As Visibility)
            _ItemVisible = value
        End Set
    End Property

    Private _ItemVisible As Visibility = Visibility.Visible
    ''' <summary>
    ''' Uses Visibility numerically: 0 shows descriptions and 1 hides them. startJob forces 1 when
    ''' the feed has no descriptions.
    ''' </summary>
    Public Property DescriptionVisible() As Visibility
        Get
            Return _DescriptionVisible
        End Get
        Set(ByVal value As Visibility)
            _DescriptionVisible = value
        End Set
    End Property

    Private _DescriptionVisible As Visibility = Visibility.Collapsed
    Public Property ImageVisible() As Visibility
        Get
            Return _ImageVisible
        End Get
        Set(ByVal value As Visibility)
            _ImageVisible = value
        End Set
    End Property

    Private _ImageVisible As Visibility
    Public Property ItemWidth() As Double
        Get
            Return _ItemWidth
        End Get
        Set(ByVal value As Double)
            _ItemWidth = value
        End Set
    End Property

    Private _ItemWidth As Double = 0
    ''' <summary>
    ''' Zero thickness unless the setup asks for item borders, in which case it is 1.
    ''' </summary>
    Public Property ItemBorder() As System.Windows.Thickness
        Get
            Return _ItemBorder
        End Get
        Set(ByVal value As System.Windows.Thickness)
            _ItemBorder = value
        End Set
    End Property

    Private _ItemBorder As System.Windows.Thickness
    Public Property ItemBorderColor() As System.Windows.Media.SolidColorBrush
        Get
            Return _ItemBorderColor
        End Get
        Set(ByVal value As System.Windows.Media.SolidColorBrush)
            _ItemBorderColor = value
        End Set
    End Property

    Private _ItemBorderColor As System.Windows.Media.SolidColorBrush
    Public Property ImageSource() As String
        Get
            Return _ImageSource
        End Get
        Set(ByVal value As String)
            _ImageSource = value
        End Set
    End Property

    Private _ImageSource As String
    Public Property ImageBorder() As Visibility
        Get
            Return _ImageBorder
        End Get
        Set(ByVal value As Visibility)
            _ImageBorder = value
        End Set
    End Property

    Private _ImageBorder As Visibility
    Public Property ItemFixed() As Boolean
        Get
            Return _ItemFixed
        End Get
        Set(ByVal value As Boolean)
            _ItemFixed = value
        End Set
    End Property

    Private _ItemFixed As Boolean = False
    Public Property Descriptionheight() As Double
        Get
            Return _Descriptionheight
        End Get
        Set(ByVal value As Double)
            _Descriptionheight = value
        End Set
    End Property

    Private _Descriptionheight As Double = 0
    Public Property ImageHeight() As Double
        Get
            Return _ImageHeight
        End Get
        Set(ByVal value As Double)
            _ImageHeight = value
        End Set
    End Property

    Private _ImageHeight As Double = 0
    Public Property ItemBorderBackground() As System.Windows.Media.SolidColorBrush
        Get
            Return _ItemBorderBackground
        End Get
        Set(ByVal value As System.Windows.Media.SolidColorBrush)
            _ItemBorderBackground = value
        End Set
    End Property

    Private _ItemBorderBackground As System.Windows.Media.SolidColorBrush
    Public Property ItemImage() As String
        Get
            Return _ItemImage
        End Get
        Set(ByVal value As String)
            _ItemImage = value
        End Set
    End Property

    Private _ItemImage As String
    Public Property ItemImageWidth() As Double
        Get
            Return _ItemImageWidth
        End Get
        Set(ByVal value As Double)
            _ItemImageWidth = value
        End Set
    End Property

    Private _ItemImageWidth As Double = 0
    Public Property ItemImageHeight() As Double
        Get
            Return _ItemImageHeight
        End Get
        Set(ByVal value As Double)
            _ItemImageHeight = value
        End Set
    End Property

    Private _ItemImageHeight As Double = 0
    Public Property ImageMargin() As Double
        Get
            Return _ImageMargin
        End Get
        Set(ByVal value As Double)
            _ImageMargin = value
        End Set
    End Property

    Private _ImageMargin As Double = 0
    Public Property ColorLink() As System.Windows.Media.SolidColorBrush
        Get
            Return _ColorLink
        End Get
        Set(ByVal value As System.Windows.Media.SolidColorBrush)
            _ColorLink = value
        End Set
    End Property

    Private _ColorLink As System.Windows.Media.SolidColorBrush
    Public Property ColorDate() As System.Windows.Media.SolidColorBrush
        Get
            Return _ColorDate
        End Get
        Set(ByVal value As System.Windows.Media.SolidColorBrush)
            _ColorDate = value
        End Set
    End Property

    Private _ColorDate As System.Windows.Media.SolidColorBrush
    Public Property ColorAutor() As System.Windows.Media.SolidColorBrush
        Get
            Return _ColorAutor
        End Get
        Set(ByVal value As System.Windows.Media.SolidColorBrush)
            _ColorAutor = value
        End Set
    End Property

    Private _ColorAutor As System.Windows.Media.SolidColorBrush
    Public Property ColorDescription() As System.Windows.Media.SolidColorBrush
        Get
            Return _ColorDescription
        End Get
        Set(ByVal value As System.Windows.Media.SolidColorBrush)
            _ColorDescription = value
        End Set
    End Property

    Private _ColorDescription As System.Windows.Media.SolidColorBrush

    ' Set by the screen that stacks one panel per feed (CtrlRssFeedActionSelection).
    Public Property FamilityCount As Integer
    ''' <summary>
    ''' Read only in SetParameters, where it reveals the add-to-favorites link.
    ''' </summary>
    Public Property FeedWebpage As Boolean
    ''' <summary>
    ''' Identifier passed along when the add-to-favorites link is clicked.
    ''' </summary>
    Public Property RssFeedID As Guid
    Public Property PreviousHeight As GridLength
    Public Property objRowDefinition As RowDefinition
    Public Property objRowDefinitionSplitter As RowDefinition
    Public Property RefreshNeeded As Boolean
    Public Property RefreshDone As Boolean

    Public Event UrlClicked(ByVal url As String)
    Public Event UrlClickedList(ByVal url As List(Of String))
    Public Event FullScreen(ByVal index As Integer, ByVal IsFullScreen As Boolean)
    ' Raised when a fetched feed has been handled, so the screen can refresh the next one.
    Public Event jobDone()
    Public Event AddToFavorites(ByVal RssFeedID As Guid)

    ''' <summary>
    ''' Each full-screen click flips this flag and reports the new value with the panel's index.
    ''' </summary>
    Private InFullScreen As Boolean
    Private Sub hpFullScreen_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpFullScreen.Click
        InFullScreen = Not InFullScreen
        RaiseEvent FullScreen(mainindex, InFullScreen)
    End Sub

    Private Sub hpAddToFavorites_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpAddToFavorites.Click
        RaiseEvent AddToFavorites(RssFeedID)
    End Sub
End Class
