' Maps one row of the Favorites table onto a set of properties and moves it to and from the
' database through OleDb. It also runs list queries over the whole table and its join with Groups.
' Every database method starts with OpenConnection and ends with Closeconnection, and _forcenew
' decides whether those really open and close a connection or reuse the one handed out by
' ClsGlobal.GetConnection. Fetch fills the properties from a row, and AddNew and Update write them
' back once CheckData passes, encrypting the password with CryptoCore on the way in and decrypting
' it on the way out. GlDataView caches the last list loaded and is shared by DvwFavorites,
' FetchFirst and GetNewSequence.
Imports System.Data.OleDb
Imports CommonLib
Imports Crm.ClsGlobal

''' <summary>
''' An instance is not bound to one row: Fetch, Clear and ImportDataView overwrite the backing
''' fields. A single object can therefore be reused to walk many rows, which is how ImportDataView
''' works, but any values left over from the previous row stay in place until one of those methods
''' resets them.
''' </summary>
Public Class ClsFavorites

    Public XmlFileName As String
    ''' <summary>
    ''' Cache of the last result of GetListFavorites. It is filled lazily by DvwFavorites, replaced
    ''' by ResetList and GetListFavorites, and re-sorted in place by GetNewSequence, so its row
    ''' order depends on which of these ran last.
    ''' </summary>
    Private GlDataView As DataView


    ''' <summary>
    ''' Backing fields for the column properties. The string ones start as "" so that CheckData can
    ''' read .Length before anything has been assigned. Their spelling, including LogonHTMLFiekd,
    ''' PasswordHTMLFiekd and ExcludeMultiSearh, is the same text used as column names in the SQL,
    ''' in Fetch and in ImportDataView, so renaming one means changing all of those places together.
    ''' </summary>
    Dim _FavoriteID As Guid
    Dim _Name As String = ""
    Dim _Url As String = ""
    Dim _Description As String = ""
    Dim _GroupID As Guid
    Dim _Logon As String = ""
    Dim _PassWord As String = ""
    Dim _Hint As String = ""
    Dim _LogonHTMLFiekd As String = ""
    Dim _PasswordHTMLFiekd As String = ""
    Dim _PopupBlocker As Boolean
    Dim _PopupInNewTab As Boolean
    Dim _ConfirmationBeforeClose As Boolean
    Dim _NeverClose As Boolean
    Dim _NavigationHide As Boolean
    Dim _PrivateItem As Boolean
    Dim _UserID As Guid
    ''' <summary>
    ''' Held as Long, but Update and AddNew send it as OleDbType.Integer and Fetch reads it with
    ''' Convert.ToInt32, so in practice only values in the 32-bit range round-trip.
    ''' </summary>
    Dim _Sequence As Long
    Dim _ShowLogonScreen As Boolean
    Dim _SecuredConnection As Boolean
    Dim _DefaultBrowser As Boolean
    Dim _ExcludeCloudWeb As Boolean
    Dim _ImageBlock As String = ""
    Dim _CloudNewWindow As Boolean
    Dim _WidthTab As Long
    Dim _Hidden As Boolean
    Dim _Checked As Boolean
    Dim _SearchInSite As String = ""
    Dim _NewWindowSametab As Boolean
    Dim _ExcludeMultiSearh As Boolean
    Dim _OpenRssFeeds As Boolean

    ''' <summary>
    ''' Public, but OpenConnection replaces this object on every call in both modes. A reference
    ''' taken from outside may therefore no longer be the connection the next command runs on.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Set by CheckData and by the OleDbException handlers, and never cleared on success, so it
    ''' only describes the last failure; read it after a False result, not after a True one.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    ''' <summary>
    ''' An empty value means OpenConnection falls back to GetConnectionString. GetListFavorites
    ''' compares this value with ClsGlobal.ConnectionDatabase to decide whether the SQL must go
    ''' through ClsGlobal.AdaptSql.
    ''' </summary>
    Dim _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, this class opens its own connection and Closeconnection really closes it. When
    ''' False, it borrows one from ClsGlobal.GetConnection and leaves it open. OpenConnection can
    ''' switch this to True but never back to False.
    ''' </summary>
    Dim _forcenew As Boolean

    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal value As String)
            _ConnectionStringDatabase = value
        End Set
    End Property

    ''' <summary>
    ''' fore presets _forcenew, so the caller can ask for a private connection even when the
    ''' connection string would not trigger one by itself.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' Keeps the shared-connection mode unless OpenConnection later detects a "Server=tcp" string,
    ''' and uses this connection string instead of GetConnectionString.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        _ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' With no connection string, each OpenConnection resolves it through GetConnectionString; in
    ''' the _forcenew path the result is then stored in ConnectionStringDatabase and reused.
    ''' </summary>
    Public Sub New()
    End Sub


    ''' <summary>
    ''' Returns True when the Favorites table has at least one row, fetching a single FavoriteID to
    ''' find out. It does not apply the user criteria or SqlSpecial, so it reports on the whole
    ''' table. Any exception, including a missing table, gives False after closing the connection.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim TmpSqlCommand As New OleDbCommand()
            TmpSqlCommand.Connection = SqlConnection
            TmpSqlCommand.CommandType = CommandType.Text
            Dim strSQL As String = "Select Top 1 FavoriteID from Favorites"
            TmpSqlCommand.CommandText = strSQL
            Dim TmpSqlDataAdapter As New OleDbDataAdapter(TmpSqlCommand)
            Dim tmpDataSet As New DataSet
            TmpSqlDataAdapter.Fill(tmpDataSet)
            ' If the adapter produces no table, neither branch assigns a value and the function
            ' returns its default of False.
            If tmpDataSet.Tables.Count > 0 Then
                Dim tmpDataView As DataView = tmpDataSet.Tables(0).DefaultView
                If tmpDataView.Count > 0 Then
                    HasItems = True
                Else
                    HasItems = False
                End If
            End If
            Closeconnection()
        Catch
            HasItems = False
            Closeconnection()
        End Try

    End Function

    ''' <summary>
    ''' Optional replacement for the whole base SELECT of GetListFavorites. An empty string keeps
    ''' the built-in Favorites left join Groups query. Because it persists on the instance, it also
    ''' changes the lists loaded by ResetList, DvwFavorites and GetNewSequence.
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
    ''' Builds the list query, adds the caller's criteria and, for non-administrators, the
    ''' ClsCriteria filter, then fills a DataSet. It returns the first table's DefaultView and also
    ''' stores it in GlDataView. If the adapter yields no table, the result is Nothing and
    ''' GlDataView becomes Nothing too. Fill errors close the connection and propagate to the
    ''' caller.
    ''' </summary>
    Public Overloads Function GetListFavorites(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim TmpSqlCommand As New OleDbCommand()
        Dim tmpDataView As DataView = Nothing
        TmpSqlCommand.Connection = SqlConnection
        TmpSqlCommand.CommandType = CommandType.Text
        Dim strSQL As String
        If SqlSpecial = "" Then
            strSQL = "Select  Favorites.* "
            strSQL &= ", Groups.GroupName as GroupsGroupName "
            strSQL &= " From  Favorites "
            strSQL &= " left join  Groups on Favorites.GroupID = Groups.GroupID "
        Else
            strSQL = SqlSpecial
        End If

        ' Criteria is raw SQL text placed after " Where " with no escaping, so the caller must
        ' supply a complete, well-formed condition. For example, Criteria "Hidden = False" appends
        ' " Where Hidden = False" to the default join query.
        If Criteria <> "" Then
            strSQL = strSQL & " Where " & Criteria
        End If

        'The Filter Criteria
        If (Not user.Administrator) Then
            ' For users who are not administrators, the finished SQL (criteria included) is handed
            ' to ClsCriteria with the Favorites table and its FavoriteID key. Whatever ClsCriteria
            ' returns in SqlOutput becomes the text actually run.
            Dim o As New Crm.ClsCriteria(strSQL)
            o.AddWhere("Favorites", "FavoriteID")
            strSQL = o.SqlOutput
        End If
        ' SQL is passed through unchanged only when this instance uses
        ' ClsGlobal.ConnectionDatabase; any other connection string, including the empty default,
        ' gets ClsGlobal.AdaptSql applied first.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            TmpSqlCommand.CommandText = strSQL
        Else
            TmpSqlCommand.CommandText = ClsGlobal.AdaptSql(strSQL)
        End If

        Dim TmpSqlDataAdapter As New OleDbDataAdapter(TmpSqlCommand)
        Dim tmpDataSet As New DataSet
        ' The connection is closed before the exception is rethrown, so a failed query does not
        ' leave a private connection open.
        Try
            TmpSqlDataAdapter.Fill(tmpDataSet)
        Catch
            Closeconnection()
            Throw
        End Try
        If tmpDataSet.Tables.Count > 0 Then
            tmpDataView = tmpDataSet.Tables(0).DefaultView
        End If

        ' The same DataView object is both cached and returned, so sorting or filtering the
        ' returned view also changes what DvwFavorites and FetchFirst see.
        GlDataView = tmpDataView

        Dim TorReturn As DataView = tmpDataView
        Closeconnection()
        Return (TorReturn)

    End Function

    ''' <summary>
    ''' Closes only connections this class opened itself (_forcenew). In shared mode the connection
    ''' from ClsGlobal.GetConnection is deliberately left open for other users. Declared without a
    ''' return type and never assigns one, so it returns Nothing as Object.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function

    ''' <summary>
    ''' Chooses the connection string, switches to private-connection mode for "Server=tcp" strings,
    ''' and then either opens a private OleDbConnection or fetches the shared one from ClsGlobal.
    ''' Every public database method here calls it first and pairs it with Closeconnection.
    ''' </summary>
    Private Sub OpenConnection()
        Dim Cn As String
        Dim i As Long

        If ConnectionStringDatabase = "" Then
            Cn = GetConnectionString()
        Else
            Cn = ConnectionStringDatabase
        End If
        ' Both strings are upper-cased before the binary InStr, so the test ignores case. A string
        ' containing "server=TCP:host,1433" gives a position above 0 and turns _forcenew on for
        ' the rest of this object's life.
        i = InStr(1, Cn.ToUpper, ("Server=tcp").ToUpper, vbBinaryCompare)
        If i <> 0 Then
            _forcenew = True
        End If

        If _forcenew Then
            ' A new OleDbConnection is created only when the current one is not open, so nested
            ' calls (AddNew calls GetNewSequence, which calls ResetList) reuse a connection that
            ' is still open instead of opening a second one.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New System.Data.OleDb.OleDbConnection

                ' The resolved string is written back into ConnectionStringDatabase. After the
                ' first open, later calls use it directly and GetListFavorites compares this
                ' value, not the empty one, with ClsGlobal.ConnectionDatabase.
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = GetConnectionString()
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            ' Shared mode: ClsGlobal.GetConnection supplies the connection object and, because
            ' Closeconnection does nothing here, it outlives this call.
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes every column of the row whose FavoriteID matches the FavoriteID property. It returns
    ''' False either when CheckData rejects a length or when the command raises an OleDbException;
    ''' ErrorMessage holds the reason in both cases. A FavoriteID that matches no row still returns
    ''' True, because the affected-row count is not checked.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then
            Return False
        End If
        DefaultRestore()
        Try
            ' The password is encrypted before the connection opens, so the plain text held in
            ' PassWord is never sent; Fetch reverses this with DecryptString.
            Dim CrPt As New CommonLib.CryptoCore()
            Dim EncryptedPassWord As String = CrPt.EncryptString(PassWord)
            OpenConnection()
            Dim tmpSqlString As String
            Dim TmpSqlCommand As OleDbCommand

            tmpSqlString = "Update Favorites Set"

            ' Both branches produce the same column list and differ only in placeholder style.
            ' OleDb text commands bind parameters by position, not by name, so in either branch
            ' the order of the Parameters.Add calls below must follow the order of the columns
            ' here.
            If ClsGlobal.IsSqlServer = False Then
                tmpSqlString = tmpSqlString & "[Name] = @Name,"
                tmpSqlString = tmpSqlString & "[Url] = @Url,"
                tmpSqlString = tmpSqlString & "[Description] = @Description,"
                tmpSqlString = tmpSqlString & "[GroupID] = @GroupID,"
                tmpSqlString = tmpSqlString & "[Logon] = @Logon,"
                tmpSqlString = tmpSqlString & "[PassWord] = @PassWord,"
                tmpSqlString = tmpSqlString & "[Hint] = @Hint,"
                tmpSqlString = tmpSqlString & "[LogonHTMLFiekd] = @LogonHTMLFiekd,"
                tmpSqlString = tmpSqlString & "[PasswordHTMLFiekd] = @PasswordHTMLFiekd,"
                tmpSqlString = tmpSqlString & "[PopupBlocker] = @PopupBlocker,"
                tmpSqlString = tmpSqlString & "[PopupInNewTab] = @PopupInNewTab,"
                tmpSqlString = tmpSqlString & "[ConfirmationBeforeClose] = @ConfirmationBeforeClose,"
                tmpSqlString = tmpSqlString & "[NeverClose] = @NeverClose,"
                tmpSqlString = tmpSqlString & "[NavigationHide] = @NavigationHide,"
                tmpSqlString = tmpSqlString & "[PrivateItem] = @PrivateItem,"
                tmpSqlString = tmpSqlString & "[UserID] = @UserID,"
                tmpSqlString = tmpSqlString & "[Sequence] = @Sequence,"
                tmpSqlString = tmpSqlString & "[ShowLogonScreen] = @ShowLogonScreen,"
                tmpSqlString = tmpSqlString & "[SecuredConnection] = @SecuredConnection,"
                tmpSqlString = tmpSqlString & "[DefaultBrowser] = @DefaultBrowser,"
                tmpSqlString = tmpSqlString & "[ExcludeCloudWeb] = @ExcludeCloudWeb,"
                tmpSqlString = tmpSqlString & "[ImageBlock] = @ImageBlock,"
                tmpSqlString = tmpSqlString & "[CloudNewWindow] = @CloudNewWindow,"
                tmpSqlString = tmpSqlString & "[WidthTab] = @WidthTab,"
                tmpSqlString = tmpSqlString & "[Hidden] = @Hidden,"
                tmpSqlString = tmpSqlString & "[Checked] = @Checked,"
                tmpSqlString = tmpSqlString & "[SearchInSite] = @SearchInSite,"
                tmpSqlString = tmpSqlString & "[NewWindowSametab] = @NewWindowSametab,"
                tmpSqlString = tmpSqlString & "[ExcludeMultiSearh] = @ExcludeMultiSearh,"
                tmpSqlString = tmpSqlString & "[OpenRssFeeds] = @OpenRssFeeds"
            Else
                tmpSqlString = tmpSqlString & "[Name] = ?,"
                tmpSqlString = tmpSqlString & "[Url] = ?,"
                tmpSqlString = tmpSqlString & "[Description] = ?,"
                tmpSqlString = tmpSqlString & "[GroupID] = ?,"
                tmpSqlString = tmpSqlString & "[Logon] = ?,"
                tmpSqlString = tmpSqlString & "[PassWord] = ?,"
                tmpSqlString = tmpSqlString & "[Hint] = ?,"
                tmpSqlString = tmpSqlString & "[LogonHTMLFiekd] = ?,"
                tmpSqlString = tmpSqlString & "[PasswordHTMLFiekd] = ?,"
                tmpSqlString = tmpSqlString & "[PopupBlocker] = ?,"
                tmpSqlString = tmpSqlString & "[PopupInNewTab] = ?,"
                tmpSqlString = tmpSqlString & "[ConfirmationBeforeClose] = ?,"
                tmpSqlString = tmpSqlString & "[NeverClose] = ?,"
                tmpSqlString = tmpSqlString & "[NavigationHide] = ?,"
                tmpSqlString = tmpSqlString & "[PrivateItem] = ?,"
                tmpSqlString = tmpSqlString & "[UserID] = ?,"
                tmpSqlString = tmpSqlString & "[Sequence] = ?,"
                tmpSqlString = tmpSqlString & "[ShowLogonScreen] = ?,"
                tmpSqlString = tmpSqlString & "[SecuredConnection] = ?,"
                tmpSqlString = tmpSqlString & "[DefaultBrowser] = ?,"
                tmpSqlString = tmpSqlString & "[ExcludeCloudWeb] = ?,"
                tmpSqlString = tmpSqlString & "[ImageBlock] = ?,"
                tmpSqlString = tmpSqlString & "[CloudNewWindow] = ?,"
                tmpSqlString = tmpSqlString & "[WidthTab] = ?,"
                tmpSqlString = tmpSqlString & "[Hidden] = ?,"
                tmpSqlString = tmpSqlString & "[Checked] = ?,"
                tmpSqlString = tmpSqlString & "[SearchInSite] = ?,"
                tmpSqlString = tmpSqlString & "[NewWindowSametab] = ?,"
                tmpSqlString = tmpSqlString & "[ExcludeMultiSearh] = ?,"
                tmpSqlString = tmpSqlString & "[OpenRssFeeds] = ?"
            End If


            If ClsGlobal.IsSqlServer = False Then
                tmpSqlString = tmpSqlString & " Where [FavoriteID] = @FavoriteID"
            Else
                tmpSqlString = tmpSqlString & " Where [FavoriteID] = ?"
            End If

            ' Parameters are added in column order, with FavoriteID last to match the Where
            ' clause. Moving, inserting or removing one without changing the SQL text in the same
            ' way shifts every later value into the wrong column.
            TmpSqlCommand = New OleDbCommand(tmpSqlString, SqlConnection)
            TmpSqlCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            TmpSqlCommand.Parameters("Name").Size = 70
            ' Empty strings are stored as NULL rather than "". Fetch then leaves such a field at
            ' the "" set by Clear, so the two representations round-trip to the same property
            ' value.
            If Name <> "" Then
                TmpSqlCommand.Parameters("Name").Value = Name
            Else
                TmpSqlCommand.Parameters("Name").Value = System.DBNull.Value
            End If
            TmpSqlCommand.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))
            TmpSqlCommand.Parameters("Url").Size = 250
            If Url <> "" Then
                TmpSqlCommand.Parameters("Url").Value = Url
            Else
                TmpSqlCommand.Parameters("Url").Value = System.DBNull.Value
            End If
            TmpSqlCommand.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
            ' Description has no length check in CheckData, and a Size of 0 leaves its length to
            ' be taken from the value, so long text is not limited here.
            TmpSqlCommand.Parameters("Description").Size = 0
            If Description <> "" Then
                TmpSqlCommand.Parameters("Description").Value = Description
            Else
                TmpSqlCommand.Parameters("Description").Value = System.DBNull.Value
            End If
            TmpSqlCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
            TmpSqlCommand.Parameters("GroupID").Value = GroupID
            TmpSqlCommand.Parameters.Add(New OleDbParameter("Logon", OleDbType.VarWChar))
            TmpSqlCommand.Parameters("Logon").Size = 50
            If Logon <> "" Then
                TmpSqlCommand.Parameters("Logon").Value = Logon
            Else
                TmpSqlCommand.Parameters("Logon").Value = System.DBNull.Value
            End If
            TmpSqlCommand.Parameters.Add(New OleDbParameter("PassWord", OleDbType.VarWChar))
            TmpSqlCommand.Parameters("PassWord").Size = 50
            ' The NULL test uses the encrypted text. An empty PassWord is only stored as NULL if
            ' EncryptString returns "" for "".
            If EncryptedPassWord <> "" Then
                TmpSqlCommand.Parameters("PassWord").Value = EncryptedPassWord
            Else
                TmpSqlCommand.Parameters("PassWord").Value = System.DBNull.Value
            End If
            TmpSqlCommand.Parameters.Add(New OleDbParameter("Hint", OleDbType.VarWChar))
            TmpSqlCommand.Parameters("Hint").Size = 150
            If Hint <> "" Then
                TmpSqlCommand.Parameters("Hint").Value = Hint
            Else
                TmpSqlCommand.Parameters("Hint").Value = System.DBNull.Value
            End If
            TmpSqlCommand.Parameters.Add(New OleDbParameter("LogonHTMLFiekd", OleDbType.VarWChar))
            TmpSqlCommand.Parameters("LogonHTMLFiekd").Size = 50
            If LogonHTMLFiekd <> "" Then
                TmpSqlCommand.Parameters("LogonHTMLFiekd").Value = LogonHTMLFiekd
            Else
                TmpSqlCommand.Parameters("LogonHTMLFiekd").Value = System.DBNull.Value
            End If
            TmpSqlCommand.Parameters.Add(New OleDbParameter("PasswordHTMLFiekd", OleDbType.VarWChar))
            TmpSqlCommand.Parameters("PasswordHTMLFiekd").Size = 50
            If PasswordHTMLFiekd <> "" Then
                TmpSqlCommand.Parameters("PasswordHTMLFiekd").Value = PasswordHTMLFiekd
            Else
                TmpSqlCommand.Parameters("PasswordHTMLFiekd").Value = System.DBNull.Value
            End If
            TmpSqlCommand.Parameters.Add(New OleDbParameter("PopupBlocker", OleDbType.Boolean))
            TmpSqlCommand.Parameters("PopupBlocker").Value = PopupBlocker
            TmpSqlCommand.Parameters.Add(New OleDbParameter("PopupInNewTab", OleDbType.Boolean))
            TmpSqlCommand.Parameters("PopupInNewTab").Value = PopupInNewTab
            TmpSqlCommand.Parameters.Add(New OleDbParameter("ConfirmationBeforeClose", OleDbType.Boolean))
            TmpSqlCommand.Parameters("ConfirmationBeforeClose").Value = ConfirmationBeforeClose
            TmpSqlCommand.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.Boolean))
            TmpSqlCommand.Parameters("NeverClose").Value = NeverClose
            TmpSqlCommand.Parameters.Add(New OleDbParameter("NavigationHide", OleDbType.Boolean))
            TmpSqlCommand.Parameters("NavigationHide").Value = NavigationHide
            TmpSqlCommand.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
            TmpSqlCommand.Parameters("PrivateItem").Value = PrivateItem
            TmpSqlCommand.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
            TmpSqlCommand.Parameters("UserID").Value = UserID
            TmpSqlCommand.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
            TmpSqlCommand.Parameters("Sequence").Value = Sequence
            TmpSqlCommand.Parameters.Add(New OleDbParameter("ShowLogonScreen", OleDbType.Boolean))
            TmpSqlCommand.Parameters("ShowLogonScreen").Value = ShowLogonScreen
            TmpSqlCommand.Parameters.Add(New OleDbParameter("SecuredConnection", OleDbType.Boolean))
            TmpSqlCommand.Parameters("SecuredConnection").Value = SecuredConnection
            TmpSqlCommand.Parameters.Add(New OleDbParameter("DefaultBrowser", OleDbType.Boolean))
            TmpSqlCommand.Parameters("DefaultBrowser").Value = DefaultBrowser
            TmpSqlCommand.Parameters.Add(New OleDbParameter("ExcludeCloudWeb", OleDbType.Boolean))
            TmpSqlCommand.Parameters("ExcludeCloudWeb").Value = ExcludeCloudWeb
            TmpSqlCommand.Parameters.Add(New OleDbParameter("ImageBlock", OleDbType.VarWChar))
            TmpSqlCommand.Parameters("ImageBlock").Size = 250
            If ImageBlock <> "" Then
                TmpSqlCommand.Parameters("ImageBlock").Value = ImageBlock
            Else
                TmpSqlCommand.Parameters("ImageBlock").Value = System.DBNull.Value
            End If
            TmpSqlCommand.Parameters.Add(New OleDbParameter("CloudNewWindow", OleDbType.Boolean))
            TmpSqlCommand.Parameters("CloudNewWindow").Value = CloudNewWindow
            TmpSqlCommand.Parameters.Add(New OleDbParameter("WidthTab", OleDbType.Integer))
            TmpSqlCommand.Parameters("WidthTab").Value = WidthTab
            TmpSqlCommand.Parameters.Add(New OleDbParameter("Hidden", OleDbType.Boolean))
            TmpSqlCommand.Parameters("Hidden").Value = Hidden
            TmpSqlCommand.Parameters.Add(New OleDbParameter("Checked", OleDbType.Boolean))
            TmpSqlCommand.Parameters("Checked").Value = Checked
            TmpSqlCommand.Parameters.Add(New OleDbParameter("SearchInSite", OleDbType.VarWChar))
            TmpSqlCommand.Parameters("SearchInSite").Size = 250
            If SearchInSite <> "" Then
                TmpSqlCommand.Parameters("SearchInSite").Value = SearchInSite
            Else
                TmpSqlCommand.Parameters("SearchInSite").Value = System.DBNull.Value
            End If
            TmpSqlCommand.Parameters.Add(New OleDbParameter("NewWindowSametab", OleDbType.Boolean))
            TmpSqlCommand.Parameters("NewWindowSametab").Value = NewWindowSametab
            TmpSqlCommand.Parameters.Add(New OleDbParameter("ExcludeMultiSearh", OleDbType.Boolean))
            TmpSqlCommand.Parameters("ExcludeMultiSearh").Value = ExcludeMultiSearh
            TmpSqlCommand.Parameters.Add(New OleDbParameter("OpenRssFeeds", OleDbType.Boolean))
            TmpSqlCommand.Parameters("OpenRssFeeds").Value = OpenRssFeeds
            TmpSqlCommand.Parameters.Add(New OleDbParameter("FavoriteID", OleDbType.Guid, 8, "FavoriteID"))
            ' FavoriteID is the last parameter because the Where clause comes after all the Set
            ' placeholders.
            TmpSqlCommand.Parameters("FavoriteID").Value = FavoriteID
            TmpSqlCommand.ExecuteNonQuery()
            Update = True
        Catch tmpException As OleDb.OleDbException
            Update = False
            ErrorMessage = tmpException.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts the current property values as a new row. It uses the existing FavoriteID when
    ''' NoNewGuid is True, otherwise it generates a new one and writes it back to FavoriteID so the
    ''' caller can read the id after a True result. Sequence is always recomputed, so any value set
    ''' beforehand is replaced.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then
            Return False
        End If
        DefaultRestore()
        Dim CrPt As New CommonLib.CryptoCore()
        Dim EncryptedPassWord As String = CrPt.EncryptString(PassWord)
        ' GetNewSequence ends with Closeconnection, which in private mode closes the connection
        ' opened here. That is why OpenConnection is called a second time before the insert
        ' command is built.
        OpenConnection()
        ' Example: existing Sequence values 3, 7 and 5 give 8 here, and an empty list gives 1. The
        ' computation only sees the rows GetListFavorites returns, which for a non-administrator
        ' are the ones left by ClsCriteria.
        Sequence = GetNewSequence()
        OpenConnection()

        Dim tmpSqlString As String
        Dim TmpSqlCommand As OleDbCommand

        tmpSqlString = "Insert Into Favorites (" & _
          "  [FavoriteID]" & _
          ",  [Name]" & _
          ",  [Url]" & _
          ",  [Description]" & _
          ",  [GroupID]" & _
          ",  [Logon]" & _
          ",  [PassWord]" & _
          ",  [Hint]" & _
          ",  [LogonHTMLFiekd]" & _
          ",  [PasswordHTMLFiekd]" & _
          ",  [PopupBlocker]" & _
          ",  [PopupInNewTab]" & _
          ",  [ConfirmationBeforeClose]" & _
          ",  [NeverClose]" & _
          ",  [NavigationHide]" & _
          ",  [PrivateItem]" & _
          ",  [UserID]" & _
          ",  [Sequence]" & _
          ",  [ShowLogonScreen]" & _
          ",  [SecuredConnection]" & _
          ",  [DefaultBrowser]" & _
          ",  [ExcludeCloudWeb]" & _
          ",  [ImageBlock]" & _
          ",  [CloudNewWindow]" & _
          ",  [WidthTab]" & _
          ",  [Hidden]" & _
          ",  [Checked]" & _
          ",  [SearchInSite]" & _
          ",  [NewWindowSametab]" & _
          ",  [ExcludeMultiSearh]" & _
          ",  [OpenRssFeeds])" & _
          ""

        If ClsGlobal.IsSqlServer = False Then
            tmpSqlString = tmpSqlString & "Values ( @FavoriteID " & _
                ",  @Name " & _
                ",  @Url " & _
                ",  @Description " & _
                ",  @GroupID " & _
                ",  @Logon " & _
                ",  @PassWord " & _
                ",  @Hint " & _
                ",  @LogonHTMLFiekd " & _
                ",  @PasswordHTMLFiekd " & _
                ",  @PopupBlocker " & _
                ",  @PopupInNewTab " & _
                ",  @ConfirmationBeforeClose " & _
                ",  @NeverClose " & _
                ",  @NavigationHide " & _
                ",  @PrivateItem " & _
                ",  @UserID " & _
                ",  @Sequence " & _
                ",  @ShowLogonScreen " & _
                ",  @SecuredConnection " & _
                ",  @DefaultBrowser " & _
                ",  @ExcludeCloudWeb " & _
                ",  @ImageBlock " & _
                ",  @CloudNewWindow " & _
                ",  @WidthTab " & _
                ",  @Hidden " & _
                ",  @Checked " & _
                ",  @SearchInSite " & _
                ",  @NewWindowSametab " & _
                ",  @ExcludeMultiSearh " & _
                ",  @OpenRssFeeds " & _
                ")"
        Else
            tmpSqlString = tmpSqlString & "Values ( ?, " & _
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
                " ?, " & _
                " ?, " & _
                " ?, " & _
                " ?, " & _
                " ?, " & _
                " ?, " & _
                " ?, " & _
                " ?, " & _
                " ?, ?)"
        End If

        TmpSqlCommand = New OleDbCommand(tmpSqlString, SqlConnection)
        TmpSqlCommand.Parameters.Add(New OleDbParameter("FavoriteID", OleDbType.Guid, 8, "FavoriteID"))
        ' ImportDataView sets NoNewGuid so that imported rows keep their original ids. In that
        ' mode, a FavoriteID already in the table makes the insert fail with an OleDbException and
        ' AddNew returns False.
        If NoNewGuid Then
            TmpSqlCommand.Parameters("FavoriteID").Value = FavoriteID
        Else
            Dim thisGuid As Guid = Guid.NewGuid()
            TmpSqlCommand.Parameters("FavoriteID").Value = thisGuid
            FavoriteID = thisGuid
        End If
        TmpSqlCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        TmpSqlCommand.Parameters("Name").Size = 70
        If Name <> "" Then
            TmpSqlCommand.Parameters("Name").Value = Name
        Else
            TmpSqlCommand.Parameters("Name").Value = System.DBNull.Value
        End If
        TmpSqlCommand.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))
        TmpSqlCommand.Parameters("Url").Size = 250
        If Url <> "" Then
            TmpSqlCommand.Parameters("Url").Value = Url
        Else
            TmpSqlCommand.Parameters("Url").Value = System.DBNull.Value
        End If
        TmpSqlCommand.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        TmpSqlCommand.Parameters("Description").Size = 0
        If Description <> "" Then
            TmpSqlCommand.Parameters("Description").Value = Description
        Else
            TmpSqlCommand.Parameters("Description").Value = System.DBNull.Value
        End If
        TmpSqlCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
        TmpSqlCommand.Parameters("GroupID").Value = GroupID
        TmpSqlCommand.Parameters.Add(New OleDbParameter("Logon", OleDbType.VarWChar))
        TmpSqlCommand.Parameters("Logon").Size = 50
        If Logon <> "" Then
            TmpSqlCommand.Parameters("Logon").Value = Logon
        Else
            TmpSqlCommand.Parameters("Logon").Value = System.DBNull.Value
        End If
        TmpSqlCommand.Parameters.Add(New OleDbParameter("PassWord", OleDbType.VarWChar))
        TmpSqlCommand.Parameters("PassWord").Size = 50
        If EncryptedPassWord <> "" Then
            TmpSqlCommand.Parameters("PassWord").Value = EncryptedPassWord
        Else
            TmpSqlCommand.Parameters("PassWord").Value = System.DBNull.Value
        End If
        TmpSqlCommand.Parameters.Add(New OleDbParameter("Hint", OleDbType.VarWChar))
        TmpSqlCommand.Parameters("Hint").Size = 150
        If Hint <> "" Then
            TmpSqlCommand.Parameters("Hint").Value = Hint
        Else
            TmpSqlCommand.Parameters("Hint").Value = System.DBNull.Value
        End If
        TmpSqlCommand.Parameters.Add(New OleDbParameter("LogonHTMLFiekd", OleDbType.VarWChar))
        TmpSqlCommand.Parameters("LogonHTMLFiekd").Size = 50
        If LogonHTMLFiekd <> "" Then
            TmpSqlCommand.Parameters("LogonHTMLFiekd").Value = LogonHTMLFiekd
        Else
            TmpSqlCommand.Parameters("LogonHTMLFiekd").Value = System.DBNull.Value
        End If
        TmpSqlCommand.Parameters.Add(New OleDbParameter("PasswordHTMLFiekd", OleDbType.VarWChar))
        TmpSqlCommand.Parameters("PasswordHTMLFiekd").Size = 50
        If PasswordHTMLFiekd <> "" Then
            TmpSqlCommand.Parameters("PasswordHTMLFiekd").Value = PasswordHTMLFiekd
        Else
            TmpSqlCommand.Parameters("PasswordHTMLFiekd").Value = System.DBNull.Value
        End If
        TmpSqlCommand.Parameters.Add(New OleDbParameter("PopupBlocker", OleDbType.Boolean))
        TmpSqlCommand.Parameters("PopupBlocker").Value = PopupBlocker
        TmpSqlCommand.Parameters.Add(New OleDbParameter("PopupInNewTab", OleDbType.Boolean))
        TmpSqlCommand.Parameters("PopupInNewTab").Value = PopupInNewTab
        TmpSqlCommand.Parameters.Add(New OleDbParameter("ConfirmationBeforeClose", OleDbType.Boolean))
        TmpSqlCommand.Parameters("ConfirmationBeforeClose").Value = ConfirmationBeforeClose
        TmpSqlCommand.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.Boolean))
        TmpSqlCommand.Parameters("NeverClose").Value = NeverClose
        TmpSqlCommand.Parameters.Add(New OleDbParameter("NavigationHide", OleDbType.Boolean))
        TmpSqlCommand.Parameters("NavigationHide").Value = NavigationHide
        TmpSqlCommand.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
        TmpSqlCommand.Parameters("PrivateItem").Value = PrivateItem
        TmpSqlCommand.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
        TmpSqlCommand.Parameters("UserID").Value = UserID
        TmpSqlCommand.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        TmpSqlCommand.Parameters("Sequence").Value = Sequence
        TmpSqlCommand.Parameters.Add(New OleDbParameter("ShowLogonScreen", OleDbType.Boolean))
        TmpSqlCommand.Parameters("ShowLogonScreen").Value = ShowLogonScreen
        TmpSqlCommand.Parameters.Add(New OleDbParameter("SecuredConnection", OleDbType.Boolean))
        TmpSqlCommand.Parameters("SecuredConnection").Value = SecuredConnection
        TmpSqlCommand.Parameters.Add(New OleDbParameter("DefaultBrowser", OleDbType.Boolean))
        TmpSqlCommand.Parameters("DefaultBrowser").Value = DefaultBrowser
        TmpSqlCommand.Parameters.Add(New OleDbParameter("ExcludeCloudWeb", OleDbType.Boolean))
        TmpSqlCommand.Parameters("ExcludeCloudWeb").Value = ExcludeCloudWeb
        TmpSqlCommand.Parameters.Add(New OleDbParameter("ImageBlock", OleDbType.VarWChar))
        TmpSqlCommand.Parameters("ImageBlock").Size = 250
        If ImageBlock <> "" Then
            TmpSqlCommand.Parameters("ImageBlock").Value = ImageBlock
        Else
            TmpSqlCommand.Parameters("ImageBlock").Value = System.DBNull.Value
        End If
        TmpSqlCommand.Parameters.Add(New OleDbParameter("CloudNewWindow", OleDbType.Boolean))
        TmpSqlCommand.Parameters("CloudNewWindow").Value = CloudNewWindow
        TmpSqlCommand.Parameters.Add(New OleDbParameter("WidthTab", OleDbType.Integer))
        TmpSqlCommand.Parameters("WidthTab").Value = WidthTab
        TmpSqlCommand.Parameters.Add(New OleDbParameter("Hidden", OleDbType.Boolean))
        TmpSqlCommand.Parameters("Hidden").Value = Hidden
        TmpSqlCommand.Parameters.Add(New OleDbParameter("Checked", OleDbType.Boolean))
        TmpSqlCommand.Parameters("Checked").Value = Checked
        TmpSqlCommand.Parameters.Add(New OleDbParameter("SearchInSite", OleDbType.VarWChar))
        TmpSqlCommand.Parameters("SearchInSite").Size = 250
        If SearchInSite <> "" Then
            TmpSqlCommand.Parameters("SearchInSite").Value = SearchInSite
        Else
            TmpSqlCommand.Parameters("SearchInSite").Value = System.DBNull.Value
        End If
        TmpSqlCommand.Parameters.Add(New OleDbParameter("NewWindowSametab", OleDbType.Boolean))
        TmpSqlCommand.Parameters("NewWindowSametab").Value = NewWindowSametab
        TmpSqlCommand.Parameters.Add(New OleDbParameter("ExcludeMultiSearh", OleDbType.Boolean))
        TmpSqlCommand.Parameters("ExcludeMultiSearh").Value = ExcludeMultiSearh
        TmpSqlCommand.Parameters.Add(New OleDbParameter("OpenRssFeeds", OleDbType.Boolean))
        TmpSqlCommand.Parameters("OpenRssFeeds").Value = OpenRssFeeds

        ' Only the execution is guarded, and only for OleDbException. Failures while encrypting or
        ' connecting propagate out of AddNew.
        Try
            TmpSqlCommand.ExecuteNonQuery()
            AddNew = True
        Catch tmpException As OleDbException
            tmpSqlString = tmpException.Message
            AddNew = False
            ErrorMessage = tmpException.Message
        End Try

        Closeconnection()
    End Function

    ''' <summary>
    ''' Loads the single row with the given id into the properties and decrypts the password. It
    ''' returns False when no row matches, when the adapter yields no table, or on an
    ''' OleDbException; in those cases the properties stay as Clear left them, apart from
    ''' FavoriteID.
    ''' </summary>
    Public Function Fetch(ByVal FavoriteID As Guid) As Boolean
        Try
            ' Clear runs first, so any column that is NULL keeps the reset value, not the previous
            ' row's value. Because Clear also applies GetDefaulValues, a NULL PopupInNewTab or
            ' SecuredConnection reads as True.
            Clear()
            OpenConnection()
            Dim TmpSqlCommand As New OleDbCommand()
            TmpSqlCommand.Connection = SqlConnection
            TmpSqlCommand.CommandType = CommandType.Text
            ' The backing field is set directly because inside this method the name FavoriteID
            ' refers to the parameter. After a miss, the property therefore still holds the id
            ' that was searched for.
            _FavoriteID = FavoriteID

            Dim tmpSqlString As String

            If ClsGlobal.IsSqlServer = False Then
                tmpSqlString = "Select * From Favorites where "
                tmpSqlString = tmpSqlString & vbTab & vbTab & "FavoriteID = @FavoriteID"
            Else
                tmpSqlString = "Select * From Favorites where "
                tmpSqlString = tmpSqlString & vbTab & vbTab & "FavoriteID = ?"
            End If

            TmpSqlCommand = New OleDbCommand(tmpSqlString, SqlConnection)
            TmpSqlCommand.Parameters.Add(New OleDbParameter("FavoriteID", OleDbType.Guid, 8, "FavoriteID"))
            TmpSqlCommand.Parameters("FavoriteID").Value = FavoriteID
            Dim TmpSqlDataAdapter As New OleDbDataAdapter(TmpSqlCommand)
            Dim TmpDataSet As New DataSet
            TmpSqlDataAdapter.Fill(TmpDataSet)
            If TmpDataSet.Tables.Count > 0 Then


                Dim tmpDataView As DataView = TmpDataSet.Tables(0).DefaultView
                ' Exactly one row is required. Zero rows and, should the key ever repeat, two or
                ' more rows both make Fetch return False.
                If tmpDataView.Count = 1 Then

                    If Not IsDBNull(tmpDataView.Item(0)("FavoriteID")) Then
                        Dim tmpGuid2 As New System.ComponentModel.GuidConverter
                        ' This assignment goes to the FavoriteID parameter, which shadows the
                        ' property here. The property already holds the value through _FavoriteID
                        ' above, and the converted Guid is the same id.
                        FavoriteID = New System.Guid(tmpGuid2.ConvertToString(tmpDataView.Item(0)("FavoriteID")))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("Name")) Then
                        Name = Convert.ToString(tmpDataView.Item(0)("Name"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("Url")) Then
                        Url = Convert.ToString(tmpDataView.Item(0)("Url"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("Description")) Then
                        Description = Convert.ToString(tmpDataView.Item(0)("Description"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("GroupID")) Then
                        Dim tmpGuid2 As New System.ComponentModel.GuidConverter
                        ' The column value is turned into text by GuidConverter and parsed back
                        ' into a Guid, which works whether the provider returns a Guid or its
                        ' string form.
                        GroupID = New System.Guid(tmpGuid2.ConvertToString(tmpDataView.Item(0)("GroupID")))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("Logon")) Then
                        Logon = Convert.ToString(tmpDataView.Item(0)("Logon"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("PassWord")) Then
                        PassWord = Convert.ToString(tmpDataView.Item(0)("PassWord"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("Hint")) Then
                        Hint = Convert.ToString(tmpDataView.Item(0)("Hint"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("LogonHTMLFiekd")) Then
                        LogonHTMLFiekd = Convert.ToString(tmpDataView.Item(0)("LogonHTMLFiekd"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("PasswordHTMLFiekd")) Then
                        PasswordHTMLFiekd = Convert.ToString(tmpDataView.Item(0)("PasswordHTMLFiekd"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("PopupBlocker")) Then
                        PopupBlocker = Convert.ToBoolean(tmpDataView.Item(0)("PopupBlocker"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("PopupInNewTab")) Then
                        PopupInNewTab = Convert.ToBoolean(tmpDataView.Item(0)("PopupInNewTab"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("ConfirmationBeforeClose")) Then
                        ConfirmationBeforeClose = Convert.ToBoolean(tmpDataView.Item(0)("ConfirmationBeforeClose"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("NeverClose")) Then
                        NeverClose = Convert.ToBoolean(tmpDataView.Item(0)("NeverClose"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("NavigationHide")) Then
                        NavigationHide = Convert.ToBoolean(tmpDataView.Item(0)("NavigationHide"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("PrivateItem")) Then
                        PrivateItem = Convert.ToBoolean(tmpDataView.Item(0)("PrivateItem"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("UserID")) Then
                        Dim tmpGuid2 As New System.ComponentModel.GuidConverter
                        UserID = New System.Guid(tmpGuid2.ConvertToString(tmpDataView.Item(0)("UserID")))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("Sequence")) Then
                        ' The column is read as Int32 and widened into the Long property, so a
                        ' stored value outside the Int32 range throws an exception that the
                        ' OleDbException handler does not catch.
                        Sequence = Convert.ToInt32(tmpDataView.Item(0)("Sequence"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("ShowLogonScreen")) Then
                        ShowLogonScreen = Convert.ToBoolean(tmpDataView.Item(0)("ShowLogonScreen"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("SecuredConnection")) Then
                        SecuredConnection = Convert.ToBoolean(tmpDataView.Item(0)("SecuredConnection"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("DefaultBrowser")) Then
                        DefaultBrowser = Convert.ToBoolean(tmpDataView.Item(0)("DefaultBrowser"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("ExcludeCloudWeb")) Then
                        ExcludeCloudWeb = Convert.ToBoolean(tmpDataView.Item(0)("ExcludeCloudWeb"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("ImageBlock")) Then
                        ImageBlock = Convert.ToString(tmpDataView.Item(0)("ImageBlock"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("CloudNewWindow")) Then
                        CloudNewWindow = Convert.ToBoolean(tmpDataView.Item(0)("CloudNewWindow"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("WidthTab")) Then
                        WidthTab = Convert.ToInt32(tmpDataView.Item(0)("WidthTab"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("Hidden")) Then
                        Hidden = Convert.ToBoolean(tmpDataView.Item(0)("Hidden"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("Checked")) Then
                        Checked = Convert.ToBoolean(tmpDataView.Item(0)("Checked"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("SearchInSite")) Then
                        SearchInSite = Convert.ToString(tmpDataView.Item(0)("SearchInSite"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("NewWindowSametab")) Then
                        NewWindowSametab = Convert.ToBoolean(tmpDataView.Item(0)("NewWindowSametab"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("ExcludeMultiSearh")) Then
                        ExcludeMultiSearh = Convert.ToBoolean(tmpDataView.Item(0)("ExcludeMultiSearh"))
                    End If


                    If Not IsDBNull(tmpDataView.Item(0)("OpenRssFeeds")) Then
                        OpenRssFeeds = Convert.ToBoolean(tmpDataView.Item(0)("OpenRssFeeds"))
                    End If

                    ' Decryption runs only for a non-empty stored value. A NULL column leaves
                    ' PassWord as "", and DecryptString is not called.
                    Dim CrPt As New CommonLib.CryptoCore()
                    If PassWord <> "" Then
                        PassWord = CrPt.DecryptString(PassWord)
                    End If
                    Fetch = True
                Else
                    Fetch = False
                End If
            End If
        Catch tmpException As OleDb.OleDbException
            'Arrivo qui per SQL non corretto
            ErrorMessage = tmpException.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function

    Public Sub DefaultRestore()


    End Sub

    ''' <summary>
    ''' Checks string lengths against the same limits used as parameter sizes in Update and AddNew:
    ''' Name 70, Url 250, Logon, PassWord and both HTML field names 50, Hint 150, ImageBlock and
    ''' SearchInSite 250. The first failing check sets ErrorMessage and stops. A 71-character Name
    ''' fails even if everything else is valid.
    ''' </summary>
    Public Function CheckData() As Boolean
        If Name.Length > 70 Then
            ErrorMessage = "Name can have maximum 70 characters"
            Return (False)
        End If
        If Url.Length > 250 Then
            ErrorMessage = "Url can have maximum 250 characters"
            Return (False)
        End If

        If Logon.Length > 50 Then
            ErrorMessage = "Logon can have maximum 50 characters"
            Return (False)
        End If
        ' The limit applies to the plain text. The value actually stored is the output of
        ' EncryptString, which is then sent with a parameter Size of 50.
        If PassWord.Length > 50 Then
            ErrorMessage = "PassWord can have maximum 50 characters"
            Return (False)
        End If
        If Hint.Length > 150 Then
            ErrorMessage = "Hint can have maximum 150 characters"
            Return (False)
        End If
        If LogonHTMLFiekd.Length > 50 Then
            ErrorMessage = "LogonHTMLFiekd can have maximum 50 characters"
            Return (False)
        End If
        If PasswordHTMLFiekd.Length > 50 Then
            ErrorMessage = "PasswordHTMLFiekd can have maximum 50 characters"
            Return (False)
        End If

        If ImageBlock.Length > 250 Then
            ErrorMessage = "ImageBlock can have maximum 250 characters"
            Return (False)
        End If

        If SearchInSite.Length > 250 Then
            ErrorMessage = "SearchInSite can have maximum 250 characters"
            Return (False)
        End If

        Return (True)
    End Function

    Public Property FavoriteID() As Guid
        Get
            Return _FavoriteID
        End Get
        Set(ByVal Value As Guid)
            _FavoriteID = Value
        End Set
    End Property

    ''' <summary>
    ''' Comparing a String with Nothing in Visual Basic is also True for "", so the getter turns
    ''' both Nothing and "" into "". Callers such as CheckData can therefore use .Length without a
    ''' null test, and the other string properties follow the same pattern.
    ''' </summary>
    Public Property Name() As String
        Get
            If _Name = Nothing Then
                _Name = ""
            End If
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property Url() As String
        Get
            If _Url = Nothing Then
                _Url = ""
            End If
            Return _Url
        End Get
        Set(ByVal Value As String)
            _Url = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            If _Description = Nothing Then
                _Description = ""
            End If
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    ''' <summary>
    ''' A Guid.Empty GroupID is still written as a value, not NULL. The left join in
    ''' GetListFavorites then simply finds no group name for that row.
    ''' </summary>
    Public Property GroupID() As Guid
        Get
            Return _GroupID
        End Get
        Set(ByVal Value As Guid)
            _GroupID = Value
        End Set
    End Property

    Public Property Logon() As String
        Get
            If _Logon = Nothing Then
                _Logon = ""
            End If
            Return _Logon
        End Get
        Set(ByVal Value As String)
            _Logon = Value
        End Set
    End Property

    Public Property PassWord() As String
        Get
            If _PassWord = Nothing Then
                _PassWord = ""
            End If
            Return _PassWord
        End Get
        Set(ByVal Value As String)
            _PassWord = Value
        End Set
    End Property

    Public Property Hint() As String
        Get
            If _Hint = Nothing Then
                _Hint = ""
            End If
            Return _Hint
        End Get
        Set(ByVal Value As String)
            _Hint = Value
        End Set
    End Property

    Public Property LogonHTMLFiekd() As String
        Get
            If _LogonHTMLFiekd = Nothing Then
                _LogonHTMLFiekd = ""
            End If
            Return _LogonHTMLFiekd
        End Get
        Set(ByVal Value As String)
            _LogonHTMLFiekd = Value
        End Set
    End Property

    Public Property PasswordHTMLFiekd() As String
        Get
            If _PasswordHTMLFiekd = Nothing Then
                _PasswordHTMLFiekd = ""
            End If
            Return _PasswordHTMLFiekd
        End Get
        Set(ByVal Value As String)
            _PasswordHTMLFiekd = Value
        End Set
    End Property

    Public Property PopupBlocker() As Boolean
        Get
            Return _PopupBlocker
        End Get
        Set(ByVal Value As Boolean)
            _PopupBlocker = Value
        End Set
    End Property

    Public Property PopupInNewTab() As Boolean
        Get
            Return _PopupInNewTab
        End Get
        Set(ByVal Value As Boolean)
            _PopupInNewTab = Value
        End Set
    End Property

    Public Property ConfirmationBeforeClose() As Boolean
        Get
            Return _ConfirmationBeforeClose
        End Get
        Set(ByVal Value As Boolean)
            _ConfirmationBeforeClose = Value
        End Set
    End Property

    Public Property NeverClose() As Boolean
        Get
            Return _NeverClose
        End Get
        Set(ByVal Value As Boolean)
            _NeverClose = Value
        End Set
    End Property

    Public Property NavigationHide() As Boolean
        Get
            Return _NavigationHide
        End Get
        Set(ByVal Value As Boolean)
            _NavigationHide = Value
        End Set
    End Property

    Public Property PrivateItem() As Boolean
        Get
            Return _PrivateItem
        End Get
        Set(ByVal Value As Boolean)
            _PrivateItem = Value
        End Set
    End Property

    Public Property UserID() As Guid
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Guid)
            _UserID = Value
        End Set
    End Property

    ''' <summary>
    ''' See _Sequence: callers may set any Long, but AddNew overwrites it with GetNewSequence.
    ''' </summary>
    Public Property Sequence() As Long
        Get
            Return _Sequence
        End Get
        Set(ByVal Value As Long)
            _Sequence = Value
        End Set
    End Property

    Public Property ShowLogonScreen() As Boolean
        Get
            Return _ShowLogonScreen
        End Get
        Set(ByVal Value As Boolean)
            _ShowLogonScreen = Value
        End Set
    End Property

    Public Property SecuredConnection() As Boolean
        Get
            Return _SecuredConnection
        End Get
        Set(ByVal Value As Boolean)
            _SecuredConnection = Value
        End Set
    End Property

    Public Property DefaultBrowser() As Boolean
        Get
            Return _DefaultBrowser
        End Get
        Set(ByVal Value As Boolean)
            _DefaultBrowser = Value
        End Set
    End Property

    Public Property ExcludeCloudWeb() As Boolean
        Get
            Return _ExcludeCloudWeb
        End Get
        Set(ByVal Value As Boolean)
            _ExcludeCloudWeb = Value
        End Set
    End Property

    Public Property ImageBlock() As String
        Get
            If _ImageBlock = Nothing Then
                _ImageBlock = ""
            End If
            Return _ImageBlock
        End Get
        Set(ByVal Value As String)
            _ImageBlock = Value
        End Set
    End Property

    Public Property CloudNewWindow() As Boolean
        Get
            Return _CloudNewWindow
        End Get
        Set(ByVal Value As Boolean)
            _CloudNewWindow = Value
        End Set
    End Property

    Public Property WidthTab() As Long
        Get
            Return _WidthTab
        End Get
        Set(ByVal Value As Long)
            _WidthTab = Value
        End Set
    End Property

    Public Property Hidden() As Boolean
        Get
            Return _Hidden
        End Get
        Set(ByVal Value As Boolean)
            _Hidden = Value
        End Set
    End Property

    Public Property Checked() As Boolean
        Get
            Return _Checked
        End Get
        Set(ByVal Value As Boolean)
            _Checked = Value
        End Set
    End Property

    Public Property SearchInSite() As String
        Get
            If _SearchInSite = Nothing Then
                _SearchInSite = ""
            End If
            Return _SearchInSite
        End Get
        Set(ByVal Value As String)
            _SearchInSite = Value
        End Set
    End Property

    Public Property NewWindowSametab() As Boolean
        Get
            Return _NewWindowSametab
        End Get
        Set(ByVal Value As Boolean)
            _NewWindowSametab = Value
        End Set
    End Property

    Public Property ExcludeMultiSearh() As Boolean
        Get
            Return _ExcludeMultiSearh
        End Get
        Set(ByVal Value As Boolean)
            _ExcludeMultiSearh = Value
        End Set
    End Property

    Public Property OpenRssFeeds() As Boolean
        Get
            Return _OpenRssFeeds
        End Get
        Set(ByVal Value As Boolean)
            _OpenRssFeeds = Value
        End Set
    End Property

    ''' <summary>
    ''' Always returns True; no method in this class calls it.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean
        Dim TorReturn As Boolean = True
        Return (TorReturn)
    End Function

    ''' <summary>
    ''' Removes every row of Favorites with no criteria and no ClsCriteria filter, whatever the
    ''' user's rights. It returns False with ErrorMessage on an OleDbException.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim tmpSqlString As String

            tmpSqlString = "Delete From Favorites "
            Dim TmpSqlCommand As New OleDbCommand(tmpSqlString, SqlConnection)
            TmpSqlCommand.ExecuteNonQuery()
            DeleteAll = True
        Catch tmpException As OleDb.OleDbException
            DeleteAll = False
            ErrorMessage = tmpException.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes by the FavoriteID property, not by an argument, so the target must be loaded or
    ''' assigned first. It returns True even when no row matched, because the affected-row count is
    ''' ignored.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim TmpSqlCommand As OleDbCommand
            Dim tmpSqlString As String

            tmpSqlString = "Delete From Favorites Where "

            If ClsGlobal.IsSqlServer = False Then
                tmpSqlString = tmpSqlString & " FavoriteID = @FavoriteID"
            Else
                tmpSqlString = tmpSqlString & " FavoriteID = ?"
            End If

            TmpSqlCommand = New OleDbCommand(tmpSqlString, SqlConnection)
            TmpSqlCommand.Parameters.Add(New OleDbParameter("FavoriteID", OleDbType.Guid, 8, "FavoriteID"))
            TmpSqlCommand.Parameters("FavoriteID").Value = FavoriteID
            TmpSqlCommand.ExecuteNonQuery()
            Delete = True
        Catch tmpException As OleDb.OleDbException
            Delete = False
            ErrorMessage = tmpException.Message
        End Try
        Closeconnection()
    End Function

    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim TmpSqlCommand As New OleDbCommand()
            TmpSqlCommand.Connection = SqlConnection
            TmpSqlCommand.CommandType = CommandType.Text


            Dim tmpSqlstring As String = "Select Max(FavoriteID) as MaxID From Favorites"
            TmpSqlCommand = New OleDbCommand(tmpSqlstring, SqlConnection)
            Dim TmpSqlDataAdapter As New OleDbDataAdapter(TmpSqlCommand)
            Dim TmpDataSet As New DataSet
            TmpSqlDataAdapter.Fill(TmpDataSet)

            If TmpDataSet.Tables.Count > 0 Then
                Dim tmpDataView As DataView = TmpDataSet.Tables(0).DefaultView
                If tmpDataView.Count = 1 Then
                    GetNewId = Convert.ToInt32(tmpDataView.Item(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If

        Catch
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Loads the first row of the cached list, or, when the list is empty, applies the defaults and
    ''' inserts the current values as a new favorite. DvwFavorites uses the cache, so the choice
    ''' depends on whatever list was loaded or sorted last. After GetNewSequence, for example, index
    ''' 0 is the row with the lowest Sequence.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwFavorites.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' The id is converted through ToString into a new Guid, which accepts both a Guid
            ' column and one stored as text.
            FetchFirst = Fetch(New Guid(DvwFavorites(0)("FavoriteID").ToString))
        End If

    End Function

    ''' <summary>
    ''' Seeds the non-False defaults for a new favorite. CType(1, Boolean) is True, so PopupInNewTab
    ''' and SecuredConnection become True, while Sequence and WidthTab become 0. Other fields are
    ''' left as they are, so call Clear first if old values must not carry over.
    ''' </summary>
    Public Sub GetDefaulValues()
        PopupInNewTab = CType(1, Boolean)
        Sequence = CType(0, Int32)
        SecuredConnection = CType(1, Boolean)
        WidthTab = CType(0, Int32)
    End Sub

    ''' <summary>
    ''' Resets every property to its empty value and then applies GetDefaulValues. After Clear,
    ''' PopupInNewTab and SecuredConnection are therefore True, not False. Fetch relies on this
    ''' state for NULL columns.
    ''' </summary>
    Public Sub Clear()
        FavoriteID = Guid.Empty
        Name = ""
        Url = ""
        Description = ""
        GroupID = Guid.Empty
        Logon = ""
        PassWord = ""
        Hint = ""
        LogonHTMLFiekd = ""
        PasswordHTMLFiekd = ""
        PopupBlocker = False
        PopupInNewTab = False
        ConfirmationBeforeClose = False
        NeverClose = False
        NavigationHide = False
        PrivateItem = False
        UserID = Guid.Empty
        Sequence = 0
        ShowLogonScreen = False
        SecuredConnection = False
        DefaultBrowser = False
        ExcludeCloudWeb = False
        ImageBlock = ""
        CloudNewWindow = False
        WidthTab = 0
        Hidden = False
        Checked = False
        SearchInSite = ""
        NewWindowSametab = False
        ExcludeMultiSearh = False
        OpenRssFeeds = False
        GetDefaulValues()

    End Sub

    Public Sub SaveAll()

    End Sub

    ''' <summary>
    ''' Reloads the cache with no criteria. SqlSpecial and, for non-administrators, the ClsCriteria
    ''' filter still apply.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListFavorites("")
    End Sub

    ''' <summary>
    ''' Loads the list on first read and then returns the same cached view until ResetList or
    ''' GetListFavorites replaces it. Rows added or removed through this object are not reflected
    ''' until then.
    ''' </summary>
    Public Property DvwFavorites() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListFavorites()
            End If
            Return GlDataView

        End Get
        Set(ByVal Value As DataView)
            ' The setter only shows a message box and discards the value, so the cache cannot be
            ' replaced from outside through this property.
            MsgBox("Unexpected")
        End Set
    End Property

    ''' <summary>
    ''' Reloads the list, sorts it ascending by Sequence and returns the last row's Sequence plus
    ''' one. On any exception it shows the message and returns 0, the function's default value.
    ''' </summary>
    Private Function GetNewSequence() As Long
        Try
            ResetList()
            ' ResetList may have closed a private connection through GetListFavorites, so it is
            ' opened again here. The Closeconnection below then balances this open.
            OpenConnection()
            If GlDataView.Count = 0 Then
                GetNewSequence = 1
                ' Exit Try jumps past End Try, so Closeconnection still runs and the function
                ' returns 1 for an empty list.
                Exit Try
            End If
            ' The sort is applied to the shared cache and stays there after this call. Example:
            ' Sequence values 2, 9 and 4 sort as 2, 4, 9, so the last row gives 9 and the result
            ' is 10.
            GlDataView.Sort = "Sequence"
            GetNewSequence = Convert.ToInt64(GlDataView(GlDataView.Count - 1)("Sequence"))
            GetNewSequence = GetNewSequence + 1
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Returns True when at least one row has exactly this Name, with no ClsCriteria filter, so
    ''' names hidden from a non-administrator still count. Any exception is swallowed and gives
    ''' False.
    ''' </summary>
    Public Function ExistsName(ByVal Name As String) As Boolean
        Try
            OpenConnection()
            Dim TmpSqlCommand As New OleDbCommand()
            TmpSqlCommand.Connection = SqlConnection
            TmpSqlCommand.CommandType = CommandType.Text

            Dim tmpSqlstring As String
            If ClsGlobal.IsSqlServer = False Then
                tmpSqlstring = "Select [Name] From Favorites where Name = @Name"
            Else
                tmpSqlstring = "Select [Name] From Favorites where Name = ?"
            End If
            TmpSqlCommand = New OleDbCommand(tmpSqlstring, SqlConnection)
            TmpSqlCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            ' Prefixing "" turns a Nothing argument into "", so the parameter never carries
            ' Nothing. The argument shadows the Name property here.
            TmpSqlCommand.Parameters("Name").Value = "" & Name
            Dim TmpSqlDataAdapter As New OleDbDataAdapter(TmpSqlCommand)
            Dim TmpDataSet As New DataSet
            TmpSqlDataAdapter.Fill(TmpDataSet)
            If TmpDataSet.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Returns the distinct group names of the favorites that have a group, in order of first
    ''' appearance by Sequence. Passing True for NoHidden leaves out hidden favorites. The inner
    ''' join drops favorites whose GroupID matches no group.
    ''' </summary>
    Public Function GrGroupName(ByVal NoHidden As Boolean) As Generic.List(Of String)
        OpenConnection()
        Dim TmpSqlCommand As New OleDbCommand()
        Dim tmpDataView As DataView
        Dim tmpHash As New Hashtable()
        Dim tmpHashvalue As New List(Of String)
        TmpSqlCommand.Connection = SqlConnection
        TmpSqlCommand.CommandType = CommandType.Text

        Dim strSQL As String

        strSQL = " Select GroupName From   Favorites inner join Groups on Favorites.GroupID = Groups.GroupID "
        If NoHidden Then
            strSQL = strSQL & " where Hidden = False "
        End If
        strSQL = strSQL & " order by Sequence "

        ' Unlike GetListFavorites, this method always sends the SQL through AdaptSql, whatever
        ' connection string is in use, and it applies no ClsCriteria filter.
        strSQL = ClsGlobal.AdaptSql(strSQL)
        TmpSqlCommand = New OleDbCommand(strSQL, SqlConnection)
        Dim TmpSqlDataAdapter As New OleDbDataAdapter(TmpSqlCommand)
        Dim tmpDataSet As New DataSet
        TmpSqlDataAdapter.Fill(tmpDataSet)
        If tmpDataSet.Tables.Count > 0 Then

            tmpDataView = tmpDataSet.Tables(0).DefaultView
            For i As Integer = 0 To tmpDataView.Count - 1

                If Not IsDBNull(tmpDataView.Item(i)("GroupName")) Then
                    Dim tm As String
                    tm = CType(tmpDataView.Item(i)("GroupName"), String)
                    ' Duplicates are dropped while keeping the first position. Rows ordered by
                    ' Sequence with names Work, Home and Work produce the list Work, Home.
                    If Not tmpHashvalue.Contains(tm) Then
                        tmpHashvalue.Add(tm)
                    End If

                End If
            Next
        End If
        Closeconnection()
        Return tmpHashvalue
    End Function

    ''' <summary>
    ''' Returns one row per group that has at least one favorite, ordered by GroupName, as a
    ''' DataView with GroupID and GroupName. It returns Nothing if the adapter yields no table.
    ''' </summary>
    Public Function GetGroupName(ByVal NoHidden As Boolean) As DataView
        OpenConnection()
        Dim TmpSqlCommand As New OleDbCommand()
        Dim tmpHash As New Hashtable()
        TmpSqlCommand.Connection = SqlConnection
        TmpSqlCommand.CommandType = CommandType.Text

        Dim strSQL As String
        ' With NoHidden, hidden is added to the grouping and the having clause keeps only hidden =
        ' false. A group whose favorites are all hidden disappears, and a group with both kinds
        ' appears once.
        If NoHidden Then
            strSQL = " Select Groups.GroupID, GroupName, hidden  From  Groups  "
            strSQL = strSQL & " Inner join  Favorites  on Favorites.GroupID = Groups.GroupID " & _
                " Group by Groups.GroupID, GroupName  , hidden having hidden = false order by GroupName"
        Else
            strSQL = " Select Groups.GroupID, GroupName From  Groups  "
            strSQL = strSQL & " Inner join  Favorites  on Favorites.GroupID = Groups.GroupID " & _
                " Group by Groups.GroupID, GroupName order by GroupName"
        End If
        strSQL = ClsGlobal.AdaptSql(strSQL)
        TmpSqlCommand = New OleDbCommand(strSQL, SqlConnection)
        Dim TmpSqlDataAdapter As New OleDbDataAdapter(TmpSqlCommand)
        Dim tmpDataSet As New DataSet
        Dim tmpDataView As DataView = Nothing
        TmpSqlDataAdapter.Fill(tmpDataSet)
        If tmpDataSet.Tables.Count > 0 Then
            tmpDataView = tmpDataSet.Tables(0).DefaultView
        End If
        Closeconnection()
        Return tmpDataView
    End Function

    ''' <summary>
    ''' Copies the rows of another view into Favorites, keeping their ids. Rows whose FavoriteID
    ''' already exists are skipped and never updated. For each new row, columns that exist and are
    ''' not NULL override the values Clear and GetDefaulValues left behind Fetch, and AddNew inserts
    ''' the result.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        NoNewGuid = True
        For i As Integer = 0 To Dvw.Count - 1
            ' FavoriteID is read before any FieldExist check, so the source view must have that
            ' column, and each value must convert to a Guid string, or the loop throws.
            FavoriteID = New Guid(CStr(Dvw.Item(i)("FavoriteID")))
            ' Fetch also resets every property, so each imported row starts from the Clear
            ' defaults, not from the previous row.
            If Not Me.Fetch(FavoriteID) Then
                If FieldExist("FavoriteID", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("FavoriteID")) Then
                        FavoriteID = New Guid(CStr(Dvw.Item(i)("FavoriteID")))
                    End If
                End If
                If FieldExist("Name", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("Name")) Then
                        Name = Dvw.Item(i)("Name")
                    End If
                End If
                If FieldExist("Url", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("Url")) Then
                        Url = Dvw.Item(i)("Url")
                    End If
                End If
                If FieldExist("Description", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("Description")) Then
                        Description = Dvw.Item(i)("Description")
                    End If
                End If
                If FieldExist("GroupID", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("GroupID")) Then
                        GroupID = New Guid(CStr(Dvw.Item(i)("GroupID")))
                    End If
                End If
                If FieldExist("Logon", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("Logon")) Then
                        Logon = Dvw.Item(i)("Logon")
                    End If
                End If
                If FieldExist("PassWord", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("PassWord")) Then
                        ' An export holds the password as stored (encrypted); AddNew encrypts it again.
                        PassWord = New CommonLib.CryptoCore().DecryptString(Dvw.Item(i)("PassWord"))
                    End If
                End If
                If FieldExist("Hint", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("Hint")) Then
                        Hint = Dvw.Item(i)("Hint")
                    End If
                End If
                If FieldExist("LogonHTMLFiekd", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("LogonHTMLFiekd")) Then
                        LogonHTMLFiekd = Dvw.Item(i)("LogonHTMLFiekd")
                    End If
                End If
                If FieldExist("PasswordHTMLFiekd", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("PasswordHTMLFiekd")) Then
                        PasswordHTMLFiekd = Dvw.Item(i)("PasswordHTMLFiekd")
                    End If
                End If
                If FieldExist("PopupBlocker", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("PopupBlocker")) Then
                        PopupBlocker = Dvw.Item(i)("PopupBlocker")
                    End If
                End If
                If FieldExist("PopupInNewTab", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("PopupInNewTab")) Then
                        PopupInNewTab = Dvw.Item(i)("PopupInNewTab")
                    End If
                End If
                If FieldExist("ConfirmationBeforeClose", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("ConfirmationBeforeClose")) Then
                        ConfirmationBeforeClose = Dvw.Item(i)("ConfirmationBeforeClose")
                    End If
                End If
                If FieldExist("NeverClose", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("NeverClose")) Then
                        NeverClose = Dvw.Item(i)("NeverClose")
                    End If
                End If
                If FieldExist("NavigationHide", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("NavigationHide")) Then
                        NavigationHide = Dvw.Item(i)("NavigationHide")
                    End If
                End If
                If FieldExist("PrivateItem", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("PrivateItem")) Then
                        PrivateItem = Dvw.Item(i)("PrivateItem")
                    End If
                End If
                If FieldExist("UserID", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("UserID")) Then
                        UserID = New Guid(CStr(Dvw.Item(i)("UserID")))
                    End If
                End If
                If FieldExist("Sequence", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("Sequence")) Then
                        ' Any Sequence taken from the source is replaced when AddNew calls
                        ' GetNewSequence, so imported rows are appended after the current highest
                        ' Sequence.
                        Sequence = Dvw.Item(i)("Sequence")
                    End If
                End If
                If FieldExist("ShowLogonScreen", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("ShowLogonScreen")) Then
                        ShowLogonScreen = Dvw.Item(i)("ShowLogonScreen")
                    End If
                End If
                If FieldExist("SecuredConnection", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("SecuredConnection")) Then
                        SecuredConnection = Dvw.Item(i)("SecuredConnection")
                    End If
                End If
                If FieldExist("DefaultBrowser", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("DefaultBrowser")) Then
                        DefaultBrowser = Dvw.Item(i)("DefaultBrowser")
                    End If
                End If
                If FieldExist("ExcludeCloudWeb", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("ExcludeCloudWeb")) Then
                        ExcludeCloudWeb = Dvw.Item(i)("ExcludeCloudWeb")
                    End If
                End If
                If FieldExist("ImageBlock", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("ImageBlock")) Then
                        ImageBlock = Dvw.Item(i)("ImageBlock")
                    End If
                End If
                If FieldExist("CloudNewWindow", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("CloudNewWindow")) Then
                        CloudNewWindow = Dvw.Item(i)("CloudNewWindow")
                    End If
                End If
                If FieldExist("WidthTab", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("WidthTab")) Then
                        WidthTab = Dvw.Item(i)("WidthTab")
                    End If
                End If
                If FieldExist("Hidden", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("Hidden")) Then
                        Hidden = Dvw.Item(i)("Hidden")
                    End If
                End If
                If FieldExist("Checked", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("Checked")) Then
                        Checked = Dvw.Item(i)("Checked")
                    End If
                End If
                If FieldExist("SearchInSite", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("SearchInSite")) Then
                        SearchInSite = Dvw.Item(i)("SearchInSite")
                    End If
                End If
                If FieldExist("NewWindowSametab", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("NewWindowSametab")) Then
                        NewWindowSametab = Dvw.Item(i)("NewWindowSametab")
                    End If
                End If
                If FieldExist("ExcludeMultiSearh", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("ExcludeMultiSearh")) Then
                        ExcludeMultiSearh = Dvw.Item(i)("ExcludeMultiSearh")
                    End If
                End If
                If FieldExist("OpenRssFeeds", Dvw) Then
                    If Not IsDBNull(Dvw.Item(i)("OpenRssFeeds")) Then
                        OpenRssFeeds = Dvw.Item(i)("OpenRssFeeds")
                    End If
                End If

                ' The result is ignored. A row that fails CheckData or the insert is skipped
                ' silently, and its reason is left only in ErrorMessage.
                AddNew()
            End If
        Next
        ' Restores normal id generation for later AddNew calls. If the loop throws, this line is
        ' never reached and NoNewGuid stays True.
        NoNewGuid = False

    End Function

    ''' <summary>
    ''' Case-insensitive, linear search over the view's table columns. "name" matches a column named
    ''' "Name". An empty column set returns False.
    ''' </summary>
    Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        For i As Integer = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns(i).ColumnName.ToUpper Then
                Return True
            End If
        Next
        FieldExist = False
    End Function

    Private _noNewguid As Boolean
    ''' <summary>
    ''' When True, AddNew inserts with the FavoriteID already set instead of generating a new Guid.
    ''' ImportDataView turns it on for the import loop and off afterwards.
    ''' </summary>
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property
End Class
