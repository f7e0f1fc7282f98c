Imports Interfaces
Imports CommonLib
Imports Crm

''' <summary>
''' The program's start and its one window: the side panel chosen in the Panels menu, the screens of
''' the Program and Manage menus in the middle or as dialogs. What a panel's item stands for, and the
''' links that panels and screens report, open in the system's browser.
''' </summary>
Class MainWindow
    ''' <summary>
    ''' Each panel is made once with the window, and its Panels menu item shows that same instance
    ''' every time. WithEvents lets the Handles clauses below bind each panel's ClickItem and
    ''' ClickEdit.
    ''' </summary>
    Private WithEvents Favorites As New CtrlFavoritesSelection
    Private WithEvents Clouds As New CtrlCloudsSelection
    Private WithEvents Folders As New CtrlMapSelection
    Private WithEvents SearchRobots As New CtrlSearchRobotsSelection
    Private WithEvents WindowsPrograms As New CtrlWindowsProgramSelection
    Private WithEvents RssFeeds As New CtrlRssFeedSelection
    Private WithEvents RssReader As New CtrlRssFeedActionSelection
    Private WithEvents LinkGroups As New CtrlMultipleLinkSelection
    Private WithEvents Contacts As New CtrlContactsSelection
    ''' <summary>
    ''' SearchPlus and Mix stay Nothing unless options turn them on. A Handles clause binds only
    ''' when a panel is assigned to the field, so their handlers never fire while the panel is off.
    ''' </summary>
    Private WithEvents SearchPlus As CtrlMultipleSearchSelection
    Private WithEvents Mix As CtrlMixSelection

    ''' <summary>
    ''' WPF windows need a single-threaded apartment, so the entry point is marked for one.
    ''' </summary>
    <STAThread>
    Shared Sub Main()
        Dim app As New Application
        ' At this point the logon dialog will be the only window, so without explicit shutdown its
        ' closing would end the application before Run starts. MainWindow_Closed does the shutting
        ' down instead.
        app.ShutdownMode = ShutdownMode.OnExplicitShutdown
        StartUp.Settings()
        Dim logon As New ScreenLogon
        logon.ShowDialog()
        ' Main goes on only if the logon screen left the string OK in its Tag and Session finds
        ' the user. A dialog closed with no Tag gives an empty string from CStr, and Main returns
        ' without Run, which ends the program.
        If CStr(logon.Tag) <> "OK" OrElse Not StartUp.Session(logon.UserID) Then Return
        app.Run(New MainWindow)
    End Sub

    Sub New()
        InitializeComponent()
        ' A stored width of 0 or less leaves the side panel at its XAML width.
        If options.PanelWidth > 0 Then Side.Width = options.PanelWidth
        ' The Panels menu lists panels in the order they are added here, with the two optional
        ' ones last.
        AddPanel("Favorites", Favorites)
        AddPanel("Clouds", Clouds)
        AddPanel("Folders", Folders)
        AddPanel("Search robots", SearchRobots)
        AddPanel("Windows programs", WindowsPrograms)
        AddPanel("RSS feeds", RssFeeds)
        AddPanel("RSS reader", RssReader)
        AddPanel("Link groups", LinkGroups)
        AddPanel("Contacts", Contacts)
        If options.VisibleSearchPlus Then
            SearchPlus = New CtrlMultipleSearchSelection
            AddPanel("Search plus", SearchPlus)
        End If
        If options.VisibleMix Then
            Mix = New CtrlMixSelection
            AddPanel("Mix", Mix)
        End If
        ' The screens that change groups, rights and other users' data are the administrator's.
        MnuManage.IsEnabled = user.Administrator
    End Sub

    ''' <summary>
    ''' Because shutdown is explicit, closing this window alone would leave the process running, and
    ''' Shutdown ends it.
    ''' </summary>
    Private Sub MainWindow_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        Application.Current.Shutdown()
    End Sub

    ''' <summary>
    ''' The panel rides in the menu item's Tag, which is how ShowPanel gets it back. The three
    ''' events that every ISelection shares are wired here, while ClickItem and ClickEdit, which
    ''' differ per panel, go through Handles.
    ''' </summary>
    Private Sub AddPanel(ByVal header As String, ByVal panel As ISelection)
        Dim item As New MenuItem
        item.Header = header
        item.Tag = panel
        AddHandler item.Click, AddressOf ShowPanel
        MnuPanels.Items.Add(item)
        AddHandler panel.ClickItemUrl, AddressOf Panel_ClickItemUrl
        AddHandler panel.ClickItemListUrl, AddressOf Panel_ClickItemListUrl
        AddHandler panel.ClickClose, AddressOf Panel_ClickClose
    End Sub

    ''' <summary>
    ''' The chosen panel replaces whatever the side showed, and its Load runs every time it is
    ''' shown, after it is placed.
    ''' </summary>
    Private Sub ShowPanel(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim panel As ISelection = CType(sender, MenuItem).Tag
        Side.Content = panel
        panel.Load()
    End Sub

    ''' <summary>
    ''' The window's one way to open an address: in the system's browser, kept in the history.
    ''' </summary>
    Public Sub Navigate(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
        ' Visited runs first, so the address is recorded even if opening it then fails.
        StartUp.Visited(name, url)
        CommonFunctions.NavigateTo(url)
    End Sub

    ''' <summary>
    ''' Links may return several addresses, for example one per member of a link group, and each is
    ''' opened and recorded in turn. An ID that is not found gives an empty list and opens nothing.
    ''' </summary>
    Private Sub Open(ByVal Kind As TypeControl, ByVal ID As Guid)
        For Each item As Link In StartUp.Links(Kind, ID)
            Navigate(item.Url, item.Name, "", "", False)
        Next
    End Sub

    ''' <summary>
    ''' An ID with no Windows program gives Nothing from Program, and the click then does nothing.
    ''' </summary>
    Private Sub Run(ByVal ID As Guid)
        Dim start As ProcessStartInfo = StartUp.Program(ID)
        If start IsNot Nothing Then Process.Start(start)
    End Sub

    Private Sub Favorites_ClickItem(ByVal ID As Guid) Handles Favorites.ClickItem
        Open(TypeControl.WebBrowser, ID)
    End Sub

    Private Sub Clouds_ClickItem(ByVal ID As Guid) Handles Clouds.ClickItem
        Open(TypeControl.CloudsApp, ID)
    End Sub

    Private Sub Folders_ClickItem(ByVal ID As Guid) Handles Folders.ClickItem
        Open(TypeControl.Map, ID)
    End Sub

    Private Sub SearchRobots_ClickItem(ByVal ID As Guid) Handles SearchRobots.ClickItem
        Open(TypeControl.SearchPage, ID)
    End Sub

    Private Sub RssFeeds_ClickItem(ByVal ID As Guid) Handles RssFeeds.ClickItem
        Open(TypeControl.RssFeed, ID)
    End Sub

    Private Sub LinkGroups_ClickItem(ByVal ID As Guid) Handles LinkGroups.ClickItem
        Open(TypeControl.Group, ID)
    End Sub

    Private Sub SearchPlus_ClickItem(ByVal ID As Guid) Handles SearchPlus.ClickItem
        Open(TypeControl.SearchPlus, ID)
    End Sub

    ''' <summary>
    ''' Windows programs start as processes rather than through Navigate, so they are not kept in
    ''' the history.
    ''' </summary>
    Private Sub WindowsPrograms_ClickItem(ByVal ID As Guid) Handles WindowsPrograms.ClickItem
        Run(ID)
    End Sub

    ''' <summary>
    ''' A mix item opens as the panel of its kind opens it.
    ''' </summary>
    Private Sub Mix_ClickItem(ByVal ID As Guid) Handles Mix.ClickItem
        ' For example, a mix item whose table type is 4 comes back as TypeControl.Group and opens
        ' all of its group's links. Type 8 equals WindowsProgram and starts the program instead.
        Dim kind As Integer = StartUp.MixKind(ID)
        If kind = StartUp.WindowsProgram Then
            Run(ID)
        Else
            Open(kind, ID)
        End If
    End Sub

    Private Sub Panel_ClickItemUrl(ByVal Url As String)
        Navigate(Url, "", "", "", False)
    End Sub

    ''' <summary>
    ''' Each address goes through Navigate on its own, so each is opened and kept in the history
    ''' separately.
    ''' </summary>
    Private Sub Panel_ClickItemListUrl(ByVal Urls As List(Of String))
        For Each url As String In Urls
            Navigate(url, "", "", "", False)
        Next
    End Sub

    Private Sub Panel_ClickClose()
        ' Only the side is emptied; the panel stays in its field, and the menu can show it again.
        Side.Content = Nothing
    End Sub

    ' A panel's Edit, and the Manage menu's lists, show the list in the middle; its links open through Navigate.

    Private Sub Favorites_ClickEdit() Handles Favorites.ClickEdit
        ' Each Edit builds a new list that replaces what the middle showed. With Navigate
        ' attached, the list's links go to the browser and to the history.
        Dim list As New GridFavorites
        AddHandler list.NavigateClick, AddressOf Navigate
        list.initCtrl()
        Tool.Content = list
    End Sub

    Private Sub Clouds_ClickEdit() Handles Clouds.ClickEdit
        Dim list As New GridClouds
        AddHandler list.NavigateClick, AddressOf Navigate
        list.initCtrl()
        Tool.Content = list
    End Sub

    Private Sub Folders_ClickEdit() Handles Folders.ClickEdit
        Dim list As New GridMap
        AddHandler list.NavigateClick, AddressOf Navigate
        list.initCtrl()
        Tool.Content = list
    End Sub

    Private Sub SearchRobots_ClickEdit() Handles SearchRobots.ClickEdit
        Dim list As New GridSearchRobots
        AddHandler list.NavigateClick, AddressOf Navigate
        list.initCtrl()
        Tool.Content = list
    End Sub

    Private Sub WindowsPrograms_ClickEdit() Handles WindowsPrograms.ClickEdit
        Dim list As New GridWindowsProgram
        AddHandler list.NavigateClick, AddressOf Navigate
        list.initCtrl()
        Tool.Content = list
    End Sub

    ''' <summary>
    ''' The feeds panel and the RSS reader panel share this handler, so both edit the same feed
    ''' list.
    ''' </summary>
    Private Sub RssFeeds_ClickEdit() Handles RssFeeds.ClickEdit, RssReader.ClickEdit
        Dim list As New GridRssFeed
        AddHandler list.NavigateClick, AddressOf Navigate
        list.initCtrl()
        Tool.Content = list
    End Sub

    Private Sub LinkGroups_ClickEdit() Handles LinkGroups.ClickEdit
        Dim list As New GridMultipleLink
        AddHandler list.NavigateClick, AddressOf Navigate
        list.initCtrl()
        Tool.Content = list
    End Sub

    Private Sub Contacts_ClickEdit() Handles Contacts.ClickEdit
        Dim list As New GridContacts
        AddHandler list.NavigateClick, AddressOf Navigate
        list.initCtrl()
        Tool.Content = list
    End Sub

    Private Sub SearchPlus_ClickEdit() Handles SearchPlus.ClickEdit
        Dim list As New GridMultipleSearch
        AddHandler list.NavigateClick, AddressOf Navigate
        list.initCtrl()
        Tool.Content = list
    End Sub

    Private Sub MnuBrowsers_Click() Handles MnuBrowsers.Click
        Dim list As New GridBrowsers
        AddHandler list.NavigateClick, AddressOf Navigate
        list.initCtrl()
        Tool.Content = list
    End Sub

    Private Sub MnuSearches_Click() Handles MnuSearches.Click
        Dim list As New GridSearch
        AddHandler list.NavigateClick, AddressOf Navigate
        list.initCtrl()
        Tool.Content = list
    End Sub

    ''' <summary>
    ''' The saved connections that "Export to database" picks from, kept in the settings database.
    ''' </summary>
    Private Sub MnuConnections_Click() Handles MnuConnections.Click
        ' Unlike the other lists, this one is handed the settings database connection.
        Dim list As New GridConnections(ClsGlobal.ConnectionDatabase())
        AddHandler list.NavigateClick, AddressOf Navigate
        list.initCtrl()
        Tool.Content = list
    End Sub

    Private Sub MnuSettings_Click() Handles MnuSettings.Click
        Dialog(New ScreenSettings)
    End Sub

    Private Sub MnuHistory_Click() Handles MnuHistory.Click
        Dim history As New CtrlHistory2
        AddHandler history.HistoryClick, AddressOf Navigate
        ' load fills the history before it is shown. Its clicks go through Navigate, so reopening
        ' an entry records it again when HistoryKeep is on.
        history.load()
        Tool.Content = history
    End Sub

    Private Sub MnuGroupsSecurity_Click() Handles MnuGroupsSecurity.Click
        Tool.Content = New Ctrl_GroupsSecurity
    End Sub

    Private Sub MnuLinkGroups_Click() Handles MnuLinkGroups.Click
        Tool.Content = New Ctrl_MultipeLinkToLink
    End Sub

    Private Sub MnuSearchPlus_Click() Handles MnuSearchPlus.Click
        Tool.Content = New Ctrl_MultipeSearchToSearch
    End Sub

    Private Sub MnuUsers_Click() Handles MnuUsers.Click
        Tool.Content = New MasterDetail_Users
    End Sub

    Private Sub MnuContacts_Click() Handles MnuContacts.Click
        Tool.Content = New MasterDetail_Contacts
    End Sub

    Private Sub MnuRssFeedRoot_Click() Handles MnuRssFeedRoot.Click
        ' This screen gets Navigate but, unlike the lists, no initCtrl call here.
        Dim feeds As New MasterDetail_RssFeedRoot
        AddHandler feeds.NavigateClick, AddressOf Navigate
        Tool.Content = feeds
    End Sub

    Private Sub MnuContactDetailSelection_Click() Handles MnuContactDetailSelection.Click
        Dialog(New ScrContactDetailSelection)
    End Sub

    Private Sub MnuContactsSelection_Click() Handles MnuContactsSelection.Click
        Dialog(New ScrContactsSelection)
    End Sub

    Private Sub MnuGroupsSelection_Click() Handles MnuGroupsSelection.Click
        Dialog(New ScrGroupsSelection)
    End Sub

    Private Sub MnuPageSpecialSelection_Click() Handles MnuPageSpecialSelection.Click
        Dim picker As New ScrPageSpecialSelection
        Dialog(picker)
        ' ShowDialog blocks, so ReturnOk is read only after the picker has closed. Only a
        ' confirmed pick opens the detail screen, which is given a new ClsPageSpecial and
        ' StatusUpdate with the picked ID.
        If picker.ReturnOk Then
            Dim detail As New ScrPageSpecialDetail
            detail.PageSpecial = New ClsPageSpecial
            detail.StatusUpdate(picker.PageSpecialID)
            Dialog(detail)
        End If
    End Sub

    Private Sub MnuPageSpecialNew_Click() Handles MnuPageSpecialNew.Click
        Dim detail As New ScrPageSpecialDetail
        detail.PageSpecial = New ClsPageSpecial
        ' This is the same detail screen, but set up with StatusAddNew instead of a picked ID.
        detail.StatusAddNew()
        Dialog(detail)
    End Sub

    Private Sub MnuPsWdsSelection_Click() Handles MnuPsWdsSelection.Click
        Dialog(New ScrPsWdsSelection)
    End Sub

    Private Sub MnuUsersSelection_Click() Handles MnuUsersSelection.Click
        Dialog(New ScrUsersSelection)
    End Sub

    Private Sub Dialog(ByVal screen As Window)
        ' With this window as Owner, the dialog stays above it. ShowDialog returns only when the
        ' dialog closes, which the page special screens rely on.
        screen.Owner = Me
        screen.ShowDialog()
    End Sub
End Class
