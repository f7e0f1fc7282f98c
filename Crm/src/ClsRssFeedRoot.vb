' Maps one row of the RssFeedRoot table onto an object that has one string property per text
' column, plus a Guid link, a sequence number and the row ID, and moves that row to and from the
' database over OleDb. Callers fill the properties and call AddNew or Update; both run CheckData
' first and then bind every property as a positional parameter. Fetch and Clear work the other
' way, loading a row by ID into the same properties. Every database method starts with
' OpenConnection and ends with Closeconnection, and the two share the SqlConnection field and the
' _forcenew flag. A list of all rows is cached in GlDataView, read by FetchFirst and refreshed by
' ResetList and GetNewSequence.
Option Strict Off
Option Explicit On

Imports CommonLib

''' <summary>
''' Empty strings and database NULLs are treated as the same value. Writes send DBNull for any empty
''' text property, and Fetch leaves a property at "" when its column is NULL, so a round trip keeps
''' blank text blank.
''' </summary>
Public Class ClsRssFeedRoot
    Public XmlFileName As String
    ''' <summary>
    ''' Holds the result of the last GetListRssFeedRoot call. DvwRssFeedRoot fills it on first read,
    ''' ResetList and GetNewSequence refresh it, and GetNewSequence also sorts it in place by
    ''' Sequence.
    ''' </summary>
    Dim GlDataView As DataView
    ''' <summary>
    ''' Key of the loaded row. It is zero after Clear, set by Fetch and by AddNew from the identity
    ''' read, and used as the filter by Update and Delete.
    ''' </summary>
    Private _RssFeedRootID As Long

    ''' <summary>
    ''' Text fields start as "" rather than Nothing so CheckData can read their Length directly; the
    ''' property getters put "" back if Nothing was assigned later.
    ''' </summary>
    Private _title As String = ""
    Private _link As String = ""
    Private _description As String = ""
    Private _language As String = ""
    Private _managingEditor As String = ""
    Private _webMaster As String = ""
    Private _pubDate As String = ""
    Private _lastBuildDate As String = ""
    Private _category As String = ""
    Private _generator As String = ""
    Private _docs As String = ""
    Private _cloud As String = ""
    Private _ttl As String = ""
    Private _image_url As String = ""
    Private _image_link As String = ""
    Private _image_description As String = ""
    Private _image_title As String = ""
    Private _rating As String = ""
    Private _textInput As String = ""
    Private _skipHours As String = ""
    Private _skipDays As String = ""
    ''' <summary>
    ''' Stays Guid.Empty until a caller or Fetch sets it; Clear resets it by assigning Nothing,
    ''' which for a Guid structure means Guid.Empty.
    ''' </summary>
    Private _RssFeedID As Guid
    ''' <summary>
    ''' AddNew replaces whatever is stored here with one more than the highest Sequence in the
    ''' current list, so a value set by the caller survives only through Update.
    ''' </summary>
    Private _Sequence As Long
    Private _Encoding As String = ""
    ''' <summary>
    ''' OpenConnection replaces this object whenever it opens a private connection, so a reference
    ''' taken earlier may not be the connection used by the next call.
    ''' </summary>
    Public SqlConnection As New OleDb.OleDbConnection
    ''' <summary>
    ''' Holds the text of the last validation or OleDb failure. Successful calls do not reset it, so
    ''' read it only after a method has returned False.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    ''' <summary>
    ''' Empty means use ClsGlobal.GetConnectionString(). When a private connection is opened,
    ''' OpenConnection writes that default back here, so later calls reuse the same string.
    ''' </summary>
    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, each operation opens its own OleDbConnection and Closeconnection closes it. The
    ''' two-argument constructor sets it, OpenConnection forces it on for tcp server strings, and
    ''' nothing in this class sets it back to False.
    ''' </summary>
    Private _forcenew As Boolean
    ''' <summary>
    ''' Complete SELECT text that GetListRssFeedRoot uses in place of its default table query; any
    ''' Criteria passed there is appended after it with a Where keyword.
    ''' </summary>
    Private _SqlSpecial As String = ""
    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal value As String)
            _ConnectionStringDatabase = value
        End Set
    End Property
    ''' <summary>
    ''' Passing fore = True makes every call open and close a dedicated connection instead of asking
    ''' ClsGlobal for one.
    ''' </summary>
    Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub
    ''' <summary>
    ''' Leaves _forcenew False, so the connection comes from ClsGlobal.GetConnection unless the
    ''' string names a tcp server.
    ''' </summary>
    Sub New(ByVal ConnectionString As String)
        _ConnectionStringDatabase = ConnectionString
    End Sub
    ''' <summary>
    ''' With no connection string, OpenConnection falls back to ClsGlobal.GetConnectionString().
    ''' </summary>
    Sub New()
    End Sub
    ''' <summary>
    ''' Returns True when the table has at least one row, and fetches only the first ID to find out.
    ''' Any exception, including a failed connection, gives False, and Finally closes the connection
    ''' on every path.
    ''' </summary>
    Public Function HasItems() As Boolean
        Dim SqlCommand As New OleDb.OleDbCommand
        Dim MyDataView As DataView
        Try
            OpenConnection()
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            SqlCommand.CommandText = "Select Top 1 RssFeedRootID from RssFeedRoot"
            Dim MySqlAdapter As New OleDb.OleDbDataAdapter(SqlCommand)
            Dim MydsPageStyle As New System.Data.DataSet
            MySqlAdapter.Fill(MydsPageStyle)
            ' If the fill returns no table, control falls through and the function returns the
            ' Boolean default, False.
            If MydsPageStyle.Tables.Count > 0 Then
                MyDataView = MydsPageStyle.Tables(0).DefaultView
                If MyDataView.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch
            Return False
        Finally
            Closeconnection()
        End Try
    End Function

    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property
    ''' <summary>
    ''' Runs the list query and returns its first table as a DataView, or Nothing when no table
    ''' comes back. Criteria is raw SQL text placed after Where. Exceptions are not caught here. The
    ''' result is also stored in GlDataView, so calling this replaces the cached list that
    ''' FetchFirst reads.
    ''' </summary>
    Public Function GetListRssFeedRoot(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        GetListRssFeedRoot = Nothing
        Dim SqlCommand As New OleDb.OleDbCommand
        Dim SqlStatement As String
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        ' Example: with SqlSpecial empty and Criteria "Sequence > 2", the text becomes "Select
        ' RssFeedRoot.* From RssFeedRoot  Where Sequence > 2".
        If SqlSpecial = "" Then
            SqlStatement = "Select  RssFeedRoot.* "
            SqlStatement &= "From RssFeedRoot "
        Else
            SqlStatement = SqlSpecial
        End If

        If Criteria <> "" Then SqlStatement &= " Where " & Criteria
        ' The statement is sent unchanged only when this object targets the database that
        ' ClsGlobal.ConnectionDatabase() returns; for any other connection string it is first
        ' rewritten by ClsGlobal.AdaptSql.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase() Then
            SqlCommand.CommandText = SqlStatement
        Else
            SqlCommand.CommandText = ClsGlobal.AdaptSql(SqlStatement)
        End If
        Dim mySqlAdapter As New OleDb.OleDbDataAdapter(SqlCommand)
        Dim MydsUsers As New DataSet
        mySqlAdapter.Fill(MydsUsers)
        If MydsUsers.Tables.Count > 0 Then
            GetListRssFeedRoot = MydsUsers.Tables(0).DefaultView
        End If
        ' Stored even when it is Nothing, so a query that returns no table makes DvwRssFeedRoot
        ' run the query again on its next read.
        GlDataView = GetListRssFeedRoot
        Closeconnection()
        Return GetListRssFeedRoot
    End Function
    ''' <summary>
    ''' Closes only connections this object opened itself (_forcenew True). Otherwise it leaves the
    ''' connection obtained from ClsGlobal.GetConnection as it is.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function

    ''' <summary>
    ''' Chooses the connection string, decides between a private connection and one from ClsGlobal,
    ''' and leaves SqlConnection ready for the caller. Each database method in this class calls it
    ''' before running its command.
    ''' </summary>
    Private Sub OpenConnection()
        Dim conn1 As String
        If ConnectionStringDatabase = "" Then
            conn1 = ClsGlobal.GetConnectionString()
        Else
            conn1 = ConnectionStringDatabase
        End If
        ' A string containing "Server=tcp" in any letter case switches this object to private
        ' connections for the rest of its life, even if it was built with fore = False.
        If InStr(1, conn1.ToUpper, "Server=tcp".ToUpper) <> 0 Then
            _forcenew = True
        End If
        If _forcenew Then
            ' An open connection is kept. Only a closed one is replaced by a new object, which is
            ' why AddNew calls OpenConnection again after GetNewSequence may have closed it.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDb.OleDbConnection
                ' Writes the default string back into the property, so later calls skip the
                ' ClsGlobal lookup and keep using the same database.
                If ConnectionStringDatabase = "" Then ConnectionStringDatabase = ClsGlobal.GetConnectionString()
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            ' Shared mode: the connection comes from ClsGlobal.GetConnection, given the explicit
            ' string when one is set.
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Writes every property back to the row whose key equals RssFeedRootID, after CheckData
    ''' passes. Returns False with ErrorMessage set when validation or the OleDb command fails;
    ''' other exception types are not caught. If no row matches the ID, the command affects zero
    ''' rows and the method still returns True.
    ''' </summary>
    Public Function Update() As Boolean

        If CheckData() = False Then
            Update = False
            Exit Function
        End If
        DefaultRestore()
        Try
            Dim mycrypto As New CryptoCore
            OpenConnection()
            Dim Stmt As String
            Stmt = "Update RssFeedRoot Set"
            ' ClsGlobal.IsSqlServer() decides between named @ placeholders and bare ? marks. OleDb
            ' binds parameters by their position in the Parameters collection either way, so the
            ' Add calls below must stay in the same order as the columns listed here.
            If ClsGlobal.IsSqlServer() = False Then

                Stmt = Stmt & "[title] = @title,"
                Stmt = Stmt & "[link] = @link,"
                Stmt = Stmt & "[description] = @description,"
                Stmt = Stmt & "[language] = @language,"
                Stmt = Stmt & "[managingEditor] = @managingEditor,"
                Stmt = Stmt & "[webMaster] = @webMaster,"
                Stmt = Stmt & "[pubDate] = @pubDate,"
                Stmt = Stmt & "[lastBuildDate] = @lastBuildDate,"
                Stmt = Stmt & "[category] = @category,"
                Stmt = Stmt & "[generator] = @generator,"
                Stmt = Stmt & "[docs] = @docs,"
                Stmt = Stmt & "[cloud] = @cloud,"
                Stmt = Stmt & "[ttl] = @ttl,"
                Stmt = Stmt & "[image_url] = @image_url,"
                Stmt = Stmt & "[image_link] = @image_link,"
                Stmt = Stmt & "[image_description] = @image_description,"
                Stmt = Stmt & "[image_title] = @image_title,"
                Stmt = Stmt & "[rating] = @rating,"
                Stmt = Stmt & "[textInput] = @textInput,"
                Stmt = Stmt & "[skipHours] = @skipHours,"
                Stmt = Stmt & "[skipDays] = @skipDays,"
                Stmt = Stmt & "[RssFeedID] = @RssFeedID,"
                Stmt = Stmt & "[Sequence] = @Sequence,"
                Stmt = Stmt & "[Encoding] = @Encoding"
            Else
                Stmt = Stmt & "[title] = ?,"
                Stmt = Stmt & "[link] = ?,"
                Stmt = Stmt & "[description] = ?,"
                Stmt = Stmt & "[language] = ?,"
                Stmt = Stmt & "[managingEditor] = ?,"
                Stmt = Stmt & "[webMaster] = ?,"
                Stmt = Stmt & "[pubDate] = ?,"
                Stmt = Stmt & "[lastBuildDate] = ?,"
                Stmt = Stmt & "[category] = ?,"
                Stmt = Stmt & "[generator] = ?,"
                Stmt = Stmt & "[docs] = ?,"
                Stmt = Stmt & "[cloud] = ?,"
                Stmt = Stmt & "[ttl] = ?,"
                Stmt = Stmt & "[image_url] = ?,"
                Stmt = Stmt & "[image_link] = ?,"
                Stmt = Stmt & "[image_description] = ?,"
                Stmt = Stmt & "[image_title] = ?,"
                Stmt = Stmt & "[rating] = ?,"
                Stmt = Stmt & "[textInput] = ?,"
                Stmt = Stmt & "[skipHours] = ?,"
                Stmt = Stmt & "[skipDays] = ?,"
                Stmt = Stmt & "[RssFeedID] = ?,"
                Stmt = Stmt & "[Sequence] = ?,"
                Stmt = Stmt & "[Encoding] = ?"
            End If
            ' The key placeholder comes last in the text, so its parameter is also added last.
            If ClsGlobal.IsSqlServer() = False Then
                Stmt = Stmt & " Where [RssFeedRootID] = @RssFeedRootID"
            Else
                Stmt = Stmt & " Where [RssFeedRootID] = ?"
            End If
            Dim SqlInsert As New OleDb.OleDbCommand(Stmt, SqlConnection)
            ' Each text property becomes a VarWChar parameter of size 250, matching CheckData's
            ' limit. An empty string is sent as DBNull, so blank fields are stored as NULL rather
            ' than as empty text.
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("title", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("title").Size = 250
            If title <> "" Then
                SqlInsert.Parameters("title").Value = title
            Else
                SqlInsert.Parameters("title").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("link", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("link").Size = 250
            If link <> "" Then
                SqlInsert.Parameters("link").Value = link
            Else
                SqlInsert.Parameters("link").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("description", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("description").Size = 250
            If description <> "" Then
                SqlInsert.Parameters("description").Value = description
            Else
                SqlInsert.Parameters("description").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("language", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("language").Size = 250
            If language <> "" Then
                SqlInsert.Parameters("language").Value = language
            Else
                SqlInsert.Parameters("language").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("managingEditor", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("managingEditor").Size = 250
            If managingEditor <> "" Then
                SqlInsert.Parameters("managingEditor").Value = managingEditor
            Else
                SqlInsert.Parameters("managingEditor").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("webMaster", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("webMaster").Size = 250
            If webMaster <> "" Then
                SqlInsert.Parameters("webMaster").Value = webMaster
            Else
                SqlInsert.Parameters("webMaster").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("pubDate", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("pubDate").Size = 250
            If pubDate <> "" Then
                SqlInsert.Parameters("pubDate").Value = pubDate
            Else
                SqlInsert.Parameters("pubDate").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("lastBuildDate", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("lastBuildDate").Size = 250
            If lastBuildDate <> "" Then
                SqlInsert.Parameters("lastBuildDate").Value = lastBuildDate
            Else
                SqlInsert.Parameters("lastBuildDate").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("category", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("category").Size = 250
            If category <> "" Then
                SqlInsert.Parameters("category").Value = category
            Else
                SqlInsert.Parameters("category").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("generator", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("generator").Size = 250
            If generator <> "" Then
                SqlInsert.Parameters("generator").Value = generator
            Else
                SqlInsert.Parameters("generator").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("docs", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("docs").Size = 250
            If docs <> "" Then
                SqlInsert.Parameters("docs").Value = docs
            Else
                SqlInsert.Parameters("docs").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("cloud", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("cloud").Size = 250
            If cloud <> "" Then
                SqlInsert.Parameters("cloud").Value = cloud
            Else
                SqlInsert.Parameters("cloud").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("ttl", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("ttl").Size = 250
            If ttl <> "" Then
                SqlInsert.Parameters("ttl").Value = ttl
            Else
                SqlInsert.Parameters("ttl").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("image_url", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("image_url").Size = 250
            If image_url <> "" Then
                SqlInsert.Parameters("image_url").Value = image_url
            Else
                SqlInsert.Parameters("image_url").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("image_link", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("image_link").Size = 250
            If image_link <> "" Then
                SqlInsert.Parameters("image_link").Value = image_link
            Else
                SqlInsert.Parameters("image_link").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("image_description", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("image_description").Size = 250
            If image_description <> "" Then
                SqlInsert.Parameters("image_description").Value = image_description
            Else
                SqlInsert.Parameters("image_description").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("image_title", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("image_title").Size = 250
            If image_title <> "" Then
                SqlInsert.Parameters("image_title").Value = image_title
            Else
                SqlInsert.Parameters("image_title").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("rating", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("rating").Size = 250
            If rating <> "" Then
                SqlInsert.Parameters("rating").Value = rating
            Else
                SqlInsert.Parameters("rating").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("textInput", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("textInput").Size = 250
            If textInput <> "" Then
                SqlInsert.Parameters("textInput").Value = textInput
            Else
                SqlInsert.Parameters("textInput").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("skipHours", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("skipHours").Size = 250
            If skipHours <> "" Then
                SqlInsert.Parameters("skipHours").Value = skipHours
            Else
                SqlInsert.Parameters("skipHours").Value = System.DBNull.Value
            End If
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("skipDays", OleDb.OleDbType.VarWChar))
            SqlInsert.Parameters("skipDays").Size = 250
            If skipDays <> "" Then
                SqlInsert.Parameters("skipDays").Value = skipDays
            Else
                SqlInsert.Parameters("skipDays").Value = System.DBNull.Value
            End If
            ' The Guid is bound as it stands, so an unset RssFeedID is written as Guid.Empty, not
            ' as NULL.
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("RssFeedID", OleDb.OleDbType.Guid, 8, "RssFeedID"))
            SqlInsert.Parameters("RssFeedID").Value = Me.RssFeedID
            ' Sequence always goes out as a value and never as NULL, so 0 is stored when nothing
            ' has set it.
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
            SqlInsert.Parameters("Sequence").Value = Me.Sequence
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("Encoding", OleDb.OleDbType.VarWChar))
            ' Encoding uses a size of 50, matching its 50-character check in CheckData.
            SqlInsert.Parameters("Encoding").Size = 50
            If Encoding <> "" Then
                SqlInsert.Parameters("Encoding").Value = Encoding
            Else
                SqlInsert.Parameters("Encoding").Value = System.DBNull.Value
            End If
            ' Added after all column parameters so it lines up with the Where placeholder at the
            ' end of the statement.
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("RssFeedRootID", OleDb.OleDbType.Integer))
            SqlInsert.Parameters("RssFeedRootID").Value = RssFeedRootID

            ' The affected-row count is not checked, which is why a missing row still counts as
            ' success.
            SqlInsert.ExecuteNonQuery()
            Update = True
        Catch ex As OleDb.OleDbException
            Update = False
            ErrorMessage = ex.Message
        End Try
        ' Runs after both the success path and a caught OleDbException.
        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts the current property values as a new row, sets Sequence automatically and then reads
    ''' back the generated RssFeedRootID. Returns False with ErrorMessage set when validation or the
    ''' insert fails; RssFeedRootID is left unchanged in that case.
    ''' </summary>
    Public Function AddNew() As Boolean

        If CheckData() = False Then
            AddNew = False
            Exit Function
        End If
        DefaultRestore()
        Dim mycrypto As New CryptoCore
        OpenConnection()

        ' GetNewSequence reloads GlDataView through GetListRssFeedRoot and returns one above the
        ' highest Sequence it holds. Example: existing sequences 2, 5 and 9 give 10; an empty list
        ' gives 1. Any Sequence the caller set is overwritten here.
        Sequence = GetNewSequence()
        ' Called again because the list query inside GetNewSequence ends with Closeconnection,
        ' which closes a private connection; this reopens it before the insert.
        OpenConnection()

        Dim Stmt As String
        ' The column list here, the placeholders in the Values clause below and the order of the
        ' Parameters.Add calls must all match, since OleDb binds by position.
        Stmt = "Insert Into RssFeedRoot " &
        "(  [title], " &
        " [link], " &
        " [description], " &
        " [language], " &
        " [managingEditor], " &
        " [webMaster], " &
        " [pubDate], " &
        " [lastBuildDate], " &
        " [category], " &
        " [generator], " &
        " [docs], " &
        " [cloud], " &
        " [ttl], " &
        " [image_url], " &
        " [image_link], " &
        " [image_description], " &
        " [image_title], " &
        " [rating], " &
        " [textInput], " &
        " [skipHours], " &
        " [skipDays], " &
        " [RssFeedID], " &
        " [Sequence], " &
        " [Encoding])"
        If ClsGlobal.IsSqlServer() = False Then
            Stmt &= "Values ( @title ,  @link ,  @description ,  @language ,  @managingEditor ,  @webMaster ,  @pubDate ,  @lastBuildDate ,  @category ,  @generator ,  @docs ,  @cloud ,  @ttl ,  @image_url ,  @image_link ,  @image_description ,  @image_title ,  @rating ,  @textInput ,  @skipHours ,  @skipDays ,  @RssFeedID ,  @Sequence ,  @Encoding )"
        Else
            Stmt &= "Values ( ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?)"
        End If
        Dim SqlInsert As New OleDb.OleDbCommand(Stmt, SqlConnection)



        ' Same binding rules as in Update: empty text becomes DBNull and sizes match CheckData's
        ' limits. There is no key parameter because the key is read back afterwards through
        ' @@IDENTITY.
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("title", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("title").Size = 250
        If title <> "" Then
            SqlInsert.Parameters("title").Value = title
        Else
            SqlInsert.Parameters("title").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("link", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("link").Size = 250
        If link <> "" Then
            SqlInsert.Parameters("link").Value = link
        Else
            SqlInsert.Parameters("link").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("description", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("description").Size = 250
        If description <> "" Then
            SqlInsert.Parameters("description").Value = description
        Else
            SqlInsert.Parameters("description").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("language", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("language").Size = 250
        If language <> "" Then
            SqlInsert.Parameters("language").Value = language
        Else
            SqlInsert.Parameters("language").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("managingEditor", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("managingEditor").Size = 250
        If managingEditor <> "" Then
            SqlInsert.Parameters("managingEditor").Value = managingEditor
        Else
            SqlInsert.Parameters("managingEditor").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("webMaster", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("webMaster").Size = 250
        If webMaster <> "" Then
            SqlInsert.Parameters("webMaster").Value = webMaster
        Else
            SqlInsert.Parameters("webMaster").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("pubDate", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("pubDate").Size = 250
        If pubDate <> "" Then
            SqlInsert.Parameters("pubDate").Value = pubDate
        Else
            SqlInsert.Parameters("pubDate").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("lastBuildDate", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("lastBuildDate").Size = 250
        If lastBuildDate <> "" Then
            SqlInsert.Parameters("lastBuildDate").Value = lastBuildDate
        Else
            SqlInsert.Parameters("lastBuildDate").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("category", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("category").Size = 250
        If category <> "" Then
            SqlInsert.Parameters("category").Value = category
        Else
            SqlInsert.Parameters("category").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("generator", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("generator").Size = 250
        If generator <> "" Then
            SqlInsert.Parameters("generator").Value = generator
        Else
            SqlInsert.Parameters("generator").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("docs", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("docs").Size = 250
        If docs <> "" Then
            SqlInsert.Parameters("docs").Value = docs
        Else
            SqlInsert.Parameters("docs").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("cloud", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("cloud").Size = 250
        If cloud <> "" Then
            SqlInsert.Parameters("cloud").Value = cloud
        Else
            SqlInsert.Parameters("cloud").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("ttl", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("ttl").Size = 250
        If ttl <> "" Then
            SqlInsert.Parameters("ttl").Value = ttl
        Else
            SqlInsert.Parameters("ttl").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("image_url", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("image_url").Size = 250
        If image_url <> "" Then
            SqlInsert.Parameters("image_url").Value = image_url
        Else
            SqlInsert.Parameters("image_url").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("image_link", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("image_link").Size = 250
        If image_link <> "" Then
            SqlInsert.Parameters("image_link").Value = image_link
        Else
            SqlInsert.Parameters("image_link").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("image_description", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("image_description").Size = 250
        If image_description <> "" Then
            SqlInsert.Parameters("image_description").Value = image_description
        Else
            SqlInsert.Parameters("image_description").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("image_title", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("image_title").Size = 250
        If image_title <> "" Then
            SqlInsert.Parameters("image_title").Value = image_title
        Else
            SqlInsert.Parameters("image_title").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("rating", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("rating").Size = 250
        If rating <> "" Then
            SqlInsert.Parameters("rating").Value = rating
        Else
            SqlInsert.Parameters("rating").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("textInput", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("textInput").Size = 250
        If textInput <> "" Then
            SqlInsert.Parameters("textInput").Value = textInput
        Else
            SqlInsert.Parameters("textInput").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("skipHours", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("skipHours").Size = 250
        If skipHours <> "" Then
            SqlInsert.Parameters("skipHours").Value = skipHours
        Else
            SqlInsert.Parameters("skipHours").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("skipDays", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("skipDays").Size = 250
        If skipDays <> "" Then
            SqlInsert.Parameters("skipDays").Value = skipDays
        Else
            SqlInsert.Parameters("skipDays").Value = DBNull.Value
        End If
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("RssFeedID", OleDb.OleDbType.Guid, 8, "RssFeedID"))
        SqlInsert.Parameters("RssFeedID").Value = Me.RssFeedID
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
        SqlInsert.Parameters("Sequence").Value = Me.Sequence
        SqlInsert.Parameters.Add(New OleDb.OleDbParameter("Encoding", OleDb.OleDbType.VarWChar))
        SqlInsert.Parameters("Encoding").Size = 50
        If Encoding <> "" Then
            SqlInsert.Parameters("Encoding").Value = Encoding
        Else
            SqlInsert.Parameters("Encoding").Value = DBNull.Value
        End If

        ' Only the execute is inside this Try. Failures while building parameters or opening the
        ' connection reach the caller as exceptions.
        Try
            SqlInsert.ExecuteNonQuery()
            AddNew = True
            ' Reads the last identity value created on this connection, the new row's ID; 0 if
            ' that read fails.
            Try
                Me.RssFeedRootID = Convert.ToInt64(New OleDb.OleDbCommand("Select @@IDENTITY", SqlConnection).ExecuteScalar())
            Catch
                Me.RssFeedRootID = 0
            End Try
        Catch SqlError As OleDb.OleDbException
            Dim Myerr As String
            Myerr = SqlError.Message()
            AddNew = False
            ErrorMessage = SqlError.Message
        End Try
        Closeconnection()

    End Function

    ''' <summary>
    ''' Loads the row with the given ID into this object's properties and returns True only when
    ''' exactly one row matches. Clear runs first, so on a miss the properties are blank while
    ''' RssFeedRootID keeps the requested value.
    ''' </summary>
    Public Function Fetch(ByVal RssFeedRootID As Long) As Boolean

        Try

            Clear()
            OpenConnection()

            Dim SqlCommand As New OleDb.OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            Me._RssFeedRootID = RssFeedRootID

            Dim Stmt As String
            If ClsGlobal.IsSqlServer() = False Then
                Stmt = "Select * From RssFeedRoot where " & _
                "RssFeedRootID = @RssFeedRootID"
            Else
                Stmt = "Select * From RssFeedRoot where " & _
                "RssFeedRootID = ?"
            End If


            SqlCommand = New OleDb.OleDbCommand(Stmt, SqlConnection)
            ' The ID is bound as a Double parameter. It is the only placeholder, so the order of
            ' parameters does not matter here.
            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("@RssFeedRootID", OleDb.OleDbType.Double, 0, "RssFeedRootID"))
            SqlCommand.Parameters("@RssFeedRootID").Value = RssFeedRootID


            Dim MySqlAdapter As New OleDb.OleDbDataAdapter(SqlCommand)
            Dim MydsPageStyle As New DataSet
            MySqlAdapter.Fill(MydsPageStyle)
            If MydsPageStyle.Tables.Count > 0 Then
                Dim MyDataView As DataView
                MyDataView = MydsPageStyle.Tables(0).DefaultView
                ' No matching row, or more than one, returns False. Exit Function still passes
                ' through Finally, so the connection is closed.
                If MyDataView.Count = 1 Then
                    ' NULL columns are skipped, which leaves the "" or zero that Clear put there.
                    If Not IsDBNull(MyDataView.Item(0).Item("RssFeedRootID")) Then RssFeedRootID = CType(MyDataView.Item(0).Item("RssFeedRootID"), Long)
                    If Not IsDBNull(MyDataView.Item(0).Item("title")) Then title = CType(MyDataView.Item(0).Item("title"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("link")) Then link = CType(MyDataView.Item(0).Item("link"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("description")) Then description = CType(MyDataView.Item(0).Item("description"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("language")) Then language = CType(MyDataView.Item(0).Item("language"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("managingEditor")) Then managingEditor = CType(MyDataView.Item(0).Item("managingEditor"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("webMaster")) Then webMaster = CType(MyDataView.Item(0).Item("webMaster"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("pubDate")) Then pubDate = CType(MyDataView.Item(0).Item("pubDate"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("lastBuildDate")) Then lastBuildDate = CType(MyDataView.Item(0).Item("lastBuildDate"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("category")) Then category = CType(MyDataView.Item(0).Item("category"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("generator")) Then generator = CType(MyDataView.Item(0).Item("generator"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("docs")) Then docs = CType(MyDataView.Item(0).Item("docs"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("cloud")) Then cloud = CType(MyDataView.Item(0).Item("cloud"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("ttl")) Then ttl = CType(MyDataView.Item(0).Item("ttl"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("image_url")) Then image_url = CType(MyDataView.Item(0).Item("image_url"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("image_link")) Then image_link = CType(MyDataView.Item(0).Item("image_link"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("image_description")) Then image_description = CType(MyDataView.Item(0).Item("image_description"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("image_title")) Then image_title = CType(MyDataView.Item(0).Item("image_title"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("rating")) Then rating = CType(MyDataView.Item(0).Item("rating"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("textInput")) Then textInput = CType(MyDataView.Item(0).Item("textInput"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("skipHours")) Then skipHours = CType(MyDataView.Item(0).Item("skipHours"), String)
                    If Not IsDBNull(MyDataView.Item(0).Item("skipDays")) Then skipDays = CType(MyDataView.Item(0).Item("skipDays"), String)
                    ' In a single-line If, every statement after Then is conditional. The stored
                    ' value is turned into text with GuidConverter and parsed back into a Guid, so
                    ' the provider's value reaches RssFeedID through its string form.
                    If Not IsDBNull(MyDataView.Item(0).Item("RssFeedID")) Then Dim mycv As System.ComponentModel.GuidConverter = New System.ComponentModel.GuidConverter : RssFeedID = New Guid(mycv.ConvertToString(MyDataView.Item(0).Item("RssFeedID")))
                    If Not IsDBNull(MyDataView.Item(0).Item("Sequence")) Then Sequence = CType(MyDataView.Item(0).Item("Sequence"), Long)
                    If Not IsDBNull(MyDataView.Item(0).Item("Encoding")) Then Encoding = CType(MyDataView.Item(0).Item("Encoding"), String)
                    Dim Mycrypto As CommonLib.CryptoCore
                    Mycrypto = New CryptoCore
                    Fetch = True
                Else
                    Fetch = False
                    Exit Function
                End If
            End If


        Catch SqlError As OleDb.OleDbException
            ErrorMessage = SqlError.Message
            Fetch = False
            Exit Function
        Finally
            Closeconnection()
        End Try
    End Function
    ''' <summary>
    ''' Update and AddNew call this after CheckData passes. It has no statements, so it changes
    ''' nothing.
    ''' </summary>
    Public Sub DefaultRestore()
    End Sub

    ''' <summary>
    ''' Checks each text property against the size used for its write parameter and stops at the
    ''' first one that is too long, putting that field's message in ErrorMessage. Example: a
    ''' 251-character title fails with the title message even if later fields are also too long;
    ''' exactly 250 passes. Length never meets Nothing, because every getter turns Nothing into "".
    ''' </summary>
    Public Function CheckData() As Boolean
        If Me.title.Length > 250 Then
            Me.ErrorMessage = "title can have maximum 250 characters"
            Return False
        End If
        If Me.link.Length > 250 Then
            Me.ErrorMessage = "link can have maximum 250 characters"
            Return False
        End If
        If Me.description.Length > 250 Then
            Me.ErrorMessage = "description can have maximum 250 characters"
            Return False
        End If
        If Me.language.Length > 250 Then
            Me.ErrorMessage = "language can have maximum 250 characters"
            Return False
        End If
        If Me.managingEditor.Length > 250 Then
            Me.ErrorMessage = "managingEditor can have maximum 250 characters"
            Return False
        End If
        If Me.webMaster.Length > 250 Then
            Me.ErrorMessage = "webMaster can have maximum 250 characters"
            Return False
        End If
        If Me.pubDate.Length > 250 Then
            Me.ErrorMessage = "pubDate can have maximum 250 characters"
            Return False
        End If
        If Me.lastBuildDate.Length > 250 Then
            Me.ErrorMessage = "lastBuildDate can have maximum 250 characters"
            Return False
        End If
        If Me.category.Length > 250 Then
            Me.ErrorMessage = "category can have maximum 250 characters"
            Return False
        End If
        If Me.generator.Length > 250 Then
            Me.ErrorMessage = "generator can have maximum 250 characters"
            Return False
        End If
        If Me.docs.Length > 250 Then
            Me.ErrorMessage = "docs can have maximum 250 characters"
            Return False
        End If
        If Me.cloud.Length > 250 Then
            Me.ErrorMessage = "cloud can have maximum 250 characters"
            Return False
        End If
        If Me.ttl.Length > 250 Then
            Me.ErrorMessage = "ttl can have maximum 250 characters"
            Return False
        End If
        If Me.image_url.Length > 250 Then
            Me.ErrorMessage = "image_url can have maximum 250 characters"
            Return False
        End If
        If Me.image_link.Length > 250 Then
            Me.ErrorMessage = "image_link can have maximum 250 characters"
            Return False
        End If
        If Me.image_description.Length > 250 Then
            Me.ErrorMessage = "image_description can have maximum 250 characters"
            Return False
        End If
        If Me.image_title.Length > 250 Then
            Me.ErrorMessage = "image_title can have maximum 250 characters"
            Return False
        End If
        If Me.rating.Length > 250 Then
            Me.ErrorMessage = "rating can have maximum 250 characters"
            Return False
        End If
        If Me.textInput.Length > 250 Then
            Me.ErrorMessage = "textInput can have maximum 250 characters"
            Return False
        End If
        If Me.skipHours.Length > 250 Then
            Me.ErrorMessage = "skipHours can have maximum 250 characters"
            Return False
        End If
        If Me.skipDays.Length > 250 Then
            Me.ErrorMessage = "skipDays can have maximum 250 characters"
            Return False
        End If
        ' Encoding's limit is 50, matching its parameter size in AddNew and Update.
        If Me.Encoding.Length > 50 Then
            Me.ErrorMessage = "Encoding can have maximum 50 characters"
            Return False
        End If
        CheckData = True
    End Function

    Public Property RssFeedRootID() As Long
        Get
            Return _RssFeedRootID
        End Get
        Set(ByVal Value As Long)
            _RssFeedRootID = Value
        End Set
    End Property

    ''' <summary>
    ''' Every text getter follows this pattern. VB string equality treats Nothing and "" as equal,
    ''' so a field holding Nothing is replaced with "" and callers always get a string.
    ''' </summary>
    Public Property title() As String
        Get
            If _title = CType(Nothing, String) Then
                _title = ""
            End If
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value
        End Set
    End Property

    Public Property link() As String
        Get
            If _link = CType(Nothing, String) Then
                _link = ""
            End If
            Return _link
        End Get
        Set(ByVal Value As String)
            _link = Value
        End Set
    End Property

    Public Property description() As String
        Get
            If _description = CType(Nothing, String) Then
                _description = ""
            End If
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property

    Public Property language() As String
        Get
            If _language = CType(Nothing, String) Then
                _language = ""
            End If
            Return _language
        End Get
        Set(ByVal Value As String)
            _language = Value
        End Set
    End Property

    Public Property managingEditor() As String
        Get
            If _managingEditor = CType(Nothing, String) Then
                _managingEditor = ""
            End If
            Return _managingEditor
        End Get
        Set(ByVal Value As String)
            _managingEditor = Value
        End Set
    End Property

    Public Property webMaster() As String
        Get
            If _webMaster = CType(Nothing, String) Then
                _webMaster = ""
            End If
            Return _webMaster
        End Get
        Set(ByVal Value As String)
            _webMaster = Value
        End Set
    End Property

    Public Property pubDate() As String
        Get
            If _pubDate = CType(Nothing, String) Then
                _pubDate = ""
            End If
            Return _pubDate
        End Get
        Set(ByVal Value As String)
            _pubDate = Value
        End Set
    End Property

    Public Property lastBuildDate() As String
        Get
            If _lastBuildDate = CType(Nothing, String) Then
                _lastBuildDate = ""
            End If
            Return _lastBuildDate
        End Get
        Set(ByVal Value As String)
            _lastBuildDate = Value
        End Set
    End Property

    Public Property category() As String
        Get
            If _category = CType(Nothing, String) Then
                _category = ""
            End If
            Return _category
        End Get
        Set(ByVal Value As String)
            _category = Value
        End Set
    End Property

    Public Property generator() As String
        Get
            If _generator = CType(Nothing, String) Then
                _generator = ""
            End If
            Return _generator
        End Get
        Set(ByVal Value As String)
            _generator = Value
        End Set
    End Property

    Public Property docs() As String
        Get
            If _docs = CType(Nothing, String) Then
                _docs = ""
            End If
            Return _docs
        End Get
        Set(ByVal Value As String)
            _docs = Value
        End Set
    End Property

    Public Property cloud() As String
        Get
            If _cloud = CType(Nothing, String) Then
                _cloud = ""
            End If
            Return _cloud
        End Get
        Set(ByVal Value As String)
            _cloud = Value
        End Set
    End Property

    Public Property ttl() As String
        Get
            If _ttl = CType(Nothing, String) Then
                _ttl = ""
            End If
            Return _ttl
        End Get
        Set(ByVal Value As String)
            _ttl = Value
        End Set
    End Property

    Public Property image_url() As String
        Get
            If _image_url = CType(Nothing, String) Then
                _image_url = ""
            End If
            Return _image_url
        End Get
        Set(ByVal Value As String)
            _image_url = Value
        End Set
    End Property

    Public Property image_link() As String
        Get
            If _image_link = CType(Nothing, String) Then
                _image_link = ""
            End If
            Return _image_link
        End Get
        Set(ByVal Value As String)
            _image_link = Value
        End Set
    End Property

    Public Property image_description() As String
        Get
            If _image_description = CType(Nothing, String) Then
                _image_description = ""
            End If
            Return _image_description
        End Get
        Set(ByVal Value As String)
            _image_description = Value
        End Set
    End Property

    Public Property image_title() As String
        Get
            If _image_title = CType(Nothing, String) Then
                _image_title = ""
            End If
            Return _image_title
        End Get
        Set(ByVal Value As String)
            _image_title = Value
        End Set
    End Property

    Public Property rating() As String
        Get
            If _rating = CType(Nothing, String) Then
                _rating = ""
            End If
            Return _rating
        End Get
        Set(ByVal Value As String)
            _rating = Value
        End Set
    End Property

    Public Property textInput() As String
        Get
            If _textInput = CType(Nothing, String) Then
                _textInput = ""
            End If
            Return _textInput
        End Get
        Set(ByVal Value As String)
            _textInput = Value
        End Set
    End Property

    Public Property skipHours() As String
        Get
            If _skipHours = CType(Nothing, String) Then
                _skipHours = ""
            End If
            Return _skipHours
        End Get
        Set(ByVal Value As String)
            _skipHours = Value
        End Set
    End Property

    Public Property skipDays() As String
        Get
            If _skipDays = CType(Nothing, String) Then
                _skipDays = ""
            End If
            Return _skipDays
        End Get
        Set(ByVal Value As String)
            _skipDays = Value
        End Set
    End Property
    ''' <summary>
    ''' No normalisation is needed: Guid is a value type and defaults to Guid.Empty.
    ''' </summary>
    Public Property RssFeedID() As Guid
        Get
            Return _RssFeedID
        End Get
        Set(ByVal Value As Guid)
            _RssFeedID = Value
        End Set
    End Property

    Public Property Sequence() As Long
        Get
            Return _Sequence
        End Get
        Set(ByVal Value As Long)
            _Sequence = Value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same Nothing-to-"" rule as the other text properties; CheckData limits it to 50
    ''' characters.
    ''' </summary>
    Public Property Encoding() As String
        Get
            If _Encoding = CType(Nothing, String) Then
                _Encoding = ""
            End If
            Return _Encoding
        End Get
        Set(ByVal Value As String)
            _Encoding = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns True unconditionally.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean
        BeforeUpdate = True
    End Function
    ''' <summary>
    ''' Removes every row in RssFeedRoot with no filter, and returns False with ErrorMessage set on
    ''' an OleDbException. GlDataView is not refreshed, so DvwRssFeedRoot still lists the deleted
    ''' rows until ResetList is called.
    ''' </summary>
    Public Function DeleteAll() As Boolean

        Try
            OpenConnection()
            Dim Stmt As String
            Stmt = "Delete From RssFeedRoot "
            Dim SqlInsert As New OleDb.OleDbCommand(Stmt, SqlConnection)
            SqlInsert.ExecuteNonQuery()
            DeleteAll = True
        Catch ex As OleDb.OleDbException
            DeleteAll = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes the row whose key equals the current RssFeedRootID property, so Fetch or AddNew
    ''' should have set it; after Clear the key is 0. Returns True even when no row matched, and
    ''' leaves the cached list as it was.
    ''' </summary>
    Public Function Delete() As Boolean

        Try
            OpenConnection()
            Dim Stmt As String
            Stmt = "Delete From RssFeedRoot Where "
            If ClsGlobal.IsSqlServer() = False Then
                Stmt = Stmt & " RssFeedRootID = @RssFeedRootID"
            Else
                Stmt = Stmt & " RssFeedRootID = ?"
            End If
            Dim SqlInsert As New OleDb.OleDbCommand(Stmt, SqlConnection)
            ' Bound as a Double, as in Fetch. It is the only placeholder, so parameter order does
            ' not matter.
            SqlInsert.Parameters.Add(New OleDb.OleDbParameter("RssFeedRootID", OleDb.OleDbType.Double, 0, "RssFeedRootID"))
            SqlInsert.Parameters("RssFeedRootID").Value = RssFeedRootID
            SqlInsert.ExecuteNonQuery()
            Delete = True
        Catch ex As OleDb.OleDbException
            Delete = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Reads the largest RssFeedRootID. On an empty table MAX yields NULL, the CType to Long
    ''' throws, the bare Catch swallows it and the function returns its default of 0; any connection
    ''' or query failure also returns 0.
    ''' </summary>
    Private Function GetNewId() As Long

        Try
            OpenConnection()
            Dim SqlCommand As New OleDb.OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            Dim Stmt As String
            Stmt = "Select Max(RssFeedRootID) as MaxID From RssFeedRoot"
            SqlCommand = New OleDb.OleDbCommand(Stmt, SqlConnection)
            Dim mySqlAdapter As New OleDb.OleDbDataAdapter(SqlCommand)
            Dim MydsUsers As New DataSet
            mySqlAdapter.Fill(MydsUsers)
            If MydsUsers.Tables.Count > 0 Then
                Dim mydataview As DataView
                mydataview = MydsUsers.Tables(0).DefaultView
                If mydataview.Count = 1 Then
                    GetNewId = CType(mydataview.Item(0).Item("MaxID"), Long)
                Else
                    GetNewId = 0
                End If
            End If

        Catch
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Makes sure the object holds a row. It loads the first row of the cached list or, when the
    ''' table is empty, inserts a new row built from the current property values. The list query has
    ''' no Order By unless SqlSpecial supplies one, so the first row is whatever the view holds
    ''' first.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        ' Uses the cached list when one exists, so a row added since the last refresh of the list
        ' is not seen here.
        If DvwRssFeedRoot.Count = 0 Then
            GetDefaulValues()
            ' GetDefaulValues sets Sequence to 0, but AddNew then replaces it with 1 because the
            ' reloaded list is empty; the other properties are inserted as they stand.
            FetchFirst = AddNew()
        Else
            ' The first row's key is converted to Integer before being passed to Fetch's Long
            ' parameter.
            FetchFirst = Fetch(CType(DvwRssFeedRoot.Item(0).Item("RssFeedRootID"), Integer))
        End If
    End Function

    ''' <summary>
    ''' Only Sequence has a default. Clear calls this last, after blanking everything else.
    ''' </summary>
    Public Sub GetDefaulValues()
        Sequence = CType(0, Integer)
    End Sub
    ''' <summary>
    ''' Returns every property to its blank state: empty strings, zero numbers and Guid.Empty. Fetch
    ''' calls it before loading, so fields that are NULL in the row never keep earlier values.
    ''' </summary>
    Public Sub Clear()
        Me.RssFeedRootID = 0
        Me.title = ""
        Me.link = ""
        Me.description = ""
        Me.language = ""
        Me.managingEditor = ""
        Me.webMaster = ""
        Me.pubDate = ""
        Me.lastBuildDate = ""
        Me.category = ""
        Me.generator = ""
        Me.docs = ""
        Me.cloud = ""
        Me.ttl = ""
        Me.image_url = ""
        Me.image_link = ""
        Me.image_description = ""
        Me.image_title = ""
        Me.rating = ""
        Me.textInput = ""
        Me.skipHours = ""
        Me.skipDays = ""
        Me.RssFeedID = Nothing
        Me.Sequence = 0
        Me.Encoding = ""
        GetDefaulValues()
    End Sub
    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Forces a fresh query and replaces the cached list. GetListRssFeedRoot already stores its
    ''' result in GlDataView, so this assignment stores the same view again.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListRssFeedRoot()
    End Sub
    ''' <summary>
    ''' The list query runs once on first read, and the view is then reused until ResetList,
    ''' GetListRssFeedRoot or GetNewSequence refreshes it. The setter ignores the value it is given
    ''' and only shows a message box.
    ''' </summary>
    Public Property DvwRssFeedRoot() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListRssFeedRoot()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property
    ''' <summary>
    ''' Returns one more than the highest Sequence in a freshly loaded list, or 1 when the list is
    ''' empty. Example: sequences 4, 1 and 7 sort to 1, 4, 7; the last row holds 7, so the result is
    ''' 8.
    ''' </summary>
    Private Function GetNewSequence() As Long
        Try
            ResetList()
            ' Loading the list above may have closed a private connection, so it is reopened here;
            ' the sequence itself comes from the DataView without another query.
            OpenConnection()

            If GlDataView.Count = 0 Then
                GetNewSequence = 1
                ' Exit Try jumps past End Try, so Closeconnection still runs.
                Exit Try
            End If

            ' Sorting the shared GlDataView changes the order DvwRssFeedRoot returns until the
            ' next refresh, so after AddNew, FetchFirst treats the row with the lowest Sequence as
            ' first.
            GlDataView.Sort = "Sequence"
            GetNewSequence = CType(GlDataView.Item(GlDataView.Count - 1).Item("Sequence"), Long)
            GetNewSequence = GetNewSequence + 1
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Closeconnection()
    End Function

    Private _noNewguid As Boolean
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal value As Boolean)
            _noNewguid = value
        End Set
    End Property
End Class
