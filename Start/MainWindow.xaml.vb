Imports Interfaces
Imports CommonLib

''' <summary>
''' The program's start and its one window: the side panel chosen in the Panels menu, the screens of
''' the Program and Manage menus in the middle or as dialogs. The links they report open in the
''' system's browser.
''' </summary>
Class MainWindow
    <STAThread>
    Shared Sub Main()
        Dim app As New Application With {.ShutdownMode = ShutdownMode.OnExplicitShutdown}
        StartUp.Settings()
        Dim logon As New ScreenLogon
        logon.ShowDialog()
        If CStr(logon.Tag) <> "OK" OrElse Not StartUp.Session(logon.UserID) Then Return
        Dim main As New MainWindow
        AddHandler main.Closed, Sub() app.Shutdown()
        app.Run(main)
    End Sub

    Sub New()
        InitializeComponent()
        If options.PanelWidth > 0 Then Side.Width = options.PanelWidth
        Panel("Favorites", New CtrlFavoritesSelection, Function() New GridFavorites, New Crm.ClsFavorites)
        Panel("Clouds", New CtrlCloudsSelection, Function() New GridClouds, New Crm.ClsClouds)
        Panel("Folders", New CtrlMapSelection, Function() New GridMap, New Crm.ClsMap, "Map")
        Panel("Search robots", New CtrlSearchRobotsSelection, Function() New GridSearchRobots, New Crm.ClsSearchRobots)
        Panel("Windows programs", New CtrlWindowsProgramSelection, Function() New GridWindowsProgram, New Crm.ClsWindowsProgram, "FileName")
        Panel("RSS feeds", New CtrlRssFeedSelection, Function() New GridRssFeed, New Crm.ClsRssFeed)
        Panel("RSS reader", New CtrlRssFeedActionSelection, Function() New GridRssFeed)
        Panel("Link groups", New CtrlMultipleLinkSelection, Function() New GridMultipleLink)
        Panel("Contacts", New CtrlContactsSelection, Function() New GridContacts)
        If options.VisibleSearchPlus Then Panel("Search plus", New CtrlMultipleSearchSelection, Function() New GridMultipleSearch)
        If options.VisibleMix Then Panel("Mix", New CtrlMixSelection, Nothing)
        AddItem(MnuProgram, "Settings", Sub() Dialog(New ScreenSettings))
        AddItem(MnuProgram, "History", Sub()
                                           Dim history As New CtrlHistory2
                                           history.load()
                                           ShowScreen(history)
                                       End Sub)
        ' The screens that change groups, rights and other users' data are the administrator's.
        MnuManage.IsEnabled = user.Administrator
        AddItem(MnuManage, "Group security", Sub() ShowScreen(New Ctrl_GroupsSecurity))
        AddItem(MnuManage, "Link groups and their links", Sub() ShowScreen(New Ctrl_MultipeLinkToLink))
        AddItem(MnuManage, "Search plus and its favorites", Sub() ShowScreen(New Ctrl_MultipeSearchToSearch))
        AddItem(MnuManage, "Users and passwords", Sub() ShowScreen(New MasterDetail_Users))
        AddItem(MnuManage, "Contacts and details", Sub() ShowScreen(New MasterDetail_Contacts))
        AddItem(MnuManage, "Own RSS feeds and items", Sub() ShowScreen(New MasterDetail_RssFeedRoot))
        AddItem(MnuManage, "Browsers", Sub() Dialog(New ScrBrowsersSelection))
        AddItem(MnuManage, "Contact details", Sub() Dialog(New ScrContactDetailSelection))
        AddItem(MnuManage, "Contacts", Sub() Dialog(New ScrContactsSelection))
        AddItem(MnuManage, "Groups", Sub() Dialog(New ScrGroupsSelection))
        AddItem(MnuManage, "Special pages", Sub() Dialog(New ScrPageSpecialSelection))
        AddItem(MnuManage, "Passwords", Sub() Dialog(New ScrPsWdsSelection))
        AddItem(MnuManage, "Searches", Sub() Dialog(New ScrSearchSelection))
        AddItem(MnuManage, "Users", Sub() Dialog(New ScrUsersSelection))
    End Sub

    ''' <summary>
    ''' The panel's links open in the browser, and so does the address (field) of a clicked item,
    ''' fetched through its data class; its Edit shows its list in the middle, its Close empties the
    ''' side.
    ''' </summary>
    Private Sub Panel(ByVal header As String, ByVal panel As ISelection, ByVal grid As Func(Of UIElement), Optional ByVal data As Object = Nothing, Optional ByVal field As String = "Url")
        AddHandler panel.ClickItem, Sub(id)
                                        If data IsNot Nothing AndAlso data.Fetch(id) Then CommonFunctions.NavigateTo(CallByName(data, field, CallType.Get))
                                    End Sub
        AddHandler panel.ClickItemUrl, AddressOf CommonFunctions.NavigateTo
        AddHandler panel.ClickItemListUrl, Sub(urls) urls.ForEach(AddressOf CommonFunctions.NavigateTo)
        AddHandler panel.ClickClose, Sub() Side.Content = Nothing
        AddHandler panel.ClickEdit, Sub()
                                        If grid Is Nothing Then Return
                                        Dim list As Object = grid()
                                        list.initCtrl()
                                        ShowScreen(list)
                                    End Sub
        AddItem(MnuPanels, header, Sub()
                                       Side.Content = panel
                                       panel.Load()
                                   End Sub)
    End Sub

    ''' <summary>
    ''' Shows a screen in the middle; the links of its NavigateClick or HistoryClick open in the browser.
    ''' </summary>
    Private Sub ShowScreen(ByVal screen As UIElement)
        For Each evt In {"NavigateClick", "HistoryClick"}
            Dim clicked = screen.GetType.GetEvent(evt)
            If clicked IsNot Nothing Then clicked.AddEventHandler(screen, [Delegate].CreateDelegate(clicked.EventHandlerType, Me, "Navigate"))
        Next
        Tool.Content = screen
    End Sub

    Public Sub Navigate(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
        CommonFunctions.NavigateTo(url)
    End Sub

    Private Sub Dialog(ByVal screen As Window)
        screen.Owner = Me
        screen.ShowDialog()
    End Sub

    Private Sub AddItem(ByVal parent As MenuItem, ByVal header As String, ByVal action As Action)
        Dim item As New MenuItem With {.Header = header}
        AddHandler item.Click, Sub() action()
        parent.Items.Add(item)
    End Sub
End Class
