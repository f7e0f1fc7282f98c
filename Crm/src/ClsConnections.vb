' Reads and writes rows of the Connections table through OleDb, keeping one row's columns in
' private fields that Fetch fills and that AddNew, Update and Delete write back. Most database
' methods first call OpenConnection, which either borrows a connection from ClsGlobal or opens a
' private OleDbConnection when _forcenew is set or the connection string contains "Server=tcp".
' They then call Closeconnection, which closes only such a private connection. SQL text is built
' in two placeholder styles depending on ClsGlobal.IsSqlServer, and parameters are added in the
' same order as their placeholders because OleDb binds them by position. Saving a row marked as
' default first clears the flag on every row, and the row list is cached in GlDataView until
' ResetList reloads it.
Option Explicit On
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Crm.DatabaseUpgrade
Imports System.ComponentModel

Public Class ClsConnections
    Public XmlFileName As String
    ''' <summary>
    ''' Cached result of the last GetListConnections call; DvwConnections loads it lazily and
    ''' ResetList replaces it.
    ''' </summary>
    Private GlDataView As DataView

#Region "Property Variables"
#Region "Misc"
    Private _ConnectionID As Guid
    Private _Name As String = ""
    Private _ConnectionString As String = ""
    Private _AccesDatabase As String = ""
    Private _DefaultValue As Boolean
    Private _Encryption As String = ""
#End Region
#End Region

