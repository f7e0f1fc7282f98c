' Maps one row of the SearchRobots table onto properties and moves it to and from the database
' through OleDb. Fetch loads a row by ID, AddNew and Update write the current property values,
' Delete and DeleteAll remove rows, and the list methods return DataViews for display. Each
' database method brackets its work with OpenConnection and Closeconnection, and whether the
' connection really closes depends on _forcenew, which a constructor argument or a "Server=tcp"
' connection string turns on. Writes pass CheckData first and, when DefaultValue is set,
' DefaultRestore clears that flag on the other rows. GlDataView caches the last list query, which
' DvwSearchRobots, ResetList and GetNewSequence share, and ImportDataView sets NoNewGuid so AddNew
' keeps imported IDs.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports CommonLib

''' <summary>
''' Each instance holds one record's values plus its own connection and cached list, so a Fetch or
''' Clear replaces whatever the properties held before.
''' </summary>
Public Class ClsSearchRobots
    ' local variable to hold property value
    Public XmlFileName As String
    'Variable to hold dataview result
    Private GlDataView As DataView
    ''' <summary>
    ''' Backing fields for the column properties. The string fields start as "" and their getters
    ''' turn Nothing back into "".
    ''' </summary>
    Private _SearchRobotsID As Guid
    Private _Name As String = ""
    Private _Url As String = ""
    Private _DualView As Boolean
    Private _GroupID As Guid
    Private _RemoveTabs As Boolean
    Private _AutoLoad As Boolean
    Private _OpenLinksNewScreen As Boolean
    Private _TitleTag As String = ""
    Private _NeverClose As Boolean
    Private _PrivateItem As Boolean
    Private _UserID As Guid
    Private _Sequence As Int64
    Private _Description As String = ""
    Private _ImageBlock As String = ""
    Private _DefaultValue As Boolean
    Private _WidthTab As Int64
    Private _Hidden As Boolean
    Private _DualWidth As Double
    Private _OpenRssFeeds As Boolean
    ''' <summary>
    ''' OpenConnection replaces this object on every call, either with a fresh connection it opens
    ''' itself or with the one ClsGlobal.GetConnection returns, so the instance created here is
    ''' discarded on first use.
    ''' </summary>
    Public SqlConnection As New OleDb.OleDbConnection
    ''' <summary>
    ''' Holds the text of the last failure from CheckData or from a caught OleDbException. It is not
    ''' cleared on success, so it only describes the call that last returned False.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    ''' <summary>
    ''' Empty means OpenConnection falls back to ClsGlobal.GetConnectionString or
    ''' ClsGlobal.GetConnection. On the private-connection path, OpenConnection writes the global
    ''' string back into this property.
    ''' </summary>
    Private _ConnectionStringDatabase As String = ""
    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal value As String)
            _ConnectionStringDatabase = value
        End Set
    End Property
    ''' <summary>
    ''' When True, every operation opens its own connection and Closeconnection really closes it.
    ''' When False, Closeconnection leaves the connection from ClsGlobal.GetConnection open.
    ''' OpenConnection also turns this on for good once it sees a "Server=tcp" string.
    ''' </summary>
    Private _forcenew As Boolean
    ''' <summary>
    ''' Passing fore = True forces a private connection per operation from the start, whatever the
    ''' connection string looks like.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub
    Public Sub New(ByVal ConnectionString As String)
        _ConnectionStringDatabase = ConnectionString
    End Sub
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Asks for at most one ID row and returns True when it exists. If the adapter yields no table
    ''' the result stays at the default False, and any exception also gives False after closing.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim cm As New OleDb.OleDbCommand
            Dim dtb As DataView
            Dim sSql As String
            Dim dts As DataSet
            Dim adp As OleDb.OleDbDataAdapter
            cm.Connection = SqlConnection

            cm.CommandType = CommandType.Text
            sSql = "Select Top 1 SearchRobotsID from SearchRobots"
            cm.CommandText = sSql
            adp = New OleDb.OleDbDataAdapter(cm)
            dts = New DataSet
            adp.Fill(dts)
            If dts.Tables.Count > 0 Then
                dtb = dts.Tables(0).DefaultView
                If dtb.Count > 0 Then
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
    ''' When non-empty, this replaces the whole base query in GetListSearchRobots. It must therefore
    ''' select the columns callers read, and it must have no Where clause of its own if a Criteria
    ''' string will be appended.
    ''' </summary>
    Private _SqlSpecial As String = ""
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal value As String)
            _SqlSpecial = value
        End Set
    End Property
    ''' <summary>
    ''' Builds the list query, runs it, caches the resulting view in GlDataView and also returns it.
    ''' Criteria is appended verbatim after " Where ", so it must be a bare condition such as
    ''' "Hidden = False", and it is not parameterised. Returns Nothing when the adapter produces no
    ''' table.
    ''' </summary>
    Public Function GetListSearchRobots(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim cm As New OleDb.OleDbCommand
        Dim dtb As DataView
        Dim sSql As String
        Dim dts As DataSet
        Dim adp As OleDb.OleDbDataAdapter
        dtb = Nothing
        cm.Connection = SqlConnection
        cm.CommandType = CommandType.Text
        ' The default query left-joins Groups, so robots without a matching group still appear
        ' with a null GroupsGroupName.
        If SqlSpecial = "" Then
            sSql = "Select  SearchRobots.* "
            sSql &= ", Groups.GroupName as GroupsGroupName "
            sSql &= " From  SearchRobots "
            sSql &= " left join  Groups on SearchRobots.GroupID = Groups.GroupID "
        Else
            sSql = SqlSpecial
        End If
        If Criteria <> "" Then
            sSql &= " Where " & Criteria
        End If
        ' For non-administrators the finished SQL, including any Criteria, is handed to
        ' ClsCriteria, and its SqlOutput replaces the text.
        If user.Administrator = False Then
            Dim Cr As New ClsCriteria(sSql)
            Cr.AddWhere("SearchRobots", "SearchRobotsID")
            sSql = Cr.SqlOutput
        End If
        ' AdaptSql is applied only when this instance targets a database other than
        ' ClsGlobal.ConnectionDatabase; for that one the text is sent unchanged.
        If ConnectionStringDatabase = Global.Crm.ClsGlobal.ConnectionDatabase Then
            cm.CommandText = sSql
        Else
            cm.CommandText = Global.Crm.ClsGlobal.AdaptSql(sSql)
        End If
        adp = New OleDb.OleDbDataAdapter(cm)
        dts = New DataSet
        Try
            adp.Fill(dts)
        Catch
            Closeconnection()
            Throw
        End Try
        If dts.Tables.Count > 0 Then
            dtb = dts.Tables(0).DefaultView
        End If
        'all the data is now in "dtb"
        GlDataView = dtb
        Dim ReturnGetListSearchRobots As DataView = dtb
        Closeconnection()
        Return ReturnGetListSearchRobots
    End Function
    ''' <summary>
    ''' Closes only private connections, that is when _forcenew is set. A connection handed out by
    ''' ClsGlobal.GetConnection is left open for its owner.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew AndAlso SqlConnection.State = ConnectionState.Open Then
            SqlConnection.Close()
        End If
    End Function
    ''' <summary>
    ''' Picks the connection string, this instance's or the global default, then either opens a
    ''' fresh OleDbConnection or takes one from ClsGlobal.GetConnection.
    ''' </summary>
    Private Sub OpenConnection()
        Dim sCon As String
        If ConnectionStringDatabase = "" Then
            sCon = Global.Crm.ClsGlobal.GetConnectionString()
        Else
            sCon = ConnectionStringDatabase
        End If
        ' Case-insensitive test: "server=TCP:..." upper-cases to "SERVER=TCP:...", so InStr
        ' returns a non-zero position and private connections are forced. The flag is never reset
        ' afterwards.
        If InStr(1, sCon.ToUpper, "Server=tcp".ToUpper) <> 0 Then
            _forcenew = True
        End If
        If _forcenew Then
            ' An already open private connection is reused, so a second OpenConnection inside one
            ' operation does not reconnect; only a closed one is replaced by a new object.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDb.OleDbConnection
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = Global.Crm.ClsGlobal.GetConnectionString()
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            If ConnectionStringDatabase <> "" Then
                SqlConnection = Global.Crm.ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = Global.Crm.ClsGlobal.GetConnection()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes every property back to the row whose key equals SearchRobotsID. CheckData first
    ''' rejects over-long strings before anything is sent. DefaultRestore may then clear
    ''' DefaultValue on all rows, and only after that does the update run, so if the update fails
    ''' the earlier reset stays in place.
    ''' </summary>
    Public Function Update() As Boolean
        If CheckData() <> True Then
            Return False
        End If
        DefaultRestore()
        Try
            Dim cr As New CryptoCore
            OpenConnection()
            Dim sSql As String
            sSql = "Update SearchRobots Set"
            ' When IsSqlServer is False the SQL uses @-named placeholders, otherwise ? markers.
            ' OleDb binds parameters by position in both cases, so the Parameters.Add calls below
            ' must keep exactly this column order, with SearchRobotsID last.
            If Crm.ClsGlobal.IsSqlServer = False Then
                sSql &= "[Name] = @Name,"
                sSql &= "[Url] = @Url,"
                sSql &= "[DualView] = @DualView,"
                sSql &= "[GroupID] = @GroupID,"
                sSql &= "[RemoveTabs] = @RemoveTabs,"
                sSql &= "[AutoLoad] = @AutoLoad,"
                sSql &= "[OpenLinksNewScreen] = @OpenLinksNewScreen,"
                sSql &= "[TitleTag] = @TitleTag,"
                sSql &= "[NeverClose] = @NeverClose,"
                sSql &= "[PrivateItem] = @PrivateItem,"
                sSql &= "[UserID] = @UserID,"
                sSql &= "[Sequence] = @Sequence,"
                sSql &= "[Description] = @Description,"
                sSql &= "[ImageBlock] = @ImageBlock,"
                sSql &= "[DefaultValue] = @DefaultValue,"
                sSql &= "[WidthTab] = @WidthTab,"
                sSql &= "[Hidden] = @Hidden,"
                sSql &= "[DualWidth] = @DualWidth,"
                sSql &= "[OpenRssFeeds] = @OpenRssFeeds"
            Else
                sSql &= "[Name] = ?,"
                sSql &= "[Url] = ?,"
                sSql &= "[DualView] = ?,"
                sSql &= "[GroupID] = ?,"
                sSql &= "[RemoveTabs] = ?,"
                sSql &= "[AutoLoad] = ?,"
                sSql &= "[OpenLinksNewScreen] = ?,"
                sSql &= "[TitleTag] = ?,"
                sSql &= "[NeverClose] = ?,"
                sSql &= "[PrivateItem] = ?,"
                sSql &= "[UserID] = ?,"
                sSql &= "[Sequence] = ?,"
                sSql &= "[Description] = ?,"
                sSql &= "[ImageBlock] = ?,"
                sSql &= "[DefaultValue] = ?,"
                sSql &= "[WidthTab] = ?,"
                sSql &= "[Hidden] = ?,"
                sSql &= "[DualWidth] = ?,"
                sSql &= "[OpenRssFeeds] = ?"
            End If
            ' The key condition comes after all the Set columns, which is why its parameter is
            ' added last below.
            If Crm.ClsGlobal.IsSqlServer = False Then sSql &= " Where [SearchRobotsID] = @SearchRobotsID" Else sSql &= " Where [SearchRobotsID] = ?"
            Dim cmd As New OleDb.OleDbCommand(sSql, SqlConnection)
            cmd.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
            ' The sizes 50, 250, 10 and 255 for Name, Url, TitleTag and ImageBlock match the
            ' limits CheckData enforces, so a value that passed CheckData fits its parameter.
            cmd.Parameters("Name").Size = 50
            ' Empty strings are stored as NULL. Fetch leaves a property at "" when it reads NULL,
            ' so "" and NULL come back as the same value.
            If Name <> "" Then
                cmd.Parameters("Name").Value = Name
            Else
                cmd.Parameters("Name").Value = DBNull.Value
            End If
            cmd.Parameters.Add(New OleDb.OleDbParameter("Url", OleDb.OleDbType.VarWChar))
            cmd.Parameters("Url").Size = 250
            If Url <> "" Then
                cmd.Parameters("Url").Value = Url
            Else
                cmd.Parameters("Url").Value = DBNull.Value
            End If
            cmd.Parameters.Add(New OleDb.OleDbParameter("DualView", OleDb.OleDbType.Boolean))
            cmd.Parameters("DualView").Value = DualView
            cmd.Parameters.Add(New OleDb.OleDbParameter("GroupID", OleDb.OleDbType.Guid, 8, "GroupID"))
            cmd.Parameters("GroupID").Value = GroupID
            cmd.Parameters.Add(New OleDb.OleDbParameter("RemoveTabs", OleDb.OleDbType.Boolean))
            cmd.Parameters("RemoveTabs").Value = RemoveTabs
            cmd.Parameters.Add(New OleDb.OleDbParameter("AutoLoad", OleDb.OleDbType.Boolean))
            cmd.Parameters("AutoLoad").Value = AutoLoad
            cmd.Parameters.Add(New OleDb.OleDbParameter("OpenLinksNewScreen", OleDb.OleDbType.Boolean))
            cmd.Parameters("OpenLinksNewScreen").Value = OpenLinksNewScreen
            cmd.Parameters.Add(New OleDb.OleDbParameter("TitleTag", OleDb.OleDbType.VarWChar))
            cmd.Parameters("TitleTag").Size = 10
            If TitleTag <> "" Then
                cmd.Parameters("TitleTag").Value = TitleTag
            Else
                cmd.Parameters("TitleTag").Value = DBNull.Value
            End If
            cmd.Parameters.Add(New OleDb.OleDbParameter("NeverClose", OleDb.OleDbType.Boolean))
            cmd.Parameters("NeverClose").Value = NeverClose
            cmd.Parameters.Add(New OleDb.OleDbParameter("PrivateItem", OleDb.OleDbType.Boolean))
            cmd.Parameters("PrivateItem").Value = PrivateItem
            cmd.Parameters.Add(New OleDb.OleDbParameter("UserID", OleDb.OleDbType.Guid, 8, "UserID"))
            cmd.Parameters("UserID").Value = UserID
            cmd.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
            cmd.Parameters("Sequence").Value = Sequence
            cmd.Parameters.Add(New OleDb.OleDbParameter("Description", OleDb.OleDbType.VarWChar))
            ' Description has no length limit in CheckData, and its parameter size stays at 0.
            cmd.Parameters("Description").Size = 0
            If Description <> "" Then
                cmd.Parameters("Description").Value = Description
            Else
                cmd.Parameters("Description").Value = DBNull.Value
            End If
            cmd.Parameters.Add(New OleDb.OleDbParameter("ImageBlock", OleDb.OleDbType.VarWChar))
            cmd.Parameters("ImageBlock").Size = 255
            If ImageBlock <> "" Then
                cmd.Parameters("ImageBlock").Value = ImageBlock
            Else
                cmd.Parameters("ImageBlock").Value = DBNull.Value
            End If
            cmd.Parameters.Add(New OleDb.OleDbParameter("DefaultValue", OleDb.OleDbType.Boolean))
            cmd.Parameters("DefaultValue").Value = DefaultValue
            cmd.Parameters.Add(New OleDb.OleDbParameter("WidthTab", OleDb.OleDbType.Integer))
            cmd.Parameters("WidthTab").Value = WidthTab
            cmd.Parameters.Add(New OleDb.OleDbParameter("Hidden", OleDb.OleDbType.Boolean))
            cmd.Parameters("Hidden").Value = Hidden
            cmd.Parameters.Add(New OleDb.OleDbParameter("DualWidth", OleDb.OleDbType.Double))
            cmd.Parameters("DualWidth").Precision = 15
            cmd.Parameters("DualWidth").Value = DualWidth
            cmd.Parameters.Add(New OleDb.OleDbParameter("OpenRssFeeds", OleDb.OleDbType.Boolean))
            cmd.Parameters("OpenRssFeeds").Value = OpenRssFeeds
            cmd.Parameters.Add(New OleDb.OleDbParameter("SearchRobotsID", OleDb.OleDbType.Guid, 8, "SearchRobotsID"))
            cmd.Parameters("SearchRobotsID").Value = SearchRobotsID

            ' The affected row count is ignored, so an ID with no matching row still returns True.
            cmd.ExecuteNonQuery()
            Update = True
        Catch ex As OleDb.OleDbException
            Update = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Inserts the current properties as a new row and returns True on success. Like Update, it
    ''' validates first and runs DefaultRestore. It then takes Sequence from GetNewSequence,
    ''' overwriting any value the caller set.
    ''' </summary>
    Public Function AddNew() As Boolean
        If CheckData() <> True Then
            Return False
        End If
        DefaultRestore()
        Dim cr As New CryptoCore
        OpenConnection()
        ' GetNewSequence reloads the list and ends with Closeconnection, which closes a private
        ' connection. OpenConnection is therefore called again before the insert uses
        ' SqlConnection.
        Sequence = GetNewSequence()
        OpenConnection()
        Dim sSql As String
        sSql = "Insert Into SearchRobots (  [SearchRobotsID],"
        sSql &= "  [Name],"
        sSql &= "  [Url],"
        sSql &= "  [DualView],"
        sSql &= "  [GroupID],"
        sSql &= "  [RemoveTabs],"
        sSql &= "  [AutoLoad],"
        sSql &= "  [OpenLinksNewScreen],"
        sSql &= "  [TitleTag],"
        sSql &= "  [NeverClose],"
        sSql &= "  [PrivateItem],"
        sSql &= "  [UserID],"
        sSql &= "  [Sequence],"
        sSql &= "  [Description],"
        sSql &= "  [ImageBlock],"
        sSql &= "  [DefaultValue],"
        sSql &= "  [WidthTab],"
        sSql &= "  [Hidden],"
        sSql &= "  [DualWidth],"
        sSql &= "  [OpenRssFeeds])"
        ' The placeholder style follows IsSqlServer, as in Update. The 20 parameters below are
        ' bound by position and must follow the column list above, with SearchRobotsID first.
        If Global.Crm.ClsGlobal.IsSqlServer = False Then
            sSql &= "Values ( @SearchRobotsID , " & _
" @Name , " & _
" @Url , " & _
" @DualView , " & _
" @GroupID , " & _
" @RemoveTabs , " & _
" @AutoLoad , " & _
" @OpenLinksNewScreen , " & _
" @TitleTag , " & _
" @NeverClose , " & _
" @PrivateItem , " & _
" @UserID , " & _
" @Sequence , " & _
" @Description , " & _
" @ImageBlock , " & _
" @DefaultValue , " & _
" @WidthTab , " & _
" @Hidden , " & _
" @DualWidth , " & _
" @OpenRssFeeds )"
        Else
            sSql &= "Values ( ?, " & _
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
        Dim cmd As New OleDb.OleDbCommand(sSql, SqlConnection)

        cmd.Parameters.Add(New OleDb.OleDbParameter("SearchRobotsID", OleDb.OleDbType.Guid, 8, "SearchRobotsID"))
        ' Normally a fresh Guid is generated and written back to SearchRobotsID, so the caller can
        ' read the new key. With NoNewGuid set, as ImportDataView does, the existing
        ' SearchRobotsID is inserted unchanged.
        If NoNewGuid = False Then
            Dim myGuid As Guid = Guid.NewGuid()
            cmd.Parameters("SearchRobotsID").Value = myGuid
            SearchRobotsID = myGuid
        Else
            cmd.Parameters("SearchRobotsID").Value = SearchRobotsID
        End If
        cmd.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
        cmd.Parameters("Name").Size = 50
        If Name <> "" Then
            cmd.Parameters("Name").Value = Name
        Else
            cmd.Parameters("Name").Value = DBNull.Value
        End If
        cmd.Parameters.Add(New OleDb.OleDbParameter("Url", OleDb.OleDbType.VarWChar))
        cmd.Parameters("Url").Size = 250
        If Url <> "" Then
            cmd.Parameters("Url").Value = Url
        Else
            cmd.Parameters("Url").Value = DBNull.Value
        End If
        cmd.Parameters.Add(New OleDb.OleDbParameter("DualView", OleDb.OleDbType.Boolean))
        cmd.Parameters("DualView").Value = DualView
        cmd.Parameters.Add(New OleDb.OleDbParameter("GroupID", OleDb.OleDbType.Guid, 8, "GroupID"))
        cmd.Parameters("GroupID").Value = GroupID
        cmd.Parameters.Add(New OleDb.OleDbParameter("RemoveTabs", OleDb.OleDbType.Boolean))
        cmd.Parameters("RemoveTabs").Value = RemoveTabs
        cmd.Parameters.Add(New OleDb.OleDbParameter("AutoLoad", OleDb.OleDbType.Boolean))
        cmd.Parameters("AutoLoad").Value = AutoLoad
        cmd.Parameters.Add(New OleDb.OleDbParameter("OpenLinksNewScreen", OleDb.OleDbType.Boolean))
        cmd.Parameters("OpenLinksNewScreen").Value = OpenLinksNewScreen
        cmd.Parameters.Add(New OleDb.OleDbParameter("TitleTag", OleDb.OleDbType.VarWChar))
        cmd.Parameters("TitleTag").Size = 10
        If TitleTag <> "" Then
            cmd.Parameters("TitleTag").Value = TitleTag
        Else
            cmd.Parameters("TitleTag").Value = DBNull.Value
        End If
        cmd.Parameters.Add(New OleDb.OleDbParameter("NeverClose", OleDb.OleDbType.Boolean))
        cmd.Parameters("NeverClose").Value = NeverClose
        cmd.Parameters.Add(New OleDb.OleDbParameter("PrivateItem", OleDb.OleDbType.Boolean))
        cmd.Parameters("PrivateItem").Value = PrivateItem
        cmd.Parameters.Add(New OleDb.OleDbParameter("UserID", OleDb.OleDbType.Guid, 8, "UserID"))
        cmd.Parameters("UserID").Value = UserID
        cmd.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
        cmd.Parameters("Sequence").Value = Sequence
        cmd.Parameters.Add(New OleDb.OleDbParameter("Description", OleDb.OleDbType.VarWChar))
        cmd.Parameters("Description").Size = 0
        If Description <> "" Then
            cmd.Parameters("Description").Value = Description
        Else
            cmd.Parameters("Description").Value = DBNull.Value
        End If
        cmd.Parameters.Add(New OleDb.OleDbParameter("ImageBlock", OleDb.OleDbType.VarWChar))
        cmd.Parameters("ImageBlock").Size = 255
        If ImageBlock <> "" Then
            cmd.Parameters("ImageBlock").Value = ImageBlock
        Else
            cmd.Parameters("ImageBlock").Value = DBNull.Value
        End If
        cmd.Parameters.Add(New OleDb.OleDbParameter("DefaultValue", OleDb.OleDbType.Boolean))
        cmd.Parameters("DefaultValue").Value = DefaultValue
        cmd.Parameters.Add(New OleDb.OleDbParameter("WidthTab", OleDb.OleDbType.Integer))
        cmd.Parameters("WidthTab").Value = WidthTab
        cmd.Parameters.Add(New OleDb.OleDbParameter("Hidden", OleDb.OleDbType.Boolean))
        cmd.Parameters("Hidden").Value = Hidden
        cmd.Parameters.Add(New OleDb.OleDbParameter("DualWidth", OleDb.OleDbType.Double))
        cmd.Parameters("DualWidth").Precision = 15
        cmd.Parameters("DualWidth").Value = DualWidth
        cmd.Parameters.Add(New OleDb.OleDbParameter("OpenRssFeeds", OleDb.OleDbType.Boolean))
        cmd.Parameters("OpenRssFeeds").Value = OpenRssFeeds
        'Insert

        Try
            cmd.ExecuteNonQuery()
            AddNew = True
        Catch Ex As OleDb.OleDbException
            Dim X As String
            X = Ex.Message
            AddNew = False
            ErrorMessage = Ex.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Loads the row with the given ID into the properties and returns True only when exactly one
    ''' row comes back. Clear runs first, so NULL columns keep cleared defaults rather than values
    ''' from an earlier fetch. A fetch that finds nothing leaves the object cleared.
    ''' </summary>
    Public Function Fetch(ByVal SearchRobotsID As Guid) As Boolean
        Try
            Clear()
            OpenConnection()
            Dim cmd As New OleDb.OleDbCommand
            Dim dtb As DataView
            Dim sSql As String
            Dim dts As DataSet
            Dim adp As OleDb.OleDbDataAdapter
            cmd.Connection = SqlConnection

            cmd.CommandType = CommandType.Text
            ' The parameter shadows the property here, so this puts back the requested ID after
            ' Clear emptied it. A fetch that finds no row therefore still leaves SearchRobotsID
            ' set to the requested value.
            _SearchRobotsID = SearchRobotsID
            If Crm.ClsGlobal.IsSqlServer = False Then
                sSql = "Select * From SearchRobots where 		SearchRobotsID = @SearchRobotsID"
            Else
                sSql = "Select * From SearchRobots where 		SearchRobotsID = ?"
            End If
            cmd = New OleDb.OleDbCommand(sSql, SqlConnection)

            cmd.Parameters.Add(New OleDb.OleDbParameter("SearchRobotsID", OleDb.OleDbType.Guid, 8, "SearchRobotsID"))

            cmd.Parameters("SearchRobotsID").Value = SearchRobotsID

            adp = New OleDb.OleDbDataAdapter(cmd)
            dts = New DataSet
            adp.Fill(dts)
            If dts.Tables.Count > 0 Then
                dtb = dts.Tables(0).DefaultView
                If dtb.Count = 1 Then
                    If Not IsDBNull(dtb.Item(0)("SearchRobotsID")) Then
                        ' The column value is turned into text by GuidConverter and parsed back
                        ' into a Guid. The same pattern is used for GroupID and UserID.
                        Dim gconv As New GuidConverter
                        SearchRobotsID = New Guid(gconv.ConvertToString(dtb.Item(0)("SearchRobotsID")))
                    End If


                    If Not IsDBNull(dtb.Item(0)("Name")) Then
                        Name = Convert.ToString(dtb.Item(0)("Name"))
                    End If

                    If Not IsDBNull(dtb.Item(0)("Url")) Then
                        Url = Convert.ToString(dtb.Item(0)("Url"))
                    End If

                    If Not IsDBNull(dtb.Item(0)("DualView")) Then
                        DualView = Convert.ToBoolean(dtb.Item(0)("DualView"))
                    End If


                    If Not IsDBNull(dtb.Item(0)("GroupID")) Then
                        Dim gconv As New GuidConverter
                        GroupID = New Guid(gconv.ConvertToString(dtb.Item(0)("GroupID")))
                    End If


                    If Not IsDBNull(dtb.Item(0)("RemoveTabs")) Then
                        RemoveTabs = Convert.ToBoolean(dtb.Item(0)("RemoveTabs"))
                    End If

                    If Not IsDBNull(dtb.Item(0)("AutoLoad")) Then
                        AutoLoad = Convert.ToBoolean(dtb.Item(0)("AutoLoad"))
                    End If

                    If Not IsDBNull(dtb.Item(0)("OpenLinksNewScreen")) Then
                        OpenLinksNewScreen = Convert.ToBoolean(dtb.Item(0)("OpenLinksNewScreen"))
                    End If

                    If Not IsDBNull(dtb.Item(0)("TitleTag")) Then
                        TitleTag = Convert.ToString(dtb.Item(0)("TitleTag"))
                    End If

                    If Not IsDBNull(dtb.Item(0)("NeverClose")) Then
                        NeverClose = Convert.ToBoolean(dtb.Item(0)("NeverClose"))
                    End If

                    If Not IsDBNull(dtb.Item(0)("PrivateItem")) Then
                        PrivateItem = Convert.ToBoolean(dtb.Item(0)("PrivateItem"))
                    End If


                    If Not IsDBNull(dtb.Item(0)("UserID")) Then
                        Dim gconv As New GuidConverter
                        UserID = New Guid(gconv.ConvertToString(dtb.Item(0)("UserID")))
                    End If


                    ' Convert.ToInt32 throws OverflowException for stored values outside the Int32
                    ' range. Only OleDbException is caught below, so such an error reaches the
                    ' caller; WidthTab is read the same way.
                    If Not IsDBNull(dtb.Item(0)("Sequence")) Then
                        Sequence = Convert.ToInt32(dtb.Item(0)("Sequence"))
                    End If

                    If Not IsDBNull(dtb.Item(0)("Description")) Then
                        Description = Convert.ToString(dtb.Item(0)("Description"))
                    End If

                    If Not IsDBNull(dtb.Item(0)("ImageBlock")) Then
                        ImageBlock = Convert.ToString(dtb.Item(0)("ImageBlock"))
                    End If

                    If Not IsDBNull(dtb.Item(0)("DefaultValue")) Then
                        DefaultValue = Convert.ToBoolean(dtb.Item(0)("DefaultValue"))
                    End If

                    If Not IsDBNull(dtb.Item(0)("WidthTab")) Then
                        WidthTab = Convert.ToInt32(dtb.Item(0)("WidthTab"))
                    End If

                    If Not IsDBNull(dtb.Item(0)("Hidden")) Then
                        Hidden = Convert.ToBoolean(dtb.Item(0)("Hidden"))
                    End If

                    If Not IsDBNull(dtb.Item(0)("DualWidth")) Then
                        DualWidth = Convert.ToDouble(dtb.Item(0)("DualWidth"))
                    End If

                    If Not IsDBNull(dtb.Item(0)("OpenRssFeeds")) Then
                        OpenRssFeeds = Convert.ToBoolean(dtb.Item(0)("OpenRssFeeds"))
                    End If

                    Dim Cr As New CryptoCore

                    Fetch = True
                Else
                    Fetch = False
                End If
            End If
        Catch ex As OleDb.OleDbException
            ErrorMessage = ex.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' When this object's DefaultValue is True, sets DefaultValue to 0 on every row, including the
    ''' current one; otherwise it does nothing. Update and AddNew call it before writing, so the row
    ''' they write ends up the only one flagged. It runs through ClsGlobal.QueryNoView with
    ''' ConnectionStringDatabase instead of SqlConnection.
    ''' </summary>
    Public Sub DefaultRestore()
        If DefaultValue Then
            Dim sSql As String
            sSql = "Update SearchRobots set DefaultValue = 0 "
            ClsGlobal.QueryNoView(sSql, ConnectionStringDatabase)
        End If
    End Sub
    ''' <summary>
    ''' Checks the string lengths in a fixed order and stops at the first failure. For example, a
    ''' 60-character Name returns False with the Name message even if Url is also too long.
    ''' Description and the non-string fields are not checked.
    ''' </summary>
    Public Function CheckData() As Boolean
        If Name.Length > 50 Then
            ErrorMessage = "Name can have maximum 50 characters"
            Return False
        End If
        If Url.Length > 250 Then
            ErrorMessage = "Url can have maximum 250 characters"
            Return False
        End If
        If TitleTag.Length > 10 Then
            ErrorMessage = "TitleTag can have maximum 10 characters"
            Return False
        End If
        If ImageBlock.Length > 255 Then
            ErrorMessage = "ImageBlock can have maximum 255 characters"
            Return False
        End If
        Return True
    End Function
    Public Property SearchRobotsID() As Guid
        Get
            Return _SearchRobotsID
        End Get
        Set(ByVal value As Guid)
            _SearchRobotsID = value
        End Set
    End Property

    Public Property Name() As String
        Get
            ' A Nothing value is replaced by "" on read, so CheckData can call Length and the
            ' writers can compare with "" without a null check. Url, TitleTag, Description and
            ' ImageBlock follow the same rule.
            If _Name Is Nothing Then _Name = ""
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property Url() As String
        Get
            If _Url Is Nothing Then _Url = ""
            Return _Url
        End Get
        Set(ByVal value As String)
            _Url = value
        End Set
    End Property

    Public Property DualView() As Boolean
        Get
            Return _DualView
        End Get
        Set(ByVal value As Boolean)
            _DualView = value
        End Set
    End Property

    Public Property GroupID() As Guid
        Get
            Return _GroupID
        End Get
        Set(ByVal value As Guid)
            _GroupID = value
        End Set
    End Property

    Public Property RemoveTabs() As Boolean
        Get
            Return _RemoveTabs
        End Get
        Set(ByVal value As Boolean)
            _RemoveTabs = value
        End Set
    End Property

    Public Property AutoLoad() As Boolean
        Get
            Return _AutoLoad
        End Get
        Set(ByVal value As Boolean)
            _AutoLoad = value
        End Set
    End Property

    Public Property OpenLinksNewScreen() As Boolean
        Get
            Return _OpenLinksNewScreen
        End Get
        Set(ByVal value As Boolean)
            _OpenLinksNewScreen = value
        End Set
    End Property

    Public Property TitleTag() As String
        Get
            If _TitleTag Is Nothing Then _TitleTag = ""
            Return _TitleTag
        End Get
        Set(ByVal value As String)
            _TitleTag = value
        End Set
    End Property

    Public Property NeverClose() As Boolean
        Get
            Return _NeverClose
        End Get
        Set(ByVal value As Boolean)
            _NeverClose = value
        End Set
    End Property

    Public Property PrivateItem() As Boolean
        Get
            Return _PrivateItem
        End Get
        Set(ByVal value As Boolean)
            _PrivateItem = value
        End Set
    End Property

    Public Property UserID() As Guid
        Get
            Return _UserID
        End Get
        Set(ByVal value As Guid)
            _UserID = value
        End Set
    End Property

    ''' <summary>
    ''' Held as Int64, yet the writers bind it as OleDbType.Integer and Fetch reads it with
    ''' Convert.ToInt32. WidthTab is handled the same way.
    ''' </summary>
    Public Property Sequence() As Int64
        Get
            Return _Sequence
        End Get
        Set(ByVal value As Int64)
            _Sequence = value
        End Set
    End Property

    Public Property Description() As String
        Get
            If _Description Is Nothing Then _Description = ""
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Public Property ImageBlock() As String
        Get
            If _ImageBlock Is Nothing Then _ImageBlock = ""
            Return _ImageBlock
        End Get
        Set(ByVal value As String)
            _ImageBlock = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this to True does not touch the database by itself. The other rows' flags are
    ''' cleared only when Update or AddNew runs DefaultRestore.
    ''' </summary>
    Public Property DefaultValue() As Boolean
        Get
            Return _DefaultValue
        End Get
        Set(ByVal value As Boolean)
            _DefaultValue = value
        End Set
    End Property

    Public Property WidthTab() As Int64
        Get
            Return _WidthTab
        End Get
        Set(ByVal value As Int64)
            _WidthTab = value
        End Set
    End Property

    Public Property Hidden() As Boolean
        Get
            Return _Hidden
        End Get
        Set(ByVal value As Boolean)
            _Hidden = value
        End Set
    End Property

    Public Property DualWidth() As Double
        Get
            Return _DualWidth
        End Get
        Set(ByVal value As Double)
            _DualWidth = value
        End Set
    End Property

    Public Property OpenRssFeeds() As Boolean
        Get
            Return _OpenRssFeeds
        End Get
        Set(ByVal value As Boolean)
            _OpenRssFeeds = value
        End Set
    End Property

    Public Function BeforeUpdate() As Boolean
        'value to return
        Dim returnvalue As Boolean = True
        Return returnvalue
    End Function
    ''' <summary>
    ''' Removes every row of SearchRobots, with no filter. The current properties and the cached
    ''' GlDataView are left as they were, so ResetList is needed to see the empty list.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim cmd As OleDb.OleDbCommand
            Dim sSql As String

            sSql = "Delete From SearchRobots "
            cmd = New OleDb.OleDbCommand(sSql, SqlConnection)
            cmd.ExecuteNonQuery()
            DeleteAll = True
        Catch ex As OleDb.OleDbException
            DeleteAll = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Deletes the row whose key equals the current SearchRobotsID, so the ID must be fetched or
    ''' set first. Returns True even if no row matched, since the affected count is ignored, and
    ''' leaves GlDataView unchanged.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim cmd As OleDb.OleDbCommand
            Dim sSql As String
            sSql = "Delete From SearchRobots Where "
            If Crm.ClsGlobal.IsSqlServer = False Then sSql &= " SearchRobotsID = @SearchRobotsID" Else sSql &= " SearchRobotsID = ?"
            cmd = New OleDb.OleDbCommand(sSql, SqlConnection)

            cmd.Parameters.Add(New OleDb.OleDbParameter("SearchRobotsID", OleDb.OleDbType.Guid, 8, "SearchRobotsID"))

            cmd.Parameters("SearchRobotsID").Value = SearchRobotsID

            cmd.ExecuteNonQuery()
            Delete = True
        Catch ex As OleDb.OleDbException
            Delete = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function

    Private Function GetNewId() As Int64
        Try
            OpenConnection()
            Dim cm As New OleDb.OleDbCommand
            Dim dtb As DataView
            Dim sSql As String
            Dim dts As DataSet
            Dim adp As OleDb.OleDbDataAdapter
            cm.Connection = SqlConnection
            cm.CommandType = CommandType.Text
            sSql = "Select Max(SearchRobotsID) as MaxID From SearchRobots"
            cm = New OleDb.OleDbCommand(sSql, SqlConnection)
            adp = New OleDb.OleDbDataAdapter(cm)
            dts = New DataSet
            adp.Fill(dts)
            If dts.Tables.Count > 0 Then
                dtb = dts.Tables(0).DefaultView
                If dtb.Count = 1 Then
                    Return Convert.ToInt32(dtb.Item(0)("MaxID"))
                Else
                    Return 0
                End If
            End If
        Catch
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Loads the first row of the cached list; if the table is empty, it creates one instead. In
    ''' that case GetDefaulValues zeroes Sequence and WidthTab, and AddNew inserts the other
    ''' properties as they currently stand. The first row is whatever DvwSearchRobots holds at index
    ''' 0, which is Sequence order if GetNewSequence sorted it earlier and the query's order
    ''' otherwise.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwSearchRobots.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' Calling ToString and then New Guid accepts both a Guid column and its text form.
            FetchFirst = Fetch(New Guid(DvwSearchRobots(0)("SearchRobotsID").ToString))
        End If

    End Function
    ''' <summary>
    ''' Only Sequence and WidthTab are reset; every other property keeps its value. Clear calls this
    ''' last, after setting them to Nothing, so both end as 0 either way.
    ''' </summary>
    Public Sub GetDefaulValues()
        Sequence = Convert.ToInt32(0)
        WidthTab = Convert.ToInt32(0)
    End Sub
    ''' <summary>
    ''' Resets every property to its empty state. Strings become "", Guids become Guid.Empty, and
    ''' Nothing for the value types gives False, 0 and 0.0. Fetch relies on this so that NULL
    ''' columns do not keep old values.
    ''' </summary>
    Public Sub Clear()
        SearchRobotsID = System.Guid.Empty
        Name = ""
        Url = ""
        DualView = Nothing
        GroupID = System.Guid.Empty
        RemoveTabs = Nothing
        AutoLoad = Nothing
        OpenLinksNewScreen = Nothing
        TitleTag = ""
        NeverClose = Nothing
        PrivateItem = Nothing
        UserID = System.Guid.Empty
        Sequence = Nothing
        Description = ""
        ImageBlock = ""
        DefaultValue = Nothing
        WidthTab = Nothing
        Hidden = Nothing
        DualWidth = Nothing
        OpenRssFeeds = Nothing
        GetDefaulValues()
    End Sub

    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Re-runs GetListSearchRobots, so GlDataView reflects the current table and the current
    ''' SqlSpecial.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListSearchRobots()
    End Sub


    ''' <summary>
    ''' Returns the cached list, querying the database only the first time or while GlDataView is
    ''' Nothing. Later inserts or deletes are not reflected until ResetList is called, and assigning
    ''' to this property does not store the value.
    ''' </summary>
    Public Property DvwSearchRobots() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListSearchRobots()
            End If
            Return GlDataView
        End Get
        Set(ByVal value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property

    ''' <summary>
    ''' Sets DefaultValue to False on every row. The literal False goes through AdaptSql with this
    ''' instance's connection string, unlike DefaultRestore, which writes 0 directly.
    ''' </summary>
    Public Function PutDefaultOff() As Boolean
        Try
            OpenConnection()
            Dim cmd As OleDb.OleDbCommand
            Dim sSql As String
            sSql = "Update SearchRobots  Set"
            sSql &= "[DefaultValue] = False"
            sSql = Global.Crm.ClsGlobal.AdaptSql(sSql, ConnectionStringDatabase)
            cmd = New OleDb.OleDbCommand(sSql, SqlConnection)
            cmd.ExecuteNonQuery()
            PutDefaultOff = True
        Catch ex As OleDb.OleDbException
            PutDefaultOff = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Returns the ID of the first row flagged as default. When no row is flagged, the result is
    ''' Nothing, which for a Guid is Guid.Empty. Errors are swallowed and also leave Guid.Empty.
    ''' </summary>
    Public Function GetDefaultID() As Guid

        Try
            OpenConnection()
            Dim cmd As New OleDb.OleDbCommand
            Dim dtb As DataView
            Dim sSql As String
            Dim dts As DataSet
            Dim adp As OleDb.OleDbDataAdapter
            cmd.Connection = SqlConnection
            cmd.CommandType = CommandType.Text
            sSql = "Select SearchRobotsID From SearchRobots Where DefaultValue = true "
            sSql = Global.Crm.ClsGlobal.AdaptSql(sSql, ConnectionStringDatabase)
            cmd = New OleDb.OleDbCommand(sSql, SqlConnection)
            adp = New OleDb.OleDbDataAdapter(cmd)
            dts = New DataSet
            adp.Fill(dts)
            If dts.Tables.Count > 0 Then
                dtb = dts.Tables(0).DefaultView
                If dtb.Count > 0 Then
                    ' CType unboxes the value, so this expects the provider to return a Guid. A
                    ' value of any other type throws, and the empty Catch turns that into
                    ' Guid.Empty.
                    GetDefaultID = CType(dtb.Item(0)("SearchRobotsID"), Guid)
                Else
                    GetDefaultID = Nothing
                End If
            End If
        Catch

        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Returns one more than the highest Sequence in the freshly reloaded list, or 1 when the list
    ''' is empty. For example, Sequences 3, 7 and 5 sort to 3, 5, 7; the last row gives 7, so the
    ''' result is 8. On an error the message is shown in a message box and whatever was assigned so
    ''' far, normally 0, is returned.
    ''' </summary>
    Private Function GetNewSequence() As Int64
        Try
            ResetList()
            OpenConnection()
            If GlDataView.Count = 0 Then
                GetNewSequence = 1
                Exit Try
            End If
            ' Sorting the cached view persists, so DvwSearchRobots keeps this Sequence order after
            ' any AddNew.
            GlDataView.Sort = "Sequence"
            GetNewSequence = Convert.ToInt64(GlDataView.Item((GlDataView.Count - 1))("Sequence"))
            GetNewSequence += 1
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Returns True when any row has exactly this name. The parameter shadows the Name property, so
    ''' the current object's name is not used, and a Nothing argument is sent as "". Errors give
    ''' False.
    ''' </summary>
    Public Function ExistsName(ByVal Name As String) As Boolean
        Try
            OpenConnection()
            Dim cmd As New OleDb.OleDbCommand
            Dim sSql As String
            Dim dts As DataSet
            Dim adp As OleDb.OleDbDataAdapter
            cmd.Connection = SqlConnection
            cmd.CommandType = CommandType.Text
            If Crm.ClsGlobal.IsSqlServer = False Then
                sSql = "Select [Name] From SearchRobots where Name = @Name"
            Else
                sSql = "Select [Name] From SearchRobots where Name = ?"
            End If
            cmd = New OleDb.OleDbCommand(sSql, SqlConnection)
            cmd.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
            cmd.Parameters("Name").Value = If(Name, "")
            adp = New OleDb.OleDbDataAdapter(cmd)
            dts = New DataSet
            adp.Fill(dts)
            If dts.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Returns the distinct names of groups that have robots, in order of first appearance by
    ''' Sequence. For example, robots with Sequence 1 in A, 2 in B and 3 in A give [A, B]. With
    ''' NoHidden, hidden robots are skipped, so a group whose only robots are hidden is left out.
    ''' </summary>
    Public Function GrGroupName(ByVal NoHidden As Boolean) As Generic.List(Of String)
        OpenConnection()
        Dim cm As New OleDb.OleDbCommand
        Dim dtb As DataView
        Dim ht As New Hashtable
        Dim ReturnValue As New Generic.List(Of String)
        Dim sSql As String
        Dim dts As DataSet
        Dim adp As OleDb.OleDbDataAdapter
        cm.Connection = SqlConnection
        cm.CommandType = CommandType.Text
        sSql = " Select GroupName From  "
        sSql &= " SearchRobots inner join Groups on SearchRobots.GroupID = Groups.GroupID "
        If NoHidden Then
            sSql &= " where Hidden = False "
        End If
        sSql &= " order by Sequence "
        sSql = ClsGlobal.AdaptSql(sSql)
        cm = New OleDb.OleDbCommand(sSql, SqlConnection)
        adp = New OleDb.OleDbDataAdapter(cm)
        dts = New DataSet
        adp.Fill(dts)
        If dts.Tables.Count > 0 Then
            dtb = dts.Tables(0).DefaultView
            For i As Integer = 0 To dtb.Count - 1
                ' NULL names are skipped, and repeats are dropped with List.Contains, a linear
                ' search per row that keeps the first-seen order.
                If IsDBNull(dtb.Item(i)("GroupName")) Then
                    'nothing
                ElseIf ReturnValue.Contains(CType(dtb(i)("GroupName"), String)) Then
                    'nothing
                Else
                    ReturnValue.Add(CType(dtb(i)("GroupName"), String))
                End If
            Next
        End If
        Closeconnection()
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Returns one row per group that has at least one robot, ordered by GroupName, or Nothing if
    ''' the adapter returns no table. In the NoHidden branch, hidden is part of the grouping and
    ''' Having keeps only the hidden = false rows. A group with both hidden and visible robots
    ''' therefore appears once, and a group with only hidden robots does not appear.
    ''' </summary>
    Public Function GetGroupName(ByVal NoHidden As Boolean) As DataView
        OpenConnection()
        Dim cm As New OleDb.OleDbCommand
        Dim dtb As DataView
        Dim ht As New Hashtable
        Dim sSql As String
        Dim dts As DataSet
        Dim adp As OleDb.OleDbDataAdapter
        cm.Connection = SqlConnection
        cm.CommandType = CommandType.Text
        If NoHidden Then
            sSql = " Select Groups.GroupID, GroupName, hidden "
            sSql &= " From  Groups  "
            sSql &= " Inner join  SearchRobots  on SearchRobots.GroupID = Groups.GroupID  "
            sSql &= "Group by Groups.GroupID, GroupName  , hidden having hidden = false order by GroupName"
        Else
            sSql = " Select Groups.GroupID, GroupName From  Groups  "
            sSql &= " Inner join  SearchRobots  on SearchRobots.GroupID = Groups.GroupID  "
            sSql &= "Group by Groups.GroupID, GroupName order by GroupName"
        End If
        sSql = ClsGlobal.AdaptSql(sSql)
        cm = New OleDb.OleDbCommand(sSql, SqlConnection)
        adp = New OleDb.OleDbDataAdapter(cm)
        dts = New DataSet
        adp.Fill(dts)
        If dts.Tables.Count > 0 Then
            dtb = dts.Tables(0).DefaultView
        End If
        Closeconnection()
        Return dtb
    End Function

    ''' <summary>
    ''' Copies rows from another DataView into SearchRobots, inserting only those whose ID is not
    ''' already present; existing rows are left unchanged. NoNewGuid is set for the whole loop so
    ''' AddNew keeps each imported ID, and it is cleared at the end.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        NoNewGuid = True
        For i = 0 To Dvw.Count - 1
            ' The source ID is cast to String and parsed, so a NULL ID throws here, before the
            ' DBNull check further down.
            SearchRobotsID = New Guid(CType(Dvw.Item(i)("SearchRobotsID"), String))
            ' A Fetch that returns False has already run Clear, so columns missing from Dvw, or
            ' NULL in it, get cleared defaults instead of values carried over from the previous
            ' row.
            If Not Fetch(SearchRobotsID) Then

                If FieldExist("SearchRobotsID", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("SearchRobotsID")) Then
                    SearchRobotsID = New Guid(CType(Dvw.Item(i)("SearchRobotsID"), String))
                End If


                If FieldExist("Name", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("Name")) Then
                    Name = CType(Dvw.Item(i)("Name"), String)
                End If

                If FieldExist("Url", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("Url")) Then
                    Url = CType(Dvw.Item(i)("Url"), String)
                End If

                If FieldExist("DualView", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("DualView")) Then
                    DualView = CType(Dvw.Item(i)("DualView"), Boolean)
                End If


                If FieldExist("GroupID", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("GroupID")) Then
                    GroupID = New Guid(CType(Dvw.Item(i)("GroupID"), String))
                End If


                If FieldExist("RemoveTabs", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("RemoveTabs")) Then
                    RemoveTabs = CType(Dvw.Item(i)("RemoveTabs"), Boolean)
                End If

                If FieldExist("AutoLoad", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("AutoLoad")) Then
                    AutoLoad = CType(Dvw.Item(i)("AutoLoad"), Boolean)
                End If

                If FieldExist("OpenLinksNewScreen", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("OpenLinksNewScreen")) Then
                    OpenLinksNewScreen = CType(Dvw.Item(i)("OpenLinksNewScreen"), Boolean)
                End If

                If FieldExist("TitleTag", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("TitleTag")) Then
                    TitleTag = CType(Dvw.Item(i)("TitleTag"), String)
                End If

                If FieldExist("NeverClose", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("NeverClose")) Then
                    NeverClose = CType(Dvw.Item(i)("NeverClose"), Boolean)
                End If

                If FieldExist("PrivateItem", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("PrivateItem")) Then
                    PrivateItem = CType(Dvw.Item(i)("PrivateItem"), Boolean)
                End If


                If FieldExist("UserID", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("UserID")) Then
                    UserID = New Guid(CType(Dvw.Item(i)("UserID"), String))
                End If


                ' Any imported Sequence is replaced inside AddNew by GetNewSequence, so imported
                ' rows are numbered after the existing ones, in loop order.
                If FieldExist("Sequence", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("Sequence")) Then
                    Sequence = CType(Dvw.Item(i)("Sequence"), Int64)
                End If

                If FieldExist("Description", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("Description")) Then
                    Description = CType(Dvw.Item(i)("Description"), String)
                End If

                If FieldExist("ImageBlock", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("ImageBlock")) Then
                    ImageBlock = CType(Dvw.Item(i)("ImageBlock"), String)
                End If

                ' An imported row with DefaultValue True makes AddNew clear the flag on all
                ' existing rows, so the last such row imported keeps it.
                If FieldExist("DefaultValue", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("DefaultValue")) Then
                    DefaultValue = CType(Dvw.Item(i)("DefaultValue"), Boolean)
                End If

                If FieldExist("WidthTab", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("WidthTab")) Then
                    WidthTab = CType(Dvw.Item(i)("WidthTab"), Int64)
                End If

                If FieldExist("Hidden", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("Hidden")) Then
                    Hidden = CType(Dvw.Item(i)("Hidden"), Boolean)
                End If

                If FieldExist("DualWidth", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("DualWidth")) Then
                    DualWidth = CType(Dvw.Item(i)("DualWidth"), Double)
                End If

                If FieldExist("OpenRssFeeds", Dvw) AndAlso Not IsDBNull(Dvw.Item(i)("OpenRssFeeds")) Then
                    OpenRssFeeds = CType(Dvw.Item(i)("OpenRssFeeds"), Boolean)
                End If


                ' The result is not checked. A failed insert only leaves its message in
                ' ErrorMessage, and the loop goes on to the next row.
                AddNew()
            End If
        Next
        NoNewGuid = False
    End Function

    ''' <summary>
    ''' Case-insensitive match against the underlying table's column names, so "name" matches a
    ''' column called "Name". Returns False for a table with no columns.
    ''' </summary>
    Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        For i As Int32 = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns(i).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function
    Private _noNewguid As Boolean
    ''' <summary>
    ''' When True, AddNew inserts the current SearchRobotsID instead of generating a new Guid.
    ''' ImportDataView sets it for its loop and clears it at the end.
    ''' </summary>
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal value As Boolean)
            _noNewguid = value
        End Set
    End Property
End Class
