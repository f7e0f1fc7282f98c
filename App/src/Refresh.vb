''' <summary>
''' Holds program-wide shared Boolean flags that mark areas of the program as needing a reload.
''' AllRefresh raises most of them at once. The two RSS feed properties are coupled, so setting
''' either one sets both. No code in this class sets a flag back to False.
''' </summary>
Public Class Refresh
    Public Shared Refresh_PageSpecial As Boolean
    ''' <summary>
    ''' Sets 24 flags to True. Refresh_PageSpecial, Refresh_RssFeedRoot and Refresh_RssFeedItem keep
    ''' their values, and startupArg is not touched.
    ''' </summary>
    Public Shared Sub AllRefresh()
        Refresh_SearchRobots = True
        Refresh_Favorites = True
        Refresh_MultipleSearch = True
        Refresh_RssFeed = True
        Refresh_RssFeedAction = True
        Refresh_MultipleLink = True
        Refresh_Map = True
        Refresh_Clouds = True
        Refresh_WindowsProgram = True
        Refresh_Search = True
        Refresh_Mix = True
        Refresh_Contacts = True
        Refresh_ContactDetail = True
        Refresh_Browsers = True
        Refresh_Forbidden = True
        Refresh_MultipleLink_To_Link = True
        Refresh_History = True
        Refresh_ForbiddenWords = True
        Refresh_MultipleSearch_To_Search = True
        Refresh_PsWds = True
        Refresh_Groups = True
        Refresh_UserGroups = True
        Refresh_Users = True
        Refresh_Connections = True
    End Sub
    Public Shared Refresh_SearchRobots As Boolean
    Public Shared Refresh_Favorites As Boolean
    Public Shared Refresh_MultipleSearch As Boolean
    Private Shared _Refresh_RssFeed As Boolean
    ''' <summary>
    ''' Setting this also sets Refresh_RssFeedAction to the same value, so a write through either
    ''' property leaves the two equal.
    ''' </summary>
    Public Shared Property Refresh_RssFeed() As Boolean
        Get
            Return _Refresh_RssFeed
        End Get
        Set(ByVal value As Boolean)
            _Refresh_RssFeed = value
            _Refresh_RssFeedAction = value
        End Set
    End Property
    Private Shared _Refresh_RssFeedAction As Boolean
    ''' <summary>
    ''' Mirrors Refresh_RssFeed, because its setter writes both backing fields.
    ''' </summary>
    Public Shared Property Refresh_RssFeedAction() As Boolean
        Get
            Return _Refresh_RssFeedAction
        End Get
        Set(ByVal value As Boolean)
            _Refresh_RssFeed = value
            _Refresh_RssFeedAction = value
        End Set
    End Property

    Public Shared Refresh_MultipleLink As Boolean
    Public Shared Refresh_Map As Boolean
    Public Shared Refresh_Clouds As Boolean

    Public Shared Refresh_Search As Boolean
    Public Shared Refresh_WindowsProgram As Boolean
    Public Shared Refresh_Contacts As Boolean
    Public Shared Refresh_Mix As Boolean
    Public Shared Refresh_ContactDetail As Boolean
    Public Shared Refresh_Browsers As Boolean
    Public Shared Refresh_Forbidden As Boolean
    Public Shared Refresh_MultipleLink_To_Link As Boolean
    Public Shared Refresh_History As Boolean
    Public Shared Refresh_ForbiddenWords As Boolean
    Public Shared Refresh_MultipleSearch_To_Search As Boolean
    Public Shared Refresh_PsWds As Boolean
    Public Shared Refresh_Groups As Boolean
    Public Shared Refresh_UserGroups As Boolean
    Public Shared Refresh_Users As Boolean
    Public Shared Refresh_Connections As Boolean
    Public Shared Refresh_RssFeedRoot As Boolean
    Public Shared Refresh_RssFeedItem As Boolean
    ''' <summary>
    ''' Typed as Object, but it starts as the Boolean False rather than Nothing.
    ''' </summary>
    Public Shared startupArg As Object = False

End Class
