' Reads and writes rows of the GroupToSearchRobots table through OLE DB, one row at a time, with
' each row's three Guid columns held in instance fields. Fetch loads a row by SearchRobotToGroupID
' into those fields; AddNew, Update and Delete send the current field values back;
' GetListGroupToSearchRobots and the cached DvwGroupToSearchRobots view return many rows. Each
' data method calls OpenConnection first and Closeconnection last, and both share the
' SqlConnection field and the _forcenew flag. SQL text uses named @ markers when IsSqlServer() is
' False and positional ? markers otherwise, and parameters are always added in the same order as
' the markers appear.
Option Explicit On 
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Crm.BasicSiteAdmin.clsGlobal

Public Class ClsGroupToSearchRobots
    Public XmlFileName As String
    'local variable to hold value of recordsouce to dataview
    Private GlDataView As DataView
    Private _SearchRobotToGroupID As Guid
    Private _UserGroupID As Guid
    Private _SearchRobotsID As Guid
    ''' <summary>
    ''' Replaced by OpenConnection on each call, so any connection assigned here from outside is
    ''' overwritten before use.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Set to the OleDbException message by Update, AddNew, Fetch, Delete and DeleteAll when they
    ''' fail; it is never cleared on success, so read it only after a False result.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    Private _ConnectionStringDatabase As String = ""

    ''' <summary>
    ''' When True, this instance opens and closes its own connection. OpenConnection also sets it
    ''' for any "Server=tcp" connection string, and nothing sets it back to False.
    ''' </summary>
    Private _forcenew As Boolean
    Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
        End Set
    End Property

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
    ''' Returns True only if the table has at least one row. Any exception, including a failed open,
    ''' is swallowed and reported as False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim SqlCommand As New OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            'get records to be updated
            SqlCommand = New OleDbCommand( _
                "Select Top 1 SearchRobotToGroupID from GroupToSearchRobots", SqlConnection)
            Dim GlDataAdapter As New OleDbDataAdapter(SqlCommand)
            Dim GlDataSet As New DataSet()
            GlDataAdapter.Fill(GlDataSet)
            If GlDataSet.Tables.Count > 0 Then
                Dim dvw As DataView = GlDataSet.Tables(0).DefaultView
                If dvw.Count > 0 Then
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
    'default SqlSpecial instance property
    Private _SqlSpecial As String = ""
    Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property
    ''' <summary>
    ''' Builds the query from SqlSpecial, or from a select of every column when SqlSpecial is empty,
    ''' then appends Criteria after " Where " as raw SQL text. Criteria must therefore be a complete
    ''' condition such as "UserGroupID = '...'", with no leading Where.
    ''' </summary>
    Public Function GetListGroupToSearchRobots(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim SqlCommand As New OleDbCommand
        Dim dvw As DataView = Nothing
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text

        'get records to be updated
        Dim sql As String
        If SqlSpecial = "" Then
            sql = "Select  GroupToSearchRobots.* "
            sql = sql & "From GroupToSearchRobots "
        Else
            sql = SqlSpecial
        End If
        If Not Criteria = "" Then
            sql = sql & " Where " & Criteria
        End If
        ' The text goes to AdaptSql unless this instance's connection string is exactly the one
        ' ConnectionDatabase() returns.
        If ConnectionStringDatabase = ConnectionDatabase() Then
            SqlCommand.CommandText = sql
        Else
            SqlCommand.CommandText = AdaptSql(sql)
        End If
        Dim GlDataAdapter As New OleDbDataAdapter(SqlCommand)
        Dim GlDataSet As New DataSet()
        ' A failed Fill closes the connection and rethrows, so callers see the original exception
        ' instead of a Nothing view.
        Try
            GlDataAdapter.Fill(GlDataSet)
        Catch
            Closeconnection()
            Throw
        End Try
        If GlDataSet.Tables.Count > 0 Then
            dvw = GlDataSet.Tables(0).DefaultView
        End If
        ' Every list call also replaces the cached view that DvwGroupToSearchRobots and FetchFirst
        ' read.
        GlDataView = dvw
        GetListGroupToSearchRobots = dvw
        Closeconnection()
    End Function
    ''' <summary>
    ''' Closes only in forcenew mode. A connection obtained from GetConnection is left open on
    ''' purpose.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then

                SqlConnection.Close()
            End If
        End If
    End Function
    ''' <summary>
    ''' Picks the connection string from ConnectionStringDatabase, falling back to
    ''' GetConnectionString() when it is empty.
    ''' </summary>
    Private Sub OpenConnection()
        Dim ConnectString As String
        If ConnectionStringDatabase = "" Then
            ConnectString = GetConnectionString()
        Else
            ConnectString = ConnectionStringDatabase
        End If
        ' The check ignores case. For example "SERVER=TCP:db1" uppercases to contain "SERVER=TCP",
        ' so the instance switches to forcenew mode.
        If InStr(1, ConnectString.ToUpper, ("Server=tcp").ToUpper) Then
            _forcenew = True
        End If
        If _forcenew Then
            ' An already open connection is reused. Otherwise a new one is built, and an empty
            ' ConnectionStringDatabase is filled in permanently from GetConnectionString().
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection()
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = GetConnectionString()
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            If Not ConnectionStringDatabase = "" Then
                SqlConnection = GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = GetConnection()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes UserGroupID and SearchRobotsID to the row whose key equals SearchRobotToGroupID. Only
    ''' an OleDbException is caught and turned into False.
    ''' </summary>
    Public Function Update() As Boolean
        If CheckData() = False Then
            Update = False
            Exit Function
        End If
        Call DefaultRestore()
        Try
            Dim crcCrypto As New CommonLib.cryptocore
            OpenConnection()
            Dim sql As String
            sql = "Update GroupToSearchRobots Set"
            If IsSqlServer() = False Then
                sql = sql & "[UserGroupID] = @UserGroupID,"
                sql = sql & "[SearchRobotsID] = @SearchRobotsID"
            Else
                sql = sql & "[UserGroupID] = ?,"
                sql = sql & "[SearchRobotsID] = ?"
            End If
            If IsSqlServer() = False Then
                sql = sql & " Where [SearchRobotToGroupID] = @SearchRobotToGroupID"
            Else
                sql = sql & " Where [SearchRobotToGroupID] = ?"
            End If
            ' OLE DB binds parameters by position, so the order of the Add calls below must match
            ' the markers: the two Set values first, then the Where key.
            Dim SqlComm As New OleDbCommand(sql, SqlConnection)
            SqlComm.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
            SqlComm.Parameters("UserGroupID").Value = UserGroupID
            SqlComm.Parameters.Add(New OleDbParameter("SearchRobotsID", OleDbType.Guid, 8, "SearchRobotsID"))
            SqlComm.Parameters("SearchRobotsID").Value = SearchRobotsID
            SqlComm.Parameters.Add(New OleDbParameter("SearchRobotToGroupID", OleDbType.Guid, 8, "SearchRobotToGroupID"))
            SqlComm.Parameters("SearchRobotToGroupID").Value = SearchRobotToGroupID
            SqlComm.ExecuteNonQuery()
            Update = True
        Catch ex As OleDbException
            Update = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts the current field values as a new row. The connection is opened outside the Try, so
    ''' an exception from opening it reaches the caller.
    ''' </summary>
    Public Function AddNew() As Boolean
        If CheckData() = False Then
            AddNew = False
            Exit Function
        End If
        Call DefaultRestore()

        Dim crcCrypto As New CommonLib.cryptocore
        OpenConnection()

        Dim sql As String
        sql = "Insert Into GroupToSearchRobots ( "
        sql = sql & " [SearchRobotToGroupID], "
        sql = sql & " [UserGroupID], "
        sql = sql & " [SearchRobotsID])"
        If IsSqlServer() = False Then
            sql = sql & "Values ( @SearchRobotToGroupID , " & _
            " @UserGroupID , " & _
            " @SearchRobotsID " & _
            ")"
        Else
            sql = sql & "Values ( ?, " & _
            " ?, " & _
            " ?" & _
            ")"
        End If
        Dim SqlComm As New OleDbCommand(sql, SqlConnection)
        SqlComm.Parameters.Add(New OleDbParameter("SearchRobotToGroupID", OleDbType.Guid, 8, "SearchRobotToGroupID"))
        ' With NoNewGuid set, the caller's SearchRobotToGroupID is used as the key. Otherwise a
        ' fresh Guid is generated and written back to the property, so the caller can read the new
        ' key after the insert.
        If NoNewGuid Then
            SqlComm.Parameters("SearchRobotToGroupID").Value = Me.SearchRobotToGroupID
        Else
            Dim TmpGuid As System.Guid = System.Guid.NewGuid()
            SqlComm.Parameters("SearchRobotToGroupID").Value = TmpGuid
            SearchRobotToGroupID = TmpGuid
        End If
        SqlComm.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
        SqlComm.Parameters("UserGroupID").Value = UserGroupID
        SqlComm.Parameters.Add(New OleDbParameter("SearchRobotsID", OleDbType.Guid, 8, "SearchRobotsID"))
        SqlComm.Parameters("SearchRobotsID").Value = SearchRobotsID

        Try
            SqlComm.ExecuteNonQuery()
            AddNew = True
        Catch ex As OleDbException
            Dim error_Renamed As String = ex.Message()
            AddNew = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Clears all fields, then loads the matching row. It returns True only when exactly one row
    ''' matches; for zero or several rows it returns False.
    ''' </summary>
    Public Function Fetch(ByVal SearchRobotToGroupID As System.Guid) As Boolean
        Try
            Clear()
            OpenConnection()
            Dim SqlCommand As New OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            ' The key is stored before the query runs, so after a miss SearchRobotToGroupID still
            ' holds the requested value while the other two fields stay Guid.Empty.
            _SearchRobotToGroupID = SearchRobotToGroupID

            'get records to be updated
            Dim sql As String

            If IsSqlServer() = False Then
                sql = "Select * From GroupToSearchRobots where " & _
                vbTab & vbTab & "SearchRobotToGroupID = @SearchRobotToGroupID"
            Else
                sql = "Select * From GroupToSearchRobots where " & _
               vbTab & vbTab & "SearchRobotToGroupID = ?"
            End If
            SqlCommand = New OleDbCommand(sql, SqlConnection)
            SqlCommand.Parameters.Add(New OleDbParameter("SearchRobotToGroupID", OleDbType.Guid, 8, "SearchRobotToGroupID"))
            SqlCommand.Parameters("SearchRobotToGroupID").Value = SearchRobotToGroupID

            Dim GlDataAdapter As New OleDbDataAdapter(SqlCommand)
            Dim GlDataSet As New DataSet()
            GlDataAdapter.Fill(GlDataSet)
            If GlDataSet.Tables.Count > 0 Then
                Dim dvw As DataView = GlDataSet.Tables(0).DefaultView
                ' A DBNull column leaves its field at the Guid.Empty value set by Clear.
                If dvw.Count = 1 Then
                    If Not IsDBNull(dvw(0)("SearchRobotToGroupID")) Then
                        Dim th As New System.ComponentModel.GuidConverter()
                        ' The column value is converted to its string form and parsed back into a
                        ' Guid.
                        SearchRobotToGroupID = New System.Guid(th.ConvertToString(dvw(0)("SearchRobotToGroupID")))
                    End If
                    If Not IsDBNull(dvw(0)("UserGroupID")) Then
                        Dim th As New System.ComponentModel.GuidConverter()
                        UserGroupID = New System.Guid(th.ConvertToString(dvw(0)("UserGroupID")))
                    End If
                    If Not IsDBNull(dvw(0)("SearchRobotsID")) Then
                        Dim th As New System.ComponentModel.GuidConverter()
                        SearchRobotsID = New System.Guid(th.ConvertToString(dvw(0)("SearchRobotsID")))
                    End If
                    Dim crcCrypto As New CommonLib.cryptocore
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
    Public Sub DefaultRestore()

    End Sub

    ''' <summary>
    ''' Update and AddNew stop and return False when this returns False. As written it always
    ''' returns True.
    ''' </summary>
    Public Function CheckData() As Boolean
        CheckData = True
    End Function

    Public Property SearchRobotToGroupID() As System.Guid
        Get
            Return _SearchRobotToGroupID
        End Get
        Set(ByVal Value As System.Guid)
            _SearchRobotToGroupID = Value
        End Set
    End Property

    Public Property UserGroupID() As System.Guid
        Get
            Return _UserGroupID
        End Get
        Set(ByVal Value As System.Guid)
            _UserGroupID = Value
        End Set
    End Property

    Public Property SearchRobotsID() As System.Guid
        Get
            Return _SearchRobotsID
        End Get
        Set(ByVal Value As System.Guid)
            _SearchRobotsID = Value
        End Set
    End Property

    Function BeforeUpdate() As Boolean
        BeforeUpdate = True
    End Function

    ''' <summary>
    ''' Removes every row in the table, with no condition.
    ''' </summary>
    Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim sql As String = "Delete From GroupToSearchRobots "
            Dim SqlComm As New OleDbCommand(sql, SqlConnection)
            SqlComm.ExecuteNonQuery()
            DeleteAll = True
        Catch ex As OleDbException
            DeleteAll = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Removes only the row whose key equals the current SearchRobotToGroupID. A key with no
    ''' matching row still returns True, because the affected row count is not checked.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim sql As String = "Delete From GroupToSearchRobots Where "
            If IsSqlServer() = False Then
                sql = sql & " SearchRobotToGroupID = @SearchRobotToGroupID"
            Else
                sql = sql & " SearchRobotToGroupID = ?"
            End If
            Dim SqlComm As New OleDbCommand(sql, SqlConnection)
            SqlComm.Parameters.Add(New OleDbParameter("SearchRobotToGroupID", OleDbType.Guid, 8, "SearchRobotToGroupID"))
            SqlComm.Parameters("SearchRobotToGroupID").Value = SearchRobotToGroupID
            SqlComm.ExecuteNonQuery()
            Delete = True
        Catch ex As OleDbException
            Delete = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Reads the largest SearchRobotToGroupID and casts it to Integer. Any exception is swallowed,
    ''' and the result is then the function's default value, 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim SqlCommand As New OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            'get records to be updated
            Dim sql As String
            sql = "Select Max(SearchRobotToGroupID) as MaxID From GroupToSearchRobots"
            SqlCommand = New OleDbCommand(sql, SqlConnection)
            Dim GlDataAdapter As New OleDbDataAdapter(SqlCommand)
            Dim GlDataSet As New DataSet()
            GlDataAdapter.Fill(GlDataSet)
            If GlDataSet.Tables.Count > 0 Then
                Dim dvw As DataView = GlDataSet.Tables(0).DefaultView
                If dvw.Count = 1 Then
                    GetNewId = CType(dvw(0)("MaxID"), Integer)
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' With an empty cached list, inserts a row built from the default values and returns the
    ''' insert result. Otherwise it loads the first row of the cached view.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwGroupToSearchRobots.Count = 0 Then
            Call GetDefaulValues()
            ' The cached view is not refreshed after this insert. Call ResetList to see the new
            ' row in DvwGroupToSearchRobots.
            FetchFirst = AddNew()
        Else
            FetchFirst = Fetch(New System.Guid(DvwGroupToSearchRobots(0)("SearchRobotToGroupID").ToString))
        End If
    End Function
    Public Sub GetDefaulValues()
    End Sub
    ''' <summary>
    ''' Resets the three key fields to Guid.Empty and then runs the GetDefaulValues hook, which is
    ''' currently empty.
    ''' </summary>
    Public Sub Clear()
        _SearchRobotToGroupID = System.Guid.Empty
        _UserGroupID = System.Guid.Empty
        _SearchRobotsID = System.Guid.Empty
        Call GetDefaulValues()
    End Sub
    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Forces a reload of the cached view with no criteria, using SqlSpecial if it is set.
    ''' </summary>
    Public Sub ResetList()
        Me.GlDataView = Me.GetListGroupToSearchRobots("")
    End Sub
    ''' <summary>
    ''' Loads the unfiltered list lazily on first read. Assigning a value shows a message box and
    ''' keeps the cached view unchanged.
    ''' </summary>
    Public Property DvwGroupToSearchRobots() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListGroupToSearchRobots("")
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property
    Private _noNewguid As Boolean

    ''' <summary>
    ''' Controls whether AddNew keeps the caller's SearchRobotToGroupID (True) or generates a new
    ''' one (False, the default).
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
