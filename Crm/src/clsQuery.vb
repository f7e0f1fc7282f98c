' Loads, lists, inserts, updates and deletes rows of the Query table (QueryID, QueryName,
' RelatedScreen) over OLE DB, holding one record in the class's properties. Fetch fills those
' properties from the database, and AddNew and Update write them back after CheckData has passed.
' GetListQuery and DvwQuery return list views that are cached in GlDataView. Every database method
' starts with OpenConnection and ends with Closeconnection, and the _forcenew flag decides whether
' the connection is private and closed or comes from ClsGlobal and is left open.
' ClsGlobal.IsSqlServer picks the parameter marker style: @names when it is False and ? when it is
' True.
Option Strict Off
Option Explicit On 

Imports Microsoft.VisualBasic
Imports System.Data.OleDb

Public Class ClsQuery
    Public XmlFileName As String
    ''' <summary>
    ''' Cached list of rows: GetListQuery sets it, DvwQuery reads it lazily, and ResetList forces a
    ''' fresh read.
    ''' </summary>
    Private GlDataView As DataView
    Private _QueryID As Long
    Private _QueryName As String = ""
    Private _RelatedScreen As String = ""
    ''' <summary>
    ''' OpenConnection replaces this object on calls, either with a new connection or with one from
    ''' ClsGlobal, so outside references to an earlier instance can go stale.
    ''' </summary>
    Public SqlConnection As New OleDbConnection 'Status_READ ONLY
    ''' <summary>
    ''' Holds the text of the last validation or OleDbException failure, and is not cleared on
    ''' success.
    ''' </summary>
    Public ErrorMessage As String 'Input error messages Status_READ ONLY
    Public TheConnectionString As String
    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, OpenConnection builds a private connection and Closeconnection closes it. When
    ''' False, the ClsGlobal connection is used and never closed here. OpenConnection sets it to
    ''' True for tcp connection strings, and nothing resets it.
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
    ''' The fore argument sets _forcenew from the start, before any connection string check.
    ''' </summary>
    Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub

    Sub New(ByVal ConnectionString As String)
        _ConnectionStringDatabase = ConnectionString
    End Sub

    Sub New()

    End Sub

    ''' <summary>
    ''' Returns True when the table has at least one row. Any exception, including a connection
    ''' failure, gives False, and an empty table list also leaves the default False.
    ''' </summary>
    Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim objDw As DataView
            Dim dstDataSet As DataSet
            Dim dapDataAdapter As OleDbDataAdapter
            Dim sqlTempCommand As New OleDbCommand
            sqlTempCommand.Connection = SqlConnection
            sqlTempCommand.CommandType = CommandType.Text
            sqlTempCommand.CommandText = "Select Top 1 QueryID from Query"
            dapDataAdapter = New OleDbDataAdapter(sqlTempCommand)
            dstDataSet = New DataSet()
            dapDataAdapter.Fill(dstDataSet)
            If dstDataSet.Tables.Count > 0 Then
                objDw = dstDataSet.Tables(0).DefaultView
                If objDw.Count > 0 Then
                    HasItems = True
                Else
                    HasItems = False
                End If
            End If
            Closeconnection()
        Catch ex As Exception
            HasItems = False
            Closeconnection()
        End Try
    End Function

    ''' <summary>
    ''' A caller-supplied base SELECT that replaces the default one. GetListQuery still appends "
    ''' Where " plus Criteria, so this statement must end where a Where clause can follow.
    ''' </summary>
    Private _SqlSpecial As String = "" ' Special sql statemanent to be used on GetListQuery instead of Default SQL
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property
    ''' <summary>
    ''' Criteria is raw SQL appended after Where. For example, "QueryID &gt; 5" gives "Select
    ''' Query.* From Query  Where QueryID &gt; 5". An empty Criteria returns every row.
    ''' </summary>
    Function GetListQuery( _
        Optional ByVal Criteria As String = "" _
            )  As DataView

        OpenConnection()
        Dim objDw As DataView
        Dim sSql As String
        Dim dstDataSet As DataSet
        Dim dapDataAdapter As OleDbDataAdapter
        Dim sqlTempCommand As New OleDbCommand

        objDw = Nothing
        sqlTempCommand.Connection = SqlConnection
        sqlTempCommand.CommandType = CommandType.Text
        If SqlSpecial = "" Then
            sSql = "Select  Query.* "
            sSql = sSql & "From Query "
        Else
            sSql = SqlSpecial
        End If
        If Criteria <> "" Then
            sSql = sSql & " Where " & Criteria
        End If
        ' The SQL is sent unchanged only when this object's connection string equals
        ' ClsGlobal.ConnectionDatabase(). Otherwise it goes through ClsGlobal.AdaptSql first.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase() Then
            sqlTempCommand.CommandText = sSql
        Else
            sqlTempCommand.CommandText = ClsGlobal.AdaptSql(sSql)
        End If

        dapDataAdapter = New OleDbDataAdapter(sqlTempCommand)
        dstDataSet = New DataSet()
        ' On a fill failure the connection is closed and the exception rethrown, so GlDataView
        ' keeps its previous value.
        Try
            dapDataAdapter.Fill(dstDataSet)
        Catch
            Closeconnection()
            Throw
        End Try
        If dstDataSet.Tables.Count > 0 Then
            objDw = dstDataSet.Tables(0).DefaultView
        End If
        ' Also replaces the cache, so after a filtered call DvwQuery and FetchFirst see the
        ' filtered rows.
        GlDataView = objDw

        GetListQuery = objDw
        Closeconnection()
    End Function

    ''' <summary>
    ''' Closes only connections this class created (_forcenew), so a shared ClsGlobal connection
    ''' stays open for other users.
    ''' </summary>
    Function Closeconnection()
        If _forcenew = True Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function

    ''' <summary>
    ''' Must run before any command, since every command is bound to SqlConnection. An empty
    ''' ConnectionStringDatabase falls back to ClsGlobal.GetConnectionString.
    ''' </summary>
    Private Sub OpenConnection()
        Dim Temp As String

        If ConnectionStringDatabase = "" Then
            Temp = ClsGlobal.GetConnectionString()
        Else
            Temp = ConnectionStringDatabase
        End If
        'verifica se tem Advanced Data Connector na conexao toda no caso de conexoes remotas
        If InStr(1, Temp.ToUpper, "Server=tcp".ToUpper) Then 'apresenta 4 tipos server, server, host e Data Source
            _forcenew = True
        End If
        If _forcenew Then
            ' An already open private connection is reused. The global string is copied into
            ' ConnectionStringDatabase so later calls use the same one.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection()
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
    ''' Writes QueryName and RelatedScreen to the row whose QueryID matches the property. It returns
    ''' False with ErrorMessage set when validation or the command fails. Only OleDbException is
    ''' caught, and other exceptions reach the caller.
    ''' </summary>
    Function Update() As Boolean
        Dim sSql As String
        Dim oleDbCommand As OleDbCommand
        Dim Sec As CommonLib.CryptoCore

        If Not CheckData() Then
            Update = False
            Exit Function
        End If

        DefaultRestore()
        Try
            Sec = New CommonLib.CryptoCore()
            OpenConnection()
            sSql = "Update Query Set"
            ' IsSqlServer False gives named @ markers, and True gives positional ? markers.
            If ClsGlobal.IsSqlServer() = False Then ' SQL
                sSql = sSql & "[QueryName] = @QueryName,"
                sSql = sSql & "[RelatedScreen] = @RelatedScreen"
            Else
                sSql = sSql & "[QueryName] = ?,"
                sSql = sSql & "[RelatedScreen] = ?"
            End If

            If _
                ClsGlobal.IsSqlServer() = _
                False Then 'SQL
                sSql = sSql & " Where [QueryID] = @QueryID"
            Else
                sSql = sSql & " Where [QueryID] = ?"
            End If

            oleDbCommand = New OleDbCommand(sSql, SqlConnection)

            ' Parameters are added in marker order (QueryName, RelatedScreen, QueryID) because ?
            ' markers bind by position. An empty string is stored as DBNull, not as "".
            oleDbCommand.Parameters.Add(New OleDbParameter("QueryName", OleDbType.VarWChar))
            oleDbCommand.Parameters("QueryName").Size = 50
            If QueryName <> "" Then
                oleDbCommand.Parameters("QueryName").Value = QueryName
            Else
                oleDbCommand.Parameters("QueryName").Value = System.DBNull.Value
            End If

            oleDbCommand.Parameters.Add(New OleDbParameter("RelatedScreen", OleDbType.VarWChar))
            oleDbCommand.Parameters("RelatedScreen").Size = 100
            If RelatedScreen <> "" Then
                oleDbCommand.Parameters("RelatedScreen").Value = RelatedScreen
            Else
                oleDbCommand.Parameters("RelatedScreen").Value = System.DBNull.Value
            End If

            oleDbCommand.Parameters.Add(New OleDbParameter("QueryID", OleDbType.[Integer]))
            oleDbCommand.Parameters("QueryID").Value = QueryID
            oleDbCommand.ExecuteNonQuery()
            Update = True
        Catch ex As OleDbException
            Update = False
            ErrorMessage = ex.Message

        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts the current QueryName and RelatedScreen. On success it stores the generated key in
    ''' QueryID, and on an OleDbException it returns False with ErrorMessage set.
    ''' </summary>
    Function AddNew() As Boolean
        Dim sSql As String
        Dim oleDbCommand As OleDbCommand

        Dim Sec As CommonLib.CryptoCore

        If Not _
            CheckData _
            () Then
            AddNew = False
            Exit Function
        End If

        DefaultRestore()
        Sec = New CommonLib.CryptoCore()
        OpenConnection()

        ' QueryID is left out of the insert, so the database assigns it.
        sSql = "Insert Into Query (  [QueryName],  [RelatedScreen])"
        If _
            ClsGlobal.IsSqlServer() = _
            False Then 'SQL
            sSql = sSql & "Values ( @QueryName ,  @RelatedScreen )"
        Else
            sSql = sSql & "Values ( ?,  ?)"
        End If

        oleDbCommand = New OleDbCommand(sSql, SqlConnection)

        oleDbCommand.Parameters.Add(New OleDbParameter("QueryName", OleDbType.VarWChar))
        oleDbCommand.Parameters("QueryName").Size = 50
        If QueryName <> "" Then
            oleDbCommand.Parameters("QueryName").Value = QueryName
        Else
            oleDbCommand.Parameters("QueryName").Value = System.DBNull.Value
        End If

        oleDbCommand.Parameters.Add(New OleDbParameter("RelatedScreen", OleDbType.VarWChar))
        oleDbCommand.Parameters("RelatedScreen").Size = 100
        If RelatedScreen <> "" Then
            oleDbCommand.Parameters("RelatedScreen").Value = RelatedScreen
        Else
            oleDbCommand.Parameters("RelatedScreen").Value = System.DBNull.Value
        End If

        Try
            oleDbCommand.ExecuteNonQuery()
            AddNew = True
            ' The new ID is the last identity value created on this connection. If that lookup
            ' fails, the ID is 0.
            Try
                QueryID = Convert.ToInt64(New OleDbCommand("Select @@IDENTITY", SqlConnection).ExecuteScalar())
            Catch
                QueryID = 0
            End Try
        Catch ex As OleDbException
            Dim TheMessage As String
            TheMessage = ex.Message
            AddNew = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Clear runs first, so any column that is DBNull keeps its cleared default. _QueryID is set to
    ''' the argument before the query, so a miss returns False with the record cleared except
    ''' QueryID. The parameter name hides the property, hence the Me. prefix below.
    ''' </summary>
    Function Fetch(ByVal QueryID As Long) As Boolean
        Try
            Clear()
            OpenConnection()
            Dim Sec As CommonLib.CryptoCore

            Dim objDw As DataView
            Dim dstDataSet As DataSet
            Dim dapDataAdapter As OleDbDataAdapter
            Dim sqlTempCommand As New OleDbCommand
            Dim sSql As String
            sqlTempCommand.Connection = SqlConnection
            sqlTempCommand.CommandType = CommandType.Text
            _QueryID = QueryID


            If _
                ClsGlobal.IsSqlServer() = _
                False Then 'SQL
                sSql = "Select * From Query where " & _
                       "		QueryID = @QueryID"
            Else
                sSql = "Select * From Query where " & _
                       "		QueryID = ?"
            End If
            sqlTempCommand = New OleDbCommand(sSql, SqlConnection)
            ' Binds the ID as a Double and ties it to the QueryID source column.
            sqlTempCommand.Parameters.Add(New OleDbParameter("@QueryID", OleDbType.[Double], 0, "QueryID"))
            sqlTempCommand.Parameters("@QueryID").Value = QueryID

            dapDataAdapter = New OleDbDataAdapter(sqlTempCommand)
            dstDataSet = New DataSet()
            dapDataAdapter.Fill(dstDataSet)
            If dstDataSet.Tables.Count > 0 Then
                objDw = dstDataSet.Tables(0).DefaultView
                ' Loads only when exactly one row matches. Zero rows, or more than one, returns
                ' False.
                If objDw.Count = 1 Then
                    If Not IsDBNull(objDw(0)("QueryID")) Then
                        Me.QueryID = Convert.ToInt32(objDw(0)("QueryID"))
                    End If

                    If Not IsDBNull(objDw(0)("QueryName")) Then
                        Me.QueryName = Convert.ToString(objDw(0)("QueryName"))
                    End If

                    If Not IsDBNull(objDw(0)("RelatedScreen")) Then
                        Me.RelatedScreen = Convert.ToString(objDw(0)("RelatedScreen"))
                    End If

                    Sec = New CommonLib.CryptoCore()

                    Fetch = True
                Else
                    Fetch = False
                End If
            End If

        Catch ex As OleDbException
            ErrorMessage = ex.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Empty hook that AddNew and Update call before building their commands.
    ''' </summary>
    Sub DefaultRestore()

    End Sub

    ''' <summary>
    ''' The limits match the parameter sizes used in AddNew and Update. For example, a 51-character
    ''' QueryName returns False with the QueryName message, and RelatedScreen is not checked then.
    ''' Empty values pass.
    ''' </summary>
    Function CheckData() As Boolean
        If QueryName.Length > 50 Then
            ErrorMessage = "QueryName can have maximum 50 characters"
            Return False
        End If

        If RelatedScreen.Length > 100 Then
            ErrorMessage = "RelatedScreen can have maximum 100 characters"
            Return False
        End If

        Return True
    End Function

    Public Property QueryID() As Long
        Get
            Return _QueryID
        End Get
        Set(ByVal Value As Long)
            _QueryID = Value
        End Set
    End Property

    Public Property QueryName() As String
        Get
            ' Turns Nothing into "" so callers such as CheckData can use Length without a null
            ' check.
            If _QueryName = Nothing Then _QueryName = ""
            Return _QueryName
        End Get
        Set(ByVal Value As String)
            _QueryName = Value
        End Set
    End Property

    Public Property RelatedScreen() As String
        Get
            If _RelatedScreen = Nothing Then _RelatedScreen = ""
            Return _RelatedScreen
        End Get
        Set(ByVal Value As String)
            _RelatedScreen = Value
        End Set
    End Property

    Function BeforeUpdate() As Boolean
        BeforeUpdate = True

    End Function

    ''' <summary>
    ''' No Where clause, so every row in Query is removed.
    ''' </summary>
    Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim sSql As String
            sSql = "Delete From Query "

            Dim oleDbCommand As OleDbCommand
            oleDbCommand = New OleDbCommand(sSql, SqlConnection)

            oleDbCommand.ExecuteNonQuery()
            DeleteAll = True
        Catch ex As OleDbException
            DeleteAll = False
            ErrorMessage = ex.Message

        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes by the QueryID property, not by an argument. It returns True even when no row
    ''' matched, because the affected-row count is not checked.
    ''' </summary>
    Function Delete() As Boolean
        Try
            OpenConnection()
            Dim sSql As String

            sSql = "Delete From Query Where "
            If _
                ClsGlobal.IsSqlServer() = _
                False Then 'SQL
                sSql = sSql & " QueryID = @QueryID"
            Else
                sSql = sSql & " QueryID = ?"
            End If
            Dim oleDbCommand As OleDbCommand
            oleDbCommand = New OleDbCommand(sSql, SqlConnection)

            ' The single parameter matches the one marker, in either the @QueryID or the ? form.
            oleDbCommand.Parameters.Add(New OleDbParameter("QueryID", OleDbType.[Double], 0, "QueryID"))
            oleDbCommand.Parameters("QueryID").Value = QueryID

            oleDbCommand.ExecuteNonQuery()
            Delete = True
        Catch ex As OleDbException
            Delete = False
            ErrorMessage = ex.Message

        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Returns the current highest QueryID, not the next free one. On an empty table, MaxID is
    ''' DBNull and Convert.ToInt32 throws. Every exception is swallowed, so the result is then the
    ''' default 0.
    ''' </summary>
    Private Function GetNewId() As Long

        Try
            OpenConnection()

            Dim objQueryDv As DataView
            Dim dstQueryDataSet As DataSet
            Dim dapQueryDataAdapter As OleDbDataAdapter
            Dim sqlTempQueryCommand As New OleDbCommand

            sqlTempQueryCommand.Connection = SqlConnection
            sqlTempQueryCommand.CommandType = CommandType.Text
            Dim sSql As String

            sSql = "Select Max(QueryID) as MaxID From Query"

            sqlTempQueryCommand = New OleDbCommand(sSql, SqlConnection)
            dapQueryDataAdapter = New OleDbDataAdapter(sqlTempQueryCommand)

            dstQueryDataSet = New DataSet()
            dapQueryDataAdapter.Fill(dstQueryDataSet)
            If dstQueryDataSet.Tables.Count > 0 Then
                objQueryDv = dstQueryDataSet.Tables(0).DefaultView
                If objQueryDv.Count = 1 Then
                    GetNewId = Convert.ToInt32(objQueryDv(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
        Closeconnection()
    End Function

    Function FetchFirst() As Boolean
        ' Uses the cached list, which may be stale or filtered. On an empty list it inserts a row
        ' from the current property values, because GetDefaulValues sets nothing.
        If DvwQuery.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' Loads the first row of the cached view. CInt narrows the Long key, and Fetch widens
            ' it back.
            FetchFirst = Fetch(CInt(DvwQuery(0)("QueryID")))
        End If

    End Function

    Sub GetDefaulValues()

    End Sub

    ''' <summary>
    ''' Resets the record to an unsaved state (QueryID 0, empty strings) before running the
    ''' default-value hook.
    ''' </summary>
    Sub Clear()
        QueryID = 0
        QueryName = ""
        RelatedScreen = ""
        GetDefaulValues()
    End Sub

    Sub SaveAll()

    End Sub

    ''' <summary>
    ''' Re-queries with no criteria, which replaces any filtered view left in the cache.
    ''' </summary>
    Sub ResetList()
        GlDataView = GetListQuery()

    End Sub

    ''' <summary>
    ''' Reads the table only on first access or after the cache is emptied, and otherwise returns
    ''' the cached view.
    ''' </summary>
    Public Property DvwQuery() As DataView  'DataView Status_READ ONLY
        Get
            'If the list has already been read, then no need to read it again
            If GlDataView Is Nothing Then
                GlDataView = GetListQuery()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            ' The setter never stores the value, so assigning the property has no effect on the
            ' list.
            MsgBox("Unexpected")
        End Set
    End Property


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
