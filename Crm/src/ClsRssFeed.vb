' Reads and writes rows of the RssFeed table through OleDb, holding one feed's column values in
' private fields that Fetch fills, Clear resets, and Update and AddNew write back. The database
' methods wrap their work in OpenConnection and Closeconnection, which share the SqlConnection
' field. When _forcenew is set, the instance owns its connection and closes it after each call;
' otherwise it takes one from ClsGlobal and leaves it open. List queries go through
' GetListRssFeed, whose last result is cached in GlDataView and exposed by DvwRssFeed, so
' GetNewSequence, FetchFirst and UrlExist read or replace that same cache. ImportDataView combines
' Fetch and AddNew to copy rows whose keys are not yet stored.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Public Class ClsRssFeed

    Public XmlFileName As String
    ''' <summary>
    ''' Cached list from the most recent GetListRssFeed call. DvwRssFeed loads it lazily, ResetList
    ''' and GetNewSequence reload it, and UrlExist replaces it with a view filtered by URL.
    ''' </summary>
    Private GlDataView As DataView


    '-------------------------------------------
    ' Standard variables and methods
    '-------------------------------------------
    'local variables to hold property value
    Private _RssFeedID As System.Guid
    Private _Name As String = ""
    Private _Url As String = ""
    Private _Website As String = ""
    Private _Description As String = ""
    Private _GroupID As System.Guid
    Private _NeverClose As Boolean
    Private _PrivateItem As Boolean
    Private _UserID As System.Guid
    Private _Sequence As Long
    Private _RefreshByOpen As Boolean
    Private _Refresh As Boolean
    Private _RefreshSeconds As Long
    Private _LastUpdate As String = ""
    Private _WidthTab As Long
    Private _AutoOpenlinks As Boolean
    Private _ImageBlock As String = ""
    Private _Hidden As Boolean
    Private _MaxState As Boolean
    Private _heightScreen As Long
    Private _Encoding As String = ""
    Private _GroupIdentifier As System.Guid

    ''' <summary>
    ''' OpenConnection reassigns this to either a freshly opened connection or the one ClsGlobal
    ''' hands out, so a reference taken from it before a call may no longer be the one in use
    ''' afterwards.
    ''' </summary>
    Public SqlConnection As New System.Data.OleDb.OleDbConnection()
    ''' <summary>
    ''' Holds the message of the last failure, from CheckData or a caught OleDbException. It is not
    ''' cleared on success, so it is meaningful only after a method returned False.
    ''' </summary>
    Public ErrorMessage As String

    Public TheConnectionString As String

    ''' <summary>
    ''' When empty, OpenConnection falls back to ClsGlobal.GetConnectionString. In the forced mode
    ''' it also writes that value back here, so later comparisons in GetListRssFeed see the
    ''' filled-in string.
    ''' </summary>
    Private _ConnectionStringDatabase As String = ""
    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, the instance opens its own connection and Closeconnection closes it after each
    ''' call. OpenConnection also turns it on for any connection string containing "Server=tcp", and
    ''' nothing in the class turns it off again.
    ''' </summary>
    Private _forcenew As Boolean
    ''' <summary>
    ''' The second argument makes the instance own its connection even when the connection string
    ''' alone would not trigger that mode.
    ''' </summary>
    Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' Without the flag, the connection mode is decided on the first OpenConnection by inspecting
    ''' the connection string.
    ''' </summary>
    Sub New(ByVal ConnectionString As String)
        _ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' With no connection string, OpenConnection uses ClsGlobal's default connection string or
    ''' connection.
    ''' </summary>
    Sub New()

    End Sub


    ''' <summary>
    ''' Asks for at most one key and reports whether a row came back. An empty table gives False,
    ''' and any exception is caught, the connection released, and False returned.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim cmd As New OleDbCommand
            cmd.Connection = SqlConnection
            cmd.CommandType = CommandType.Text
            ' Top 1 keeps the read to a single row, since only existence matters here.
            cmd.CommandText = "Select Top 1 RssFeedID from RssFeed"
            Dim dad As New OleDbDataAdapter(cmd)
            Dim dst As New DataSet
            dad.Fill(dst)
            If dst.Tables.Count > 0 Then
                Dim dvw As DataView
                dvw = dst.Tables(0).DefaultView
                If dvw.Count > 0 Then
                    HasItems = True
                Else
                    HasItems = False
                End If
            End If
            Closeconnection()
        Catch
            Closeconnection()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' When set, this replaces the whole built-in select of GetListRssFeed; the criteria and the
    ''' non-administrator rewrite are still applied to it afterwards.
    ''' </summary>
    Private _SqlSpecial As String = ""
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds the list query, runs it, and stores the resulting view in GlDataView as well as
    ''' returning it. Criteria is SQL text placed after " Where ", so a SqlSpecial that already ends
    ''' in a WHERE clause cannot also take criteria. Example: Criteria "Hidden = False" gives the
    ''' base select over RssFeed left join Groups followed by " Where Hidden = False".
    ''' </summary>
    Public Function GetListRssFeed(Optional ByVal Criteria As String = "") As DataView

        OpenConnection()
        Dim cmd As New OleDbCommand


        Dim SqlString As String
        Dim dad As OleDbDataAdapter
        Dim dst As DataSet
        Dim dvw As DataView = Nothing

        cmd.Connection = SqlConnection

        cmd.CommandType = CommandType.Text

        ' An empty SqlSpecial selects every RssFeed column plus the group's name under the alias
        ' GroupsGroupName.
        If SqlSpecial = "" Then
            SqlString = "Select  RssFeed.* "
            SqlString &= ", Groups.GroupName as GroupsGroupName "
            SqlString &= " From  RssFeed "
            ' The left join keeps feeds whose GroupID has no Groups row; their GroupsGroupName
            ' comes back as null.
            SqlString &= " left join  Groups on RssFeed.GroupID = Groups.GroupID "

        Else
            SqlString = SqlSpecial
        End If
        ' The criteria text is appended as given, so callers must quote and escape their own
        ' literals, as UrlExist does.
        If Criteria <> "" Then
            SqlString &= " Where " & Criteria
        End If

        ' For users who are not administrators, ClsCriteria receives the finished statement plus
        ' the RssFeed table and its RssFeedID key, and its SqlOutput replaces the SQL text.
        If user.Administrator = False Then
            Dim Clscri As New ClsCriteria(SqlString)
            Clscri.AddWhere("RssFeed", "RssFeedID")
            SqlString = Clscri.SqlOutput
        End If

        ' Only a connection string that differs from ClsGlobal.ConnectionDatabase has its SQL
        ' passed through ClsGlobal.AdaptSql; the default database gets the text unchanged.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            cmd.CommandText = SqlString
        Else
            cmd.CommandText = ClsGlobal.AdaptSql(SqlString)
        End If

        dad = New OleDbDataAdapter(cmd)

        dst = New DataSet
        ' On a failed fill, the connection is released first and the original exception is
        ' rethrown, so GlDataView keeps its previous value.
        Try
            dad.Fill(dst)
        Catch
            Closeconnection()
            Throw
        End Try
        ' If the adapter produced no table, Nothing is both cached and returned.
        If dst.Tables.Count > 0 Then
            dvw = dst.Tables(0).DefaultView
        End If
        ' Caching here means every caller of GetListRssFeed, including those passing criteria,
        ' changes what DvwRssFeed returns next.
        GlDataView = dvw
        GetListRssFeed = dvw
        Closeconnection()
    End Function

    ''' <summary>
    ''' Closes only a connection this instance owns in forced mode; a connection borrowed from
    ''' ClsGlobal stays open. The function returns no meaningful value.
    ''' </summary>
    Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function

    ''' <summary>
    ''' Chooses the connection string, either the instance's own or ClsGlobal's default, and then
    ''' either opens a private connection or takes one from ClsGlobal. In forced mode an already
    ''' open connection is reused, so nested calls share it until one of them calls Closeconnection.
    ''' </summary>
    Private Sub OpenConnection()

        Dim ConnectionToString As String

        ' This local copy is used only for the "Server=tcp" test; the connection itself is built
        ' from ConnectionStringDatabase below.
        If ConnectionStringDatabase = "" Then
            ConnectionToString = ClsGlobal.GetConnectionString()
        Else
            ConnectionToString = ConnectionStringDatabase
        End If

        ' The search is case-insensitive: InStr returns the match position, and any nonzero
        ' position counts as True. Example: "Provider=SQLOLEDB;Server=tcp:db,1433" contains
        ' "SERVER=TCP" once upper-cased, so this instance switches to owning its connection.
        If InStr(1, ConnectionToString.ToUpper, "Server=tcp".ToUpper) Then
            _forcenew = True
        End If

        ' Forced mode keeps one private connection per instance; the other branch delegates the
        ' connection entirely to ClsGlobal.GetConnection.
        If _forcenew Then

            If SqlConnection.State <> ConnectionState.Open Then

                ' A new connection object is created rather than reopening the old one, so any
                ' earlier reference to SqlConnection keeps pointing at the closed connection.
                SqlConnection = New OleDb.OleDbConnection
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString()
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else

            ' The instance's own connection string is passed to ClsGlobal when it has one;
            ' otherwise ClsGlobal supplies its default connection.
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Writes all properties back to the row whose key is RssFeedID. It returns False with
    ''' ErrorMessage set either by CheckData, before the database is touched, or by the provider
    ''' after a failed command. True only means the statement ran; a key that matches no row still
    ''' returns True.
    ''' </summary>
    Function Update() As Boolean

        Dim CmdString As String
        Dim cmd As OleDbCommand


        ' Validation runs before any connection is opened, so a too-long field costs no database
        ' round trip.
        If CheckData() = False Then
            Return False
        End If

        ' DefaultRestore has an empty body here, so this call changes nothing.
        DefaultRestore()

        Try
            Dim de As New CommonLib.CryptoCore
            OpenConnection()
            CmdString = "Update RssFeed Set"

            ' Named placeholders are used when IsSqlServer is False, and "?" otherwise. In both
            ' forms OleDb binds parameters by position, so the parameters below must be added in
            ' exactly the order of the SET list, with the key last.
            If ClsGlobal.IsSqlServer() = False Then

                CmdString &= "[Name] = @Name,"
                CmdString &= "[Url] = @Url,"
                CmdString &= "[Website] = @Website,"
                CmdString &= "[Description] = @Description,"
                CmdString &= "[GroupID] = @GroupID,"
                CmdString &= "[NeverClose] = @NeverClose,"
                CmdString &= "[PrivateItem] = @PrivateItem,"
                CmdString &= "[UserID] = @UserID,"
                CmdString &= "[Sequence] = @Sequence,"
                CmdString &= "[RefreshByOpen] = @RefreshByOpen,"
                CmdString &= "[Refresh] = @Refresh,"
                CmdString &= "[RefreshSeconds] = @RefreshSeconds,"
                CmdString &= "[LastUpdate] = @LastUpdate,"
                CmdString &= "[WidthTab] = @WidthTab,"
                CmdString &= "[AutoOpenlinks] = @AutoOpenlinks,"
                CmdString &= "[ImageBlock] = @ImageBlock,"
                CmdString &= "[Hidden] = @Hidden,"
                CmdString &= "[MaxState] = @MaxState,"
                CmdString &= "[heightScreen] = @heightScreen,"
                CmdString &= "[Encoding] = @Encoding,"
                CmdString &= "[GroupIdentifier] = @GroupIdentifier"
            Else
                CmdString &= "[Name] = ?,"
                CmdString &= "[Url] = ?,"
                CmdString &= "[Website] = ?,"
                CmdString &= "[Description] = ?,"
                CmdString &= "[GroupID] = ?,"
                CmdString &= "[NeverClose] = ?,"
                CmdString &= "[PrivateItem] = ?,"
                CmdString &= "[UserID] = ?,"
                CmdString &= "[Sequence] = ?,"
                CmdString &= "[RefreshByOpen] = ?,"
                CmdString &= "[Refresh] = ?,"
                CmdString &= "[RefreshSeconds] = ?,"
                CmdString &= "[LastUpdate] = ?,"
                CmdString &= "[WidthTab] = ?,"
                CmdString &= "[AutoOpenlinks] = ?,"
                CmdString &= "[ImageBlock] = ?,"
                CmdString &= "[Hidden] = ?,"
                CmdString &= "[MaxState] = ?,"
                CmdString &= "[heightScreen] = ?,"
                CmdString &= "[Encoding] = ?,"
                CmdString &= "[GroupIdentifier] = ?"
            End If
            ' The same IsSqlServer test picks the WHERE placeholder, so both halves of the
            ' statement always use one placeholder style.
            If ClsGlobal.IsSqlServer() = False Then
                CmdString &= " Where [RssFeedID] = @RssFeedID"
            Else
                CmdString &= " Where [RssFeedID] = ?"
            End If

            ' The command uses whatever connection OpenConnection just placed in SqlConnection.
            cmd = New OleDbCommand(CmdString, SqlConnection)

            ' Empty strings are stored as NULL rather than as empty text; Fetch skips NULL
            ' columns, so they come back as "" from Clear.
            cmd.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            cmd.Parameters("Name").Size = 50
            If Name <> "" Then
                cmd.Parameters("Name").Value = Name
            Else
                cmd.Parameters("Name").Value = DBNull.Value
            End If

            cmd.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))
            cmd.Parameters("Url").Size = 250
            If Url <> "" Then
                cmd.Parameters("Url").Value = Url
            Else
                cmd.Parameters("Url").Value = DBNull.Value
            End If

            cmd.Parameters.Add(New OleDbParameter("Website", OleDbType.VarWChar))
            cmd.Parameters("Website").Size = 250
            If Website <> "" Then
                cmd.Parameters("Website").Value = Website
            Else
                cmd.Parameters("Website").Value = DBNull.Value
            End If

            cmd.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
            ' Size 0 leaves the length to be taken from the value, so Description has no fixed
            ' limit here, and CheckData does not check it either.
            cmd.Parameters("Description").Size = 0
            If Description <> "" Then
                cmd.Parameters("Description").Value = Description
            Else
                cmd.Parameters("Description").Value = DBNull.Value
            End If

            ' Guid values are sent as they are, so an unset GroupID is stored as Guid.Empty, not
            ' NULL.
            cmd.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
            cmd.Parameters("GroupID").Value = GroupID

            cmd.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.Boolean))
            cmd.Parameters("NeverClose").Value = NeverClose

            cmd.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
            cmd.Parameters("PrivateItem").Value = PrivateItem

            cmd.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
            cmd.Parameters("UserID").Value = UserID

            ' The Long property is bound as a 32-bit Integer parameter, as are RefreshSeconds,
            ' WidthTab and heightScreen.
            cmd.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
            cmd.Parameters("Sequence").Value = Sequence

            cmd.Parameters.Add(New OleDbParameter("RefreshByOpen", OleDbType.Boolean))
            cmd.Parameters("RefreshByOpen").Value = RefreshByOpen

            cmd.Parameters.Add(New OleDbParameter("Refresh", OleDbType.Boolean))
            cmd.Parameters("Refresh").Value = Refresh

            cmd.Parameters.Add(New OleDbParameter("RefreshSeconds", OleDbType.Integer))
            cmd.Parameters("RefreshSeconds").Value = RefreshSeconds

            cmd.Parameters.Add(New OleDbParameter("LastUpdate", OleDbType.VarWChar))
            cmd.Parameters("LastUpdate").Size = 100
            If LastUpdate <> "" Then
                cmd.Parameters("LastUpdate").Value = LastUpdate
            Else
                cmd.Parameters("LastUpdate").Value = DBNull.Value
            End If

            cmd.Parameters.Add(New OleDbParameter("WidthTab", OleDbType.Integer))
            cmd.Parameters("WidthTab").Value = WidthTab

            cmd.Parameters.Add(New OleDbParameter("AutoOpenlinks", OleDbType.Boolean))
            cmd.Parameters("AutoOpenlinks").Value = AutoOpenlinks

            cmd.Parameters.Add(New OleDbParameter("ImageBlock", OleDbType.VarWChar))
            cmd.Parameters("ImageBlock").Size = 255
            If ImageBlock <> "" Then
                cmd.Parameters("ImageBlock").Value = ImageBlock
            Else
                cmd.Parameters("ImageBlock").Value = DBNull.Value
            End If

            cmd.Parameters.Add(New OleDbParameter("Hidden", OleDbType.Boolean))
            cmd.Parameters("Hidden").Value = Hidden

            cmd.Parameters.Add(New OleDbParameter("MaxState", OleDbType.Boolean))
            cmd.Parameters("MaxState").Value = MaxState

            cmd.Parameters.Add(New OleDbParameter("heightScreen", OleDbType.Integer))
            cmd.Parameters("heightScreen").Value = heightScreen

            cmd.Parameters.Add(New OleDbParameter("Encoding", OleDbType.VarWChar))
            cmd.Parameters("Encoding").Size = 50
            If Encoding <> "" Then
                cmd.Parameters("Encoding").Value = Encoding
            Else
                cmd.Parameters("Encoding").Value = DBNull.Value
            End If

            cmd.Parameters.Add(New OleDbParameter("GroupIdentifier", OleDbType.Guid, 8, "GroupIdentifier"))
            cmd.Parameters("GroupIdentifier").Value = GroupIdentifier
            ' The key is added last to match its position in the WHERE clause at the end of the
            ' statement.
            cmd.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
            cmd.Parameters("RssFeedID").Value = RssFeedID

            ' Any OleDbException from here on skips the assignment of True and lands in the
            ' handler, which records the provider message.
            cmd.ExecuteNonQuery()
            Update = True
        Catch excep As OleDbException
            Update = False
            ErrorMessage = excep.Message
        End Try

        Closeconnection()

    End Function

    '
    ' Return True if Ok   
    '
    Public Function AddNew() As Boolean

        ' Inserts the current values as a new row. The key is a fresh Guid unless NoNewGuid is
        ' set, and Sequence is always replaced by one more than the highest stored Sequence, so
        ' any Sequence set by the caller, including one set by ImportDataView, is discarded.
        Dim CmdString As String


        If CheckData() = False Then
            Return False
        End If
        '
        ' Set default restore for those fields being null
        '
        DefaultRestore()


        Dim de As New CommonLib.CryptoCore
        ' GetNewSequence goes through ResetList and its own Closeconnection, which in forced mode
        ' close the connection opened here. That is why OpenConnection is called a second time
        ' before the insert command is built.
        OpenConnection()


        ' Example: stored Sequences 2, 5 and 9 give 10 here; an empty list gives 1.
        Sequence = GetNewSequence()

        ' This reopen makes sure the insert runs on an open connection after the nested helpers
        ' have closed it in forced mode.
        OpenConnection()


        ' The column order fixes the parameter order below: RssFeedID first, then the same fields
        ' as in Update, with GroupIdentifier last.
        CmdString = "Insert Into RssFeed (" & _
        "  [RssFeedID]," & _
        "  [Name]," & _
        "  [Url]," & _
        "  [Website]," & _
        "  [Description]," & _
        "  [GroupID]," & _
        "  [NeverClose]," & _
        "  [PrivateItem]," & _
        "  [UserID]," & _
        "  [Sequence]," & _
        "  [RefreshByOpen]," & _
        "  [Refresh]," & _
        "  [RefreshSeconds]," & _
        "  [LastUpdate]," & _
        "  [WidthTab]," & _
        "  [AutoOpenlinks]," & _
        "  [ImageBlock]," & _
        "  [Hidden]," & _
        "  [MaxState]," & _
        "  [heightScreen]," & _
        "  [Encoding]," & _
        "  [GroupIdentifier])"

        ' As in Update, the named and "?" forms differ only in text; values are bound by position
        ' in the order the parameters are added.
        If ClsGlobal.IsSqlServer() = False Then
            CmdString &= "Values ( @RssFeedID , " & _
            " @Name , " & _
             " @Url , " & _
             " @Website , " & _
             " @Description , " & _
             " @GroupID , " & _
             " @NeverClose , " & _
             " @PrivateItem , " & _
             " @UserID , " & _
             " @Sequence , " & _
             " @RefreshByOpen , " & _
             " @Refresh , " & _
             " @RefreshSeconds , " & _
             " @LastUpdate , " & _
             " @WidthTab , " & _
             " @AutoOpenlinks , " & _
             " @ImageBlock , " & _
             " @Hidden , " & _
             " @MaxState , " & _
             " @heightScreen , " & _
             " @Encoding , " & _
             " @GroupIdentifier )"


        Else
            CmdString &= "Values ( ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?, " & _
             " ?)"
        End If

        Dim cmd As New OleDbCommand(CmdString, SqlConnection)


        cmd.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
        ' With NoNewGuid set, the caller's key is inserted unchanged, which lets ImportDataView
        ' keep the keys of the rows it copies.
        If NoNewGuid Then
            cmd.Parameters("RssFeedID").Value = RssFeedID
        Else
            Dim uid As System.Guid
            uid = System.Guid.NewGuid
            cmd.Parameters("RssFeedID").Value = uid
            ' The new key is written back to RssFeedID so the caller can Fetch, Update or Delete
            ' the inserted row right away.
            RssFeedID = uid
        End If


        cmd.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        cmd.Parameters("Name").Size = 50
        If Name <> "" Then
            cmd.Parameters("Name").Value = Name
        Else
            cmd.Parameters("Name").Value = DBNull.Value
        End If


        cmd.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))
        cmd.Parameters("Url").Size = 250
        If Url <> "" Then
            cmd.Parameters("Url").Value = Url
        Else
            cmd.Parameters("Url").Value = DBNull.Value
        End If


        cmd.Parameters.Add(New OleDbParameter("Website", OleDbType.VarWChar))
        cmd.Parameters("Website").Size = 250
        If Website <> "" Then
            cmd.Parameters("Website").Value = Website
        Else
            cmd.Parameters("Website").Value = DBNull.Value
        End If


        cmd.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        cmd.Parameters("Description").Size = 0
        If Description <> "" Then
            cmd.Parameters("Description").Value = Description
        Else
            cmd.Parameters("Description").Value = DBNull.Value
        End If


        cmd.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
        cmd.Parameters("GroupID").Value = GroupID


        cmd.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.Boolean))
        cmd.Parameters("NeverClose").Value = NeverClose


        cmd.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
        cmd.Parameters("PrivateItem").Value = PrivateItem


        cmd.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
        cmd.Parameters("UserID").Value = UserID

        cmd.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        cmd.Parameters("Sequence").Value = Sequence


        cmd.Parameters.Add(New OleDbParameter("RefreshByOpen", OleDbType.Boolean))
        cmd.Parameters("RefreshByOpen").Value = RefreshByOpen


        cmd.Parameters.Add(New OleDbParameter("Refresh", OleDbType.Boolean))
        cmd.Parameters("Refresh").Value = Refresh


        cmd.Parameters.Add(New OleDbParameter("RefreshSeconds", OleDbType.Integer))
        cmd.Parameters("RefreshSeconds").Value = RefreshSeconds


        cmd.Parameters.Add(New OleDbParameter("LastUpdate", OleDbType.VarWChar))
        cmd.Parameters("LastUpdate").Size = 100
        If LastUpdate <> "" Then
            cmd.Parameters("LastUpdate").Value = LastUpdate
        Else
            cmd.Parameters("LastUpdate").Value = DBNull.Value
        End If


        cmd.Parameters.Add(New OleDbParameter("WidthTab", OleDbType.Integer))
        cmd.Parameters("WidthTab").Value = WidthTab


        cmd.Parameters.Add(New OleDbParameter("AutoOpenlinks", OleDbType.Boolean))
        cmd.Parameters("AutoOpenlinks").Value = AutoOpenlinks


        cmd.Parameters.Add(New OleDbParameter("ImageBlock", OleDbType.VarWChar))
        cmd.Parameters("ImageBlock").Size = 255
        If ImageBlock <> "" Then
            cmd.Parameters("ImageBlock").Value = ImageBlock
        Else
            cmd.Parameters("ImageBlock").Value = DBNull.Value
        End If


        cmd.Parameters.Add(New OleDbParameter("Hidden", OleDbType.Boolean))
        cmd.Parameters("Hidden").Value = Hidden


        cmd.Parameters.Add(New OleDbParameter("MaxState", OleDbType.Boolean))
        cmd.Parameters("MaxState").Value = MaxState


        cmd.Parameters.Add(New OleDbParameter("heightScreen", OleDbType.Integer))
        cmd.Parameters("heightScreen").Value = heightScreen


        cmd.Parameters.Add(New OleDbParameter("Encoding", OleDbType.VarWChar))
        cmd.Parameters("Encoding").Size = 50
        If Encoding <> "" Then
            cmd.Parameters("Encoding").Value = Encoding
        Else
            cmd.Parameters("Encoding").Value = DBNull.Value
        End If


        cmd.Parameters.Add(New OleDbParameter("GroupIdentifier", OleDbType.Guid, 8, "GroupIdentifier"))
        cmd.Parameters("GroupIdentifier").Value = GroupIdentifier
        ' Only the execute step is guarded: an OleDbException sets False and ErrorMessage, and the
        ' connection is released in both cases.
        Try
            cmd.ExecuteNonQuery()
            AddNew = True
        Catch excep As OleDbException
            Dim msg_str As String = excep.Message
            AddNew = False
            ErrorMessage = excep.Message
        End Try

        Closeconnection()

    End Function

    ''' <summary>
    ''' Loads one row by key into the properties. Clear runs first, so columns that are NULL keep
    ''' Clear's values, including the defaults from GetDefaulValues (RefreshSeconds 600, both
    ''' refresh flags True). It returns True only when exactly one row matches; no row, or a caught
    ''' OleDbException, gives False.
    ''' </summary>
    Public Function Fetch(ByVal RssFeedID As System.Guid) As Boolean

        Dim CmdString As String

        Dim DvwTemp As DataView
        Dim cmd As OleDbCommand

        Try
            Clear()

            OpenConnection()

            cmd = New OleDbCommand
            cmd.Connection = SqlConnection
            cmd.CommandType = CommandType.Text

            ' Clear has just reset RssFeedID to Guid.Empty, so the requested key is put back
            ' before the query; RssFeedID therefore holds it even when no row is found.
            _RssFeedID = RssFeedID


            If ClsGlobal.IsSqlServer() = False Then
                CmdString = "Select * From RssFeed where " & _
                            "		RssFeedID = @RssFeedID"
            Else
                CmdString = "Select * From RssFeed where " & _
                            "		RssFeedID = ?"
            End If


            ' This replaces the command created above; the connection is given again through the
            ' constructor.
            cmd = New OleDbCommand(CmdString, SqlConnection)

            cmd.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
            cmd.Parameters("RssFeedID").Value = RssFeedID

            Dim dad As New OleDbDataAdapter(cmd)
            Dim dst As New DataSet
            ' The fill uses the command's parameter for the key, so the Guid is never turned into
            ' SQL text.
            dad.Fill(dst)


            If dst.Tables.Count > 0 Then

                DvwTemp = dst.Tables(0).DefaultView

                ' Zero rows, or more than one, count as not found.
                If DvwTemp.Count = 1 Then

                    If IsDBNull(DvwTemp.Item(0)("RssFeedID")) = False Then
                        ' The GuidConverter round trip turns the column value into text and then
                        ' parses it, so this works whether the provider returns a Guid or its
                        ' string form.
                        Dim convert As New System.ComponentModel.GuidConverter
                        RssFeedID = New System.Guid(convert.ConvertToString(DvwTemp.Item(0)("RssFeedID")))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("Name")) = False Then
                        Name = CStr(DvwTemp.Item(0)("Name"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("Url")) = False Then
                        Url = CStr(DvwTemp.Item(0)("Url"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("Website")) = False Then
                        Website = CStr(DvwTemp.Item(0)("Website"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("Description")) = False Then
                        Description = CStr(DvwTemp.Item(0)("Description"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("GroupID")) = False Then
                        Dim convert As New System.ComponentModel.GuidConverter
                        GroupID = New System.Guid(convert.ConvertToString(DvwTemp.Item(0)("GroupID")))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("NeverClose")) = False Then
                        NeverClose = CBool(DvwTemp.Item(0)("NeverClose"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("PrivateItem")) = False Then
                        PrivateItem = CBool(DvwTemp.Item(0)("PrivateItem"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("UserID")) = False Then
                        Dim convert As New System.ComponentModel.GuidConverter
                        UserID = New System.Guid(convert.ConvertToString(DvwTemp.Item(0)("UserID")))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("Sequence")) = False Then
                        Sequence = CInt(DvwTemp.Item(0)("Sequence"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("RefreshByOpen")) = False Then
                        RefreshByOpen = CBool(DvwTemp.Item(0)("RefreshByOpen"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("Refresh")) = False Then
                        Refresh = CBool(DvwTemp.Item(0)("Refresh"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("RefreshSeconds")) = False Then
                        RefreshSeconds = CInt(DvwTemp.Item(0)("RefreshSeconds"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("LastUpdate")) = False Then
                        LastUpdate = CStr(DvwTemp.Item(0)("LastUpdate"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("WidthTab")) = False Then
                        WidthTab = CInt(DvwTemp.Item(0)("WidthTab"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("AutoOpenlinks")) = False Then
                        AutoOpenlinks = CBool(DvwTemp.Item(0)("AutoOpenlinks"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("ImageBlock")) = False Then
                        ImageBlock = CStr(DvwTemp.Item(0)("ImageBlock"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("Hidden")) = False Then
                        Hidden = CBool(DvwTemp.Item(0)("Hidden"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("MaxState")) = False Then
                        MaxState = CBool(DvwTemp.Item(0)("MaxState"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("heightScreen")) = False Then
                        heightScreen = CInt(DvwTemp.Item(0)("heightScreen"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("Encoding")) = False Then
                        Encoding = CStr(DvwTemp.Item(0)("Encoding"))
                    End If
                    If IsDBNull(DvwTemp.Item(0)("GroupIdentifier")) = False Then
                        Dim convert As New System.ComponentModel.GuidConverter
                        GroupIdentifier = New System.Guid(convert.ConvertToString(DvwTemp.Item(0)("GroupIdentifier")))
                    End If


                    Dim de As New CommonLib.CryptoCore
                    Fetch = True
                Else

                    ' The properties have already been cleared and defaulted at this point, so a
                    ' failed lookup leaves a blank record carrying the requested key.
                    Fetch = False
                End If

            End If

        Catch excep As OleDbException
            ErrorMessage = excep.Message
            Fetch = False
        End Try
        Closeconnection()


    End Function

    ''' <summary>
    ''' Empty hook that Update and AddNew call after CheckData and before they build the command.
    ''' </summary>
    Sub DefaultRestore()

    End Sub

    ''' <summary>
    ''' Checks string lengths against the parameter sizes used by Update and AddNew and stops at the
    ''' first one that is too long, putting its message in ErrorMessage. Example: a Name of 51
    ''' characters returns False with the Name message, even if Url is also too long.
    ''' </summary>
    Function CheckData() As Boolean

        ' The string getters turn Nothing into "", so Length is safe here even for a value that
        ' was never set.
        If Name.Length > 50 Then
            ErrorMessage = "Name can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        ' The limits here mirror the Size values given to the matching parameters: 250 for Url and
        ' Website, 100 for LastUpdate, 255 for ImageBlock, and 50 for Name and Encoding.
        If Url.Length > 250 Then
            ErrorMessage = "Url can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If

        If Website.Length > 250 Then
            ErrorMessage = "Website can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If

        If LastUpdate.Length > 100 Then
            ErrorMessage = "LastUpdate can have maximum 100 characters"
            CheckData = False
            Exit Function
        End If

        If ImageBlock.Length > 255 Then
            ErrorMessage = "ImageBlock can have maximum 255 characters"
            CheckData = False
            Exit Function
        End If

        If Encoding.Length > 50 Then
            ErrorMessage = "Encoding can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        CheckData = True

    End Function

    Public Property RssFeedID() As System.Guid
        Get
            RssFeedID = _RssFeedID
        End Get
        Set(ByVal value As System.Guid)
            _RssFeedID = value

        End Set
    End Property

    Public Property Name() As String
        Get
            ' In VB, a string compared with Nothing is equal for both Nothing and "", so the
            ' getter stores "" in either case and never returns Nothing.
            If _Name = Nothing Then
                _Name = ""
            End If
            Name = _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property Url() As String
        Get
            If _Url = Nothing Then
                _Url = ""
            End If
            Url = _Url
        End Get
        Set(ByVal value As String)
            _Url = value
        End Set
    End Property

    Public Property Website() As String
        Get
            If _Website = Nothing Then
                _Website = ""
            End If
            Website = _Website
        End Get
        Set(ByVal value As String)
            _Website = value
        End Set
    End Property

    Public Property Description() As String
        Get
            If _Description = Nothing Then
                _Description = ""
            End If
            Description = _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Public Property GroupID() As System.Guid
        Get
            GroupID = _GroupID
        End Get
        Set(ByVal value As System.Guid)
            _GroupID = value

        End Set
    End Property

    Public Property NeverClose() As Boolean
        Get
            NeverClose = _NeverClose
        End Get
        Set(ByVal value As Boolean)
            _NeverClose = value
        End Set
    End Property

    Public Property PrivateItem() As Boolean
        Get
            PrivateItem = _PrivateItem
        End Get
        Set(ByVal value As Boolean)
            _PrivateItem = value
        End Set
    End Property

    Public Property UserID() As System.Guid
        Get
            UserID = _UserID
        End Get
        Set(ByVal value As System.Guid)
            _UserID = value

        End Set
    End Property

    Public Property Sequence() As Long
        Get
            Sequence = _Sequence
        End Get
        Set(ByVal value As Long)
            _Sequence = value
        End Set
    End Property

    Public Property RefreshByOpen() As Boolean
        Get
            RefreshByOpen = _RefreshByOpen
        End Get
        Set(ByVal value As Boolean)
            _RefreshByOpen = value
        End Set
    End Property

    Public Property Refresh() As Boolean
        Get
            Refresh = _Refresh
        End Get
        Set(ByVal value As Boolean)
            _Refresh = value
        End Set
    End Property

    Public Property RefreshSeconds() As Long
        Get
            RefreshSeconds = _RefreshSeconds
        End Get
        Set(ByVal value As Long)
            _RefreshSeconds = value
        End Set
    End Property

    Public Property LastUpdate() As String
        Get
            If _LastUpdate = Nothing Then
                _LastUpdate = ""
            End If
            LastUpdate = _LastUpdate
        End Get
        Set(ByVal value As String)
            _LastUpdate = value
        End Set
    End Property

    Public Property WidthTab() As Long
        Get
            WidthTab = _WidthTab
        End Get
        Set(ByVal value As Long)
            _WidthTab = value
        End Set
    End Property

    Public Property AutoOpenlinks() As Boolean
        Get
            AutoOpenlinks = _AutoOpenlinks
        End Get
        Set(ByVal value As Boolean)
            _AutoOpenlinks = value
        End Set
    End Property

    Public Property ImageBlock() As String
        Get
            If _ImageBlock = Nothing Then
                _ImageBlock = ""
            End If
            ImageBlock = _ImageBlock
        End Get
        Set(ByVal value As String)
            _ImageBlock = value
        End Set
    End Property

    Public Property Hidden() As Boolean
        Get
            Hidden = _Hidden
        End Get
        Set(ByVal value As Boolean)
            _Hidden = value
        End Set
    End Property

    Public Property MaxState() As Boolean
        Get
            MaxState = _MaxState
        End Get
        Set(ByVal value As Boolean)
            _MaxState = value
        End Set
    End Property

    Public Property heightScreen() As Long
        Get
            heightScreen = _heightScreen
        End Get
        Set(ByVal value As Long)
            _heightScreen = value
        End Set
    End Property

    Public Property Encoding() As String
        Get
            If _Encoding = Nothing Then
                _Encoding = ""
            End If
            Encoding = _Encoding
        End Get
        Set(ByVal value As String)
            _Encoding = value
        End Set
    End Property

    Public Property GroupIdentifier() As System.Guid
        Get
            GroupIdentifier = _GroupIdentifier
        End Get
        Set(ByVal value As System.Guid)
            _GroupIdentifier = value

        End Set
    End Property

    Function BeforeUpdate() As Boolean

        BeforeUpdate = True

    End Function

    ''' <summary>
    ''' Deletes every row of RssFeed with no condition. The cached GlDataView is not refreshed, so
    ''' call ResetList afterwards to see the empty list.
    ''' </summary>
    Public Function DeleteAll() As Boolean

        Dim CmdString As String
        Dim cmd As OleDbCommand

        Try
            OpenConnection()

            CmdString = "Delete From RssFeed "

            cmd = New OleDbCommand(CmdString, SqlConnection)

            cmd.ExecuteNonQuery()

            DeleteAll = True

        Catch excep As OleDbException
            DeleteAll = False
            ErrorMessage = excep.Message
        End Try

        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes the row whose key is the current RssFeedID. It returns True whenever the statement
    ''' runs, including when no row matched; only an OleDbException gives False.
    ''' </summary>
    Public Function Delete() As Boolean

        Dim CmdString As String
        Dim cmd As OleDbCommand

        Try
            OpenConnection()
            CmdString = "Delete From RssFeed " & _
                        "Where "

            If ClsGlobal.IsSqlServer() = False Then
                CmdString &= " RssFeedID = @RssFeedID"
            Else
                CmdString &= " RssFeedID = ?"
            End If
            cmd = New OleDbCommand(CmdString, SqlConnection)


            cmd.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
            cmd.Parameters("RssFeedID").Value = RssFeedID
            cmd.ExecuteNonQuery()
            Delete = True
        Catch excep As OleDbException
            Delete = False
            ErrorMessage = excep.Message
        End Try

        Closeconnection()

    End Function

    ''' <summary>
    ''' Reads the highest RssFeedID and converts it with CInt. Any exception is swallowed, and the
    ''' function then returns its default of 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim DvwTemp As DataView
            Dim cmd As New OleDbCommand
            cmd.Connection = SqlConnection
            cmd.CommandType = CommandType.Text
            Dim CmdString As String = "Select Max(RssFeedID) as MaxID From RssFeed"
            cmd = New OleDbCommand(CmdString, SqlConnection)
            Dim dad As New OleDbDataAdapter(cmd)
            Dim dst As New DataSet
            dad.Fill(dst)
            If dst.Tables.Count > 0 Then
                DvwTemp = dst.Tables(0).DefaultView

                If DvwTemp.Count = 1 Then
                    GetNewId = CInt(DvwTemp.Item(0)("MaxID"))
                Else

                    GetNewId = 0

                End If
            End If
        Catch
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Loads the first row of the cached list, or inserts a new row when the list is empty.
    ''' GetDefaulValues sets only six fields, so the inserted row also carries whatever other values
    ''' the properties already held. "First" means row 0 of GlDataView, whose order depends on the
    ''' query and on any sort GetNewSequence applied.
    ''' </summary>
    Function FetchFirst() As Boolean

        If DvwRssFeed.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else

            ' The key is read as text and parsed into a Guid before Fetch, whatever type the
            ' column holds.
            FetchFirst = Fetch(New System.Guid(DvwRssFeed.Item(0).Item("RssFeedID").ToString))

        End If

    End Function
    ''' <summary>
    ''' Example: after this call RefreshSeconds is 600 and RefreshByOpen and Refresh are True,
    ''' because Convert.ToBoolean(1) is True; Sequence, WidthTab and heightScreen become 0.
    ''' </summary>
    Sub GetDefaulValues()

        Sequence = System.Convert.ToInt32(0)
        RefreshByOpen = System.Convert.ToBoolean(1)
        Refresh = System.Convert.ToBoolean(1)
        RefreshSeconds = System.Convert.ToInt32(600)
        WidthTab = System.Convert.ToInt32(0)
        heightScreen = System.Convert.ToInt32(0)

    End Sub

    ''' <summary>
    ''' Resets every property to its empty value (Guid.Empty, "", 0, or False) and then applies
    ''' GetDefaulValues, so a cleared object is not all zeros.
    ''' </summary>
    Sub Clear()

        RssFeedID = System.Guid.Empty
        Name = ""
        Url = ""
        Website = ""
        Description = ""
        GroupID = System.Guid.Empty
        ' Nothing assigned to a Boolean is False, so each flag set this way ends up False until
        ' GetDefaulValues runs.
        NeverClose = Nothing
        PrivateItem = Nothing
        UserID = System.Guid.Empty
        Sequence = 0
        RefreshByOpen = Nothing
        Refresh = Nothing
        RefreshSeconds = 0
        LastUpdate = ""
        WidthTab = 0
        AutoOpenlinks = Nothing
        ImageBlock = ""
        Hidden = Nothing
        MaxState = Nothing
        heightScreen = 0
        Encoding = ""
        GroupIdentifier = System.Guid.Empty

        ' Running the defaults last means they override the zeros and Falses just assigned for the
        ' refresh fields.
        GetDefaulValues()

    End Sub

    Sub SaveAll()

    End Sub

    ''' <summary>
    ''' Reloads the cache with no criteria, discarding a filtered view left by UrlExist or by a call
    ''' with criteria.
    ''' </summary>
    Sub ResetList()
        GlDataView = GetListRssFeed()
    End Sub

    ''' <summary>
    ''' Returns the cached list, loading it with no criteria on first use.
    ''' </summary>
    Public Property DvwRssFeed() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListRssFeed()
            End If

            Return GlDataView

        End Get
        Set(ByVal value As DataView)
            ' The setter only shows a message box; the assigned value is ignored, and the cache
            ' can be changed only through ResetList or GetListRssFeed.
            MsgBox("Unexpected")
        End Set
    End Property

    ''' <summary>
    ''' Returns one more than the highest Sequence in a freshly loaded list, or 1 when the list is
    ''' empty. Example: rows with Sequence 4, 1 and 7 sort to 1, 4, 7; the last row gives 7, so 8 is
    ''' returned.
    ''' </summary>
    Private Function GetNewSequence() As Long

        Dim ex As Exception
        Dim lastsequence As Long

        Try
            ResetList()
            ' This open pairs with the Closeconnection below the Try block, because ResetList has
            ' already closed its own connection in forced mode.
            OpenConnection()

            If GlDataView.Count = 0 Then
                lastsequence = 1
                ' Exit Try jumps past End Try, so the empty case still reaches Closeconnection and
                ' returns 1.
                Exit Try
            End If

            ' The sort is applied to the cached view itself, so DvwRssFeed stays ordered by
            ' Sequence afterwards, which changes the row FetchFirst treats as first.
            GlDataView.Sort = "Sequence"
            lastsequence = System.Convert.ToInt64(GlDataView.Item(GlDataView.Count - 1).Item("Sequence"))

            lastsequence = lastsequence + 1

        Catch ex
            ' On an exception, the message is shown in a box and lastsequence keeps the value it
            ' had reached, which is 0 if nothing was read.
            MsgBox(ex.Message)
        End Try

        Closeconnection()
        GetNewSequence = lastsequence

    End Function

    ''' <summary>
    ''' Reports whether any row has exactly this Name. Both Return statements leave before
    ''' Closeconnection, which is reached only when an exception was swallowed; the function then
    ''' returns False.
    ''' </summary>
    Public Function ExistsName(ByVal Name As String) As Boolean
        Try
            OpenConnection()
            Dim cmd As New OleDbCommand
            cmd.Connection = SqlConnection
            cmd.CommandType = CommandType.Text
            Dim CmdString As String = "Select [Name] From RssFeed where Name = ?"
            cmd = New OleDbCommand(CmdString, SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            ' A Nothing argument is searched as "".
            If Name Is Nothing Then
                cmd.Parameters("Name").Value = ""
            Else
                cmd.Parameters("Name").Value = Name
            End If
            Dim dad As New OleDbDataAdapter(cmd)
            Dim dst As New DataSet
            dad.Fill(dst)
            If dst.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Returns the distinct names of groups that have at least one feed, ordered by the Sequence of
    ''' each group's first feed. Example: feeds with Sequence 1 in group A, 2 in B and 3 in A give
    ''' [A, B]. With NoHidden, only feeds whose Hidden is False count.
    ''' </summary>
    Function GrGroupName(ByVal NoHidden As Boolean) As List(Of String)

        OpenConnection()
        Dim cmd As New OleDbCommand


        Dim dvw As DataView
        Dim hs As New Hashtable
        Dim list As New List(Of String)

        cmd.Connection = SqlConnection
        cmd.CommandType = CommandType.Text


        Dim SqlString As String

        ' The inner join drops feeds with no matching Groups row, so they contribute no name.
        SqlString = " Select GroupName From   RssFeed inner join Groups on RssFeed.GroupID = Groups.GroupID "

        If NoHidden Then
            SqlString &= " where Hidden = False "
        End If

        SqlString &= " order by Sequence "

        ' Unlike GetListRssFeed, this SQL always goes through AdaptSql, whatever the connection
        ' string.
        SqlString = ClsGlobal.AdaptSql(SqlString)

        cmd = New OleDbCommand(SqlString, SqlConnection)
        Dim dad As New OleDbDataAdapter(cmd)
        Dim dst As New DataSet
        dad.Fill(dst)
        If dst.Tables.Count > 0 Then

            dvw = dst.Tables(0).DefaultView
            Dim i As Integer
            For i = 0 To dvw.Count - 1

                If IsDBNull(dvw.Item(i).Item("GroupName")) = False Then
                    ' Contains compares against the names already collected, so only the first
                    ' occurrence in Sequence order is kept.
                    If list.Contains(dvw.Item(i).Item("GroupName")) = False Then
                        list.Add(dvw.Item(i).Item("GroupName"))
                    End If
                End If
            Next
        End If
        Closeconnection()
        Return list

    End Function

    ''' <summary>
    ''' Returns one row per group that has feeds, with GroupID and GroupName, ordered by GroupName.
    ''' If the fill yields no table, the result is Nothing.
    ''' </summary>
    Function GetGroupName(ByVal NoHidden As Boolean) As DataView

        OpenConnection()


        Dim cmd As New OleDbCommand
        Dim dvw As DataView
        Dim hs As New Hashtable

        cmd.Connection = SqlConnection
        cmd.CommandType = CommandType.Text


        Dim SqlString As String

        ' With NoHidden, the grouping also includes hidden and the HAVING clause keeps only rows
        ' where it is false, so a group is listed when it has at least one feed that is not
        ' hidden.
        If NoHidden Then
            SqlString = " Select Groups.GroupID, GroupName, hidden  From  Groups  "
            SqlString &= " Inner join  RssFeed  on RssFeed.GroupID = Groups.GroupID " _
                                  & " Group by Groups.GroupID, GroupName  , hidden having hidden = false order by GroupName"
        Else
            SqlString = " Select Groups.GroupID, GroupName From  Groups  "
            SqlString &= " Inner join  RssFeed  on RssFeed.GroupID = Groups.GroupID " _
                                  & " Group by Groups.GroupID, GroupName order by GroupName"
        End If

        SqlString = ClsGlobal.AdaptSql(SqlString)

        cmd = New OleDbCommand(SqlString, SqlConnection)
        Dim dad As New OleDbDataAdapter(cmd)
        Dim dst As New DataSet
        dad.Fill(dst)
        If dst.Tables.Count > 0 Then
            dvw = dst.Tables(0).DefaultView

        End If
        Closeconnection()
        Return dvw

    End Function

    ''' <summary>
    ''' Copies rows from another view into RssFeed, skipping any whose key already exists; existing
    ''' rows are not updated. Each new row starts from Fetch's cleared and defaulted state, takes
    ''' every source column that exists and is not NULL, and is inserted through AddNew.
    ''' </summary>
    Function ImportDataView(ByVal Dvw As DataView)

        NoNewGuid = True

        Dim i As Integer
        ' NoNewGuid stays True for the whole loop so that each AddNew keeps the source row's key.
        For i = 0 To Dvw.Count - 1

            ' The key column must be present and readable as a Guid string, because it is parsed
            ' before any FieldExist check.
            RssFeedID = New System.Guid(CType(Dvw.Item(i).Item("RssFeedID"), String))
            ' A failed Fetch has already cleared the properties and applied defaults, so source
            ' columns that are missing or NULL fall back to those values.
            If Fetch(RssFeedID) = False Then
                '    Require primary key DEFINED in the query on the Select Statement to include this test 
                If FieldExist("RssFeedID", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("RssFeedID")) = False Then
                        RssFeedID = New System.Guid(CType(Dvw.Item(i).Item("RssFeedID"), String))
                    End If
                End If
                If FieldExist("Name", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("Name")) = False Then
                        Name = CType(Dvw.Item(i).Item("Name"), String)
                    End If
                End If
                If FieldExist("Url", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("Url")) = False Then
                        Url = CType(Dvw.Item(i).Item("Url"), String)
                    End If
                End If
                If FieldExist("Website", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("Website")) = False Then
                        Website = CType(Dvw.Item(i).Item("Website"), String)
                    End If
                End If
                If FieldExist("Description", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("Description")) = False Then
                        Description = CType(Dvw.Item(i).Item("Description"), String)
                    End If
                End If
                If FieldExist("GroupID", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("GroupID")) = False Then
                        GroupID = New System.Guid(CType(Dvw.Item(i).Item("GroupID"), String))
                    End If
                End If
                If FieldExist("NeverClose", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("NeverClose")) = False Then
                        NeverClose = CType(Dvw.Item(i).Item("NeverClose"), Boolean)
                    End If
                End If
                If FieldExist("PrivateItem", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("PrivateItem")) = False Then
                        PrivateItem = CType(Dvw.Item(i).Item("PrivateItem"), Boolean)
                    End If
                End If
                If FieldExist("UserID", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("UserID")) = False Then
                        UserID = New System.Guid(CType(Dvw.Item(i).Item("UserID"), String))
                    End If
                End If
                If FieldExist("Sequence", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("Sequence")) = False Then
                        ' This value is copied but then replaced in AddNew by GetNewSequence.
                        Sequence = CType(Dvw.Item(i).Item("Sequence"), Long)
                    End If
                End If
                If FieldExist("RefreshByOpen", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("RefreshByOpen")) = False Then
                        RefreshByOpen = CType(Dvw.Item(i).Item("RefreshByOpen"), Boolean)
                    End If
                End If
                If FieldExist("Refresh", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("Refresh")) = False Then
                        Refresh = CType(Dvw.Item(i).Item("Refresh"), Boolean)
                    End If
                End If
                If FieldExist("RefreshSeconds", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("RefreshSeconds")) = False Then
                        RefreshSeconds = CType(Dvw.Item(i).Item("RefreshSeconds"), Long)
                    End If
                End If
                If FieldExist("LastUpdate", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("LastUpdate")) = False Then
                        LastUpdate = CType(Dvw.Item(i).Item("LastUpdate"), String)
                    End If
                End If
                If FieldExist("WidthTab", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("WidthTab")) = False Then
                        WidthTab = CType(Dvw.Item(i).Item("WidthTab"), Long)
                    End If
                End If
                If FieldExist("AutoOpenlinks", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("AutoOpenlinks")) = False Then
                        AutoOpenlinks = CType(Dvw.Item(i).Item("AutoOpenlinks"), Boolean)
                    End If
                End If
                If FieldExist("ImageBlock", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("ImageBlock")) = False Then
                        ImageBlock = CType(Dvw.Item(i).Item("ImageBlock"), String)
                    End If
                End If
                If FieldExist("Hidden", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("Hidden")) = False Then
                        Hidden = CType(Dvw.Item(i).Item("Hidden"), Boolean)
                    End If
                End If
                If FieldExist("MaxState", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("MaxState")) = False Then
                        MaxState = CType(Dvw.Item(i).Item("MaxState"), Boolean)
                    End If
                End If
                If FieldExist("heightScreen", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("heightScreen")) = False Then
                        heightScreen = CType(Dvw.Item(i).Item("heightScreen"), Long)
                    End If
                End If
                If FieldExist("Encoding", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("Encoding")) = False Then
                        Encoding = CType(Dvw.Item(i).Item("Encoding"), String)
                    End If
                End If
                If FieldExist("GroupIdentifier", Dvw) Then
                    If IsDBNull(Dvw.Item(i).Item("GroupIdentifier")) = False Then
                        GroupIdentifier = New System.Guid(CType(Dvw.Item(i).Item("GroupIdentifier"), String))
                    End If
                End If
                ' The result of AddNew is not checked; a failed insert leaves its reason in
                ' ErrorMessage and the loop moves on to the next row.
                AddNew()
            End If

        Next

        ' Restoring the flag makes later AddNew calls generate fresh keys again.
        NoNewGuid = False

    End Function

    ''' <summary>
    ''' Matches a column name against the view's underlying table without regard to case. Example:
    ''' "rssfeedid" matches the column "RssFeedID".
    ''' </summary>
    Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        Dim i As Integer
        For i = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns(i).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function

    Private _noNewguid As Boolean

    ''' <summary>
    ''' When True, AddNew inserts RssFeedID as it is instead of generating a new one; ImportDataView
    ''' sets it for the length of its loop.
    ''' </summary>
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal value As Boolean)
            _noNewguid = value
        End Set
    End Property


    '' the feed with this url is saved in guid
    Function UrlExist(ByVal url As String, ByRef Feedid As System.Guid) As Boolean

        ' Single quotes are doubled so the URL stays one SQL string literal; for example, it's
        ' becomes 'it''s'. This call also replaces the cached GlDataView with the filtered result.
        Dim dvw As DataView = GetListRssFeed(" url = '" & Replace(url, "'", "''") & "'")

        If dvw.Count = 0 Then
            Return False
        End If

        ' Only the first match is reported through the ByRef argument; Feedid is left unchanged
        ' when nothing matches.
        Feedid = dvw.Item(0).Item("RssFeedID")
        Return True


    End Function


    ''' <summary>
    ''' Sets GroupIdentifier to '' on every row carrying the given value. Only OleDbException is
    ''' caught, and its message is kept in ErrorMessage.
    ''' </summary>
    Public Function SetGuidToNothing(ByVal Uniqueidentifier As System.Guid) As Boolean

        Try
            Dim strSQL As String

            OpenConnection()
            ' The Guid is placed in the SQL text as an ODBC-style {guid {...}} literal built from
            ' its ToString form, instead of being bound as a parameter.
            strSQL = "UPDATE RssFeed SET GroupIdentifier = '' where GroupIdentifier = {guid {" & Uniqueidentifier.ToString & "}}"
            Dim cmd As OleDbCommand
            cmd = New OleDbCommand(strSQL, SqlConnection)
            cmd.ExecuteNonQuery()

        Catch excep As OleDbException
            ErrorMessage = excep.Message
        End Try
        Closeconnection()

    End Function

End Class
