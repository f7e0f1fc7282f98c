Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports CommonLib
Imports DataAccess

Public Class ClsGroupToMap
    Public XmlFileName As String
    Private GlDataView As DataView
    Private _MapToGroupID As System.Guid
    Private _UserGroupID As System.Guid
    Private _MapID As System.Guid
    Public SqlConnection As New System.Data.OleDb.OleDbConnection
    Public ErrorMessage As String
    Public TheConnectionString As String
    Private _ConnectionStringDatabase As String = ""
    Private _forcenew As Boolean
    Public Property ConnectionStringDatabase() As String
        Get
            ConnectionStringDatabase = _ConnectionStringDatabase
        End Get
        Set(ByVal value As String)
            _ConnectionStringDatabase = value
        End Set
    End Property
    ''' <summary>
    ''' Passing True for fore makes every operation open its own connection, and Closeconnection
    ''' then closes it. Without it, OpenConnection takes the connection from ClsGlobal.GetConnection
    ''' and Closeconnection leaves it open.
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
    ''' Reports whether GroupToMap holds at least one row by fetching only the first MapToGroupID.
    ''' The local GlDataView hides the field, so the cached list is not touched. Any exception, not
    ''' only an OleDb one, yields False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim SqlCommand As New System.Data.OleDb.OleDbCommand

            Dim TextoSql As String

            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            SqlCommand.CommandText = "Select Top 1 MapToGroupID from GroupToMap"
            Dim oleDA As New OleDbDataAdapter(SqlCommand)

            Dim Ds As New DataSet
            '
            Dim GlDataView As DataView


            oleDA.Fill(Ds)
            ' If the fill returns no table, HasItems is never assigned and so returns its default
            ' of False.
            If Ds.Tables.Count > 0 Then
                GlDataView = Ds.Tables(0).DefaultView


                If GlDataView.Count > 0 Then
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
    '
    Private _SqlSpecial As String = ""
    Public Property SqlSpecial() As String
        Get
            SqlSpecial = _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property
    '
    Public Function GetListGroupToMap(Optional ByVal Criteria As String = "") As DataView
        ' The connection is opened before the Try, so a failure to open propagates to the caller
        ' without reaching Closeconnection.
        OpenConnection()
        Dim SqlCommand As New System.Data.OleDb.OleDbCommand
        GetListGroupToMap = Nothing

        Dim TextoSql As String
        Dim GlDataView As DataView


        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        ' A non-empty SqlSpecial replaces the whole default select, and Criteria is still appended
        ' after it as raw SQL. For example, with SqlSpecial empty and Criteria "MapID = ?", the
        ' text becomes "Select  GroupToMap.* From GroupToMap  Where MapID = ?".
        If SqlSpecial = "" Then
            TextoSql = "Select  GroupToMap.* "
            TextoSql += "From GroupToMap "
        Else
            TextoSql = SqlSpecial
        End If
        If Criteria <> "" Then
            TextoSql += " Where " & Criteria
        End If
        ' The text is only passed through ClsGlobal.AdaptSql when this instance targets a database
        ' other than ClsGlobal.ConnectionDatabase.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            SqlCommand.CommandText = TextoSql
        Else
            SqlCommand.CommandText = ClsGlobal.AdaptSql(TextoSql)
        End If
        Dim oleDA As New OleDbDataAdapter(SqlCommand)

        Dim Ds As New DataSet
        '

        Try
            ' On a fill failure the connection is closed before the exception is rethrown, so
            ' callers see the original error.
            oleDA.Fill(Ds)
        Catch
            Closeconnection()
            Throw
        End Try
        If Ds.Tables.Count > 0 Then
            GlDataView = Ds.Tables(0).DefaultView
            GetListGroupToMap = GlDataView
        End If
        ' Stores the result as the cached list that DvwGroupToMap and FetchFirst read, including
        ' Nothing when no table came back.
        Me.GlDataView = GlDataView
        GetListGroupToMap = GlDataView
        Closeconnection()

    End Function
    ''' <summary>
    ''' Closes only in forced-new mode. In that mode each call opened its own connection, while a
    ''' connection from ClsGlobal.GetConnection is left as it was.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If (SqlConnection.State = ConnectionState.Open) Then
                SqlConnection.Close()
            End If
        End If
    End Function
    Private Sub OpenConnection()

        Dim xStr As String
        If ConnectionStringDatabase = "" Then
            xStr = ClsGlobal.GetConnectionString
        Else
            xStr = ConnectionStringDatabase
        End If

        ' Any connection string containing "Server=tcp", in any case, switches the instance to
        ' forced-new mode for all later calls. The switch is never turned back off.
        If InStr(1, xStr.ToUpper, "Server=tcp".ToUpper) <> 0 Then
            _forcenew = True
        End If
        If _forcenew Then
            ' A new connection is built only when the current one is not open, so an already open
            ' connection is reused. An empty ConnectionStringDatabase is filled in with the global
            ' string here, which also changes what GetListGroupToMap compares against
            ' ClsGlobal.ConnectionDatabase.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString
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

    Public Function Update() As Boolean

        ' CheckData always returns True, so this guard currently never stops the update.
        If CheckData() = False Then
            Return False
        End If

        DefaultRestore()
        Try
            Dim Auxi As String
            Dim Crypto As New CommonLib.CryptoCore
            'Open Connection

            OpenConnection()

            Auxi = "Update GroupToMap Set"
            ' On the branch using ? placeholders, OLE DB binds parameters by position. The
            ' parameters below must therefore be added in the order UserGroupID, MapID,
            ' MapToGroupID to match the placeholders.
            If ClsGlobal.IsSqlServer() = False Then
                Auxi += "[UserGroupID] = @UserGroupID,"
                Auxi += "[MapID] = @MapID"
            Else
                Auxi += "[UserGroupID] = ?,"
                Auxi += "[MapID] = ?"
            End If
            If ClsGlobal.IsSqlServer() = False Then
                Auxi += " Where [MapToGroupID] = @MapToGroupID"
            Else
                Auxi += " Where [MapToGroupID] = ?"
            End If

            Dim MiSqlCommand As New System.Data.OleDb.OleDbCommand(Auxi, SqlConnection)
            'MapToGroupID
            MiSqlCommand.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
            MiSqlCommand.Parameters("UserGroupID").Value = UserGroupID
            MiSqlCommand.Parameters.Add(New OleDbParameter("MapID", OleDbType.Guid, 8, "MapID"))
            MiSqlCommand.Parameters("MapID").Value = MapID
            MiSqlCommand.Parameters.Add(New OleDbParameter("MapToGroupID", OleDbType.Guid, 8, "MapToGroupID"))
            MiSqlCommand.Parameters("MapToGroupID").Value = MapToGroupID

            ' The row is matched on the current MapToGroupID property. When no row matches, the
            ' statement still succeeds and Update returns True.
            MiSqlCommand.ExecuteNonQuery()
            Update = True
        Catch ex As OleDb.OleDbException
            Update = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    Private _noNewguid As Boolean
    '
    Public Function AddNew() As Boolean

        If CheckData() = False Then
            Return False
        End If

        DefaultRestore()
        '
        Dim Crypto As New CommonLib.CryptoCore
        'Open Connection
        OpenConnection()
        Dim TextoSql As String
        Dim MiSqlCommand As System.Data.OleDb.OleDbCommand
        ' The column order MapToGroupID, UserGroupID, MapID is the order in which the parameters
        ' are added below, as the positional ? form requires.
        TextoSql = "Insert Into GroupToMap (  [MapToGroupID],  [UserGroupID],  [MapID])"
        If ClsGlobal.IsSqlServer() = False Then
            TextoSql += "Values ( @MapToGroupID ,  @UserGroupID ,  @MapID )"
        Else
            TextoSql += "Values ( ?,  ?,  ?)"
        End If
        MiSqlCommand = New System.Data.OleDb.OleDbCommand(TextoSql, SqlConnection)
        '
        MiSqlCommand.Parameters.Add(New OleDbParameter("MapToGroupID", OleDbType.Guid, 8, "MapToGroupID"))

        ' When NoNewGuid is False, a fresh key is generated and written back to MapToGroupID. This
        ' lets the caller read the key of the inserted row after AddNew returns True.
        If NoNewGuid = True Then
            MiSqlCommand.Parameters("MapToGroupID").Value = MapToGroupID
        Else
            Dim NewGuid As System.Guid
            NewGuid = System.Guid.NewGuid
            MiSqlCommand.Parameters("MapToGroupID").Value = NewGuid
            MapToGroupID = NewGuid
        End If

        MiSqlCommand.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
        MiSqlCommand.Parameters("UserGroupID").Value = UserGroupID
        MiSqlCommand.Parameters.Add(New OleDbParameter("MapID", OleDbType.Guid, 8, "MapID"))
        MiSqlCommand.Parameters("MapID").Value = MapID
        '
        Try
            MiSqlCommand.ExecuteNonQuery()
            AddNew = True
        Catch ex As OleDb.OleDbException
            Dim Auxi2 As String
            Auxi2 = ex.Message
            AddNew = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    'Fetch
    Public Function Fetch(ByVal MapToGroupID As System.Guid) As Boolean
        Try
            ' Clearing first means fields absent from the fetched row stay Guid.Empty instead of
            ' keeping values from an earlier record.
            Clear()
            'Open connection
            OpenConnection()
            Dim MiSqlCommand As New System.Data.OleDb.OleDbCommand
            Dim SqlSt As String
            MiSqlCommand.Connection = SqlConnection
            MiSqlCommand.CommandType = CommandType.Text
            ' The key is stored before the query runs, so after a failed fetch MapToGroupID still
            ' holds the requested key while the other fields are empty.
            Me.MapToGroupID = MapToGroupID
            If ClsGlobal.IsSqlServer() = False Then
                SqlSt = "Select * From GroupToMap where "
                SqlSt += vbTab & vbTab & "MapToGroupID = @MapToGroupID"
            Else
                SqlSt = "Select * From GroupToMap where "
                SqlSt += vbTab & vbTab & "MapToGroupID = ?"
            End If

            MiSqlCommand = New System.Data.OleDb.OleDbCommand(SqlSt, SqlConnection)
            'MapToGroupID
            MiSqlCommand.Parameters.Add(New OleDbParameter("MapToGroupID", OleDbType.Guid, 8, "MapToGroupID"))
            MiSqlCommand.Parameters("MapToGroupID").Value = MapToGroupID

            Dim oleDA As New OleDbDataAdapter(MiSqlCommand)

            Dim Ds As New DataSet
            '
            Dim GlDataView As DataView


            oleDA.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                GlDataView = Ds.Tables(0).DefaultView


                ' Exactly one matching row is required. Zero rows return False, and if the fill
                ' yields no table, Fetch keeps its default False.
                If GlDataView.Count = 1 Then
                    If Not IsDBNull(GlDataView(0).Item("MapToGroupID")) Then
                        Dim TypeConverter As New System.ComponentModel.GuidConverter
                        ' The GuidConverter turns the column value into its string form, and the
                        ' Guid constructor parses that string back. This works whether the
                        ' provider returns a Guid or text.
                        MapToGroupID = New System.Guid(TypeConverter.ConvertToString(GlDataView(0).Item("MapToGroupID")))
                    End If
                    If Not IsDBNull(GlDataView(0).Item("UserGroupID")) Then
                        Dim TypeConverter As New System.ComponentModel.GuidConverter
                        UserGroupID = New System.Guid(TypeConverter.ConvertToString(GlDataView(0).Item("UserGroupID")))
                    End If
                    If Not IsDBNull(GlDataView(0).Item("MapID")) Then
                        Dim TypeConverter As New System.ComponentModel.GuidConverter
                        MapID = New System.Guid(TypeConverter.ConvertToString(GlDataView(0).Item("MapID")))
                    End If
                    'End of Get
                    Dim Crypto As New CommonLib.CryptoCore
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
    ''' DefaultRestore, CheckData, BeforeUpdate, GetDefaulValues and SaveAll are hooks with no
    ''' behaviour. Update and AddNew call DefaultRestore and CheckData before writing, and Clear
    ''' calls GetDefaulValues.
    ''' </summary>
    Public Sub DefaultRestore()
    End Sub
    '
    Function CheckData() As Boolean
        CheckData = True
    End Function
    '
    Public Property MapToGroupID() As Guid
        Get
            MapToGroupID = _MapToGroupID
        End Get
        Set(ByVal Value As Guid)
            _MapToGroupID = Value
        End Set
    End Property
    '
    Public Property UserGroupID() As Guid
        Get
            UserGroupID = _UserGroupID
        End Get
        Set(ByVal Value As Guid)
            _UserGroupID = Value
        End Set
    End Property
    '
    Public Property MapID() As Guid
        Get
            MapID = _MapID
        End Get
        Set(ByVal Value As Guid)
            _MapID = Value
        End Set
    End Property
    '
    Public Function BeforeUpdate() As Boolean
        BeforeUpdate = True
    End Function
    ''' <summary>
    ''' The delete has no Where clause and removes every row of GroupToMap.
    ''' </summary>
    Public Function DeleteAll() As Boolean

        Dim TextoSql As String
        Try
            'Open Connection
            OpenConnection()
            '

            TextoSql = "Delete From GroupToMap "

            Dim MiSqlCommand As New System.Data.OleDb.OleDbCommand(TextoSql, SqlConnection)
            MiSqlCommand.ExecuteNonQuery()

            DeleteAll = True
        Catch ex As OleDb.OleDbException
            DeleteAll = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    Public Function Delete() As Boolean
        'MapToGroupID

        Dim TextoSql As String
        Try
            'Open Connection
            OpenConnection()
            '

            TextoSql = "Delete From GroupToMap Where "
            If ClsGlobal.IsSqlServer() = False Then
                TextoSql += " MapToGroupID = @MapToGroupID"
            Else
                TextoSql += " MapToGroupID = ?"
            End If
            Dim MiSqlCommand As New System.Data.OleDb.OleDbCommand(TextoSql, SqlConnection)
            'MapToGroupID
            MiSqlCommand.Parameters.Add(New OleDbParameter("MapToGroupID", OleDbType.Guid, 8, "MapToGroupID"))
            ' Deletes the row whose key is the current MapToGroupID property, so a prior Fetch or
            ' assignment decides the target. A missing row still returns True.
            MiSqlCommand.Parameters("MapToGroupID").Value = MapToGroupID
            MiSqlCommand.ExecuteNonQuery()

            Delete = True
        Catch ex As OleDb.OleDbException
            Delete = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    '
    Private Function GetNewId() As Long
        ' Every exception is swallowed, and the connection is still closed afterwards.
        Try
            'Open Connection
            OpenConnection()
            Dim GlDataView As DataView
            Dim SqlCommand As New System.Data.OleDb.OleDbCommand

            Dim TextoSql As String

            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            TextoSql = "Select Max(MapToGroupID) as MaxID From GroupToMap"
            SqlCommand = New System.Data.OleDb.OleDbCommand(TextoSql, SqlConnection)
            Dim oleDA As New OleDbDataAdapter(SqlCommand)

            Dim Ds As New DataSet
            '

            oleDA.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                GlDataView = Ds.Tables(0).DefaultView


                ' When the query does not return exactly one row, GetNewId returns 0.
                If GlDataView.Count = 1 Then
                    GetNewId = Convert.ToInt32(GlDataView(0).Item("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch

        End Try
        Closeconnection()
    End Function
    '
    Public Function FetchFirst() As Boolean
        ' Reads the cached list, loading it on first use. If the table is empty, a row is inserted
        ' from the current property values; otherwise the first listed row is loaded by its key.
        ' Call ResetList first when the cache may be stale.
        If DvwGroupToMap.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            FetchFirst = Fetch(New Guid(DvwGroupToMap(0).Item("MapToGroupID").ToString))
        End If
    End Function
    '
    Public Sub GetDefaulValues()

    End Sub
    ''' <summary>
    ''' Resets all three keys to Guid.Empty, then lets GetDefaulValues apply any defaults.
    ''' </summary>
    Public Sub Clear()
        MapToGroupID = System.Guid.Empty
        UserGroupID = System.Guid.Empty
        MapID = System.Guid.Empty

        GetDefaulValues()
    End Sub
    '
    Public Sub SaveAll()

    End Sub
    '
    Public Sub ResetList()
        ' Forces a reload of the cached list, which otherwise persists for the life of the
        ' instance.
        GlDataView = GetListGroupToMap()
    End Sub
    '
    Public Property DvwGroupToMap() As DataView
        Get
            ' The list is loaded lazily on first read. If GetListGroupToMap returned Nothing, the
            ' next read tries to load it again.
            If GlDataView Is Nothing Then
                GlDataView = GetListGroupToMap()
            End If
            DvwGroupToMap = GlDataView
        End Get
        Set(ByVal Value As DataView)
            ' Assigning the list only shows a message box; the value is ignored and the cache is
            ' unchanged.
            MsgBox("Unexpected")

        End Set
    End Property
    '
    Public Property NoNewGuid() As Boolean
        Get
            NoNewGuid = _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            ' Set this to True before AddNew to insert with a caller-chosen MapToGroupID instead
            ' of a generated one.
            _noNewguid = Value
        End Set
    End Property

End Class
