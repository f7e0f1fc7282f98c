' Code-behind for a WPF settings panel that moves values between the shared `options` object and
' its check boxes and text boxes. The constructor calls `Load`, which records the starting
' database, locks admin-only fields for non-administrators, fills every control from `options`,
' refreshes and raises `okClick`. The OK button calls `Save`, which writes the controls back and
' flags a database change, then raises `okClick`. Cancel only raises `CancelClick`, so `options`
' keeps its earlier values.
Imports System.Windows.Threading
Imports APControls
Imports ControlLibrary
Imports DataAccessLayer
Imports System.Windows
Imports Settings

Partial Public Class CtrlScreenSettingsDetail
    Public Event CancelClick()
    Public Event okClick()
    ''' <summary>
    ''' Set to True by `Save` when the database differs from the one recorded at `Load`; nothing
    ''' here sets it back to False.
    ''' </summary>
    Public DataBaseChanged As Boolean = False
    ''' <summary>
    ''' Snapshot of `options.Database` taken in `Load`, used by `Save` to detect a change.
    ''' </summary>
    Private startDatabase as string

    ''' <summary>
    ''' Saving before raising the event lets `okClick` handlers read the updated `options`.
    ''' </summary>
    Private Sub BtnOk_Click(sender As Object, e As RoutedEventArgs) Handles BtnOK.Click
        Save()        
        RaiseEvent okClick()
    End Sub
    Public Sub Save()
        options.HidePanels = ChkHidePanels.IsChecked
        options.PreOpen = ChkPreOpen.IsChecked
        options.RssAlwaysOpen = ChkRssAlwaysOpen.IsChecked
        options.WelcomeMessage = TxtWelcomeMessage.Text
        options.Sound = ChkSound.IsChecked
        options.NameDatabase = TxtNameDatabase.Text
        options.GoogleSearch = TxtGoogleSearch.Text
        options.SimpleUserSwitch = ChkSimpleUserSwitch.IsChecked
        options.HistoryKeep = ChkHistoryKeep.IsChecked
        options.HideEmptyGroups = ChkHideEmptyGroups.IsChecked
        options.ImageStart= TxtImageStart.Text
        options.RssShowDate = ChkRssShowDate.IsChecked
        options.FTPAddress = TxtFTPAddress.Text
        options.Logon = TxtLogon.Text
        ' A blank password box leaves the stored password unchanged, so leaving the box empty
        ' never clears it.
        if TxtPswd.Password <> "" Then
            options.Pswd = TxtPswd.Password
        End If
        options.MapDocuments = TxtMapDocuments.Text
        options.SearchTabUrl =TxtSearchTabUrl.Text
        options.HideButtonOtherBrowser = ChkHideButtonOtherBrowser.IsChecked
        options.RssfeedMaxopen = TxtRssfeedMaxopen.Text
        options.RssFeedRefreshSeconds = TxtRssFeedRefreshSeconds.Text
        options.ConnectionDatabase = TxtConnectionDatabase.Text
        options.RssMaxDescription = TxtRssMaxDescription.Text
        options.VisibleSearchPlus = ChkVisibleSearchPlus.IsChecked
        options.VisibleMix = ChkVisibleMix.IsChecked
        ' Compares the current `options.Database` with the snapshot from `Load`.
        If startDatabase <> options.Database Then
            DataBaseChanged = True
        End If
    End Sub
    Public Sub Load()
        startDatabase = options.Database
        ' Disabled fields are still filled and written back by `Save`, so for non-administrators
        ' they keep their loaded values.
        If User.Administrator = False Then
            ChkSimpleUserSwitch.IsEnabled = False
            TxtWelcomeMessage.IsEnabled = False
            TxtGoogleSearch.IsEnabled = False
            TxtImageStart.IsEnabled = False
            ChkHideEmptyGroups.IsEnabled = False
            ChkHistoryKeep.IsEnabled = False
            TxtFTPAddress.IsEnabled = False
            TxtLogon.IsEnabled = False
            TxtPswd.IsEnabled = False
            ChkHideButtonOtherBrowser.IsEnabled = False
            TxtNameDatabase.IsEnabled = False
            TxtConnectionDatabase.IsEnabled = False
            ChkVisibleSearchPlus.IsEnabled = False
            ChkVisibleMix.IsEnabled = False
            TxtSearchTabUrl.IsEnabled = False
        End If
        ChkRssAlwaysOpen.IsChecked = options.RssAlwaysOpen
        ChkHideButtonOtherBrowser.IsChecked = options.HideButtonOtherBrowser
        BtnCancel.Visibility = Windows.Visibility.Visible
        BtnNew.Visibility = Windows.Visibility.Hidden
        ChkHidePanels.IsChecked = options.HidePanels
        TxtWelcomeMessage.Text = options.WelcomeMessage
        ChkPreOpen.IsChecked = options.PreOpen
        TxtNameDatabase.Text = options.NameDatabase
        ChkSimpleUserSwitch.IsChecked = options.SimpleUserSwitch
        ChkSound.IsChecked = options.Sound
        TxtGoogleSearch.Text = options.GoogleSearch
        TxtRssMaxDescription.Text = options.RssMaxDescription
        ChkHistoryKeep.IsChecked = options.HistoryKeep
        ChkRssShowDate.IsChecked = options.RssShowDate
        ChkHideEmptyGroups.IsChecked = options.hideEmptyGroups
        TxtImageStart.Text = options.ImageStart
        TxtFTPAddress.Text = options.FTPAddress
        TxtLogon.Text = options.Logon
        TxtPswd.Password = options.Pswd
        TxtMapDocuments.Text = options.MapDocuments
        TxtSearchTabUrl.Text = options.SearchTabUrl
        TxtRssFeedRefreshSeconds.Text = options.RssFeedRefreshSeconds
        ChkVisibleSearchPlus.IsChecked = options.VisibleSearchPlus
        ChkVisibleMix.IsChecked = options.VisibleMix
        TxtRssfeedMaxopen.Text = options.RssfeedMaxopen
        TxtConnectionDatabase.Text = options.ConnectionDatabase
        ' When `Load` runs from the constructor, no handler can be attached yet, so that `okClick`
        ' reaches no subscriber; later calls to `Load` do raise it to listeners.
        Refresh.AllRefresh()
        RaiseEvent okClick()
    End Sub
    Public Sub New()
        InitializeComponent()
        Load()
    End Sub

    ''' <summary>
    ''' Leaves `options` untouched, but the controls keep any edits until `Load` runs again.
    ''' </summary>
    Private Sub BtnCancel_Click(sender As Object, e As RoutedEventArgs) Handles BtnCancel.Click
        RaiseEvent CancelClick()
    End Sub
End Class
