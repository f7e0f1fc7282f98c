' Maps the GroupToClouds table, whose rows link a user group GUID to a cloud GUID, onto one
' in-memory record with list, fetch, insert, update and delete operations over OleDb. Each
' operation opens a connection through OpenConnection, builds its SQL and then calls
' Closeconnection. Closeconnection only closes the connection when the instance owns a private
' one; otherwise the connection handed out by ClsGlobal is reused. Fetch fills the three GUID
' properties from one row, while Update and Delete act on whatever CloudToGroupID currently holds,
' so a record is normally fetched or added before it is changed. List results are cached in
' GlDataView until ResetList reloads them.
Imports System.Data.OleDb
Imports System.String
Imports System.Data
Imports System.ComponentModel
Imports System.Guid
Imports Microsoft.VisualBasic
Imports CommonLib

Public Class ClsGroupToClouds
    
    
    Public XmlFileName As String 
    ''' <summary>
    ''' Cached result of the last GetListGroupToClouds call; DvwGroupToClouds loads it on first read
    ''' and ResetList replaces it.
    ''' </summary>
    Private GlDataView As DataView 
     
    Private _CloudToGroupID As System.Guid
     
    Private _UserGroupID As System.Guid
     
    Private _CloudID As System.Guid
    ''' <summary>
    ''' Replaced by OpenConnection on each call, either with a fresh connection owned by this
    ''' instance or with one handed out by ClsGlobal.
    ''' </summary>
    Public SqlConnection As OleDbConnection = New OleDbConnection
    ''' <summary>
    ''' Holds the OleDb message from the last failed Update, AddNew, Fetch, Delete or DeleteAll; it
    ''' is not cleared when a later call succeeds.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    
     
    ''' <summary>
    ''' Empty means OpenConnection falls back to ClsGlobal.GetConnectionString();
    ''' GetListGroupToClouds also compares it with ClsGlobal.ConnectionDatabase to decide whether
    ''' the SQL goes through ClsGlobal.AdaptSql.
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
    ''' When True this instance opens and closes its own connection; OpenConnection also turns it on
    ''' for any connection string containing "Server=tcp", and nothing here switches it back off.
    ''' </summary>
    Private _forcenew As Boolean
    ''' <summary>
    ''' Passing True for fore makes every operation use, and then close, a private connection
    ''' instead of the shared one from ClsGlobal.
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
    ''' Reads at most one key to test whether any row exists; a missing result table leaves the
    ''' default False, and any exception is caught and reported as False rather than thrown.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim adapter As OleDbDataAdapter
            Dim command As OleDbCommand = New OleDbCommand
            command.Connection = SqlConnection
            command.CommandType = CommandType.Text
            command.CommandText = "Select Top 1 CloudToGroupID from GroupToClouds" 
            adapter = New OleDbDataAdapter(command)
            Dim ds As DataSet = New DataSet
            adapter.Fill(ds)
            If ds.Tables.Count > 0 Then
                Dim dv As DataView
                dv = ds.Tables(0).DefaultView
                If dv.Count > 0 Then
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
    ''' When set, replaces the default select in GetListGroupToClouds; any Criteria is still
    ''' appended after it with " Where ".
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
    ''' Builds either the default select or SqlSpecial, appends Criteria verbatim, and fills a
    ''' DataSet; Criteria "CloudID = x" yields "Select  GroupToClouds.* From GroupToClouds  Where
    ''' CloudID = x". Returns Nothing when no table comes back, and also stores the view in
    ''' GlDataView.
    ''' </summary>
    Public Function GetListGroupToClouds(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim dv As DataView = Nothing
        Dim adapter As OleDbDataAdapter
        Dim command As OleDbCommand = New OleDbCommand
        command.Connection = SqlConnection
        command.CommandType = CommandType.Text
        Dim sql As String
        If SqlSpecial = "" Then
            sql = "Select  GroupToClouds.* "
            sql &= "From GroupToClouds "
        Else
            sql = SqlSpecial
        End If
        If Criteria <> "" Then
            sql &= " Where " & Criteria
        End If
        ' SQL passes through unchanged only for the database named by
        ' ClsGlobal.ConnectionDatabase; any other connection string gets it rewritten by
        ' ClsGlobal.AdaptSql.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            command.CommandText = sql
        Else
            command.CommandText = ClsGlobal.AdaptSql(sql)
        End If
        adapter = New OleDbDataAdapter(command)
        Dim ds As DataSet = New DataSet
        ' A failed fill closes the connection first and then rethrows, so this method reports
        ' errors by exception rather than through ErrorMessage.
        Try
            adapter.Fill(ds)
        Catch
            Closeconnection()
            Throw
        End Try
        If ds.Tables.Count > 0 Then
            dv = ds.Tables(0).DefaultView
        End If
        GlDataView = dv
        GetListGroupToClouds = dv
        Closeconnection()
    End Function
    ''' <summary>
    ''' Only closes when _forcenew is set, leaving a connection obtained from ClsGlobal open for
    ''' later callers; declared without a return type, so it returns Nothing.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function
    
    ''' <summary>
    ''' Chooses the connection string from ConnectionStringDatabase or
    ''' ClsGlobal.GetConnectionString(), then either opens a private OleDbConnection or takes one
    ''' from ClsGlobal.GetConnection; the local TheConnectionString shadows the public field of the
    ''' same name, which stays untouched.
    ''' </summary>
    Private Sub OpenConnection()
        Dim TheConnectionString As String
        If ConnectionStringDatabase = "" Then
            TheConnectionString = ClsGlobal.GetConnectionString()
        Else
            TheConnectionString = ConnectionStringDatabase
        End If
        ' InStr returns a 1-based position or 0, and both sides are upper-cased, so
        ' "Provider=x;server=TCP:host" gives a nonzero position and forces a private connection.
        If InStr(1, TheConnectionString.ToUpper(), "Server=tcp".ToUpper) Then
            _forcenew = True
        End If
        If _forcenew Then
            ' An already open private connection is kept, so consecutive calls with _forcenew set
            ' reuse it until Closeconnection runs.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                ' Writing the fallback into ConnectionStringDatabase makes it non-empty from then
                ' on, which also affects the comparison with ClsGlobal.ConnectionDatabase in later
                ' list queries.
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
    ''' Writes UserGroupID and CloudID to the row whose key equals the current CloudToGroupID;
    ''' CheckData returns True as written, so only an OleDbException yields False, with its text in
    ''' ErrorMessage.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then
            Return False
        End If
        DefaultRestore()
        Try
            Dim crypto As CryptoCore = New CryptoCore
            OpenConnection()
            Dim sql As String
            sql = "Update GroupToClouds Set"
            ' One branch uses named @ markers and the other uses ?, but OleDb binds parameters by
            ' position, so the Parameters.Add order below must stay UserGroupID, CloudID,
            ' CloudToGroupID to match the SQL.
            If ClsGlobal.IsSqlServer = False Then
                sql &= "[UserGroupID] = @UserGroupID,"
                sql &= "[CloudID] = @CloudID"
            Else
                sql &= "[UserGroupID] = ?,"
                sql &= "[CloudID] = ?"
            End If
            If ClsGlobal.IsSqlServer = False Then
                sql &= " Where [CloudToGroupID] = @CloudToGroupID"
            Else
                sql &= " Where [CloudToGroupID] = ?"
            End If
            Dim command As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, SqlConnection)
            command.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
             
            command.Parameters("UserGroupID").Value = UserGroupID 
            command.Parameters.Add(New OleDbParameter("CloudID", OleDbType.Guid, 8, "CloudID"))
             
            command.Parameters("CloudID").Value = CloudID 
            command.Parameters.Add(New OleDbParameter("CloudToGroupID", OleDbType.Guid, 8, "CloudToGroupID"))
            command.Parameters("CloudToGroupID").Value = CloudToGroupID
            command.ExecuteNonQuery()
            Update = True
        Catch e As OleDbException
            Update = False
            ErrorMessage = e.Message
        End Try
        Closeconnection()
    End Function
    
    ''' <summary>
    ''' Inserts the current UserGroupID and CloudID under a key that is either the preset
    ''' CloudToGroupID when NoNewGuid is True or a fresh GUID; the fresh GUID is written back to
    ''' CloudToGroupID so a following Update or Delete hits the new row.
    ''' </summary>
    Public Function AddNew() As Boolean
        Dim sql As String
        If Not CheckData() Then
            Return False
        End If
        DefaultRestore()
        Dim crypto As CryptoCore = New CryptoCore
        ' OpenConnection sits outside the Try, so a connection failure propagates as an exception
        ' instead of returning False.
        OpenConnection()
        sql = "Insert Into GroupToClouds (  [CloudToGroupID],  [UserGroupID],  [CloudID])"
        If ClsGlobal.IsSqlServer = False Then
            sql &= "Values ( @CloudToGroupID ,  @UserGroupID ,  @CloudID )"
        Else
            sql &= "Values ( ?,  ?,  ?)"
        End If
        Dim command As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, SqlConnection)
        ' Parameters are added in the same order as the three columns in the Insert list, which
        ' positional binding depends on.
        command.Parameters.Add(New OleDbParameter("CloudToGroupID", OleDbType.Guid, 8, "CloudToGroupID"))
        If NoNewGuid Then
            command.Parameters("CloudToGroupID").Value = CloudToGroupID
        Else
            Dim newguid As System.Guid = System.Guid.NewGuid
            command.Parameters("CloudToGroupID").Value = newguid
            CloudToGroupID = newguid
        End If
        command.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
             
        command.Parameters("UserGroupID").Value = UserGroupID 
        command.Parameters.Add(New OleDbParameter("CloudID", OleDbType.Guid, 8, "CloudID"))
             
        command.Parameters("CloudID").Value = CloudID 
        Try
            command.ExecuteNonQuery()
            AddNew = True
        Catch e As OleDbException
            Dim d As String
            d = e.Message
            AddNew = False
            ErrorMessage = e.Message
        End Try
        Closeconnection()
    End Function
    
    ''' <summary>
    ''' Clears the record, then loads it only when exactly one row matches; zero rows, or no result
    ''' table, return False with the properties left as Clear set them, except CloudToGroupID, which
    ''' keeps the requested key. Only OleDbException is caught, so other exceptions escape before
    ''' Closeconnection runs.
    ''' </summary>
    Public Function Fetch(ByVal CloudToGroupID As System.Guid) As Boolean
        Try
            Clear()
            OpenConnection()
            Dim command As OleDbCommand = New OleDbCommand
            command.Connection = SqlConnection
            command.CommandType = CommandType.Text
            ' Setting the key before the query means a later Update or Delete targets the
            ' requested key even when no row was found.
            _CloudToGroupID = CloudToGroupID
            Dim sql As String
            If ClsGlobal.IsSqlServer = False Then
                sql = "Select * From GroupToClouds where 		CloudToGroupID = @CloudToGroupID"
            Else
                sql = "Select * From GroupToClouds where 		CloudToGroupID = ?"
            End If
            command = New OleDb.OleDbCommand(sql, SqlConnection)
            command.Parameters.Add(New OleDbParameter("CloudToGroupID", OleDbType.Guid, 8, "CloudToGroupID"))
            command.Parameters("CloudToGroupID").Value = CloudToGroupID
            Dim adapter As OleDbDataAdapter = New OleDbDataAdapter(command)
            Dim ds As DataSet = New DataSet
            adapter.Fill(ds)
            If ds.Tables.Count > 0 Then
                Dim dv As DataView
                dv = ds.Tables(0).DefaultView
                If dv.Count = 1 Then
                    ' Each column is turned into text by GuidConverter and parsed back into a
                    ' Guid; a DBNull column is skipped, leaving the value set by Clear.
                    If Not IsDBNull(dv(0)("CloudToGroupID")) Then
                        Dim gid As GuidConverter = New GuidConverter
                        CloudToGroupID = New System.Guid(gid.ConvertToString(dv(0)("CloudToGroupID")))
                    End If
                    If Not IsDBNull(dv(0)("UserGroupID")) Then
                        Dim gid As GuidConverter = New GuidConverter
                        UserGroupID = New System.Guid(gid.ConvertToString(dv(0)("UserGroupID")))
                    End If
                    If Not IsDBNull(dv(0)("CloudID")) Then
                        Dim gid As GuidConverter = New GuidConverter
                        CloudID = New System.Guid(gid.ConvertToString(dv(0)("CloudID")))
                    End If
                    Dim decrypt As New CommonLib.CryptoCore
                    Fetch = True
                Else
                    Fetch = False
                End If
            End If
        Catch e As OleDbException
            ErrorMessage = e.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function
    
    ''' <summary>
    ''' Hook called before every Update and AddNew; it does nothing as written.
    ''' </summary>
    Public Sub DefaultRestore()
    End Sub
    
    ''' <summary>
    ''' Validation hook for Update and AddNew; it returns True in every case as written, so neither
    ''' method is blocked by it.
    ''' </summary>
    Public Function CheckData() As Boolean
        Dim Go As Boolean = True
        Return Go
    End Function
    Public Property CloudToGroupID() As System.Guid
        Get
            Return _CloudToGroupID
        End Get
        Set(ByVal Value As System.Guid)
            _CloudToGroupID = Value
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
    Public Property CloudID() As System.Guid
        Get
            Return _CloudID
        End Get
        Set(ByVal Value As System.Guid)
            _CloudID = Value
        End Set
    End Property
    Public Function BeforeUpdate() As Boolean
        Dim Go As Boolean = True
        Return go
    End Function
    
    ''' <summary>
    ''' Removes every row of GroupToClouds with no condition; returns False and sets ErrorMessage
    ''' only on an OleDbException.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim command As OleDbCommand
            Dim sql As String
            sql = "Delete From GroupToClouds "
            command = New OleDbCommand(sql, SqlConnection)
            command.ExecuteNonQuery()
            DeleteAll = True
        Catch e As OleDbException
            DeleteAll = False
            ErrorMessage = e.Message
        End Try
        Closeconnection()
    End Function
    
    ''' <summary>
    ''' Deletes the row whose key equals the current CloudToGroupID, so the record is expected to be
    ''' fetched or added first.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim sql As String
            sql = "Delete From GroupToClouds Where "
            If ClsGlobal.IsSqlServer = False Then
                sql &= " CloudToGroupID = @CloudToGroupID"
            Else
                sql &= " CloudToGroupID = ?"
            End If
            Dim command As OleDbCommand
            command = New OleDbCommand(sql, SqlConnection)
            command.Parameters.Add(New OleDbParameter("CloudToGroupID", OleDbType.Guid, 8, "CloudToGroupID"))
            command.Parameters("CloudToGroupID").Value = CloudToGroupID
            command.ExecuteNonQuery()
            Delete = True
        Catch e As OleDbException
            Delete = False
            ErrorMessage = e.Message
        End Try
        Closeconnection()
    End Function
     
    ''' <summary>
    ''' Reads the largest key and converts it with Convert.ToInt32; the empty Catch swallows every
    ''' exception, and a missing table also leaves the Long default of 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim dv As DataView
            Dim command As OleDbCommand = New OleDbCommand
            command.Connection = SqlConnection
            command.CommandType = CommandType.Text
            Dim sql As String
            sql = "Select Max(CloudToGroupID) as MaxID From GroupToClouds" 
            command = New OleDb.OleDbCommand(sql, SqlConnection)
            Dim adapter As OleDbDataAdapter = New OleDbDataAdapter(command)
            Dim ds As DataSet = New DataSet
            adapter.Fill(ds)
            If ds.Tables.Count > 0 Then
                dv = ds.Tables(0).DefaultView
                If dv.Count = 1 Then
                    GetNewId = Convert.ToInt32(dv(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
        Closeconnection()
    End Function
    
    ''' <summary>
    ''' An empty cached list triggers GetDefaulValues and an insert of the current property values,
    ''' returning AddNew's result; otherwise the first row of the cached view is loaded through
    ''' Fetch by its key.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        ' The view is the cached one, so rows added since the last ResetList are not seen here.
        If DvwGroupToClouds.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            FetchFirst = Fetch(New System.Guid(DvwGroupToClouds(0)("CloudToGroupID").ToString))
        End If
    End Function
    
    Public Sub GetDefaulValues()
    End Sub
    
    ''' <summary>
    ''' Resets all three GUIDs and then runs GetDefaulValues, so any defaults set there take effect
    ''' after the reset.
    ''' </summary>
    Public Sub Clear()
		CloudToGroupID = System.Guid.Empty
		UserGroupID = System.Guid.Empty
		CloudID = System.Guid.Empty
        GetDefaulValues()
    End Sub
    
    Public Sub SaveAll()
    End Sub
    
    ''' <summary>
    ''' Forces a fresh query with no criteria, replacing the cached view that DvwGroupToClouds
    ''' returns.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListGroupToClouds("")
    End Sub
    
    ''' <summary>
    ''' Lazily loads the full list on first read; the setter ignores its value and only shows a
    ''' message box.
    ''' </summary>
    Public Property DvwGroupToClouds() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListGroupToClouds("")
            End If
            DvwGroupToClouds = GlDataView
        End Get
        Set(ByVal dv As DataView)
            MsgBox("Unexpected")
        End Set
    End Property
     
    ''' <summary>
    ''' Read by AddNew: True keeps the caller's CloudToGroupID as the new row's key instead of
    ''' generating one.
    ''' </summary>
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
