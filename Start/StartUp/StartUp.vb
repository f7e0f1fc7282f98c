Imports Crm

''' <summary>
''' What the program does before and beside its window: settings, database, the session of the user
''' who logged on, what a clicked item opens and the history of what was opened. It touches no WPF
''' type.
''' </summary>
Public Module StartUp
    ' ClsMix.GetMixType's number of a Windows program; the other numbers are link kinds (MixKind).
    Public Const WindowsProgram As Integer = 8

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

    ''' <summary>
    ''' The addresses, with their names, that an item of a link kind (TypeLinkId, the TypeLink rows)
    ''' opens, in order: a favourite, RSS feed, search robot or cloud its address, a folder its path,
    ''' a search plus its favourites and a link group its members, each by its own kind.
    ''' </summary>
    Public Function Links(ByVal Kind As TypeControl, ByVal ID As Guid, Optional ByVal Found As List(Of Link) = Nothing) As List(Of Link)
        If Found Is Nothing Then Found = New List(Of Link)
        Dim members As DataView
        Select Case Kind
            Case TypeControl.WebBrowser
                Dim favorite As New ClsFavorites
                If favorite.Fetch(ID) Then Found.Add(New Link(favorite.Name, favorite.Url))
            Case TypeControl.RssFeed
                Dim feed As New ClsRssFeed
                If feed.Fetch(ID) Then Found.Add(New Link(feed.Name, feed.Url))
            Case TypeControl.SearchPage
                Dim robot As New ClsSearchRobots
                If robot.Fetch(ID) Then Found.Add(New Link(robot.Name, robot.Url))
            Case TypeControl.Map
                Dim folder As New ClsMap
                If folder.Fetch(ID) Then Found.Add(New Link(folder.Name, folder.Map))
            Case TypeControl.CloudsApp
                Dim cloud As New ClsClouds
                If cloud.Fetch(ID) Then Found.Add(New Link(cloud.Name, cloud.Url))
            Case TypeControl.SearchPlus
                Dim search As New ClsMultipleSearch_To_Search
                members = search.GetListMultipleSearch_To_Search()
                members.RowFilter = "MultipeSearchID = '" & ID.ToString & "'"
                members.Sort = "Sequence"
                For Each member As DataRowView In members
                    Links(TypeControl.WebBrowser, member("FavoriteID"), Found)
                Next
            Case TypeControl.Group
                Dim group As New ClsMultipleLink_To_Link
                members = group.GetListMultipleLink_To_Link()
                members.RowFilter = "MultipleLinkID = '" & ID.ToString & "'"
                members.Sort = "Sequence"
                For Each member As DataRowView In members
                    Links(CType(member("TypeLinkId"), TypeControl), member("ReferenceID"), Found)
                Next
        End Select
        Return Found
    End Function

    ''' <summary>
    ''' The kind that a mix item opens as, from its table (ClsMix.GetMixType): a link kind, or
    ''' WindowsProgram; 0 for an item that is not found.
    ''' </summary>
    Public Function MixKind(ByVal ID As Guid) As Integer
        Dim mix As New ClsMix
        Select Case mix.GetMixType(ID)
            Case 1
                Return TypeControl.WebBrowser
            Case 2
                Return TypeControl.CloudsApp
            Case 3
                Return TypeControl.Map
            Case 4
                Return TypeControl.Group
            Case 5
                Return TypeControl.SearchPlus
            Case 6
                Return TypeControl.RssFeed
            Case 7
                Return TypeControl.SearchPage
            Case 8
                Return WindowsProgram
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' How a Windows program starts: its file, with its arguments, in its start folder; Nothing when
    ''' it is not found.
    ''' </summary>
    Public Function Program(ByVal WindowProgramID As Guid) As ProcessStartInfo
        Dim windowsProgram As New ClsWindowsProgram
        If Not windowsProgram.Fetch(WindowProgramID) Then Return Nothing
        Dim start As New ProcessStartInfo(windowsProgram.FileName, windowsProgram.Arguments)
        start.WorkingDirectory = windowsProgram.StartUpMap
        Return start
    End Function

    ''' <summary>
    ''' With HistoryKeep on, an opened address is kept in the user's history (in the settings
    ''' database, which the history screen reads), with its name and the time.
    ''' </summary>
    Public Sub Visited(ByVal Name As String, ByVal Url As String)
        If Not options.HistoryKeep Then Return
        Dim history As New ClsHistory(ClsGlobal.ConnectionDatabase())
        history.UserID = user.UserID
        history.Name = Name
        history.Url = Url
        history.NavigateDate = Now
        history.AddNew()
    End Sub
End Module

''' <summary>
''' An address that a clicked item opens, and its name.
''' </summary>
Public Class Link
    Public Name As String
    Public Url As String

    Public Sub New(ByVal Name As String, ByVal Url As String)
        Me.Name = Name
        Me.Url = Url
    End Sub
End Class
