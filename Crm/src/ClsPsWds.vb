' Maps rows of the PsWds table onto one in-memory record (name, logon, password, user Guid, hint)
' and reads, inserts, updates and deletes those rows through OleDb. Each data method calls
' OpenConnection, runs one command, then calls Closeconnection, which only closes a connection
' this instance opened itself. Passwords are encrypted with CryptoCore before they are written and
' decrypted after Fetch, so the Pswd property always holds plaintext on the object. Write methods
' run CheckData first and report failure through their Boolean result and ErrorMessage.
' GetListPsWds caches the row list in GlDataView, and DvwPsWds serves that cache to FetchFirst,
' which loads the first row or creates one.
Imports CommonLib
Public Class ClsPsWds
    Public XmlFileName As String

    ''' <summary>
    ''' Cached result of the last GetListPsWds call; DvwPsWds loads it on first read and ResetList
    ''' replaces it.
    ''' </summary>
    Private GlDataView As DataView
    Private _PsWdID As System.Guid
    Private _PassWordName As String = ""
    Private _LogonID As String = ""
    Private _Pswd As String = ""
    Private _UserID As System.Guid
    Private _Hint As String = ""
    ''' <summary>
    ''' Replaced by OpenConnection: with _forcenew a new OleDbConnection is created when the current
    ''' one is not open, otherwise the connection returned by ClsGlobal.GetConnection is used.
    ''' </summary>
    Public SqlConnection As New OleDb.OleDbConnection
    ''' <summary>
    ''' Set by CheckData and by the OleDbException handlers and never reset to empty here, so it can
    ''' still hold text from an earlier call.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True this instance opens and closes its own connection; OpenConnection also switches it
    ''' on for any connection string containing "Server=tcp".
    ''' </summary>
    Private _forcenew As Boolean
    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
        End Set
    End Property
    ''' <summary>
    ''' fore sets _forcenew up front; an empty ConnectionString makes OpenConnection fall back to
    ''' ClsGlobal.GetConnectionString.
    ''' </summary>
    Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub
    Sub New(ByVal ConnectionString As String)
        _ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' Without a connection string, OpenConnection takes ClsGlobal's defaults unless
    ''' ConnectionStringDatabase is assigned later.
    ''' </summary>
    Sub New()
        'nothing
    End Sub
    ''' <summary>
    ''' Asks for at most one PsWdID and returns True only when a row comes back. If the query
    ''' throws, the connection is released and False is returned; if no table is filled, HasItems
    ''' keeps its default False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim Dtw As DataView
            Dim SQLDataSet As DataSet
            Dim SQLDataAdapter As OleDb.OleDbDataAdapter
            Dim SQLCommand As New OleDb.OleDbCommand
            SQLCommand.Connection = SqlConnection
            SQLCommand.CommandType = CommandType.Text
            SQLCommand.CommandText = "Select Top 1 PsWdID from PsWds"
            SQLDataAdapter = New OleDb.OleDbDataAdapter(SQLCommand)
            SQLDataSet = New DataSet
            SQLDataAdapter.Fill(SQLDataSet)
            If SQLDataSet.Tables.Count > 0 Then
                Dtw = SQLDataSet.Tables(0).DefaultView
                If Dtw.Count > 0 Then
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
        Return HasItems
    End Function

    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' When not empty this replaces the whole default select in GetListPsWds; Criteria is still
    ''' appended after it with " Where ", so a statement that already has a Where clause would get a
    ''' second one.
    ''' </summary>
    Public Property SqlSpecial() As String

        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property
    ''' <summary>
    ''' Criteria is raw SQL text appended after " Where "; for example Criteria "Hint &lt;&gt; ''"
    ''' gives "Select  PsWds.* From PsWds  Where Hint &lt;&gt; ''". The resulting view also becomes
    ''' the cached GlDataView.
    ''' </summary>
    Public Function GetListPsWds(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim SQLDataView As DataView
        Dim SqlClause As String
        Dim SQLDataSet As DataSet
        Dim SQLDataAdapter As OleDb.OleDbDataAdapter
        Dim SQLCommand As New OleDb.OleDbCommand
        SQLDataView = Nothing
        SQLCommand.Connection = SqlConnection
        SQLCommand.CommandType = CommandType.Text

        If SqlSpecial = "" Then
            SqlClause = "Select  PsWds.* "
            SqlClause = SqlClause & "From PsWds "
        Else
            SqlClause = SqlSpecial
        End If
        If Criteria <> "" Then
            SqlClause = SqlClause & " Where " & Criteria
        End If
        ' The statement goes through ClsGlobal.AdaptSql only when this instance targets a database
        ' other than ClsGlobal.ConnectionDatabase(); the main database gets it unchanged.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase() Then
            SQLCommand.CommandText = SqlClause
        Else
            SQLCommand.CommandText = ClsGlobal.AdaptSql(SqlClause)
        End If

        SQLDataAdapter = New OleDb.OleDbDataAdapter(SQLCommand)
        SQLDataSet = New DataSet
        ' A failed Fill releases the connection before rethrowing, so the caller receives the
        ' original exception.
        Try
            SQLDataAdapter.Fill(SQLDataSet)
        Catch
            Closeconnection()
            Throw
        End Try
        If SQLDataSet.Tables.Count > 0 Then
            SQLDataView = SQLDataSet.Tables(0).DefaultView
        End If
        ' DvwPsWds and FetchFirst read this view until the next GetListPsWds or ResetList.
        GlDataView = SQLDataView
        Dim returnMe As DataView = SQLDataView
        Closeconnection()
        Return returnMe
    End Function
    ''' <summary>
    ''' Closes only a connection this instance owns (_forcenew); a connection obtained from
    ''' ClsGlobal.GetConnection is not closed here.
    ''' </summary>
    Public Function Closeconnection()

        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If

    End Function
    Private Sub OpenConnection()
        Dim cn As String
        If ConnectionStringDatabase = "" Then
            cn = ClsGlobal.GetConnectionString()
        Else
            cn = ConnectionStringDatabase
        End If
        ' Case-insensitive substring test on the chosen string; once set, _forcenew stays True for
        ' every later call on this instance.
        If InStr(1, cn.ToUpper, "Server=tcp".ToUpper) <> 0 Then
            _forcenew = True
        End If
        If _forcenew Then
            ' An owned connection that is already open is reused, so repeated calls without
            ' Closeconnection do not open a second one.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDb.OleDbConnection
                ' Stores the global string into ConnectionStringDatabase, so later calls see a
                ' non-empty value and GetListPsWds compares against it.
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString()
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes every field to the row keyed by PsWdID. Returns False without touching the database
    ''' when CheckData fails, with ErrorMessage explaining why; only OleDbException is caught, so
    ''' other exceptions reach the caller.
    ''' </summary>
    Public Function Update() As Boolean
        If CheckData() = False Then
            Return False
        End If
        DefaultRestore()
        Try
            Dim crypt As New CryptoCore
            ' The column receives the encrypted text while Pswd on the object stays plaintext.
            Dim EncryptedPswd As String = crypt.EncryptString(Pswd)

            OpenConnection()
            Dim SQLcmd As OleDb.OleDbCommand
            Dim SqlClause As String
            SqlClause = "Update PsWds Set"
            ' Named @ markers are used for non-SQL-Server back ends and ? placeholders otherwise;
            ' OleDb binds parameters by position in both cases, so the Add calls below must follow
            ' the column order of the statement, with PsWdID last.
            If ClsGlobal.IsSqlServer() = False Then
                SqlClause = SqlClause & "[PassWordName] = @PassWordName,"
                SqlClause = SqlClause & "[LogonID] = @LogonID,"
                SqlClause = SqlClause & "[Pswd] = @Pswd,"
                SqlClause = SqlClause & "[UserID] = @UserID,"
                SqlClause = SqlClause & "[Hint] = @Hint"
            Else
                SqlClause = SqlClause & "[PassWordName] = ?,"
                SqlClause = SqlClause & "[LogonID] = ?,"
                SqlClause = SqlClause & "[Pswd] = ?,"
                SqlClause = SqlClause & "[UserID] = ?,"
                SqlClause = SqlClause & "[Hint] = ?"
            End If
            If ClsGlobal.IsSqlServer() = False Then
                SqlClause = SqlClause & " Where [PsWdID] = @PsWdID"
            Else
                SqlClause = SqlClause & " Where [PsWdID] = ?"
            End If
            Dim InsertSQLCommand As String = SqlClause
            SQLcmd = New OleDb.OleDbCommand(InsertSQLCommand, SqlConnection)

            SQLcmd.Parameters.Add(New OleDb.OleDbParameter("PassWordName", OleDb.OleDbType.VarWChar))
            SQLcmd.Parameters("PassWordName").Size = 20
            ' Empty strings are written as DBNull, so a field cleared on the object becomes NULL
            ' in the row, and Fetch turns NULL back into "".
            If PassWordName <> "" Then
                SQLcmd.Parameters("PassWordName").Value = PassWordName
            Else
                SQLcmd.Parameters("PassWordName").Value = System.DBNull.Value
            End If
            SQLcmd.Parameters.Add(New OleDb.OleDbParameter("LogonID", OleDb.OleDbType.VarWChar))
            SQLcmd.Parameters("LogonID").Size = 50
            If LogonID <> "" Then
                SQLcmd.Parameters("LogonID").Value = LogonID
            Else
                SQLcmd.Parameters("LogonID").Value = System.DBNull.Value
            End If
            SQLcmd.Parameters.Add(New OleDb.OleDbParameter("Pswd", OleDb.OleDbType.VarWChar))
            SQLcmd.Parameters("Pswd").Size = 50
            If EncryptedPswd <> "" Then
                SQLcmd.Parameters("Pswd").Value = EncryptedPswd
            Else
                SQLcmd.Parameters("Pswd").Value = System.DBNull.Value
            End If
            ' Guid parameters always get a value, so Guid.Empty is stored as a real value rather
            ' than NULL.
            SQLcmd.Parameters.Add(New OleDb.OleDbParameter("UserID", OleDb.OleDbType.Guid, 8, "UserID"))
            SQLcmd.Parameters("UserID").Value = UserID
            SQLcmd.Parameters.Add(New OleDb.OleDbParameter("Hint", OleDb.OleDbType.VarWChar))
            SQLcmd.Parameters("Hint").Size = 100
            If Hint <> "" Then
                SQLcmd.Parameters("Hint").Value = Hint
            Else
                SQLcmd.Parameters("Hint").Value = System.DBNull.Value
            End If

            SQLcmd.Parameters.Add(New OleDb.OleDbParameter("PsWdID", OleDb.OleDbType.Guid, 8, "PsWdID"))
            SQLcmd.Parameters("PsWdID").Value = PsWdID
            SQLcmd.ExecuteNonQuery()
            Update = True
        Catch ex As OleDb.OleDbException
            Update = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Inserts the current fields as a new row; a CheckData failure returns False before any
    ''' connection is opened. Encryption and OpenConnection run outside the Try, so exceptions they
    ''' raise reach the caller.
    ''' </summary>
    Public Function AddNew() As Boolean
        If CheckData() = False Then
            Return False
        End If
        DefaultRestore()
        Dim crypt As New CryptoCore
        Dim EncryptedPswd As String = crypt.EncryptString(Pswd)

        OpenConnection()
        Dim SQLcmd As OleDb.OleDbCommand
        Dim SqlClause As String
        SqlClause = "Insert Into PsWds (  [PsWdID],  [PassWordName],  [LogonID],  [Pswd],  [UserID],  [Hint])"
        If ClsGlobal.IsSqlServer() = False Then
            SqlClause = SqlClause & "Values ( @PsWdID ,  @PassWordName ,  @LogonID ,  @Pswd ,  @UserID ,  @Hint )"
        Else
            SqlClause = SqlClause & "Values ( ?,  ?,  ?,  ?,  ?,  ?)"
        End If
        Dim InsertSQLCommand As String = SqlClause
        SQLcmd = New OleDb.OleDbCommand(InsertSQLCommand, SqlConnection)

        SQLcmd.Parameters.Add(New OleDb.OleDbParameter("PsWdID", OleDb.OleDbType.Guid, 8, "PsWdID"))
        ' With NoNewGuid the caller-supplied PsWdID is the key; otherwise a new Guid is generated
        ' and written back to PsWdID, so a later Update or Delete targets the inserted row.
        If NoNewGuid Then
            SQLcmd.Parameters("PsWdID").Value = PsWdID
        Else
            Dim thenewguid As System.Guid = System.Guid.NewGuid
            SQLcmd.Parameters("PsWdID").Value = thenewguid
            PsWdID = thenewguid
        End If
        SQLcmd.Parameters.Add(New OleDb.OleDbParameter("PassWordName", OleDb.OleDbType.VarWChar))
        SQLcmd.Parameters("PassWordName").Size = 20
        If PassWordName <> "" Then
            SQLcmd.Parameters("PassWordName").Value = PassWordName
        Else
            SQLcmd.Parameters("PassWordName").Value = System.DBNull.Value
        End If
        SQLcmd.Parameters.Add(New OleDb.OleDbParameter("LogonID", OleDb.OleDbType.VarWChar))
        SQLcmd.Parameters("LogonID").Size = 50
        If LogonID <> "" Then
            SQLcmd.Parameters("LogonID").Value = LogonID
        Else
            SQLcmd.Parameters("LogonID").Value = System.DBNull.Value
        End If
        SQLcmd.Parameters.Add(New OleDb.OleDbParameter("Pswd", OleDb.OleDbType.VarWChar))
        SQLcmd.Parameters("Pswd").Size = 50
        If EncryptedPswd <> "" Then
            SQLcmd.Parameters("Pswd").Value = EncryptedPswd
        Else
            SQLcmd.Parameters("Pswd").Value = System.DBNull.Value
        End If
        SQLcmd.Parameters.Add(New OleDb.OleDbParameter("UserID", OleDb.OleDbType.Guid, 8, "UserID"))
        SQLcmd.Parameters("UserID").Value = UserID
        SQLcmd.Parameters.Add(New OleDb.OleDbParameter("Hint", OleDb.OleDbType.VarWChar))
        SQLcmd.Parameters("Hint").Size = 100
        If Hint <> "" Then
            SQLcmd.Parameters("Hint").Value = Hint
        Else
            SQLcmd.Parameters("Hint").Value = System.DBNull.Value
        End If

        ' Only OleDbException is caught; its text goes to ErrorMessage and the result is False.
        Try
            SQLcmd.ExecuteNonQuery()
            AddNew = True
        Catch OleEx As OleDb.OleDbException
            Dim msgbug As String = OleEx.Message
            AddNew = False
            ErrorMessage = OleEx.Message

        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Clear runs first, so a NULL column leaves the matching property at "" or Guid.Empty instead
    ''' of a value from the previously loaded record.
    ''' </summary>
    Public Function Fetch(ByVal PsWdID As System.Guid) As Boolean
        Try
            Clear()
            OpenConnection()
            Dim SQLcmd As New OleDb.OleDbCommand
            SQLcmd.Connection = SqlConnection
            SQLcmd.CommandType = CommandType.Text
            ' The requested key is kept even when no row is found, so PsWdID then holds that id
            ' while the other fields stay cleared.
            _PsWdID = PsWdID
            Dim SqlClause As String
            If ClsGlobal.IsSqlServer() = False Then
                SqlClause = "Select * From PsWds" & vbCrLf
                SqlClause = SqlClause & "where " & vbCrLf
                SqlClause = SqlClause & "		PsWdID = @PsWdID"
            Else
                SqlClause = "Select * From PsWds" & vbCrLf
                SqlClause = SqlClause & "where " & vbCrLf
                SqlClause = SqlClause & "		PsWdID = ?"
            End If
            ' The parameter is bound by position; its name only serves to look it up in the
            ' Parameters collection.
            SQLcmd = New OleDb.OleDbCommand(SqlClause, SqlConnection)
            SQLcmd.Parameters.Add(New OleDb.OleDbParameter("PsWdID", OleDb.OleDbType.Guid, 8, "PsWdID"))
            SQLcmd.Parameters("PsWdID").Value = PsWdID
            Dim SQLDataAdapter As New OleDb.OleDbDataAdapter(SQLcmd)
            Dim SQLDataSet As New DataSet
            SQLDataAdapter.Fill(SQLDataSet)
            If SQLDataSet.Tables.Count > 0 Then
                Dim Dtw As DataView
                Dtw = SQLDataSet.Tables(0).DefaultView
                ' Only exactly one row loads the object, and zero rows return False; if no table
                ' is filled at all, Fetch keeps its default False.
                If Dtw.Count = 1 Then
                    If IsDBNull(Dtw.Item(0).Item("PsWdID")) = False Then
                        ' The column value goes through its string form to build a System.Guid,
                        ' whatever type the provider returns for it.
                        Dim TheConv1 As New ComponentModel.GuidConverter
                        PsWdID = New System.Guid(TheConv1.ConvertToString(Dtw.Item(0).Item("PsWdID")))
                    End If
                    If IsDBNull(Dtw.Item(0).Item("PassWordName")) = False Then
                        PassWordName = Dtw.Item(0).Item("PassWordName")
                    End If
                    If IsDBNull(Dtw.Item(0).Item("LogonID")) = False Then
                        LogonID = Dtw.Item(0).Item("LogonID")
                    End If
                    If IsDBNull(Dtw.Item(0).Item("Pswd")) = False Then
                        Pswd = Dtw.Item(0).Item("Pswd")
                    End If
                    If IsDBNull(Dtw.Item(0).Item("UserID")) = False Then
                        Dim TheConv As New ComponentModel.GuidConverter
                        UserID = New System.Guid(TheConv.ConvertToString(Dtw.Item(0).Item("UserID")))
                    End If
                    If IsDBNull(Dtw.Item(0).Item("Hint")) = False Then
                        Hint = Dtw.Item(0).Item("Hint")
                    End If
                    ' Reverses the encryption done in Update and AddNew; an empty or NULL stored
                    ' password stays "".
                    Dim crypt As New CryptoCore
                    If Pswd <> "" Then
                        Pswd = crypt.DecryptString(Pswd)
                    End If

                    Fetch = True
                Else
                    Fetch = False
                End If

            End If
        Catch OleEx As OleDb.OleDbException
            ErrorMessage = OleEx.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Empty hook that Update and AddNew call after validation and before building the command.
    ''' </summary>
    Public Sub DefaultRestore()
    End Sub
    ''' <summary>
    ''' The limits match the Size given to each VarWChar parameter in Update and AddNew. For
    ''' example, a 21-character PassWordName sets the message below and makes AddNew return False
    ''' before any SQL runs. The Pswd limit is checked on the plaintext, before encryption.
    ''' </summary>
    Public Function CheckData() As Boolean
        If PassWordName.Length > 20 Then
            ErrorMessage = "PassWordName can have maximum 20 characters"
            Return False
        End If
        If LogonID.Length > 50 Then
            ErrorMessage = "LogonID can have maximum 50 characters"
            Return False
        End If
        If Pswd.Length > 50 Then
            ErrorMessage = "Pswd can have maximum 50 characters"
            Return False
        End If
        If Hint.Length > 100 Then
            ErrorMessage = "Hint can have maximum 100 characters"
            Return False
        End If
        Return True
    End Function
    Public Property PsWdID() As System.Guid

        '		PsWdID        System.Guid

        Get
            Return _PsWdID
        End Get
        Set(ByVal Value As System.Guid)
            _PsWdID = Value
        End Set
    End Property

    Public Property PassWordName() As String

        '		PassWordName        String                                       (Size = 20)

        Get
            ' VB string comparison treats Nothing and "" as equal, so this getter, like those of
            ' LogonID, Pswd and Hint, never returns Nothing, and CheckData can read Length without
            ' a null reference.
            If _PassWordName = Nothing Then
                _PassWordName = ""
            End If
            Return _PassWordName
        End Get
        Set(ByVal Value As String)
            _PassWordName = Value
        End Set
    End Property

    Public Property LogonID() As String

        '		LogonID        String                                       (Size = 50)

        Get
            If _LogonID = Nothing Then
                _LogonID = ""
            End If
            Return _LogonID
        End Get
        Set(ByVal Value As String)
            _LogonID = Value
        End Set
    End Property

    Public Property Pswd() As String

        '		Pswd        String                                       (Size = 50)

        Get
            If _Pswd = Nothing Then
                _Pswd = ""
            End If
            Return _Pswd
        End Get
        Set(ByVal Value As String)
            _Pswd = Value
        End Set
    End Property

    Public Property UserID() As System.Guid

        '		UserID        System.Guid

        Get
            Return _UserID
        End Get
        Set(ByVal Value As System.Guid)
            _UserID = Value
        End Set
    End Property

    Public Property Hint() As String

        '		Hint        String                                       (Size = 100)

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
    ''' <summary>
    ''' Always returns True.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean
        Dim boolret As Boolean = True
        Return boolret
    End Function
    ''' <summary>
    ''' Deletes every row of PsWds with no filter; it returns False and sets ErrorMessage only on an
    ''' OleDbException.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim SQLcmd As OleDb.OleDbCommand
            Dim SqlClause As String
            SqlClause = "Delete From PsWds "
            Dim InsertSQLCommand As String = SqlClause

            SQLcmd = New OleDb.OleDbCommand(InsertSQLCommand, SqlConnection)

            SQLcmd.ExecuteNonQuery()
            DeleteAll = True
        Catch ex As OleDb.OleDbException
            DeleteAll = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Removes the row matching the current PsWdID property, so Fetch, AddNew or an assignment must
    ''' set it first; with Guid.Empty only a row keyed by the empty Guid would match.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim SQLcmd As OleDb.OleDbCommand
            Dim SqlClause As String
            SqlClause = "Delete From PsWds Where "
            If ClsGlobal.IsSqlServer() = False Then
                SqlClause = SqlClause + " PsWdID = @PsWdID"
            Else
                SqlClause = SqlClause + " PsWdID = ?"
            End If
            Dim InsertSQLCommand As String = SqlClause

            SQLcmd = New OleDb.OleDbCommand(InsertSQLCommand, SqlConnection)
            SQLcmd.Parameters.Add(New OleDb.OleDbParameter("PsWdID", OleDb.OleDbType.Guid, 8, "PsWdID"))
            SQLcmd.Parameters("PsWdID").Value = PsWdID
            SQLcmd.ExecuteNonQuery()
            Delete = True
        Catch ex As OleDb.OleDbException
            Delete = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()

    End Function
    ''' <summary>
    ''' Returns 0 when any exception occurs or the query does not give exactly one row; otherwise
    ''' the MaxID column is converted with CInt.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim SQLcmd As New OleDb.OleDbCommand
            SQLcmd.Connection = SqlConnection
            SQLcmd.CommandType = CommandType.Text
            Dim SqlClause As String
            SqlClause = "Select Max(PsWdID) as MaxID From PsWds"
            SQLcmd = New OleDb.OleDbCommand(SqlClause, SqlConnection)
            Dim SQLDataAdapter As New OleDb.OleDbDataAdapter(SQLcmd)
            Dim SQLDataSet As New DataSet
            SQLDataAdapter.Fill(SQLDataSet)
            If SQLDataSet.Tables.Count > 0 Then
                Dim Dtw As DataView
                Dtw = SQLDataSet.Tables(0).DefaultView
                If Dtw.Count = 1 Then
                    GetNewId = CInt(Dtw.Item(0).Item("MaxID"))
                Else
                    GetNewId = 0
                End If

            End If
        Catch
            Return 0
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Reads the cached DvwPsWds list. With no rows it inserts a record built from defaults and
    ''' returns AddNew's result; otherwise it loads the first listed row. The cache is not refreshed
    ''' after the insert, so call ResetList when DvwPsWds must include the new row.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwPsWds.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' The row's PsWdID goes through ToString and back to a Guid before Fetch uses it as
            ' the key.
            FetchFirst = Fetch(New System.Guid(DvwPsWds(0).Item("PsWdID").ToString))
        End If
    End Function
    ''' <summary>
    ''' Empty hook; Clear and FetchFirst call it so default field values can be applied.
    ''' </summary>
    Sub GetDefaulValues()
    End Sub
    ''' <summary>
    ''' Resets the record fields only; NoNewGuid, the connection and the cached list are left as
    ''' they are.
    ''' </summary>
    Public Sub Clear()
        PsWdID = System.Guid.Empty
        PassWordName = ""
        LogonID = ""
        Pswd = ""
        UserID = System.Guid.Empty
        Hint = ""
        GetDefaulValues()
    End Sub
    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Forces a new query and replaces the cached view.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListPsWds()
    End Sub

    ''' <summary>
    ''' Loads the list on first read; assigning to it shows an "Unexpected" message box and the
    ''' value is dropped.
    ''' </summary>
    Public Property DvwPsWds() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListPsWds()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property

    ''' <summary>
    ''' Read by AddNew to choose between the caller-supplied PsWdID and a generated one; it keeps
    ''' its value across calls until changed.
    ''' </summary>
    Private _noNewguid As Boolean
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property
End Class