#Region "Properties"
#Region "Misc"
    ''' <summary>
    ''' Despite its name this is an OleDbConnection; OpenConnection replaces it either with a
    ''' freshly opened private connection or with the one ClsGlobal.GetConnection hands back.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Set from the exception or validation message when a method returns False; it is never
    ''' cleared on success, so read it only after a False result.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    Private _ConnectionStringDatabase As String = ""

    ''' <summary>
    ''' Connection string used for every query. When empty, OpenConnection falls back to
    ''' ClsGlobal.GetConnectionString, and in private-connection mode it stores that fallback here
    ''' for all later calls.
    ''' </summary>
    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
        End Set
    End Property

#End Region
#End Region

    ''' <summary>
    ''' When True the object opens and closes its own connection per operation; when False it uses
    ''' ClsGlobal's connection, which Closeconnection leaves open.
    ''' </summary>
    Private _forcenew As Boolean
    ''' <summary>
    ''' fore sets private-connection mode directly; the other constructors leave it False, though
    ''' OpenConnection can still switch it on for a "Server=tcp" string.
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
    ''' Returns True when the Connections table holds at least one row. Any exception, including a
    ''' failed open, is swallowed and yields False; if the adapter produces no table the result
    ''' stays at the Boolean default, False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            Dim Cmd As OleDbCommand
            OpenConnection()
            Cmd = New OleDbCommand
            Cmd.Connection = SqlConnection
            Cmd.CommandType = CommandType.Text
            Cmd.CommandText = "Select Top 1 ConnectionID from Connections"
            Dim Adapter As OleDbDataAdapter
            Adapter = New OleDbDataAdapter(Cmd)
            Dim Ds As DataSet
            Dim dv As DataView
            Ds = New DataSet
            Adapter.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                dv = Ds.Tables(0).DefaultView
                If dv.Count > 0 Then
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

    Private _SqlSpecial As String = ""
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property

    Public Function GetListConnections(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim Dvw As DataView = Nothing
        Dim Cmd As New OleDbCommand
        Cmd.Connection = SqlConnection
        Cmd.CommandType = CommandType.Text
        Dim SQLstr As String
        ' SqlSpecial, when set, replaces the whole base SELECT, and Criteria is still appended
        ' after it with " Where ", so Criteria must be a bare condition and SqlSpecial must be a
        ' statement a WHERE clause can follow.
        If SqlSpecial = "" Then
            SQLstr = "Select  Connections.* "
            SQLstr &= "From Connections "
        Else
            SQLstr = SqlSpecial
        End If
        If Criteria <> "" Then
            SQLstr &= " Where " & Criteria
        End If


        ' The text goes through ClsGlobal.AdaptSql only when this object targets a database other
        ' than ClsGlobal.ConnectionDatabase; the main database gets it unchanged.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            Cmd.CommandText = SQLstr
        Else
            Cmd.CommandText = ClsGlobal.AdaptSql(SQLstr)
        End If

        Dim Adp As New OleDbDataAdapter(Cmd)
        Dim DS As New DataSet
        ' On a fill failure the connection is closed before the exception is rethrown to the
        ' caller, unlike most methods here, which turn errors into a False result.
        Try
            Adp.Fill(DS)
        Catch
            Closeconnection()
            Throw
        End Try
        If DS.Tables.Count > 0 Then
            Dvw = DS.Tables(0).DefaultView
        End If
        ' Every call refreshes the cache that DvwConnections returns, so a filtered call also
        ' changes which row FetchFirst takes as the first one.
        GlDataView = Dvw
        Closeconnection()
        Return Dvw
    End Function


    ''' <summary>
    ''' Closes only a connection this object opened itself; a shared connection from ClsGlobal stays
    ''' open for other users. It is declared without a return type and returns Nothing.
    ''' </summary>
    Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function

    Private Sub OpenConnection()
        Dim connection As String

        ' The local connection string is used only for the "Server=tcp" test below; the open
        ' itself reads ConnectionStringDatabase.
        If ConnectionStringDatabase = "" Then
            connection = ClsGlobal.GetConnectionString()
        Else
            connection = ConnectionStringDatabase
        End If

        ' Both sides are upper-cased, so the test ignores case. InStr returns a 1-based position,
        ' and any nonzero position counts as True. Example: "Provider=SQLOLEDB;Server=tcp:host"
        ' gives a position above zero and switches this object to private-connection mode for this
        ' and all later calls.
        If InStr(1, connection.ToUpper, "Server=tcp".ToUpper, CompareMethod.Binary) Then
            _forcenew = True
        End If
        If _forcenew Then
            ' An already open private connection is reused; otherwise a new one is created, so an
            ' earlier closed connection is simply replaced.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If

        Else
            ' Borrows a connection from ClsGlobal; Closeconnection will not close it.
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Saves the current fields over the row keyed by ConnectionID and returns True on success. A
    ''' validation failure returns False with ErrorMessage set before any database work.
    ''' DefaultRestore runs first, so when this row is the default, every row is cleared and this
    ''' update then sets the flag on this row alone.
    ''' </summary>
    Function Update() As Boolean
        If Not CheckData() Then Return False
        DefaultRestore()
        Try
            Dim crypto As CommonLib.CryptoCore = New CommonLib.CryptoCore
            OpenConnection()
            Dim StrCmd As String
            StrCmd = "Update Connections Set"
            If ClsGlobal.IsSqlServer = False Then
                StrCmd &= "[Name] = @Name,"
                StrCmd &= "[ConnectionString] = @ConnectionString,"
                StrCmd &= "[AccesDatabase] = @AccesDatabase,"
                StrCmd &= "[DefaultValue] = @DefaultValue,"
                StrCmd &= "[Encryption] = @Encryption"
            Else
                StrCmd &= "[Name] = ?,"
                StrCmd &= "[ConnectionString] = ?,"
                StrCmd &= "[AccesDatabase] = ?,"
                StrCmd &= "[DefaultValue] = ?,"
                StrCmd &= "[Encryption] = ?"
            End If
            If ClsGlobal.IsSqlServer = False Then
                StrCmd &= " Where [ConnectionID] = @ConnectionID"
            Else
                StrCmd &= " Where [ConnectionID] = ?"
            End If

            ' Parameters are added in exactly the order of the placeholders above, ending with
            ' ConnectionID for the WHERE clause. OleDb binds by position, so reordering these Add
            ' calls would write values into the wrong columns.
            Dim MyCmd As New OleDbCommand(StrCmd, SqlConnection)
            MyCmd.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            MyCmd.Parameters("Name").Size = 50
            ' Empty strings are stored as NULL rather than as empty text; Fetch turns NULL back
            ' into "", so a round trip keeps the value.
            If Name <> "" Then
                MyCmd.Parameters("Name").Value = Name
            Else
                MyCmd.Parameters("Name").Value = System.DBNull.Value
            End If
            MyCmd.Parameters.Add(New OleDbParameter("ConnectionString", OleDbType.VarWChar))
            MyCmd.Parameters("ConnectionString").Size = 250
            If ConnectionString <> "" Then
                MyCmd.Parameters("ConnectionString").Value = ConnectionString
            Else
                MyCmd.Parameters("ConnectionString").Value = System.DBNull.Value
            End If
            MyCmd.Parameters.Add(New OleDbParameter("AccesDatabase", OleDbType.VarWChar))
            MyCmd.Parameters("AccesDatabase").Size = 250
            If AccesDatabase <> "" Then
                MyCmd.Parameters("AccesDatabase").Value = AccesDatabase
            Else
                MyCmd.Parameters("AccesDatabase").Value = System.DBNull.Value
            End If
            MyCmd.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
            MyCmd.Parameters("DefaultValue").Value = DefaultValue
            MyCmd.Parameters.Add(New OleDbParameter("Encryption", OleDbType.VarWChar))
            MyCmd.Parameters("Encryption").Size = 250
            If Encryption <> "" Then
                MyCmd.Parameters("Encryption").Value = Encryption
            Else
                MyCmd.Parameters("Encryption").Value = System.DBNull.Value
            End If
            MyCmd.Parameters.Add(New OleDbParameter("ConnectionID", OleDbType.Guid, 8, "ConnectionID"))
            MyCmd.Parameters("ConnectionID").Value = ConnectionID
            MyCmd.ExecuteNonQuery()

            Update = True
        Catch OleDbEx As OleDbException
            Update = False
            ErrorMessage = OleDbEx.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts the current fields as a new row and returns True on success. It applies the same
    ''' validation and default-flag reset as Update before the insert.
    ''' </summary>
    Function AddNew() As Boolean
        If Not CheckData() Then Return False
        DefaultRestore()
        Dim crypto As CommonLib.CryptoCore = New CommonLib.CryptoCore
        OpenConnection()
        Dim StrCmd As String
        StrCmd = "Insert Into Connections " & _
            "(  [ConnectionID]" & _
            ",  [Name]" & _
            ",  [ConnectionString]" & _
            ",  [AccesDatabase]" & _
            ",  [DefaultValue]" & _
            ",  [Encryption])"

        If ClsGlobal.IsSqlServer = False Then

            StrCmd &= "Values (" & _
                " @ConnectionID " & _
 ", " & _
                " @Name " & _
 ", " & _
                " @ConnectionString " & _
 ", " & _
                " @AccesDatabase " & _
 ", " & _
                " @DefaultValue " & _
 ", " & _
                " @Encryption " & _
")"
        Else
            StrCmd &= "Values (" & _
                " ?" & _
 ", " & _
                " ?" & _
 ", " & _
                " ?" & _
 ", " & _
                " ?" & _
 ", " & _
                " ?" & _
 ", " & _
                " ?" & _
")"
        End If
        Dim MyCmd As New OleDbCommand(StrCmd, SqlConnection)
        MyCmd.Parameters.Add(New OleDbParameter("ConnectionID", OleDbType.Guid, 8, "ConnectionID"))
        ' With NoNewGuid set, the caller's ConnectionID is used as the key. Otherwise a fresh Guid
        ' is generated and stored back into ConnectionID, so later Update, Delete or Fetch calls
        ' address the inserted row.
        If NoNewGuid Then
            MyCmd.Parameters("ConnectionID").Value = ConnectionID
        Else
            Dim tGuid As Guid
            tGuid = Guid.NewGuid
            MyCmd.Parameters("ConnectionID").Value = tGuid
            ConnectionID = tGuid
        End If

        ' The remaining parameters follow the column list order: Name, ConnectionString,
        ' AccesDatabase, DefaultValue, Encryption.
        MyCmd.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        MyCmd.Parameters("Name").Size = 50
        If Name <> "" Then
            MyCmd.Parameters("Name").Value = Name
        Else
            MyCmd.Parameters("Name").Value = System.DBNull.Value
        End If
        MyCmd.Parameters.Add(New OleDbParameter("ConnectionString", OleDbType.VarWChar))
        MyCmd.Parameters("ConnectionString").Size = 250
        If ConnectionString <> "" Then
            MyCmd.Parameters("ConnectionString").Value = ConnectionString
        Else
            MyCmd.Parameters("ConnectionString").Value = System.DBNull.Value
        End If
        MyCmd.Parameters.Add(New OleDbParameter("AccesDatabase", OleDbType.VarWChar))
        MyCmd.Parameters("AccesDatabase").Size = 250
        If AccesDatabase <> "" Then
            MyCmd.Parameters("AccesDatabase").Value = AccesDatabase
        Else
            MyCmd.Parameters("AccesDatabase").Value = System.DBNull.Value
        End If
        MyCmd.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
        MyCmd.Parameters("DefaultValue").Value = DefaultValue
        MyCmd.Parameters.Add(New OleDbParameter("Encryption", OleDbType.VarWChar))
        MyCmd.Parameters("Encryption").Size = 250
        If Encryption <> "" Then
            MyCmd.Parameters("Encryption").Value = Encryption
        Else
            MyCmd.Parameters("Encryption").Value = System.DBNull.Value
        End If

        Try
            MyCmd.ExecuteNonQuery()

            AddNew = True
        Catch OleDbEx As OleDbException
            Dim tt As String
            tt = OleDbEx.Message
            AddNew = False
            ErrorMessage = OleDbEx.Message
        End Try
        Closeconnection()

    End Function
    ''' <summary>
    ''' Loads the row with the given key into the fields and returns True only when exactly one row
    ''' matches. Clear runs first, so a NULL column leaves its field at "" or False rather than at a
    ''' value from an earlier fetch.
    ''' </summary>
    Public Function Fetch(ByVal ConnectionID As Guid) As Boolean
        Try
            Clear()
            OpenConnection()
            Dim Cmd As New OleDbCommand
            Dim Adapter As OleDbDataAdapter
            Cmd.Connection = SqlConnection
            Cmd.CommandType = CommandType.Text
            ' The key is set from the argument before the query, so ConnectionID holds the
            ' requested value even when no row is found.
            Me._ConnectionID = ConnectionID
            Dim Ds As DataSet
            Dim Dvw As DataView
            Dim StrCmd As String
            If ClsGlobal.IsSqlServer() = False Then
                StrCmd = "Select * From Connections " & _
                    "where " & vbTab & vbTab & "ConnectionID = @ConnectionID"
            Else
                StrCmd = "Select * From Connections " & _
                    "where " & vbTab & vbTab & "ConnectionID = ?"
            End If
            Cmd = New OleDbCommand(StrCmd, SqlConnection)
            Cmd.Parameters.Add(New OleDbParameter("ConnectionID", OleDbType.Guid, 8, "ConnectionID"))
            Cmd.Parameters("ConnectionID").Value = ConnectionID
            Adapter = New OleDbDataAdapter(Cmd)
            Ds = New DataSet
            Adapter.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                Dvw = Ds.Tables(0).DefaultView
                ' Zero matches and more than one match both give False; the fields then stay as
                ' Clear left them, apart from ConnectionID.
                If Dvw.Count = 1 Then
                    If IsDBNull(Dvw(0)("ConnectionID")) = False Then
                        Dim objConverter As GuidConverter = New GuidConverter
                        ' The key is reread from the row by converting it to text and parsing that
                        ' text, so any value form the provider returns works as long as it prints
                        ' as a Guid.
                        ConnectionID = New Guid(objConverter.ConvertToString(Dvw(0)("ConnectionID")))
                    End If
                    If IsDBNull(Dvw(0)("Name")) = False Then
                        Me.Name = Convert.ToString(Dvw(0)("Name"))
                    End If
                    If IsDBNull(Dvw(0)("ConnectionString")) = False Then
                        Me.ConnectionString = Convert.ToString(Dvw(0)("ConnectionString"))
                    End If
                    If IsDBNull(Dvw(0)("AccesDatabase")) = False Then
                        Me.AccesDatabase = Convert.ToString(Dvw(0)("AccesDatabase"))
                    End If
                    If IsDBNull(Dvw(0)("DefaultValue")) = False Then
                        Me.DefaultValue = Convert.ToBoolean(Dvw(0)("DefaultValue"))
                    End If
                    If IsDBNull(Dvw(0)("Encryption")) = False Then
                        Me.Encryption = Convert.ToString(Dvw(0)("Encryption"))
                    End If

                    Dim crypto As CommonLib.CryptoCore = New CommonLib.CryptoCore
                    Fetch = True
                Else
                    Fetch = False
                End If
            End If
        Catch OleDbEx As OleDbException
            ErrorMessage = OleDbEx.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' When this object is flagged as default, clears DefaultValue on every row through
    ''' ClsGlobal.QueryNoView using this object's connection string. Update and AddNew then write
    ''' this row with the flag set, which leaves it as the only default row.
    ''' </summary>
    Public Sub DefaultRestore()
        If DefaultValue = True Then
            ClsGlobal.QueryNoView("Update Connections set DefaultValue = 0 ", ConnectionStringDatabase)
        End If
    End Sub
    ''' <summary>
    ''' Checks string lengths against the parameter sizes used by Update and AddNew: 50 for Name and
    ''' 250 for the others. It stops at the first field that is too long, so ErrorMessage names only
    ''' that field; for example, a 60-character Name fails here even if Encryption is also too long.
    ''' </summary>
    Public Function CheckData() As Boolean
        If Me.Name.Length > 50 Then
            ErrorMessage = "Name can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If
        If Me.ConnectionString.Length > 250 Then
            ErrorMessage = "ConnectionString can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If Me.AccesDatabase.Length > 250 Then
            ErrorMessage = "AccesDatabase can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        If Me.Encryption.Length > 250 Then
            ErrorMessage = "Encryption can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If
        Return True
    End Function
    Property ConnectionID() As Guid
        Get
            Return _ConnectionID
        End Get
        Set(ByVal Value As Guid)
            _ConnectionID = Value
        End Set
    End Property
    ''' <summary>
    ''' The string getters turn Nothing into "" and store it, so CheckData and the &lt;&gt; "" tests
    ''' never see Nothing. In VB, comparing a string to Nothing with = is also true for "", which
    ''' only reassigns "".
    ''' </summary>
    Property Name() As String
        Get
            If _Name = Nothing Then
                Me._Name = ""
            End If
            Return Me._Name
        End Get
        Set(ByVal Value As String)
            Me._Name = Value
        End Set
    End Property
    Property ConnectionString() As String
        Get
            If _ConnectionString = Nothing Then
                Me._ConnectionString = ""
            End If
            Return Me._ConnectionString
        End Get
        Set(ByVal Value As String)
            Me._ConnectionString = Value
        End Set
    End Property
    Property AccesDatabase() As String
        Get
            If _AccesDatabase = Nothing Then
                Me._AccesDatabase = ""
            End If
            Return Me._AccesDatabase
        End Get
        Set(ByVal Value As String)
            Me._AccesDatabase = Value
        End Set
    End Property
    Property DefaultValue() As Boolean
        Get
            Return Me._DefaultValue
        End Get
        Set(ByVal Value As Boolean)
            Me._DefaultValue = Value
        End Set
    End Property
    Property Encryption() As String
        Get
            If _Encryption = Nothing Then
                Me._Encryption = ""
            End If
            Return Me._Encryption
        End Get
        Set(ByVal Value As String)
            Me._Encryption = Value
        End Set
    End Property
    ''' <summary>
    ''' Always returns True.
    ''' </summary>
    Function BeforeUpdate() As Boolean
        Dim boolFunctionOk As Boolean = True
        Return boolFunctionOk
    End Function
    ''' <summary>
    ''' Removes every row of Connections without any condition; only OleDbException is caught and
    ''' turned into False.
    ''' </summary>
    Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim StrCmd As String
            Dim MyCmd As OleDbCommand
            StrCmd = "Delete From Connections "
            MyCmd = New OleDbCommand(StrCmd, SqlConnection)
            MyCmd.ExecuteNonQuery()
            DeleteAll = True
        Catch OleDbEx As OleDbException
            DeleteAll = False
            ErrorMessage = OleDbEx.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes the row keyed by the current ConnectionID. It also returns True when no row matches,
    ''' because the row count from ExecuteNonQuery is not checked.
    ''' </summary>
    Function Delete() As Boolean
        Try
            OpenConnection()
            Dim StrCmd As String
            Dim MyCmd As OleDbCommand
            StrCmd = "Delete From Connections Where "
            If ClsGlobal.IsSqlServer() = False Then
                StrCmd &= " ConnectionID = @ConnectionID"
            Else
                StrCmd &= " ConnectionID = ?"
            End If
            MyCmd = New OleDbCommand(StrCmd, SqlConnection)
            MyCmd.Parameters.Add(New OleDbParameter("ConnectionID", OleDbType.Guid, 8, "ConnectionID"))
            MyCmd.Parameters("ConnectionID").Value = ConnectionID
            MyCmd.ExecuteNonQuery()
            Delete = True
        Catch OleDbEx As OleDbException
            Delete = False
            ErrorMessage = OleDbEx.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Reads MAX(ConnectionID) as an Int32. Any failure, including a NULL maximum on an empty table
    ''' that Convert.ToInt32 cannot take, is swallowed and leaves the result at 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim Cmd As New OleDbCommand
            Dim Adapter As OleDbDataAdapter
            Cmd.Connection = SqlConnection
            Cmd.CommandType = CommandType.Text
            Dim Ds As DataSet
            Dim Dvw As DataView
            Dim StrCmd As String
            StrCmd = "Select Max(ConnectionID) as MaxID From Connections"
            Cmd = New OleDbCommand(StrCmd, SqlConnection)
            Adapter = New OleDbDataAdapter(Cmd)
            Ds = New DataSet
            Adapter.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                Dvw = Ds.Tables(0).DefaultView
                If Dvw.Count = 1 Then
                    GetNewId = Convert.ToInt32(Dvw(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Makes sure the object holds a row. On an empty list it inserts one built from the current
    ''' field values and returns the result of AddNew; otherwise it fetches the first row of the
    ''' cached list.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwConnections.Count = 0 Then
            GetDefaulValues()
            ' The cached DvwConnections is not refreshed after this insert, so it still reports no
            ' rows until ResetList is called.
            FetchFirst = AddNew() 'one row for connections
        Else
            ' The key is rebuilt from the column's text form, so the provider must return
            ' something that prints as a Guid.
            FetchFirst = Fetch(New Guid(DvwConnections(0)("ConnectionID").ToString))
        End If
    End Function

    Public Sub GetDefaulValues()
    End Sub
    ''' <summary>
    ''' Assigning Nothing to a Guid gives Guid.Empty and to a Boolean gives False, so after Clear
    ''' the object has an empty key and is not the default.
    ''' </summary>
    Public Sub Clear()
        Me.ConnectionID = Nothing
        Me.Name = ""
        Me.ConnectionString = ""
        Me.AccesDatabase = ""
        Me.DefaultValue = Nothing
        Me.Encryption = ""
        GetDefaulValues()
    End Sub

    Public Sub SaveAll()
    End Sub

    Public Sub ResetList()
        GlDataView = GetListConnections()
    End Sub

    ''' <summary>
    ''' Loads the full list lazily on first read. The setter ignores its value and only shows a
    ''' message box, so the cache can be replaced only through ResetList or GetListConnections.
    ''' </summary>
    Public Property DvwConnections() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListConnections()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property
    ''' <summary>
    ''' Sets DefaultValue to false on every row after passing the statement through
    ''' ClsGlobal.AdaptSql with this object's connection string; it returns False with ErrorMessage
    ''' set on an OleDbException.
    ''' </summary>
    Public Function PutDefaultOff() As Boolean

        Try
            Dim StrCmd As String

            OpenConnection()
            StrCmd = "Update Connections  Set"
            StrCmd &= "[DefaultValue] = False"
            StrCmd = ClsGlobal.AdaptSql(StrCmd, ConnectionStringDatabase)
            Dim MyCmd As New OleDbCommand(StrCmd, SqlConnection)
            MyCmd.ExecuteNonQuery()

            PutDefaultOff = True
        Catch OleDbEx As OleDbException
            PutDefaultOff = False
            ErrorMessage = OleDbEx.Message
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Returns the key of the first row flagged as default, or Guid.Empty when none is flagged or
    ''' no table comes back. Errors are swallowed and also leave Guid.Empty, the default of the
    ''' return value, so callers cannot tell a failure from having no default.
    ''' </summary>
    Public Function GetDefaultID() As Guid
        Try
            OpenConnection()
            Dim Cmd As New OleDbCommand
            Dim Adapter As OleDbDataAdapter
            Cmd.Connection = SqlConnection
            Cmd.CommandType = CommandType.Text
            Dim Ds As DataSet
            Dim Dvw As DataView
            Dim StrCmd As String
            StrCmd = "Select ConnectionID From Connections Where DefaultValue = true "
            StrCmd = ClsGlobal.AdaptSql(StrCmd, ConnectionStringDatabase)
            Cmd = New OleDbCommand(StrCmd, SqlConnection)
            Adapter = New OleDbDataAdapter(Cmd)
            Ds = New DataSet
            Adapter.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                Dvw = Ds.Tables(0).DefaultView
                If Dvw.Count > 0 Then
                    ' The column value is converted implicitly to Guid, which relies on the
                    ' provider returning a Guid-typed value.
                    GetDefaultID = Dvw(0)("ConnectionID")
                Else
                    GetDefaultID = Guid.Empty
                End If
            End If
        Catch
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Read only by AddNew: True keeps the caller's ConnectionID as the new key, while False, the
    ''' default, makes AddNew generate one.
    ''' </summary>
    Private _noNewguid As Boolean
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(value As Boolean)
            _noNewguid = value
        End Set
    End Property
End Class
