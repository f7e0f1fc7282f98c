Imports System.Data.OleDb
Imports System.Windows.Forms


''' <summary>
''' Gives static access to user preferences. Each preference is a Shared SettingParameter that says
''' where and how it is stored, plus a Shared backing field and a Shared property. All code in the
''' process shares one copy of every setting and cache.
''' </summary>
Public Class options


    ''' <summary>
    ''' One SettingParameter per property. Declaring a field here is not enough: init must set its
    ''' Name, store and default, and a matching backing field and property must be added.
    ''' </summary>
    Shared DatabaseSetting As New SettingParameter
    ''' <summary>
    ''' Init configures this as a registry Boolean with default "True". It is one of three Boolean
    ''' settings whose default parses, and the HidePanels getter reads it on each call.
    ''' </summary>
    Shared HidePanelsSetting As New SettingParameter
    ''' <summary>
    ''' Table Boolean with default "True". Init copies Con into it, so PreOpen reads through
    ''' whatever connection string was current when init last ran.
    ''' </summary>
    Shared PreOpenSetting As New SettingParameter
    Shared MapiconsSetting As New SettingParameter
    ''' <summary>
    ''' Registry number with default "0". The TimesRun getter turns that text into 0 before widening
    ''' it to Long.
    ''' </summary>
    Shared TimesRunSetting As New SettingParameter
    ''' <summary>
    ''' Table Boolean whose default is "". Unlike PreOpen's "True", that default is not text
    ''' Convert.ToBoolean accepts.
    ''' </summary>
    Shared SimpleUserSwitchSetting As New SettingParameter
    Shared PageNotAllowedSetting As New SettingParameter
    ''' <summary>
    ''' Its Name "LastUser" differs from LastUserNameSetting's "LastUserName". Both are registry
    ''' strings with default "", and init sets them up as two separate settings with separate Read
    ''' flags.
    ''' </summary>
    Shared LastUserSetting As New SettingParameter
    Shared WelcomeMessageSetting As New SettingParameter
    Shared SoundSetting As New SettingParameter
    ''' <summary>
    ''' Table-backed, while DatabaseSetting above is registry-backed. NameDatabase therefore needs
    ''' the Con copied by init, and Database does not.
    ''' </summary>
    Shared NameDatabaseSetting As New SettingParameter
    Shared GoogleSearchSetting As New SettingParameter
    Shared FullScreenSetting As New SettingParameter
    Shared PanelWidthSetting As New SettingParameter
    Shared ViewCloudsSetting As New SettingParameter
    Shared ViewFavoritesSetting As New SettingParameter
    Shared ViewMultipleLinkSetting As New SettingParameter
    Shared ViewRssFeedSetting As New SettingParameter
    Shared ViewMapSetting As New SettingParameter
    Shared ViewMultipleSearchSetting As New SettingParameter
    Shared ViewSearchRobotsSetting As New SettingParameter
    Shared ViewMixSetting As New SettingParameter
    Shared ViewWindowsProgramSetting As New SettingParameter
    Shared LastUserNameSetting As New SettingParameter
    Shared HistoryKeepSetting As New SettingParameter
    Shared HideEmptyGroupsSetting As New SettingParameter
    Shared ImageStartSetting As New SettingParameter
    Shared WebTabsOnlySetting As New SettingParameter
    ''' <summary>
    ''' Table Boolean with default "". AlbatrossWebsite reads it through its copy of Con on every
    ''' get and never caches it.
    ''' </summary>
    Shared AlbatrossWebsiteSetting As New SettingParameter
    Shared CodeSetting As New SettingParameter
    Shared CodeTextSetting As New SettingParameter
    Shared FTPAddressSetting As New SettingParameter
    Shared LogonSetting As New SettingParameter
    Shared PswdSetting As New SettingParameter
    ''' <summary>
    ''' Table string with default "". DatabaseGuid keeps the first non-empty text it loads until
    ''' init clears Read again.
    ''' </summary>
    Shared DatabaseGuidSetting As New SettingParameter
    Shared ViewWebCloudSetting As New SettingParameter
    Shared CheckCloudWebsiteSetting As New SettingParameter
    Shared MapDocumentsSetting As New SettingParameter
    ''' <summary>
    ''' One of three number settings that init makes table-backed, with ViewContactsSetting and
    ''' CloudTypeSetting. The other 22 number settings all use the registry.
    ''' </summary>
    Shared VersionSetting As New SettingParameter
    Shared StartPageSetting As New SettingParameter
    Shared ViewContactsSetting As New SettingParameter
    Shared HideButtonOtherBrowserSetting As New SettingParameter
    Shared HtmlPageSetting As New SettingParameter
    Shared ColorCloudsSetting As New SettingParameter
    Shared CloudTypeSetting As New SettingParameter
    Shared CloudPassWordSetting As New SettingParameter
    Shared CloudUrlSetting As New SettingParameter
    Shared CloudsXMLFileNameSetting As New SettingParameter
    Shared CloudsHTMLFileNameSetting As New SettingParameter
    Shared CloudsMapSetting As New SettingParameter
    ''' <summary>
    ''' Registry number with default "1000". WidthTabMobileSetting next to it defaults to "400", so
    ''' the two widths start out different.
    ''' </summary>
    Shared WidthTabNormalSetting As New SettingParameter
    Shared WidthTabMobileSetting As New SettingParameter
    ''' <summary>
    ''' ScreenWidth, ScreenHeight, ScreenTop and ScreenLeft are registry numbers with default "0",
    ''' and ScreenMax is a registry Boolean with default "". None of these five depends on Con.
    ''' </summary>
    Shared ScreenWidthSetting As New SettingParameter
    Shared ScreenHeightSetting As New SettingParameter
    Shared ScreenMaxSetting As New SettingParameter
    ''' <summary>
    ''' Declared among the screen settings, but init makes it a table Boolean. StartUp therefore
    ''' depends on Con, while its neighbours do not.
    ''' </summary>
    Shared StartUpSetting As New SettingParameter
    Shared ScreenTopSetting As New SettingParameter
    Shared ScreenLeftSetting As New SettingParameter
    Shared SearchTabUrlSetting As New SettingParameter
    ''' <summary>
    ''' Registry string with default "". Init gives it no Con, so ConnectionDatabase does not depend
    ''' on setCon having run, though init must still have set its Name and store.
    ''' </summary>
    Shared ConnectionDatabaseSetting As New SettingParameter
    Shared VisibleSearchPlusSetting As New SettingParameter
    Shared VisibleExtraFunctionsSetting As New SettingParameter
    Shared VisibleMixSetting As New SettingParameter
    Shared PhoneExeSetting As New SettingParameter
    Shared PhoneCommandSetting As New SettingParameter
    ''' <summary>
    ''' Registry Boolean with default "". Encryption reads it from the registry on each get, without
    ''' caching.
    ''' </summary>
    Shared EncryptionSetting As New SettingParameter
    ''' <summary>
    ''' This and the seven settings after it are four numbers and four Booleans, all
    ''' registry-backed. None of the eight depends on Con.
    ''' </summary>
    Shared RssFeedRefreshSecondsSetting As New SettingParameter
    Shared RssfeedMaxopenSetting As New SettingParameter
    Shared OneLineLayoutSetting As New SettingParameter
    Shared RssStopRefreshSetting As New SettingParameter
    Shared RssFeedMultiviewSetting As New SettingParameter
    Shared RssAlwaysOpenSetting As New SettingParameter
    ''' <summary>
    ''' Default "200" is the only Rss number default other than "0", so RssMaxDescription starts at
    ''' 200 while the other Rss numbers start at 0.
    ''' </summary>
    Shared RssMaxDescriptionSetting As New SettingParameter
    Shared RssShowDateSetting As New SettingParameter

    ''' <summary>
    ''' Connection string for table-backed settings. It is Public, so it can be set directly or
    ''' through setCon. Either way, init must run afterwards for the settings to receive it.
    ''' </summary>
    Public Shared Con As String
    ''' <summary>
    ''' Backing fields. The String fields act as caches, while the Boolean and Long fields only hold
    ''' the last value read or written.
    ''' </summary>
    Shared _Database As String
    ''' <summary>
    ''' Starts False. Each Boolean field is assigned on every get and every set and is never tested,
    ''' so it never lets a getter skip the store.
    ''' </summary>
    Shared _HidePanels As Boolean
    Shared _PreOpen As Boolean
    Shared _Mapicons As String
    ''' <summary>
    ''' Starts at 0. After a get it holds a value in Int32 range. The setter can store a wider Long,
    ''' such as 3000000000, and that value stays here because the next get throws in Convert.ToInt32
    ''' before it can overwrite the field.
    ''' </summary>
    Shared _TimesRun As Long
    Shared _SimpleUserSwitch As Boolean
    ''' <summary>
    ''' Starts as Nothing. The getter's = "" test treats Nothing as empty, so the first
    ''' PageNotAllowed get loads from the table whatever Read holds.
    ''' </summary>
    Shared _PageNotAllowed As String
    Shared _LastUser As String
    Shared _WelcomeMessage As String
    Shared _Sound As Boolean
    ''' <summary>
    ''' Cache for NameDatabase. It is separate from _Database, so loading or setting one string
    ''' never changes the other.
    ''' </summary>
    Shared _NameDatabase As String
    Shared _GoogleSearch As String
    Shared _FullScreen As Boolean
    Shared _PanelWidth As Long
    Shared _ViewClouds As Long
    Shared _ViewFavorites As Long
    Shared _ViewMultipleLink As Long
    Shared _ViewRssFeed As Long
    Shared _ViewMap As Long
    Shared _ViewMultipleSearch As Long
    Shared _ViewSearchRobots As Long
    Shared _ViewMix As Long
    Shared _ViewWindowsProgram As Long
    Shared _LastUserName As String
    Shared _HistoryKeep As Boolean
    Shared _HideEmptyGroups As Boolean
    Shared _ImageStart As String
    Shared _WebTabsOnly As Boolean
    Shared _AlbatrossWebsite As Boolean
    ''' <summary>
    ''' _Code and _CodeText are separate caches with separate Read flags. Setting Code leaves a
    ''' cached CodeText unchanged.
    ''' </summary>
    Shared _Code As String
    Shared _CodeText As String
    Shared _FTPAddress As String
    Shared _Logon As String
    Shared _Pswd As String
    Shared _DatabaseGuid As String
    Shared _ViewWebCloud As Long
    Shared _CheckCloudWebsite As Boolean
    Shared _MapDocuments As String
    ''' <summary>
    ''' Long field for a table-backed number. Like every number field, it is filled through
    ''' Convert.ToInt32 on each get.
    ''' </summary>
    Shared _Version As Long
    Shared _StartPage As String
    Shared _ViewContacts As Long
    Shared _HideButtonOtherBrowser As Boolean
    Shared _HtmlPage As String
    Shared _ColorClouds As String
    Shared _CloudType As Long
    Shared _CloudPassWord As String
    Shared _CloudUrl As String
    Shared _CloudsXMLFileName As String
    Shared _CloudsHTMLFileName As String
    Shared _CloudsMap As String
    Shared _WidthTabNormal As Long
    Shared _WidthTabMobile As Long
    Shared _ScreenWidth As Long
    Shared _ScreenHeight As Long
    ''' <summary>
    ''' Mirrors the last ScreenMax value read or written. The getter reads the registry each time,
    ''' so this field is never returned on its own.
    ''' </summary>
    Shared _ScreenMax As Boolean
    Shared _StartUp As Boolean
    Shared _ScreenTop As Long
    Shared _ScreenLeft As Long
    Shared _SearchTabUrl As String
    ''' <summary>
    ''' Cache for ConnectionDatabase. After each init it starts over, because Read goes back to
    ''' False and the next get reads the registry.
    ''' </summary>
    Shared _ConnectionDatabase As String
    Shared _VisibleSearchPlus As Boolean
    Shared _VisibleExtraFunctions As Boolean
    Shared _VisibleMix As Boolean
    Shared _PhoneExe As String
    Shared _PhoneCommand As String
    Shared _Encryption As Boolean
    Shared _RssFeedRefreshSeconds As Long
    Shared _RssfeedMaxopen As Long
    Shared _OneLineLayout As Boolean
    Shared _RssStopRefresh As Boolean
    Shared _RssFeedMultiview As Long
    Shared _RssAlwaysOpen As Boolean
    Shared _RssMaxDescription As Long
    ''' <summary>
    ''' Last backing field. Every setting declared above has exactly one field here, with a matching
    ''' type: 28 String, 21 Boolean and 25 Long.
    ''' </summary>
    Shared _RssShowDate As Boolean

    ''' <summary>
    ''' Only stores the string; nothing here opens or checks a connection. Call this before init,
    ''' because init copies Con into each table-backed setting.
    ''' </summary>
    Shared Function setCon(ByVal Connectionstring As String) As Boolean
        Try
            ' Nothing or "" is stored as given. Settings configured by an earlier init keep the
            ' Con they copied then: setCon("A"), init, setCon("B") leaves every table setting with
            ' "A" until init runs again.
            Con = Connectionstring
            ' True only reports that the assignment ran. It says nothing about whether the
            ' connection string works.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Configures every setting: registry key path, value name, table name, which store holds it,
    ''' value type and default text. It also clears Read so that the first get of a string property
    ''' loads from the store. Run it after Con is set. Table-backed settings receive the Con value
    ''' current at this call, and a later change to Con does not reach them. Running init again
    ''' clears Read on all settings, so every string property reloads on its next get.
    ''' </summary>
    Public Shared Sub init()

        ' All settings share one registry key and one table name; Name tells them apart.
        ' TypeParameter alone decides whether the registry or the table is used.
        DatabaseSetting.Root = "Software\LorsaVex\Clouds"
        ' Each of the 74 Names set in this method is distinct, and each equals the name of the
        ' property that reads that setting.
        DatabaseSetting.Name = "Database"
        ' Registry-backed settings also receive this table name. Init assigns Root and Table to
        ' all 74 settings, whatever store they use.
        DatabaseSetting.Table = "ScreenSettings"
        ' Registry-backed settings are given no Con.
        DatabaseSetting.TypeParameter = SettingsType.Registry
        ' String settings such as this one never have TypeValue set in init. Only the 21 Boolean
        ' and 25 number settings assign it, to TBoolean or TNumber.
        DatabaseSetting.DefaultValue = ""
        ' Only the 28 string getters test Read. The Boolean and number getters ignore it, so for
        ' those settings this reset has no effect within this class.
        DatabaseSetting.Read = False
        HidePanelsSetting.Root = "Software\LorsaVex\Clouds"
        HidePanelsSetting.Name = "HidePanels"
        HidePanelsSetting.Table = "ScreenSettings"
        HidePanelsSetting.TypeParameter = SettingsType.Registry
        HidePanelsSetting.TypeValue = ETypeValue.TBoolean
        ' Defaults are stored as text. The Boolean getters run Convert.ToBoolean on what the
        ' setting returns, so a Boolean default only parses if it is "True" or "False".
        HidePanelsSetting.DefaultValue = "True"
        HidePanelsSetting.Read = False
        PreOpenSetting.Root = "Software\LorsaVex\Clouds"
        PreOpenSetting.Name = "PreOpen"
        PreOpenSetting.Table = "ScreenSettings"
        ' Choosing Table here means PreOpen reads and writes through Con. The Con line below must
        ' run after Con has a value, or this setting keeps Nothing or an older string.
        PreOpenSetting.TypeParameter = SettingsType.Table
        ' Table-backed settings take Con here; each one needs this line when a new table setting
        ' is added.
        PreOpenSetting.Con = Con
        PreOpenSetting.TypeValue = ETypeValue.TBoolean
        PreOpenSetting.DefaultValue = "True"
        PreOpenSetting.Read = False
        MapiconsSetting.Root = "Software\LorsaVex\Clouds"
        MapiconsSetting.Name = "Mapicons"
        MapiconsSetting.Table = "ScreenSettings"
        ' Mapicons is a registry string, so the cached-string rules in its getter apply and no Con
        ' is needed.
        MapiconsSetting.TypeParameter = SettingsType.Registry
        MapiconsSetting.DefaultValue = ""
        MapiconsSetting.Read = False
        TimesRunSetting.Root = "Software\LorsaVex\Clouds"
        TimesRunSetting.Name = "TimesRun"
        TimesRunSetting.Table = "ScreenSettings"
        TimesRunSetting.TypeParameter = SettingsType.Registry
        TimesRunSetting.TypeValue = ETypeValue.TNumber
        ' Number defaults are text that the getter parses with Convert.ToInt32.
        TimesRunSetting.DefaultValue = "0"
        TimesRunSetting.Read = False
        SimpleUserSwitchSetting.Root = "Software\LorsaVex\Clouds"
        SimpleUserSwitchSetting.Name = "SimpleUserSwitch"
        SimpleUserSwitchSetting.Table = "ScreenSettings"
        ' SimpleUserSwitch is a table Boolean, so each get goes through the Con copied on the next
        ' line.
        SimpleUserSwitchSetting.TypeParameter = SettingsType.Table
        SimpleUserSwitchSetting.Con = Con
        SimpleUserSwitchSetting.TypeValue = ETypeValue.TBoolean
        ' If this "" default reaches SimpleUserSwitch's getter, Convert.ToBoolean("") throws
        ' FormatException, whereas PreOpen's "True" parses to True. Seventeen of the 21 Boolean
        ' settings use "" as their default.
        SimpleUserSwitchSetting.DefaultValue = ""
        SimpleUserSwitchSetting.Read = False
        PageNotAllowedSetting.Root = "Software\LorsaVex\Clouds"
        PageNotAllowedSetting.Name = "PageNotAllowed"
        PageNotAllowedSetting.Table = "ScreenSettings"
        ' PageNotAllowed is a table string. With default "", its getter reads the table again on
        ' every get until a non-empty value is stored.
        PageNotAllowedSetting.TypeParameter = SettingsType.Table
        PageNotAllowedSetting.Con = Con
        PageNotAllowedSetting.DefaultValue = ""
        PageNotAllowedSetting.Read = False
        LastUserSetting.Root = "Software\LorsaVex\Clouds"
        LastUserSetting.Name = "LastUser"
        LastUserSetting.Table = "ScreenSettings"
        ' LastUser uses the registry and needs no Con, unlike the WelcomeMessage setting that
        ' follows.
        LastUserSetting.TypeParameter = SettingsType.Registry
        LastUserSetting.DefaultValue = ""
        LastUserSetting.Read = False
        WelcomeMessageSetting.Root = "Software\LorsaVex\Clouds"
        WelcomeMessageSetting.Name = "WelcomeMessage"
        WelcomeMessageSetting.Table = "ScreenSettings"
        ' WelcomeMessage is table-backed. An empty message makes each get read through Con again.
        WelcomeMessageSetting.TypeParameter = SettingsType.Table
        WelcomeMessageSetting.Con = Con
        WelcomeMessageSetting.DefaultValue = ""
        WelcomeMessageSetting.Read = False
        SoundSetting.Root = "Software\LorsaVex\Clouds"
        SoundSetting.Name = "Sound"
        SoundSetting.Table = "ScreenSettings"
        SoundSetting.TypeParameter = SettingsType.Table
        SoundSetting.Con = Con
        SoundSetting.TypeValue = ETypeValue.TBoolean
        SoundSetting.DefaultValue = ""
        SoundSetting.Read = False
        NameDatabaseSetting.Root = "Software\LorsaVex\Clouds"
        NameDatabaseSetting.Name = "NameDatabase"
        NameDatabaseSetting.Table = "ScreenSettings"
        ' NameDatabase is a table string, while Database above is a registry string.
        NameDatabaseSetting.TypeParameter = SettingsType.Table
        NameDatabaseSetting.Con = Con
        NameDatabaseSetting.DefaultValue = ""
        NameDatabaseSetting.Read = False
        GoogleSearchSetting.Root = "Software\LorsaVex\Clouds"
        GoogleSearchSetting.Name = "GoogleSearch"
        GoogleSearchSetting.Table = "ScreenSettings"
        GoogleSearchSetting.TypeParameter = SettingsType.Table
        GoogleSearchSetting.Con = Con
        GoogleSearchSetting.DefaultValue = ""
        GoogleSearchSetting.Read = False
        FullScreenSetting.Root = "Software\LorsaVex\Clouds"
        FullScreenSetting.Name = "FullScreen"
        FullScreenSetting.Table = "ScreenSettings"
        ' FullScreen is a table Boolean with default "". ScreenMax, configured further down, is a
        ' registry Boolean.
        FullScreenSetting.TypeParameter = SettingsType.Table
        FullScreenSetting.Con = Con
        FullScreenSetting.TypeValue = ETypeValue.TBoolean
        FullScreenSetting.DefaultValue = ""
        FullScreenSetting.Read = False
        PanelWidthSetting.Root = "Software\LorsaVex\Clouds"
        PanelWidthSetting.Name = "PanelWidth"
        PanelWidthSetting.Table = "ScreenSettings"
        ' PanelWidth is a registry number. Its "0" default gives 0 through Convert.ToInt32.
        PanelWidthSetting.TypeParameter = SettingsType.Registry
        PanelWidthSetting.TypeValue = ETypeValue.TNumber
        PanelWidthSetting.DefaultValue = "0"
        PanelWidthSetting.Read = False
        ' ViewClouds starts a run of nine registry number settings, through ViewWindowsProgram,
        ' all with default "0". ViewWebCloud and ViewContacts are configured further down, and
        ' ViewContacts is table-backed.
        ViewCloudsSetting.Root = "Software\LorsaVex\Clouds"
        ViewCloudsSetting.Name = "ViewClouds"
        ViewCloudsSetting.Table = "ScreenSettings"
        ViewCloudsSetting.TypeParameter = SettingsType.Registry
        ViewCloudsSetting.TypeValue = ETypeValue.TNumber
        ViewCloudsSetting.DefaultValue = "0"
        ViewCloudsSetting.Read = False
        ViewFavoritesSetting.Root = "Software\LorsaVex\Clouds"
        ViewFavoritesSetting.Name = "ViewFavorites"
        ViewFavoritesSetting.Table = "ScreenSettings"
        ViewFavoritesSetting.TypeParameter = SettingsType.Registry
        ViewFavoritesSetting.TypeValue = ETypeValue.TNumber
        ViewFavoritesSetting.DefaultValue = "0"
        ViewFavoritesSetting.Read = False
        ViewMultipleLinkSetting.Root = "Software\LorsaVex\Clouds"
        ViewMultipleLinkSetting.Name = "ViewMultipleLink"
        ViewMultipleLinkSetting.Table = "ScreenSettings"
        ViewMultipleLinkSetting.TypeParameter = SettingsType.Registry
        ViewMultipleLinkSetting.TypeValue = ETypeValue.TNumber
        ViewMultipleLinkSetting.DefaultValue = "0"
        ViewMultipleLinkSetting.Read = False
        ViewRssFeedSetting.Root = "Software\LorsaVex\Clouds"
        ViewRssFeedSetting.Name = "ViewRssFeed"
        ViewRssFeedSetting.Table = "ScreenSettings"
        ViewRssFeedSetting.TypeParameter = SettingsType.Registry
        ViewRssFeedSetting.TypeValue = ETypeValue.TNumber
        ViewRssFeedSetting.DefaultValue = "0"
        ViewRssFeedSetting.Read = False
        ViewMapSetting.Root = "Software\LorsaVex\Clouds"
        ViewMapSetting.Name = "ViewMap"
        ViewMapSetting.Table = "ScreenSettings"
        ViewMapSetting.TypeParameter = SettingsType.Registry
        ViewMapSetting.TypeValue = ETypeValue.TNumber
        ViewMapSetting.DefaultValue = "0"
        ViewMapSetting.Read = False
        ViewMultipleSearchSetting.Root = "Software\LorsaVex\Clouds"
        ViewMultipleSearchSetting.Name = "ViewMultipleSearch"
        ViewMultipleSearchSetting.Table = "ScreenSettings"
        ViewMultipleSearchSetting.TypeParameter = SettingsType.Registry
        ViewMultipleSearchSetting.TypeValue = ETypeValue.TNumber
        ViewMultipleSearchSetting.DefaultValue = "0"
        ViewMultipleSearchSetting.Read = False
        ViewSearchRobotsSetting.Root = "Software\LorsaVex\Clouds"
        ViewSearchRobotsSetting.Name = "ViewSearchRobots"
        ViewSearchRobotsSetting.Table = "ScreenSettings"
        ViewSearchRobotsSetting.TypeParameter = SettingsType.Registry
        ViewSearchRobotsSetting.TypeValue = ETypeValue.TNumber
        ViewSearchRobotsSetting.DefaultValue = "0"
        ViewSearchRobotsSetting.Read = False
        ViewMixSetting.Root = "Software\LorsaVex\Clouds"
        ' Name "ViewMix" is a registry number. VisibleMix further down is a separate table
        ' Boolean, so the two never share a stored value through this class.
        ViewMixSetting.Name = "ViewMix"
        ViewMixSetting.Table = "ScreenSettings"
        ViewMixSetting.TypeParameter = SettingsType.Registry
        ViewMixSetting.TypeValue = ETypeValue.TNumber
        ViewMixSetting.DefaultValue = "0"
        ViewMixSetting.Read = False
        ViewWindowsProgramSetting.Root = "Software\LorsaVex\Clouds"
        ViewWindowsProgramSetting.Name = "ViewWindowsProgram"
        ViewWindowsProgramSetting.Table = "ScreenSettings"
        ViewWindowsProgramSetting.TypeParameter = SettingsType.Registry
        ViewWindowsProgramSetting.TypeValue = ETypeValue.TNumber
        ViewWindowsProgramSetting.DefaultValue = "0"
        ViewWindowsProgramSetting.Read = False
        LastUserNameSetting.Root = "Software\LorsaVex\Clouds"
        LastUserNameSetting.Name = "LastUserName"
        LastUserNameSetting.Table = "ScreenSettings"
        ' LastUserName is a registry string under its own Name, separate from LastUser.
        LastUserNameSetting.TypeParameter = SettingsType.Registry
        LastUserNameSetting.DefaultValue = ""
        LastUserNameSetting.Read = False
        HistoryKeepSetting.Root = "Software\LorsaVex\Clouds"
        HistoryKeepSetting.Name = "HistoryKeep"
        HistoryKeepSetting.Table = "ScreenSettings"
        ' HistoryKeep is a table Boolean whose "True" default parses, unlike most Boolean defaults
        ' here.
        HistoryKeepSetting.TypeParameter = SettingsType.Table
        HistoryKeepSetting.Con = Con
        HistoryKeepSetting.TypeValue = ETypeValue.TBoolean
        HistoryKeepSetting.DefaultValue = "True"
        HistoryKeepSetting.Read = False
        HideEmptyGroupsSetting.Root = "Software\LorsaVex\Clouds"
        HideEmptyGroupsSetting.Name = "HideEmptyGroups"
        HideEmptyGroupsSetting.Table = "ScreenSettings"
        ' HideEmptyGroups is a table Boolean with default "", read through Con on every get.
        HideEmptyGroupsSetting.TypeParameter = SettingsType.Table
        HideEmptyGroupsSetting.Con = Con
        HideEmptyGroupsSetting.TypeValue = ETypeValue.TBoolean
        HideEmptyGroupsSetting.DefaultValue = ""
        HideEmptyGroupsSetting.Read = False
        ImageStartSetting.Root = "Software\LorsaVex\Clouds"
        ImageStartSetting.Name = "ImageStart"
        ImageStartSetting.Table = "ScreenSettings"
        ' ImageStart is a table string, cached once non-empty.
        ImageStartSetting.TypeParameter = SettingsType.Table
        ImageStartSetting.Con = Con
        ImageStartSetting.DefaultValue = ""
        ImageStartSetting.Read = False
        WebTabsOnlySetting.Root = "Software\LorsaVex\Clouds"
        WebTabsOnlySetting.Name = "WebTabsOnly"
        WebTabsOnlySetting.Table = "ScreenSettings"
        WebTabsOnlySetting.TypeParameter = SettingsType.Table
        WebTabsOnlySetting.Con = Con
        WebTabsOnlySetting.TypeValue = ETypeValue.TBoolean
        WebTabsOnlySetting.DefaultValue = ""
        WebTabsOnlySetting.Read = False
        AlbatrossWebsiteSetting.Root = "Software\LorsaVex\Clouds"
        AlbatrossWebsiteSetting.Name = "AlbatrossWebsite"
        AlbatrossWebsiteSetting.Table = "ScreenSettings"
        AlbatrossWebsiteSetting.TypeParameter = SettingsType.Table
        AlbatrossWebsiteSetting.Con = Con
        AlbatrossWebsiteSetting.TypeValue = ETypeValue.TBoolean
        AlbatrossWebsiteSetting.DefaultValue = ""
        AlbatrossWebsiteSetting.Read = False
        CodeSetting.Root = "Software\LorsaVex\Clouds"
        CodeSetting.Name = "Code"
        CodeSetting.Table = "ScreenSettings"
        ' Code is a table string. CodeText below is configured the same way under another Name.
        CodeSetting.TypeParameter = SettingsType.Table
        CodeSetting.Con = Con
        CodeSetting.DefaultValue = ""
        CodeSetting.Read = False
        CodeTextSetting.Root = "Software\LorsaVex\Clouds"
        CodeTextSetting.Name = "CodeText"
        CodeTextSetting.Table = "ScreenSettings"
        CodeTextSetting.TypeParameter = SettingsType.Table
        CodeTextSetting.Con = Con
        CodeTextSetting.DefaultValue = ""
        CodeTextSetting.Read = False
        FTPAddressSetting.Root = "Software\LorsaVex\Clouds"
        FTPAddressSetting.Name = "FTPAddress"
        FTPAddressSetting.Table = "ScreenSettings"
        FTPAddressSetting.TypeParameter = SettingsType.Table
        FTPAddressSetting.Con = Con
        FTPAddressSetting.DefaultValue = ""
        FTPAddressSetting.Read = False
        LogonSetting.Root = "Software\LorsaVex\Clouds"
        LogonSetting.Name = "Logon"
        LogonSetting.Table = "ScreenSettings"
        LogonSetting.TypeParameter = SettingsType.Table
        LogonSetting.Con = Con
        LogonSetting.DefaultValue = ""
        LogonSetting.Read = False
        PswdSetting.Root = "Software\LorsaVex\Clouds"
        PswdSetting.Name = "Pswd"
        PswdSetting.Table = "ScreenSettings"
        ' Pswd is a table string with default "". Its text goes through the same cached-string
        ' getter as every other string.
        PswdSetting.TypeParameter = SettingsType.Table
        PswdSetting.Con = Con
        PswdSetting.DefaultValue = ""
        PswdSetting.Read = False
        DatabaseGuidSetting.Root = "Software\LorsaVex\Clouds"
        DatabaseGuidSetting.Name = "DatabaseGuid"
        DatabaseGuidSetting.Table = "ScreenSettings"
        DatabaseGuidSetting.TypeParameter = SettingsType.Table
        DatabaseGuidSetting.Con = Con
        DatabaseGuidSetting.DefaultValue = ""
        DatabaseGuidSetting.Read = False
        ViewWebCloudSetting.Root = "Software\LorsaVex\Clouds"
        ViewWebCloudSetting.Name = "ViewWebCloud"
        ViewWebCloudSetting.Table = "ScreenSettings"
        ' ViewWebCloud is a registry number with default "0", configured apart from the run of
        ' nine View settings above.
        ViewWebCloudSetting.TypeParameter = SettingsType.Registry
        ViewWebCloudSetting.TypeValue = ETypeValue.TNumber
        ViewWebCloudSetting.DefaultValue = "0"
        ViewWebCloudSetting.Read = False
        CheckCloudWebsiteSetting.Root = "Software\LorsaVex\Clouds"
        CheckCloudWebsiteSetting.Name = "CheckCloudWebsite"
        CheckCloudWebsiteSetting.Table = "ScreenSettings"
        CheckCloudWebsiteSetting.TypeParameter = SettingsType.Table
        CheckCloudWebsiteSetting.Con = Con
        CheckCloudWebsiteSetting.TypeValue = ETypeValue.TBoolean
        ' This is the only Boolean default of "False". HidePanels, PreOpen and HistoryKeep default
        ' to "True".
        CheckCloudWebsiteSetting.DefaultValue = "False"
        CheckCloudWebsiteSetting.Read = False
        MapDocumentsSetting.Root = "Software\LorsaVex\Clouds"
        MapDocumentsSetting.Name = "MapDocuments"
        MapDocumentsSetting.Table = "ScreenSettings"
        ' MapDocuments is a registry string, one of six registry-backed strings. The other 22
        ' strings use the table.
        MapDocumentsSetting.TypeParameter = SettingsType.Registry
        MapDocumentsSetting.DefaultValue = ""
        MapDocumentsSetting.Read = False
        VersionSetting.Root = "Software\LorsaVex\Clouds"
        VersionSetting.Name = "Version"
        VersionSetting.Table = "ScreenSettings"
        ' Version, ViewContacts and CloudType are the only number settings kept in the table
        ' rather than the registry.
        VersionSetting.TypeParameter = SettingsType.Table
        VersionSetting.Con = Con
        ' TNumber marks Version as a number. Its getter parses the text with Convert.ToInt32
        ' whichever store holds it.
        VersionSetting.TypeValue = ETypeValue.TNumber
        VersionSetting.DefaultValue = "0"
        VersionSetting.Read = False
        StartPageSetting.Root = "Software\LorsaVex\Clouds"
        StartPageSetting.Name = "StartPage"
        StartPageSetting.Table = "ScreenSettings"
        StartPageSetting.TypeParameter = SettingsType.Table
        StartPageSetting.Con = Con
        StartPageSetting.DefaultValue = ""
        StartPageSetting.Read = False
        ViewContactsSetting.Root = "Software\LorsaVex\Clouds"
        ViewContactsSetting.Name = "ViewContacts"
        ViewContactsSetting.Table = "ScreenSettings"
        ' ViewContacts is table-backed, unlike the registry View number settings, so it needs the
        ' Con copied on the next line.
        ViewContactsSetting.TypeParameter = SettingsType.Table
        ViewContactsSetting.Con = Con
        ViewContactsSetting.TypeValue = ETypeValue.TNumber
        ViewContactsSetting.DefaultValue = "0"
        ViewContactsSetting.Read = False
        HideButtonOtherBrowserSetting.Root = "Software\LorsaVex\Clouds"
        HideButtonOtherBrowserSetting.Name = "HideButtonOtherBrowser"
        HideButtonOtherBrowserSetting.Table = "ScreenSettings"
        HideButtonOtherBrowserSetting.TypeParameter = SettingsType.Table
        HideButtonOtherBrowserSetting.Con = Con
        HideButtonOtherBrowserSetting.TypeValue = ETypeValue.TBoolean
        HideButtonOtherBrowserSetting.DefaultValue = ""
        HideButtonOtherBrowserSetting.Read = False
        HtmlPageSetting.Root = "Software\LorsaVex\Clouds"
        HtmlPageSetting.Name = "HtmlPage"
        HtmlPageSetting.Table = "ScreenSettings"
        HtmlPageSetting.TypeParameter = SettingsType.Table
        HtmlPageSetting.Con = Con
        HtmlPageSetting.DefaultValue = ""
        HtmlPageSetting.Read = False
        ColorCloudsSetting.Root = "Software\LorsaVex\Clouds"
        ColorCloudsSetting.Name = "ColorClouds"
        ColorCloudsSetting.Table = "ScreenSettings"
        ColorCloudsSetting.TypeParameter = SettingsType.Table
        ColorCloudsSetting.Con = Con
        ColorCloudsSetting.DefaultValue = ""
        ColorCloudsSetting.Read = False
        CloudTypeSetting.Root = "Software\LorsaVex\Clouds"
        CloudTypeSetting.Name = "CloudType"
        CloudTypeSetting.Table = "ScreenSettings"
        ' CloudType is the third table-backed number, after Version and ViewContacts.
        CloudTypeSetting.TypeParameter = SettingsType.Table
        CloudTypeSetting.Con = Con
        CloudTypeSetting.TypeValue = ETypeValue.TNumber
        CloudTypeSetting.DefaultValue = "0"
        CloudTypeSetting.Read = False
        CloudPassWordSetting.Root = "Software\LorsaVex\Clouds"
        CloudPassWordSetting.Name = "CloudPassWord"
        CloudPassWordSetting.Table = "ScreenSettings"
        ' CloudPassWord is a table string cached like the others, separate from Pswd.
        CloudPassWordSetting.TypeParameter = SettingsType.Table
        CloudPassWordSetting.Con = Con
        CloudPassWordSetting.DefaultValue = ""
        CloudPassWordSetting.Read = False
        CloudUrlSetting.Root = "Software\LorsaVex\Clouds"
        CloudUrlSetting.Name = "CloudUrl"
        CloudUrlSetting.Table = "ScreenSettings"
        CloudUrlSetting.TypeParameter = SettingsType.Table
        CloudUrlSetting.Con = Con
        CloudUrlSetting.DefaultValue = ""
        CloudUrlSetting.Read = False
        CloudsXMLFileNameSetting.Root = "Software\LorsaVex\Clouds"
        CloudsXMLFileNameSetting.Name = "CloudsXMLFileName"
        CloudsXMLFileNameSetting.Table = "ScreenSettings"
        ' CloudsXMLFileName, CloudsHTMLFileName and CloudsMap are three table strings with default
        ' "" and separate Names.
        CloudsXMLFileNameSetting.TypeParameter = SettingsType.Table
        CloudsXMLFileNameSetting.Con = Con
        CloudsXMLFileNameSetting.DefaultValue = ""
        CloudsXMLFileNameSetting.Read = False
        CloudsHTMLFileNameSetting.Root = "Software\LorsaVex\Clouds"
        CloudsHTMLFileNameSetting.Name = "CloudsHTMLFileName"
        CloudsHTMLFileNameSetting.Table = "ScreenSettings"
        CloudsHTMLFileNameSetting.TypeParameter = SettingsType.Table
        CloudsHTMLFileNameSetting.Con = Con
        CloudsHTMLFileNameSetting.DefaultValue = ""
        CloudsHTMLFileNameSetting.Read = False
        CloudsMapSetting.Root = "Software\LorsaVex\Clouds"
        CloudsMapSetting.Name = "CloudsMap"
        CloudsMapSetting.Table = "ScreenSettings"
        CloudsMapSetting.TypeParameter = SettingsType.Table
        CloudsMapSetting.Con = Con
        CloudsMapSetting.DefaultValue = ""
        CloudsMapSetting.Read = False
        WidthTabNormalSetting.Root = "Software\LorsaVex\Clouds"
        WidthTabNormalSetting.Name = "WidthTabNormal"
        WidthTabNormalSetting.Table = "ScreenSettings"
        ' WidthTabNormal is a registry number. Its "1000" default gives 1000 when that text
        ' reaches the getter.
        WidthTabNormalSetting.TypeParameter = SettingsType.Registry
        WidthTabNormalSetting.TypeValue = ETypeValue.TNumber
        ' The only number defaults other than "0" are WidthTabNormal "1000", WidthTabMobile "400"
        ' and RssMaxDescription "200".
        WidthTabNormalSetting.DefaultValue = "1000"
        WidthTabNormalSetting.Read = False
        WidthTabMobileSetting.Root = "Software\LorsaVex\Clouds"
        WidthTabMobileSetting.Name = "WidthTabMobile"
        WidthTabMobileSetting.Table = "ScreenSettings"
        WidthTabMobileSetting.TypeParameter = SettingsType.Registry
        WidthTabMobileSetting.TypeValue = ETypeValue.TNumber
        ' "400" parses to 400, so WidthTabMobile starts below WidthTabNormal's 1000.
        WidthTabMobileSetting.DefaultValue = "400"
        WidthTabMobileSetting.Read = False
        ScreenWidthSetting.Root = "Software\LorsaVex\Clouds"
        ScreenWidthSetting.Name = "ScreenWidth"
        ScreenWidthSetting.Table = "ScreenSettings"
        ScreenWidthSetting.TypeParameter = SettingsType.Registry
        ScreenWidthSetting.TypeValue = ETypeValue.TNumber
        ScreenWidthSetting.DefaultValue = "0"
        ScreenWidthSetting.Read = False
        ScreenHeightSetting.Root = "Software\LorsaVex\Clouds"
        ScreenHeightSetting.Name = "ScreenHeight"
        ScreenHeightSetting.Table = "ScreenSettings"
        ScreenHeightSetting.TypeParameter = SettingsType.Registry
        ScreenHeightSetting.TypeValue = ETypeValue.TNumber
        ScreenHeightSetting.DefaultValue = "0"
        ScreenHeightSetting.Read = False
        ScreenMaxSetting.Root = "Software\LorsaVex\Clouds"
        ScreenMaxSetting.Name = "ScreenMax"
        ScreenMaxSetting.Table = "ScreenSettings"
        ' ScreenMax is a registry Boolean with default "". If that default reaches the getter, it
        ' throws rather than returning False.
        ScreenMaxSetting.TypeParameter = SettingsType.Registry
        ScreenMaxSetting.TypeValue = ETypeValue.TBoolean
        ScreenMaxSetting.DefaultValue = ""
        ScreenMaxSetting.Read = False
        StartUpSetting.Root = "Software\LorsaVex\Clouds"
        StartUpSetting.Name = "StartUp"
        StartUpSetting.Table = "ScreenSettings"
        ' StartUp is table-backed, unlike the registry screen settings configured around it.
        StartUpSetting.TypeParameter = SettingsType.Table
        StartUpSetting.Con = Con
        StartUpSetting.TypeValue = ETypeValue.TBoolean
        StartUpSetting.DefaultValue = ""
        StartUpSetting.Read = False
        ScreenTopSetting.Root = "Software\LorsaVex\Clouds"
        ScreenTopSetting.Name = "ScreenTop"
        ScreenTopSetting.Table = "ScreenSettings"
        ScreenTopSetting.TypeParameter = SettingsType.Registry
        ScreenTopSetting.TypeValue = ETypeValue.TNumber
        ScreenTopSetting.DefaultValue = "0"
        ScreenTopSetting.Read = False
        ScreenLeftSetting.Root = "Software\LorsaVex\Clouds"
        ScreenLeftSetting.Name = "ScreenLeft"
        ScreenLeftSetting.Table = "ScreenSettings"
        ScreenLeftSetting.TypeParameter = SettingsType.Registry
        ScreenLeftSetting.TypeValue = ETypeValue.TNumber
        ScreenLeftSetting.DefaultValue = "0"
        ScreenLeftSetting.Read = False
        SearchTabUrlSetting.Root = "Software\LorsaVex\Clouds"
        SearchTabUrlSetting.Name = "SearchTabUrl"
        SearchTabUrlSetting.Table = "ScreenSettings"
        SearchTabUrlSetting.TypeParameter = SettingsType.Table
        SearchTabUrlSetting.Con = Con
        SearchTabUrlSetting.DefaultValue = ""
        SearchTabUrlSetting.Read = False
        ConnectionDatabaseSetting.Root = "Software\LorsaVex\Clouds"
        ConnectionDatabaseSetting.Name = "ConnectionDatabase"
        ConnectionDatabaseSetting.Table = "ScreenSettings"
        ' ConnectionDatabase is registry-backed and receives no Con. It is readable without the
        ' table connection the other settings use.
        ConnectionDatabaseSetting.TypeParameter = SettingsType.Registry
        ConnectionDatabaseSetting.DefaultValue = ""
        ConnectionDatabaseSetting.Read = False
        VisibleSearchPlusSetting.Root = "Software\LorsaVex\Clouds"
        VisibleSearchPlusSetting.Name = "VisibleSearchPlus"
        VisibleSearchPlusSetting.Table = "ScreenSettings"
        ' VisibleSearchPlus, VisibleExtraFunctions and VisibleMix are three table Booleans in a
        ' row, each with default "".
        VisibleSearchPlusSetting.TypeParameter = SettingsType.Table
        VisibleSearchPlusSetting.Con = Con
        VisibleSearchPlusSetting.TypeValue = ETypeValue.TBoolean
        VisibleSearchPlusSetting.DefaultValue = ""
        VisibleSearchPlusSetting.Read = False
        VisibleExtraFunctionsSetting.Root = "Software\LorsaVex\Clouds"
        VisibleExtraFunctionsSetting.Name = "VisibleExtraFunctions"
        VisibleExtraFunctionsSetting.Table = "ScreenSettings"
        VisibleExtraFunctionsSetting.TypeParameter = SettingsType.Table
        VisibleExtraFunctionsSetting.Con = Con
        VisibleExtraFunctionsSetting.TypeValue = ETypeValue.TBoolean
        VisibleExtraFunctionsSetting.DefaultValue = ""
        VisibleExtraFunctionsSetting.Read = False
        VisibleMixSetting.Root = "Software\LorsaVex\Clouds"
        VisibleMixSetting.Name = "VisibleMix"
        VisibleMixSetting.Table = "ScreenSettings"
        VisibleMixSetting.TypeParameter = SettingsType.Table
        VisibleMixSetting.Con = Con
        VisibleMixSetting.TypeValue = ETypeValue.TBoolean
        VisibleMixSetting.DefaultValue = ""
        VisibleMixSetting.Read = False
        PhoneExeSetting.Root = "Software\LorsaVex\Clouds"
        PhoneExeSetting.Name = "PhoneExe"
        PhoneExeSetting.Table = "ScreenSettings"
        PhoneExeSetting.TypeParameter = SettingsType.Table
        PhoneExeSetting.Con = Con
        PhoneExeSetting.DefaultValue = ""
        PhoneExeSetting.Read = False
        PhoneCommandSetting.Root = "Software\LorsaVex\Clouds"
        PhoneCommandSetting.Name = "PhoneCommand"
        PhoneCommandSetting.Table = "ScreenSettings"
        PhoneCommandSetting.TypeParameter = SettingsType.Table
        PhoneCommandSetting.Con = Con
        PhoneCommandSetting.DefaultValue = ""
        PhoneCommandSetting.Read = False
        EncryptionSetting.Root = "Software\LorsaVex\Clouds"
        EncryptionSetting.Name = "Encryption"
        EncryptionSetting.Table = "ScreenSettings"
        ' Encryption is a registry Boolean. It is the last setting before the Rss group, and like
        ' them it gets no Con.
        EncryptionSetting.TypeParameter = SettingsType.Registry
        EncryptionSetting.TypeValue = ETypeValue.TBoolean
        EncryptionSetting.DefaultValue = ""
        EncryptionSetting.Read = False
        RssFeedRefreshSecondsSetting.Root = "Software\LorsaVex\Clouds"
        RssFeedRefreshSecondsSetting.Name = "RssFeedRefreshSeconds"
        RssFeedRefreshSecondsSetting.Table = "ScreenSettings"
        ' From here to the end of init every setting is registry-backed, so no further Con lines
        ' follow.
        RssFeedRefreshSecondsSetting.TypeParameter = SettingsType.Registry
        RssFeedRefreshSecondsSetting.TypeValue = ETypeValue.TNumber
        RssFeedRefreshSecondsSetting.DefaultValue = "0"
        RssFeedRefreshSecondsSetting.Read = False
        RssfeedMaxopenSetting.Root = "Software\LorsaVex\Clouds"
        ' Name keeps the spelling "RssfeedMaxopen", the same as its field and property.
        RssfeedMaxopenSetting.Name = "RssfeedMaxopen"
        RssfeedMaxopenSetting.Table = "ScreenSettings"
        RssfeedMaxopenSetting.TypeParameter = SettingsType.Registry
        RssfeedMaxopenSetting.TypeValue = ETypeValue.TNumber
        RssfeedMaxopenSetting.DefaultValue = "0"
        RssfeedMaxopenSetting.Read = False
        OneLineLayoutSetting.Root = "Software\LorsaVex\Clouds"
        OneLineLayoutSetting.Name = "OneLineLayout"
        OneLineLayoutSetting.Table = "ScreenSettings"
        OneLineLayoutSetting.TypeParameter = SettingsType.Registry
        OneLineLayoutSetting.TypeValue = ETypeValue.TBoolean
        OneLineLayoutSetting.DefaultValue = ""
        OneLineLayoutSetting.Read = False
        RssStopRefreshSetting.Root = "Software\LorsaVex\Clouds"
        RssStopRefreshSetting.Name = "RssStopRefresh"
        RssStopRefreshSetting.Table = "ScreenSettings"
        RssStopRefreshSetting.TypeParameter = SettingsType.Registry
        RssStopRefreshSetting.TypeValue = ETypeValue.TBoolean
        RssStopRefreshSetting.DefaultValue = ""
        RssStopRefreshSetting.Read = False
        RssFeedMultiviewSetting.Root = "Software\LorsaVex\Clouds"
        RssFeedMultiviewSetting.Name = "RssFeedMultiview"
        RssFeedMultiviewSetting.Table = "ScreenSettings"
        RssFeedMultiviewSetting.TypeParameter = SettingsType.Registry
        RssFeedMultiviewSetting.TypeValue = ETypeValue.TNumber
        RssFeedMultiviewSetting.DefaultValue = "0"
        RssFeedMultiviewSetting.Read = False
        RssAlwaysOpenSetting.Root = "Software\LorsaVex\Clouds"
        RssAlwaysOpenSetting.Name = "RssAlwaysOpen"
        RssAlwaysOpenSetting.Table = "ScreenSettings"
        RssAlwaysOpenSetting.TypeParameter = SettingsType.Registry
        RssAlwaysOpenSetting.TypeValue = ETypeValue.TBoolean
        RssAlwaysOpenSetting.DefaultValue = ""
        RssAlwaysOpenSetting.Read = False
        RssMaxDescriptionSetting.Root = "Software\LorsaVex\Clouds"
        RssMaxDescriptionSetting.Name = "RssMaxDescription"
        RssMaxDescriptionSetting.Table = "ScreenSettings"
        RssMaxDescriptionSetting.TypeParameter = SettingsType.Registry
        RssMaxDescriptionSetting.TypeValue = ETypeValue.TNumber
        ' "200" parses to 200 in RssMaxDescription's getter.
        RssMaxDescriptionSetting.DefaultValue = "200"
        RssMaxDescriptionSetting.Read = False
        RssShowDateSetting.Root = "Software\LorsaVex\Clouds"
        RssShowDateSetting.Name = "RssShowDate"
        RssShowDateSetting.Table = "ScreenSettings"
        RssShowDateSetting.TypeParameter = SettingsType.Registry
        RssShowDateSetting.TypeValue = ETypeValue.TBoolean
        RssShowDateSetting.DefaultValue = ""
        ' After this line every one of the 74 settings has Read False, so the next get of each
        ' string property goes to its store.
        RssShowDateSetting.Read = False

    End Sub

    ''' <summary>
    ''' Registry-backed with default "". Its setting gets no Con, so reading it does not depend on
    ''' Con.
    ''' </summary>
    Public Shared Property Database() As String
        Get
            ' String properties cache lazily. In VB, = "" is also true for Nothing, so an empty or
            ' missing value is fetched from the store again on every get. A non-empty value is
            ' served from the field once Read is True. Or evaluates both sides, but neither side
            ' has side effects here.
            If _Database = "" Or DatabaseSetting.Read = False Then
                ' Trace: after init _Database is Nothing and Read is False, so a stored "db1" is
                ' loaded and Read becomes True. The next get finds "db1" and Read True and returns
                ' the field without touching the registry. If the registry held "", every get
                ' repeats the read.
                _Database = DatabaseSetting.Value
                ' Read is set even when the loaded value is empty. The = "" half of the test keeps
                ' forcing reloads in that case.
                DatabaseSetting.Read = True
            End If
            Return _Database
        End Get
        Set(ByVal value As String)
            ' The field is updated before the store write. If writing to the store throws, the
            ' field already holds the new value. The setter does not set Read, so if no get has
            ' run yet, the next get still reloads from the store.
            _Database = value
            ' Convert.ToString on a String returns the same text, so Nothing passed in stays
            ' Nothing in both the field and the setting.
            DatabaseSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed with default "True". It is read from the registry on every get.
    ''' </summary>
    Public Shared Property HidePanels() As Boolean
        Get
            ' Boolean properties do not cache: every get reads the store again, and the field only
            ' keeps the last result. Convert.ToBoolean accepts "True" or "False" in any case, with
            ' surrounding spaces allowed, and turns Nothing into False. Any other text, ""
            ' included, throws FormatException, and this getter does not catch it.
            _HidePanels = Convert.ToBoolean(HidePanelsSetting.Value)
            ' Stored "false" gives False and " TRUE " gives True. "1" or "yes" throws
            ' FormatException, and _HidePanels keeps its previous value because the assignment
            ' never completes.
            Return _HidePanels
        End Get
        Set(ByVal value As Boolean)
            _HidePanels = value
            ' Convert.ToString on a Boolean writes "True" or "False", which the getter parses back
            ' to the same value.
            HidePanelsSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed with default "True". It uses the Con given to init.
    ''' </summary>
    Public Shared Property PreOpen() As Boolean
        Get
            ' PreOpen goes through PreOpenSetting.Value on each get, using the Con copied by init,
            ' with no caching in between.
            _PreOpen = Convert.ToBoolean(PreOpenSetting.Value)
            Return _PreOpen
        End Get
        Set(ByVal value As Boolean)
            _PreOpen = value
            ' Writes "True" or "False", which the getter above parses back to the same Boolean.
            PreOpenSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed string with default "". It is cached after the first non-empty read.
    ''' </summary>
    Public Shared Property Mapicons() As String
        Get
            ' A Mapicons value of "" is never served from the cache. Read becomes True, but the ""
            ' test keeps the condition true, so each get reads the registry again.
            If _Mapicons = "" Or MapiconsSetting.Read = False Then
                _Mapicons = MapiconsSetting.Value
                MapiconsSetting.Read = True
            End If
            Return _Mapicons
        End Get
        Set(ByVal value As String)
            _Mapicons = value
            ' The field changes first, so a Mapicons get right after this returns the new text
            ' from the field once Read is True.
            MapiconsSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed counter with default "0". Values must stay within Int32 range or the getter
    ''' throws.
    ''' </summary>
    Public Shared Property TimesRun() As Long
        Get
            ' Number properties are typed Long but are parsed with Convert.ToInt32. Stored text
            ' must be an integer from -2147483648 to 2147483647. Nothing gives 0, non-numeric text
            ' throws FormatException, and larger values throw OverflowException. For example,
            ' setting 3000000000 stores "3000000000", and the next get then throws.
            _TimesRun = Convert.ToInt32(TimesRunSetting.Value)
            Return _TimesRun
        End Get
        Set(ByVal value As Long)
            ' Trace: TimesRun = TimesRun + 1 reads "41", returns 41, then stores "42" here. A
            ' later get parses "42" back to 42.
            _TimesRun = value
            ' Convert.ToString on a Long writes plain digits, such as 42 to "42". Values inside
            ' the Int32 range therefore round-trip through the getter.
            TimesRunSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed Boolean with default "".
    ''' </summary>
    Public Shared Property SimpleUserSwitch() As Boolean
        Get
            ' Stored "True" gives True. The "" default throws FormatException here instead of
            ' giving False.
            _SimpleUserSwitch = Convert.ToBoolean(SimpleUserSwitchSetting.Value)
            Return _SimpleUserSwitch
        End Get
        Set(ByVal value As Boolean)
            _SimpleUserSwitch = value
            ' Writes "True" or "False" through the table connection copied by init.
            SimpleUserSwitchSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "". It reloads on each get while empty.
    ''' </summary>
    Public Shared Property PageNotAllowed() As String
        Get
            ' While PageNotAllowed is empty, every get reads the table. Once it holds text, the
            ' table is not read again until init runs.
            If _PageNotAllowed = "" Or PageNotAllowedSetting.Read = False Then
                _PageNotAllowed = PageNotAllowedSetting.Value
                PageNotAllowedSetting.Read = True
            End If
            Return _PageNotAllowed
        End Get
        Set(ByVal value As String)
            _PageNotAllowed = value
            PageNotAllowedSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed string with default "". It is cached once non-empty.
    ''' </summary>
    Public Shared Property LastUser() As String
        Get
            ' Once LastUser holds non-empty text, a later change to the stored registry value is
            ' not seen until init clears Read.
            If _LastUser = "" Or LastUserSetting.Read = False Then
                _LastUser = LastUserSetting.Value
                LastUserSetting.Read = True
            End If
            Return _LastUser
        End Get
        Set(ByVal value As String)
            _LastUser = value
            ' Setting "" here makes the next get reload from the registry, because the empty field
            ' fails the cache test.
            LastUserSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "".
    ''' </summary>
    Public Shared Property WelcomeMessage() As String
        Get
            ' An empty WelcomeMessage costs a table read on every get, because "" never satisfies
            ' the cache.
            If _WelcomeMessage = "" Or WelcomeMessageSetting.Read = False Then
                _WelcomeMessage = WelcomeMessageSetting.Value
                WelcomeMessageSetting.Read = True
            End If
            Return _WelcomeMessage
        End Get
        Set(ByVal value As String)
            _WelcomeMessage = value
            WelcomeMessageSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed Boolean with default "".
    ''' </summary>
    Public Shared Property Sound() As Boolean
        Get
            ' Sound has no cache. Each get parses the table text again, and "" or any text other
            ' than "True" or "False" throws FormatException.
            _Sound = Convert.ToBoolean(SoundSetting.Value)
            Return _Sound
        End Get
        Set(ByVal value As Boolean)
            _Sound = value
            SoundSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "".
    ''' </summary>
    Public Shared Property NameDatabase() As String
        Get
            ' NameDatabase caches its first non-empty table value. Setting it updates both the
            ' cache and the table.
            If _NameDatabase = "" Or NameDatabaseSetting.Read = False Then
                _NameDatabase = NameDatabaseSetting.Value
                NameDatabaseSetting.Read = True
            End If
            Return _NameDatabase
        End Get
        Set(ByVal value As String)
            _NameDatabase = value
            NameDatabaseSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "".
    ''' </summary>
    Public Shared Property GoogleSearch() As String
        Get
            ' Same cache rule as the other strings. A stored "x" is read once, then served from
            ' _GoogleSearch.
            If _GoogleSearch = "" Or GoogleSearchSetting.Read = False Then
                _GoogleSearch = GoogleSearchSetting.Value
                GoogleSearchSetting.Read = True
            End If
            Return _GoogleSearch
        End Get
        Set(ByVal value As String)
            _GoogleSearch = value
            GoogleSearchSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed Boolean with default "".
    ''' </summary>
    Public Shared Property FullScreen() As Boolean
        Get
            ' FullScreen parses the table text on each get. Stored "False" gives False.
            _FullScreen = Convert.ToBoolean(FullScreenSetting.Value)
            Return _FullScreen
        End Get
        Set(ByVal value As Boolean)
            _FullScreen = value
            FullScreenSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0". It is parsed with Convert.ToInt32 on every get.
    ''' </summary>
    Public Shared Property PanelWidth() As Long
        Get
            ' If the stored text is " 250", Convert.ToInt32 allows the surrounding spaces and
            ' gives 250. "250px" throws FormatException.
            _PanelWidth = Convert.ToInt32(PanelWidthSetting.Value)
            Return _PanelWidth
        End Get
        Set(ByVal value As Long)
            _PanelWidth = value
            ' A Long such as 250 is written as "250", which the getter reads back as 250.
            PanelWidthSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0".
    ''' </summary>
    Public Shared Property ViewClouds() As Long
        Get
            ' The Int32 result widens to Long when assigned. Stored "7" gives 7L.
            _ViewClouds = Convert.ToInt32(ViewCloudsSetting.Value)
            Return _ViewClouds
        End Get
        Set(ByVal value As Long)
            _ViewClouds = value
            ViewCloudsSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0".
    ''' </summary>
    Public Shared Property ViewFavorites() As Long
        Get
            ' Each get reads the registry again. Stored "-1" gives -1, since a leading sign is
            ' accepted.
            _ViewFavorites = Convert.ToInt32(ViewFavoritesSetting.Value)
            Return _ViewFavorites
        End Get
        Set(ByVal value As Long)
            _ViewFavorites = value
            ViewFavoritesSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0".
    ''' </summary>
    Public Shared Property ViewMultipleLink() As Long
        Get
            _ViewMultipleLink = Convert.ToInt32(ViewMultipleLinkSetting.Value)
            Return _ViewMultipleLink
        End Get
        Set(ByVal value As Long)
            _ViewMultipleLink = value
            ViewMultipleLinkSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0".
    ''' </summary>
    Public Shared Property ViewRssFeed() As Long
        Get
            _ViewRssFeed = Convert.ToInt32(ViewRssFeedSetting.Value)
            Return _ViewRssFeed
        End Get
        Set(ByVal value As Long)
            _ViewRssFeed = value
            ViewRssFeedSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0".
    ''' </summary>
    Public Shared Property ViewMap() As Long
        Get
            _ViewMap = Convert.ToInt32(ViewMapSetting.Value)
            Return _ViewMap
        End Get
        Set(ByVal value As Long)
            _ViewMap = value
            ViewMapSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0".
    ''' </summary>
    Public Shared Property ViewMultipleSearch() As Long
        Get
            _ViewMultipleSearch = Convert.ToInt32(ViewMultipleSearchSetting.Value)
            Return _ViewMultipleSearch
        End Get
        Set(ByVal value As Long)
            _ViewMultipleSearch = value
            ViewMultipleSearchSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0".
    ''' </summary>
    Public Shared Property ViewSearchRobots() As Long
        Get
            _ViewSearchRobots = Convert.ToInt32(ViewSearchRobotsSetting.Value)
            Return _ViewSearchRobots
        End Get
        Set(ByVal value As Long)
            _ViewSearchRobots = value
            ViewSearchRobotsSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0". It is separate from the table-backed Boolean
    ''' VisibleMix.
    ''' </summary>
    Public Shared Property ViewMix() As Long
        Get
            ' ViewMix parses a number. It has no link to the table Boolean VisibleMix.
            _ViewMix = Convert.ToInt32(ViewMixSetting.Value)
            Return _ViewMix
        End Get
        Set(ByVal value As Long)
            _ViewMix = value
            ViewMixSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0".
    ''' </summary>
    Public Shared Property ViewWindowsProgram() As Long
        Get
            _ViewWindowsProgram = Convert.ToInt32(ViewWindowsProgramSetting.Value)
            ' The value returned is the one just parsed, so the field and the return value always
            ' agree after a successful get.
            Return _ViewWindowsProgram
        End Get
        Set(ByVal value As Long)
            _ViewWindowsProgram = value
            ViewWindowsProgramSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed string with default "". It is stored under a different value name from
    ''' LastUser.
    ''' </summary>
    Public Shared Property LastUserName() As String
        Get
            ' LastUserName caches separately from LastUser, with its own Read flag.
            If _LastUserName = "" Or LastUserNameSetting.Read = False Then
                _LastUserName = LastUserNameSetting.Value
                LastUserNameSetting.Read = True
            End If
            Return _LastUserName
        End Get
        Set(ByVal value As String)
            _LastUserName = value
            LastUserNameSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed with default "True".
    ''' </summary>
    Public Shared Property HistoryKeep() As Boolean
        Get
            ' HistoryKeep reads the table on each get. Its "True" default parses to True.
            _HistoryKeep = Convert.ToBoolean(HistoryKeepSetting.Value)
            Return _HistoryKeep
        End Get
        Set(ByVal value As Boolean)
            _HistoryKeep = value
            HistoryKeepSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed Boolean with default "".
    ''' </summary>
    Public Shared Property HideEmptyGroups() As Boolean
        Get
            ' HideEmptyGroups parses each time. Stored "false" gives False, and "" throws
            ' FormatException.
            _HideEmptyGroups = Convert.ToBoolean(HideEmptyGroupsSetting.Value)
            Return _HideEmptyGroups
        End Get
        Set(ByVal value As Boolean)
            _HideEmptyGroups = value
            HideEmptyGroupsSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "".
    ''' </summary>
    Public Shared Property ImageStart() As String
        Get
            ' ImageStart is cached after its first non-empty table read until init resets Read.
            If _ImageStart = "" Or ImageStartSetting.Read = False Then
                _ImageStart = ImageStartSetting.Value
                ImageStartSetting.Read = True
            End If
            Return _ImageStart
        End Get
        Set(ByVal value As String)
            _ImageStart = value
            ImageStartSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed Boolean with default "".
    ''' </summary>
    Public Shared Property WebTabsOnly() As Boolean
        Get
            ' WebTabsOnly re-reads the table on each get, so a value changed in the table is seen
            ' at once.
            _WebTabsOnly = Convert.ToBoolean(WebTabsOnlySetting.Value)
            Return _WebTabsOnly
        End Get
        Set(ByVal value As Boolean)
            _WebTabsOnly = value
            WebTabsOnlySetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed Boolean with default "".
    ''' </summary>
    Public Shared Property AlbatrossWebsite() As Boolean
        Get
            ' Same Boolean path: table text through Convert.ToBoolean, with the result mirrored in
            ' _AlbatrossWebsite.
            _AlbatrossWebsite = Convert.ToBoolean(AlbatrossWebsiteSetting.Value)
            Return _AlbatrossWebsite
        End Get
        Set(ByVal value As Boolean)
            _AlbatrossWebsite = value
            AlbatrossWebsiteSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "". It is stored separately from CodeText.
    ''' </summary>
    Public Shared Property Code() As String
        Get
            ' Code and CodeText are cached independently. Reading one never loads the other.
            If _Code = "" Or CodeSetting.Read = False Then
                _Code = CodeSetting.Value
                CodeSetting.Read = True
            End If
            Return _Code
        End Get
        Set(ByVal value As String)
            _Code = value
            CodeSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "".
    ''' </summary>
    Public Shared Property CodeText() As String
        Get
            ' The CodeText cache follows the same empty-or-unread test as Code.
            If _CodeText = "" Or CodeTextSetting.Read = False Then
                _CodeText = CodeTextSetting.Value
                CodeTextSetting.Read = True
            End If
            Return _CodeText
        End Get
        Set(ByVal value As String)
            _CodeText = value
            CodeTextSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "".
    ''' </summary>
    Public Shared Property FTPAddress() As String
        Get
            ' FTPAddress reloads from the table while empty, then serves the cached text.
            If _FTPAddress = "" Or FTPAddressSetting.Read = False Then
                _FTPAddress = FTPAddressSetting.Value
                FTPAddressSetting.Read = True
            End If
            Return _FTPAddress
        End Get
        Set(ByVal value As String)
            _FTPAddress = value
            FTPAddressSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "".
    ''' </summary>
    Public Shared Property Logon() As String
        Get
            ' Logon caches its first non-empty table value for the rest of the process or until
            ' init.
            If _Logon = "" Or LogonSetting.Read = False Then
                _Logon = LogonSetting.Value
                LogonSetting.Read = True
            End If
            Return _Logon
        End Get
        Set(ByVal value As String)
            _Logon = value
            LogonSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "". The property stores and returns the text exactly as it
    ''' is passed.
    ''' </summary>
    Public Shared Property Pswd() As String
        Get
            ' Pswd follows the same cache test. After a non-empty text is loaded, the table is not
            ' read again until init.
            If _Pswd = "" Or PswdSetting.Read = False Then
                _Pswd = PswdSetting.Value
                PswdSetting.Read = True
            End If
            Return _Pswd
        End Get
        Set(ByVal value As String)
            _Pswd = value
            PswdSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "".
    ''' </summary>
    Public Shared Property DatabaseGuid() As String
        Get
            ' DatabaseGuid is cached once non-empty, so repeated gets return the same text without
            ' table reads.
            If _DatabaseGuid = "" Or DatabaseGuidSetting.Read = False Then
                _DatabaseGuid = DatabaseGuidSetting.Value
                DatabaseGuidSetting.Read = True
            End If
            Return _DatabaseGuid
        End Get
        Set(ByVal value As String)
            _DatabaseGuid = value
            DatabaseGuidSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0".
    ''' </summary>
    Public Shared Property ViewWebCloud() As Long
        Get
            ' ViewWebCloud parses registry text each time. Stored "3" gives 3.
            _ViewWebCloud = Convert.ToInt32(ViewWebCloudSetting.Value)
            Return _ViewWebCloud
        End Get
        Set(ByVal value As Long)
            _ViewWebCloud = value
            ViewWebCloudSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed with default "False".
    ''' </summary>
    Public Shared Property CheckCloudWebsite() As Boolean
        Get
            ' CheckCloudWebsite's "False" default parses to False. Stored "True" gives True.
            _CheckCloudWebsite = Convert.ToBoolean(CheckCloudWebsiteSetting.Value)
            Return _CheckCloudWebsite
        End Get
        Set(ByVal value As Boolean)
            _CheckCloudWebsite = value
            CheckCloudWebsiteSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed string with default "".
    ''' </summary>
    Public Shared Property MapDocuments() As String
        Get
            ' MapDocuments is a registry string, cached once non-empty, and needs no Con.
            If _MapDocuments = "" Or MapDocumentsSetting.Read = False Then
                _MapDocuments = MapDocumentsSetting.Value
                MapDocumentsSetting.Read = True
            End If
            Return _MapDocuments
        End Get
        Set(ByVal value As String)
            _MapDocuments = value
            MapDocumentsSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed number with default "0". Unlike most numbers, it depends on Con.
    ''' </summary>
    Public Shared Property Version() As Long
        Get
            ' A table value of "2" gives 2. The read uses the Con copied into VersionSetting when
            ' init ran.
            _Version = Convert.ToInt32(VersionSetting.Value)
            Return _Version
        End Get
        Set(ByVal value As Long)
            _Version = value
            ' Stored as plain digits, so a Version of 5 becomes "5" in the table.
            VersionSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "".
    ''' </summary>
    Public Shared Property StartPage() As String
        Get
            ' StartPage reloads from the table while empty and is cached afterwards.
            If _StartPage = "" Or StartPageSetting.Read = False Then
                _StartPage = StartPageSetting.Value
                StartPageSetting.Read = True
            End If
            Return _StartPage
        End Get
        Set(ByVal value As String)
            _StartPage = value
            StartPageSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed number with default "0".
    ''' </summary>
    Public Shared Property ViewContacts() As Long
        Get
            ' ViewContacts is the only View number read through the table. Stored "1" gives 1.
            _ViewContacts = Convert.ToInt32(ViewContactsSetting.Value)
            Return _ViewContacts
        End Get
        Set(ByVal value As Long)
            _ViewContacts = value
            ViewContactsSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed Boolean with default "".
    ''' </summary>
    Public Shared Property HideButtonOtherBrowser() As Boolean
        Get
            ' HideButtonOtherBrowser parses the table text on each get. "" throws FormatException.
            _HideButtonOtherBrowser = Convert.ToBoolean(HideButtonOtherBrowserSetting.Value)
            Return _HideButtonOtherBrowser
        End Get
        Set(ByVal value As Boolean)
            _HideButtonOtherBrowser = value
            HideButtonOtherBrowserSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "".
    ''' </summary>
    Public Shared Property HtmlPage() As String
        Get
            ' HtmlPage is cached after the first non-empty table read.
            If _HtmlPage = "" Or HtmlPageSetting.Read = False Then
                _HtmlPage = HtmlPageSetting.Value
                HtmlPageSetting.Read = True
            End If
            Return _HtmlPage
        End Get
        Set(ByVal value As String)
            _HtmlPage = value
            HtmlPageSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "". It is kept as text and not parsed here.
    ''' </summary>
    Public Shared Property ColorClouds() As String
        Get
            ' ColorClouds is cached as raw text. Any parsing happens outside this class.
            If _ColorClouds = "" Or ColorCloudsSetting.Read = False Then
                _ColorClouds = ColorCloudsSetting.Value
                ColorCloudsSetting.Read = True
            End If
            Return _ColorClouds
        End Get
        Set(ByVal value As String)
            _ColorClouds = value
            ColorCloudsSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed number with default "0". Only values within Int32 range can be read back.
    ''' </summary>
    Public Shared Property CloudType() As Long
        Get
            ' CloudType is parsed from table text on each get. Stored "2" gives 2.
            _CloudType = Convert.ToInt32(CloudTypeSetting.Value)
            Return _CloudType
        End Get
        Set(ByVal value As Long)
            _CloudType = value
            CloudTypeSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "". The property stores and returns the text exactly as it
    ''' is passed.
    ''' </summary>
    Public Shared Property CloudPassWord() As String
        Get
            ' CloudPassWord is cached once non-empty, like every string property here.
            If _CloudPassWord = "" Or CloudPassWordSetting.Read = False Then
                _CloudPassWord = CloudPassWordSetting.Value
                CloudPassWordSetting.Read = True
            End If
            Return _CloudPassWord
        End Get
        Set(ByVal value As String)
            _CloudPassWord = value
            CloudPassWordSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "".
    ''' </summary>
    Public Shared Property CloudUrl() As String
        Get
            ' CloudUrl reloads from the table while empty, then serves the cached text.
            If _CloudUrl = "" Or CloudUrlSetting.Read = False Then
                _CloudUrl = CloudUrlSetting.Value
                CloudUrlSetting.Read = True
            End If
            Return _CloudUrl
        End Get
        Set(ByVal value As String)
            _CloudUrl = value
            CloudUrlSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "".
    ''' </summary>
    Public Shared Property CloudsXMLFileName() As String
        Get
            ' CloudsXMLFileName uses its own Read flag, independent of CloudsHTMLFileName.
            If _CloudsXMLFileName = "" Or CloudsXMLFileNameSetting.Read = False Then
                _CloudsXMLFileName = CloudsXMLFileNameSetting.Value
                CloudsXMLFileNameSetting.Read = True
            End If
            Return _CloudsXMLFileName
        End Get
        Set(ByVal value As String)
            _CloudsXMLFileName = value
            CloudsXMLFileNameSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "".
    ''' </summary>
    Public Shared Property CloudsHTMLFileName() As String
        Get
            ' CloudsHTMLFileName follows the same cache test as CloudsXMLFileName.
            If _CloudsHTMLFileName = "" Or CloudsHTMLFileNameSetting.Read = False Then
                _CloudsHTMLFileName = CloudsHTMLFileNameSetting.Value
                CloudsHTMLFileNameSetting.Read = True
            End If
            Return _CloudsHTMLFileName
        End Get
        Set(ByVal value As String)
            _CloudsHTMLFileName = value
            CloudsHTMLFileNameSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "".
    ''' </summary>
    Public Shared Property CloudsMap() As String
        Get
            ' CloudsMap is cached once non-empty. Setting "" forces the next get back to the
            ' table.
            If _CloudsMap = "" Or CloudsMapSetting.Read = False Then
                _CloudsMap = CloudsMapSetting.Value
                CloudsMapSetting.Read = True
            End If
            Return _CloudsMap
        End Get
        Set(ByVal value As String)
            _CloudsMap = value
            CloudsMapSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "1000".
    ''' </summary>
    Public Shared Property WidthTabNormal() As Long
        Get
            ' The "1000" default gives 1000. Stored "1200" gives 1200.
            _WidthTabNormal = Convert.ToInt32(WidthTabNormalSetting.Value)
            Return _WidthTabNormal
        End Get
        Set(ByVal value As Long)
            _WidthTabNormal = value
            WidthTabNormalSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "400".
    ''' </summary>
    Public Shared Property WidthTabMobile() As Long
        Get
            ' Stored "400" gives 400, the same value as this setting's default.
            _WidthTabMobile = Convert.ToInt32(WidthTabMobileSetting.Value)
            Return _WidthTabMobile
        End Get
        Set(ByVal value As Long)
            _WidthTabMobile = value
            WidthTabMobileSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0". Values are read from the registry on every get.
    ''' </summary>
    Public Shared Property ScreenWidth() As Long
        Get
            ' Each get reads the registry again. A width of 1920 stored as "1920" comes back as
            ' 1920.
            _ScreenWidth = Convert.ToInt32(ScreenWidthSetting.Value)
            Return _ScreenWidth
        End Get
        Set(ByVal value As Long)
            _ScreenWidth = value
            ScreenWidthSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0".
    ''' </summary>
    Public Shared Property ScreenHeight() As Long
        Get
            ' ScreenHeight follows the same path: registry text through Convert.ToInt32, widened
            ' to Long.
            _ScreenHeight = Convert.ToInt32(ScreenHeightSetting.Value)
            Return _ScreenHeight
        End Get
        Set(ByVal value As Long)
            _ScreenHeight = value
            ScreenHeightSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed Boolean with default "".
    ''' </summary>
    Public Shared Property ScreenMax() As Boolean
        Get
            ' ScreenMax parses registry text. "True" gives True and "" throws FormatException.
            _ScreenMax = Convert.ToBoolean(ScreenMaxSetting.Value)
            Return _ScreenMax
        End Get
        Set(ByVal value As Boolean)
            _ScreenMax = value
            ScreenMaxSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed Boolean with default "".
    ''' </summary>
    Public Shared Property StartUp() As Boolean
        Get
            ' StartUp reads the table each time through the Con copied by init.
            _StartUp = Convert.ToBoolean(StartUpSetting.Value)
            Return _StartUp
        End Get
        Set(ByVal value As Boolean)
            _StartUp = value
            StartUpSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0". Negative text parses, so "-8" gives -8.
    ''' </summary>
    Public Shared Property ScreenTop() As Long
        Get
            ' Stored "-8" gives -8. Text outside Int32 range throws OverflowException.
            _ScreenTop = Convert.ToInt32(ScreenTopSetting.Value)
            Return _ScreenTop
        End Get
        Set(ByVal value As Long)
            _ScreenTop = value
            ScreenTopSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0". It accepts negative values the same way as
    ''' ScreenTop.
    ''' </summary>
    Public Shared Property ScreenLeft() As Long
        Get
            ' ScreenLeft uses the same parse as ScreenTop. A window placed at -1920 reads back as
            ' -1920.
            _ScreenLeft = Convert.ToInt32(ScreenLeftSetting.Value)
            Return _ScreenLeft
        End Get
        Set(ByVal value As Long)
            _ScreenLeft = value
            ScreenLeftSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "".
    ''' </summary>
    Public Shared Property SearchTabUrl() As String
        Get
            ' SearchTabUrl is cached after its first non-empty table read.
            If _SearchTabUrl = "" Or SearchTabUrlSetting.Read = False Then
                _SearchTabUrl = SearchTabUrlSetting.Value
                SearchTabUrlSetting.Read = True
            End If
            Return _SearchTabUrl
        End Get
        Set(ByVal value As String)
            _SearchTabUrl = value
            SearchTabUrlSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed string with default "". Its setting gets no Con, so reading it does not
    ''' depend on Con.
    ''' </summary>
    Public Shared Property ConnectionDatabase() As String
        Get
            ' ConnectionDatabase reads the registry, cached once non-empty, and uses no Con.
            If _ConnectionDatabase = "" Or ConnectionDatabaseSetting.Read = False Then
                _ConnectionDatabase = ConnectionDatabaseSetting.Value
                ConnectionDatabaseSetting.Read = True
            End If
            Return _ConnectionDatabase
        End Get
        Set(ByVal value As String)
            _ConnectionDatabase = value
            ConnectionDatabaseSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed Boolean with default "".
    ''' </summary>
    Public Shared Property VisibleSearchPlus() As Boolean
        Get
            ' VisibleSearchPlus parses the table text each time. Stored "False" gives False.
            _VisibleSearchPlus = Convert.ToBoolean(VisibleSearchPlusSetting.Value)
            Return _VisibleSearchPlus
        End Get
        Set(ByVal value As Boolean)
            _VisibleSearchPlus = value
            VisibleSearchPlusSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed Boolean with default "".
    ''' </summary>
    Public Shared Property VisibleExtraFunctions() As Boolean
        Get
            ' VisibleExtraFunctions parses the table text each time. "" throws FormatException.
            _VisibleExtraFunctions = Convert.ToBoolean(VisibleExtraFunctionsSetting.Value)
            Return _VisibleExtraFunctions
        End Get
        Set(ByVal value As Boolean)
            _VisibleExtraFunctions = value
            VisibleExtraFunctionsSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed Boolean with default "". It is separate from the registry-backed number
    ''' ViewMix.
    ''' </summary>
    Public Shared Property VisibleMix() As Boolean
        Get
            ' VisibleMix parses a Boolean from the table, separate from the registry number
            ' ViewMix.
            _VisibleMix = Convert.ToBoolean(VisibleMixSetting.Value)
            Return _VisibleMix
        End Get
        Set(ByVal value As Boolean)
            _VisibleMix = value
            VisibleMixSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "".
    ''' </summary>
    Public Shared Property PhoneExe() As String
        Get
            ' PhoneExe is cached once non-empty, separately from PhoneCommand.
            If _PhoneExe = "" Or PhoneExeSetting.Read = False Then
                _PhoneExe = PhoneExeSetting.Value
                PhoneExeSetting.Read = True
            End If
            Return _PhoneExe
        End Get
        Set(ByVal value As String)
            _PhoneExe = value
            PhoneExeSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Table-backed string with default "".
    ''' </summary>
    Public Shared Property PhoneCommand() As String
        Get
            ' PhoneCommand follows the same cache test with its own Read flag.
            If _PhoneCommand = "" Or PhoneCommandSetting.Read = False Then
                _PhoneCommand = PhoneCommandSetting.Value
                PhoneCommandSetting.Read = True
            End If
            Return _PhoneCommand
        End Get
        Set(ByVal value As String)
            _PhoneCommand = value
            PhoneCommandSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed Boolean with default "". Its setting gets no Con, so reading it does not
    ''' depend on Con.
    ''' </summary>
    Public Shared Property Encryption() As Boolean
        Get
            ' Encryption reads the registry each time. Stored "True" gives True.
            _Encryption = Convert.ToBoolean(EncryptionSetting.Value)
            Return _Encryption
        End Get
        Set(ByVal value As Boolean)
            _Encryption = value
            EncryptionSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0". The value is text parsed as a whole number, so "30"
    ''' gives 30 and "1.5" throws FormatException.
    ''' </summary>
    Public Shared Property RssFeedRefreshSeconds() As Long
        Get
            ' Stored "30" gives 30 and "-5" gives -5. Only the text form decides the result.
            _RssFeedRefreshSeconds = Convert.ToInt32(RssFeedRefreshSecondsSetting.Value)
            Return _RssFeedRefreshSeconds
        End Get
        Set(ByVal value As Long)
            _RssFeedRefreshSeconds = value
            RssFeedRefreshSecondsSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0".
    ''' </summary>
    Public Shared Property RssfeedMaxopen() As Long
        Get
            ' RssfeedMaxopen is parsed from registry text on each get. Stored "10" gives 10.
            _RssfeedMaxopen = Convert.ToInt32(RssfeedMaxopenSetting.Value)
            Return _RssfeedMaxopen
        End Get
        Set(ByVal value As Long)
            _RssfeedMaxopen = value
            RssfeedMaxopenSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed Boolean with default "".
    ''' </summary>
    Public Shared Property OneLineLayout() As Boolean
        Get
            ' OneLineLayout parses registry text on each get. "" throws FormatException.
            _OneLineLayout = Convert.ToBoolean(OneLineLayoutSetting.Value)
            Return _OneLineLayout
        End Get
        Set(ByVal value As Boolean)
            _OneLineLayout = value
            OneLineLayoutSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed Boolean with default "".
    ''' </summary>
    Public Shared Property RssStopRefresh() As Boolean
        Get
            ' RssStopRefresh parses registry text on each get. Stored "false" gives False.
            _RssStopRefresh = Convert.ToBoolean(RssStopRefreshSetting.Value)
            Return _RssStopRefresh
        End Get
        Set(ByVal value As Boolean)
            _RssStopRefresh = value
            RssStopRefreshSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "0".
    ''' </summary>
    Public Shared Property RssFeedMultiview() As Long
        Get
            ' RssFeedMultiview is parsed from registry text on each get. Stored "2" gives 2.
            _RssFeedMultiview = Convert.ToInt32(RssFeedMultiviewSetting.Value)
            Return _RssFeedMultiview
        End Get
        Set(ByVal value As Long)
            _RssFeedMultiview = value
            RssFeedMultiviewSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed Boolean with default "".
    ''' </summary>
    Public Shared Property RssAlwaysOpen() As Boolean
        Get
            ' RssAlwaysOpen parses registry text on each get. Stored "True" gives True.
            _RssAlwaysOpen = Convert.ToBoolean(RssAlwaysOpenSetting.Value)
            Return _RssAlwaysOpen
        End Get
        Set(ByVal value As Boolean)
            _RssAlwaysOpen = value
            RssAlwaysOpenSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed number with default "200".
    ''' </summary>
    Public Shared Property RssMaxDescription() As Long
        Get
            ' The "200" default gives 200. Stored "500" gives 500.
            _RssMaxDescription = Convert.ToInt32(RssMaxDescriptionSetting.Value)
            Return _RssMaxDescription
        End Get
        Set(ByVal value As Long)
            _RssMaxDescription = value
            RssMaxDescriptionSetting.Value = Convert.ToString(value)
        End Set
    End Property

    ''' <summary>
    ''' Registry-backed Boolean with default "".
    ''' </summary>
    Public Shared Property RssShowDate() As Boolean
        Get
            ' RssShowDate parses registry text on each get. "" throws FormatException.
            _RssShowDate = Convert.ToBoolean(RssShowDateSetting.Value)
            Return _RssShowDate
        End Get
        Set(ByVal value As Boolean)
            _RssShowDate = value
            ' Writes "True" or "False", the text the getter above parses back to the same value.
            RssShowDateSetting.Value = Convert.ToString(value)
        End Set
    End Property

    Public Sub RefreshAll()
    End Sub


End Class
