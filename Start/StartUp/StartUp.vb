Imports Crm

''' <summary>
''' What the program does before its window: settings, database and the session of the user who
''' logged on. It touches no WPF type.
''' </summary>
Public Module StartUp
    ''' <summary>
    ''' The registry names the settings database (options.ConnectionDatabase), whose connection init
    ''' hands to the table settings, and the main database (options.Database), which ClsGlobal opens.
    ''' </summary>
    Public Sub Settings()
        options.init()
        options.setCon(ClsGlobal.ConnectionDatabase())
        options.init()
        ClsGlobal.MSAccesFile = options.Database
    End Sub

    ''' <summary>
    ''' The user's rights come from the user's group; a user of no group gets none.
    ''' </summary>
    Public Function Session(ByVal UserID As Guid) As Boolean
        Dim cUser As New ClsUsers, cGroup As New ClsUserGroups
        If Not cUser.Fetch(UserID) Then Return False
        cGroup.Fetch(cUser.UserGroupID)
        user.UserID = UserID
        user.UserGroupID = cUser.UserGroupID
        user.Administrator = cGroup.Administrator
        user.CanAddFavorites = cGroup.UserCanAddPrivateLinks
        user.PrivateItem = Not cGroup.Administrator
        user.EveryThingExceptThis = cGroup.EveryThingExceptThis
        user.ForbiddenIsAllowed = cGroup.ForbiddenIsAllowed
        Return True
    End Function
End Module
