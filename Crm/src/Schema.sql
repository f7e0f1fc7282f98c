-- The database of the program (Crm's data classes, and App's ScreenSettings), for SQLite: the OleDb
-- stand-in in stubs/OleDb hands the program's SQL on to SQLite. Run this file once against a new, empty
-- file to make the database the program opens, e.g.  sqlite3 Clouds.Alb < Crm/src/Schema.sql
-- Types as the stand-in reads them back: GUID -> System.Guid (kept as lower-case text), BIT -> Boolean
-- (0/1), INT -> Integer, DATETIME -> Date, DOUBLE -> Double. Text is COLLATE NOCASE: Jet compares text
-- without regard to case. The INTEGER PRIMARY KEY AUTOINCREMENT columns are the autonumbers that the
-- classes leave out of their Insert and read back with Max(). Contacts.Hidden and MultipleLink.Hidden are
-- only read (GrGroupName/GetGroupName with NoHidden), so they keep their default.
CREATE TABLE Account (
    AccountId GUID PRIMARY KEY,
    AccountName TEXT COLLATE NOCASE,
    Description TEXT COLLATE NOCASE,
    Logon TEXT COLLATE NOCASE,
    PassWord TEXT COLLATE NOCASE,
    Url TEXT COLLATE NOCASE,
    Hint TEXT COLLATE NOCASE
);
CREATE TABLE Browsers (
    BrowserID GUID PRIMARY KEY,
    BrowserName TEXT COLLATE NOCASE,
    RegistryKey TEXT COLLATE NOCASE,
    Executable TEXT COLLATE NOCASE,
    Download TEXT COLLATE NOCASE
);
CREATE TABLE Clouds (
    CloudID GUID PRIMARY KEY,
    Name TEXT COLLATE NOCASE,
    Url TEXT COLLATE NOCASE,
    Description TEXT COLLATE NOCASE,
    GroupID GUID,
    Logon TEXT COLLATE NOCASE,
    PassWord TEXT COLLATE NOCASE,
    Hint TEXT COLLATE NOCASE,
    LogonHTMLFiekd TEXT COLLATE NOCASE,
    PasswordHTMLFiekd TEXT COLLATE NOCASE,
    PopupBlocker BIT DEFAULT 0,
    PopupInNewTab BIT DEFAULT 0,
    NeverClose BIT DEFAULT 0,
    ConfirmationBeforeClose BIT DEFAULT 0,
    NavigationHide BIT DEFAULT 0,
    PrivateItem BIT DEFAULT 0,
    UserID GUID,
    Sequence INT,
    ShowLogonScreen BIT DEFAULT 0,
    SecuredConnection BIT DEFAULT 0,
    DefaultBrowser BIT DEFAULT 0,
    WidthTab INT,
    ImageBlock TEXT COLLATE NOCASE,
    Hidden BIT DEFAULT 0,
    NewWindowSametab BIT DEFAULT 0
);
CREATE TABLE Connections (
    ConnectionID GUID PRIMARY KEY,
    Name TEXT COLLATE NOCASE,
    ConnectionString TEXT COLLATE NOCASE,
    AccesDatabase TEXT COLLATE NOCASE,
    DefaultValue BIT DEFAULT 0,
    Encryption TEXT COLLATE NOCASE
);
CREATE TABLE ContactDetail (
    ContactDetailID GUID PRIMARY KEY,
    Name TEXT COLLATE NOCASE,
    DetailUrl TEXT COLLATE NOCASE,
    DetailType INT,
    Description TEXT COLLATE NOCASE,
    ContactID GUID,
    Sequence INT,
    GroupName TEXT COLLATE NOCASE,
    ImageUrl TEXT COLLATE NOCASE,
    ExcludeCloudWebsite BIT DEFAULT 0,
    CloudNewWindow BIT DEFAULT 0
);
CREATE TABLE ContactLinkType (
    ContactLinkTypeID INTEGER PRIMARY KEY AUTOINCREMENT,
    LinkType TEXT COLLATE NOCASE,
    DefaultValue BIT DEFAULT 0
);
CREATE TABLE Contacts (
    ContactID GUID PRIMARY KEY,
    Name TEXT COLLATE NOCASE,
    Description TEXT COLLATE NOCASE,
    CloudWebSite TEXT COLLATE NOCASE,
    ViewWebCloud INT,
    Startpage TEXT COLLATE NOCASE,
    GroupId GUID,
    GuidSender GUID,
    GuidReceiver GUID,
    Sequence INT,
    ExcludeCloudWebsite BIT DEFAULT 0,
    ImageBlock TEXT COLLATE NOCASE,
    Hidden BIT DEFAULT 0
);
CREATE TABLE ContactView (
    Number INT PRIMARY KEY,
    TitleView TEXT COLLATE NOCASE,
    DefaultValue BIT DEFAULT 0
);
CREATE TABLE Favorites (
    FavoriteID GUID PRIMARY KEY,
    Name TEXT COLLATE NOCASE,
    Url TEXT COLLATE NOCASE,
    Description TEXT COLLATE NOCASE,
    GroupID GUID,
    Logon TEXT COLLATE NOCASE,
    PassWord TEXT COLLATE NOCASE,
    Hint TEXT COLLATE NOCASE,
    LogonHTMLFiekd TEXT COLLATE NOCASE,
    PasswordHTMLFiekd TEXT COLLATE NOCASE,
    PopupBlocker BIT DEFAULT 0,
    PopupInNewTab BIT DEFAULT 0,
    ConfirmationBeforeClose BIT DEFAULT 0,
    NeverClose BIT DEFAULT 0,
    NavigationHide BIT DEFAULT 0,
    PrivateItem BIT DEFAULT 0,
    UserID GUID,
    Sequence INT,
    ShowLogonScreen BIT DEFAULT 0,
    SecuredConnection BIT DEFAULT 0,
    DefaultBrowser BIT DEFAULT 0,
    ExcludeCloudWeb BIT DEFAULT 0,
    ImageBlock TEXT COLLATE NOCASE,
    CloudNewWindow BIT DEFAULT 0,
    WidthTab INT,
    Hidden BIT DEFAULT 0,
    Checked BIT DEFAULT 0,
    SearchInSite TEXT COLLATE NOCASE,
    NewWindowSametab BIT DEFAULT 0,
    ExcludeMultiSearh BIT DEFAULT 0,
    OpenRssFeeds BIT DEFAULT 0
);
CREATE TABLE Forbidden (
    ForBiddenID GUID PRIMARY KEY,
    Name TEXT COLLATE NOCASE,
    Url TEXT COLLATE NOCASE
);
CREATE TABLE ForbiddenWords (
    ForbiddenWordID GUID PRIMARY KEY,
    Word TEXT COLLATE NOCASE
);
CREATE TABLE Groups (
    GroupID GUID PRIMARY KEY,
    GroupName TEXT COLLATE NOCASE,
    Description TEXT COLLATE NOCASE,
    Fixed BIT DEFAULT 0,
    DefaultValue BIT DEFAULT 0
);
CREATE TABLE GroupToClouds (
    CloudToGroupID GUID PRIMARY KEY,
    UserGroupID GUID,
    CloudID GUID
);
CREATE TABLE GroupToFavorites (
    FavoriteToGroupID GUID PRIMARY KEY,
    UserGroupID GUID,
    FavoriteID GUID
);
CREATE TABLE GroupToForbidden (
    ForbiddenToGroupID GUID PRIMARY KEY,
    UserGroupID GUID,
    ForbiddenID GUID
);
CREATE TABLE GroupToForBiddenWords (
    GroupToForBiddenWordsID GUID PRIMARY KEY,
    UserGroupID GUID,
    ForbiddenWordID GUID
);
CREATE TABLE GroupToMap (
    MapToGroupID GUID PRIMARY KEY,
    UserGroupID GUID,
    MapID GUID
);
CREATE TABLE GroupToMultipleLink (
    MultipleLinkToGroupID GUID PRIMARY KEY,
    UserGroupID GUID,
    MutipleLinkID GUID
);
CREATE TABLE GroupToMultipleSearch (
    MultipleSearchToGroupID GUID PRIMARY KEY,
    UserGroupID GUID,
    MultipeSearchID GUID
);
CREATE TABLE GroupToProgram (
    FavoriteToGroupID GUID PRIMARY KEY,
    GroupID GUID,
    FavoriteID GUID
);
CREATE TABLE GroupToRssFeed (
    RssFeedToGroupID GUID PRIMARY KEY,
    UserGroupID GUID,
    RssFeedID GUID
);
CREATE TABLE GroupToSearchRobots (
    SearchRobotToGroupID GUID PRIMARY KEY,
    UserGroupID GUID,
    SearchRobotsID GUID
);
CREATE TABLE GroupToWindowsProgram (
    WindowsProgramToGroupID GUID PRIMARY KEY,
    UserGroupID GUID,
    WindowProgramID GUID
);
CREATE TABLE History (
    HistoryID GUID PRIMARY KEY,
    NavigateDate DATETIME,
    NavigateDateBack DATETIME,
    Icon TEXT COLLATE NOCASE,
    NameUrl TEXT COLLATE NOCASE,
    Name TEXT COLLATE NOCASE,
    Url TEXT COLLATE NOCASE,
    UserID GUID
);
CREATE TABLE Links (
    LinkID INTEGER PRIMARY KEY AUTOINCREMENT,
    Name TEXT COLLATE NOCASE,
    TypeLinkId INT,
    ReferenceID INT
);
CREATE TABLE Map (
    MapID GUID PRIMARY KEY,
    Name TEXT COLLATE NOCASE,
    Map TEXT COLLATE NOCASE,
    SpecialMapID INT,
    UseSpecialMap BIT DEFAULT 0,
    Description TEXT COLLATE NOCASE,
    GroupID GUID,
    NeverClose BIT DEFAULT 0,
    PrivateItem BIT DEFAULT 0,
    UserID GUID,
    Sequence INT,
    WidthTab INT,
    ImageBlock TEXT COLLATE NOCASE,
    Hidden BIT DEFAULT 0
);
CREATE TABLE MapSpecial (
    MapSpecialID INT PRIMARY KEY,
    NameSpecialMap TEXT COLLATE NOCASE,
    Folder TEXT COLLATE NOCASE,
    Sequence INT
);
CREATE TABLE Mix (
    MixID GUID PRIMARY KEY,
    Name TEXT COLLATE NOCASE,
    Url TEXT COLLATE NOCASE,
    Description TEXT COLLATE NOCASE,
    GroupID GUID,
    Sequence INT
);
CREATE TABLE MultipleLink (
    MutipleLinkID GUID PRIMARY KEY,
    Name TEXT COLLATE NOCASE,
    Description TEXT COLLATE NOCASE,
    GroupID GUID,
    PrivateItem BIT DEFAULT 0,
    UserID GUID,
    DefaultValue BIT DEFAULT 0,
    Sequence INT,
    RemoveTabs BIT DEFAULT 0,
    OneTabView BIT DEFAULT 0,
    OneTabItems INT,
    FitOnePage BIT DEFAULT 0,
    LinksSameTab BIT DEFAULT 0,
    ImageBlock TEXT COLLATE NOCASE,
    Hidden BIT DEFAULT 0
);
CREATE TABLE MultipleLink_To_Link (
    MultipleToLinkID GUID PRIMARY KEY,
    MultipleLinkID GUID,
    ReferenceID GUID,
    Sequence INT,
    TypeLinkId INT,
    Name TEXT COLLATE NOCASE
);
CREATE TABLE MultipleSearch (
    MultipeSearchID GUID PRIMARY KEY,
    Name TEXT COLLATE NOCASE,
    Description TEXT COLLATE NOCASE,
    GroupID GUID,
    NeverClose BIT DEFAULT 0,
    PrivateItem BIT DEFAULT 0,
    UserID GUID,
    Sequence INT,
    RemoveTabs BIT DEFAULT 0,
    ImageBlock TEXT COLLATE NOCASE,
    Hidden BIT DEFAULT 0
);
CREATE TABLE MultipleSearch_To_Search (
    MultipleSearch_To_SearchID GUID PRIMARY KEY,
    FavoriteID GUID,
    MultipeSearchID GUID,
    Sequence INT
);
CREATE TABLE PageSpecial (
    PageSpecialID GUID PRIMARY KEY,
    Name TEXT COLLATE NOCASE,
    Sequence INT,
    Code TEXT COLLATE NOCASE,
    Icon TEXT COLLATE NOCASE,
    Rights TEXT COLLATE NOCASE,
    Description TEXT COLLATE NOCASE
);
CREATE TABLE PsWds (
    PsWdID GUID PRIMARY KEY,
    PassWordName TEXT COLLATE NOCASE,
    LogonID TEXT COLLATE NOCASE,
    Pswd TEXT COLLATE NOCASE,
    UserID GUID,
    Hint TEXT COLLATE NOCASE
);
CREATE TABLE Query (
    QueryID INTEGER PRIMARY KEY AUTOINCREMENT,
    QueryName TEXT COLLATE NOCASE,
    RelatedScreen TEXT COLLATE NOCASE
);
CREATE TABLE QueryField (
    QeryFieldID INTEGER PRIMARY KEY AUTOINCREMENT,
    QueryID INT,
    FieldType INT,
    Field TEXT COLLATE NOCASE,
    Condition TEXT COLLATE NOCASE,
    Value TEXT COLLATE NOCASE,
    ConditionAfter TEXT COLLATE NOCASE
);
CREATE TABLE RssFeed (
    RssFeedID GUID PRIMARY KEY,
    Name TEXT COLLATE NOCASE,
    Url TEXT COLLATE NOCASE,
    Website TEXT COLLATE NOCASE,
    Description TEXT COLLATE NOCASE,
    GroupID GUID,
    NeverClose BIT DEFAULT 0,
    PrivateItem BIT DEFAULT 0,
    UserID GUID,
    Sequence INT,
    RefreshByOpen BIT DEFAULT 0,
    Refresh BIT DEFAULT 0,
    RefreshSeconds INT,
    LastUpdate TEXT COLLATE NOCASE,
    WidthTab INT,
    AutoOpenlinks BIT DEFAULT 0,
    ImageBlock TEXT COLLATE NOCASE,
    Hidden BIT DEFAULT 0,
    MaxState BIT DEFAULT 0,
    heightScreen INT,
    Encoding TEXT COLLATE NOCASE,
    GroupIdentifier GUID
);
CREATE TABLE RssFeedItem (
    RssFeedItemID INTEGER PRIMARY KEY AUTOINCREMENT,
    RssFeedRootID INT,
    Read BIT DEFAULT 0,
    title TEXT COLLATE NOCASE,
    link TEXT COLLATE NOCASE,
    description TEXT COLLATE NOCASE,
    author TEXT COLLATE NOCASE,
    category TEXT COLLATE NOCASE,
    comments TEXT COLLATE NOCASE,
    enclosure TEXT COLLATE NOCASE,
    guid TEXT COLLATE NOCASE,
    pubDate TEXT COLLATE NOCASE,
    source TEXT COLLATE NOCASE,
    [exists] BIT DEFAULT 0,
    Keep BIT DEFAULT 0,
    CvDate DATETIME,
    CVTime DATETIME,
    Speak BIT DEFAULT 0,
    Sequence INT,
    RssFeedID GUID,
    FontColor TEXT COLLATE NOCASE,
    FontSizeText INT,
    ItemVisible BIT DEFAULT 0,
    ItemBorder INT,
    ItemBorderColor TEXT COLLATE NOCASE,
    ItemBorderBackground TEXT COLLATE NOCASE,
    ItemImage TEXT COLLATE NOCASE,
    TargetLink TEXT COLLATE NOCASE,
    ImageSource TEXT COLLATE NOCASE,
    FillUniform BIT DEFAULT 0
);
CREATE TABLE RssFeedRoot (
    RssFeedRootID INTEGER PRIMARY KEY AUTOINCREMENT,
    title TEXT COLLATE NOCASE,
    link TEXT COLLATE NOCASE,
    description TEXT COLLATE NOCASE,
    language TEXT COLLATE NOCASE,
    managingEditor TEXT COLLATE NOCASE,
    webMaster TEXT COLLATE NOCASE,
    pubDate TEXT COLLATE NOCASE,
    lastBuildDate TEXT COLLATE NOCASE,
    category TEXT COLLATE NOCASE,
    generator TEXT COLLATE NOCASE,
    docs TEXT COLLATE NOCASE,
    cloud TEXT COLLATE NOCASE,
    ttl TEXT COLLATE NOCASE,
    image_url TEXT COLLATE NOCASE,
    image_link TEXT COLLATE NOCASE,
    image_description TEXT COLLATE NOCASE,
    image_title TEXT COLLATE NOCASE,
    rating TEXT COLLATE NOCASE,
    textInput TEXT COLLATE NOCASE,
    skipHours TEXT COLLATE NOCASE,
    skipDays TEXT COLLATE NOCASE,
    RssFeedID GUID,
    Sequence INT,
    Encoding TEXT COLLATE NOCASE
);
CREATE TABLE Search (
    SearchID GUID PRIMARY KEY,
    Name TEXT COLLATE NOCASE,
    Url TEXT COLLATE NOCASE,
    Google BIT DEFAULT 0,
    Description TEXT COLLATE NOCASE,
    Logon TEXT COLLATE NOCASE,
    PassWord TEXT COLLATE NOCASE,
    Hint TEXT COLLATE NOCASE,
    LogonHTMLFiekd TEXT COLLATE NOCASE,
    PasswordHTMLFiekd TEXT COLLATE NOCASE,
    ShowLogonScreen BIT DEFAULT 0,
    Checked BIT DEFAULT 0,
    Sequence INT
);
CREATE TABLE SearchRobots (
    SearchRobotsID GUID PRIMARY KEY,
    Name TEXT COLLATE NOCASE,
    Url TEXT COLLATE NOCASE,
    DualView BIT DEFAULT 0,
    GroupID GUID,
    RemoveTabs BIT DEFAULT 0,
    AutoLoad BIT DEFAULT 0,
    OpenLinksNewScreen BIT DEFAULT 0,
    TitleTag TEXT COLLATE NOCASE,
    NeverClose BIT DEFAULT 0,
    PrivateItem BIT DEFAULT 0,
    UserID GUID,
    Sequence INT,
    Description TEXT COLLATE NOCASE,
    ImageBlock TEXT COLLATE NOCASE,
    DefaultValue BIT DEFAULT 0,
    WidthTab INT,
    Hidden BIT DEFAULT 0,
    DualWidth DOUBLE,
    OpenRssFeeds BIT DEFAULT 0
);
CREATE TABLE TypeLink (
    TypeLinkId INT PRIMARY KEY,
    TypeLinkName TEXT COLLATE NOCASE
);
CREATE TABLE UserGroups (
    UserGroupID GUID PRIMARY KEY,
    GroupName TEXT COLLATE NOCASE,
    Description TEXT COLLATE NOCASE,
    Administrator BIT DEFAULT 0,
    UserCanAddPrivateLinks BIT DEFAULT 0,
    ForbiddenIsAllowed BIT DEFAULT 0,
    EveryThingExceptThis BIT DEFAULT 0,
    Fixed BIT DEFAULT 0,
    Guest BIT DEFAULT 0
);
CREATE TABLE Users (
    UserID GUID PRIMARY KEY,
    Logon TEXT COLLATE NOCASE,
    Name TEXT COLLATE NOCASE,
    FirstName TEXT COLLATE NOCASE,
    PassWord TEXT COLLATE NOCASE,
    UserGroupID GUID,
    Fixed BIT DEFAULT 0,
    Email TEXT COLLATE NOCASE,
    SecondEmail TEXT COLLATE NOCASE,
    Street TEXT COLLATE NOCASE,
    Zip TEXT COLLATE NOCASE,
    City TEXT COLLATE NOCASE,
    State TEXT COLLATE NOCASE,
    Country TEXT COLLATE NOCASE,
    MobilePhone TEXT COLLATE NOCASE,
    PhoneWork TEXT COLLATE NOCASE,
    PhoneHome TEXT COLLATE NOCASE,
    Fax TEXT COLLATE NOCASE,
    Free1 TEXT COLLATE NOCASE,
    Free2 TEXT COLLATE NOCASE,
    Free3 TEXT COLLATE NOCASE,
    Free4 TEXT COLLATE NOCASE,
    Free5 TEXT COLLATE NOCASE,
    WebsiteProf TEXT COLLATE NOCASE,
    WebsiteHome TEXT COLLATE NOCASE,
    CompanyName TEXT COLLATE NOCASE,
    JobTitle TEXT COLLATE NOCASE,
    DefaultValue BIT DEFAULT 0
);
CREATE TABLE WindowsProgram (
    WindowProgramID GUID PRIMARY KEY,
    Name TEXT COLLATE NOCASE,
    FileName TEXT COLLATE NOCASE,
    Description TEXT COLLATE NOCASE,
    StartUpMap TEXT COLLATE NOCASE,
    Arguments TEXT COLLATE NOCASE,
    Action TEXT COLLATE NOCASE,
    InstallationFile TEXT COLLATE NOCASE,
    InstallationKey TEXT COLLATE NOCASE,
    PrivateItem BIT DEFAULT 0,
    UserID GUID,
    GroupID GUID,
    Sequence INT,
    ImageBlock TEXT COLLATE NOCASE,
    Hidden BIT DEFAULT 0,
    FavoriteID BIT DEFAULT 0
);
CREATE TABLE ScreenSettings (
    ID INTEGER PRIMARY KEY,
    PreOpen BIT,
    SimpleUserSwitch BIT,
    PageNotAllowed TEXT,
    WelcomeMessage TEXT,
    Sound BIT,
    NameDatabase TEXT,
    GoogleSearch TEXT,
    FullScreen BIT,
    HistoryKeep BIT,
    HideEmptyGroups BIT,
    ImageStart TEXT,
    WebTabsOnly BIT,
    AlbatrossWebsite BIT,
    Code TEXT,
    CodeText TEXT,
    FTPAddress TEXT,
    Logon TEXT,
    Pswd TEXT,
    DatabaseGuid TEXT,
    CheckCloudWebsite BIT,
    Version INT,
    StartPage TEXT,
    ViewContacts INT,
    HideButtonOtherBrowser BIT,
    HtmlPage TEXT,
    ColorClouds TEXT,
    CloudType INT,
    CloudPassWord TEXT,
    CloudUrl TEXT,
    CloudsXMLFileName TEXT,
    CloudsHTMLFileName TEXT,
    CloudsMap TEXT,
    StartUp BIT,
    SearchTabUrl TEXT,
    VisibleSearchPlus BIT,
    VisibleExtraFunctions BIT,
    VisibleMix BIT,
    PhoneExe TEXT,
    PhoneCommand TEXT
);

-- The settings row that App's SettingParameter reads and writes (Where ID = 1).
INSERT INTO ScreenSettings (ID) VALUES (1);
-- The kinds of link a MultipleLink_To_Link row points to (TypeControl in ClsWebCloud.vb).
INSERT INTO TypeLink (TypeLinkId, TypeLinkName) VALUES (1, 'Link'), (2, 'Rss Feed'), (3, 'Search'), (4, 'Map'), (5, 'Clouds App'), (6, 'Multiple'), (7, 'Group');
-- Contact detail types (CommonLib.CommonFunctions: DetailTypeWebsite, DetailTypeEmail, DetailTypePhone).
INSERT INTO ContactLinkType (ContactLinkTypeID, LinkType, DefaultValue) VALUES (1, 'Website', 1), (2, 'Email', 0), (3, 'Phone', 0);
-- Contact views (ClsWebCloud.ViewNumberToText).
INSERT INTO ContactView (Number, TitleView, DefaultValue) VALUES (0, 'Alfabet', 1), (1, 'Tree', 0), (2, 'Block', 0);
