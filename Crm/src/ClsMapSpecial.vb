' Reads and writes rows of the MapSpecial table through OleDb, keeping one row's ID, name, folder
' and sequence in fields that Fetch fills and that AddNew, Update and Delete write back. Every
' data method calls OpenConnection first and Closeconnection last. The connection is either a
' fresh one owned by this object, when _forcenew is set by the constructor or by a "Server=tcp"
' connection string, or one handed out by ClsGlobal, which Closeconnection leaves open. Commands
' use named @ parameters unless ClsGlobal.IsSqlServer() is true, in which case they use ?
' placeholders, so parameters are always added in placeholder order. GetListMapSpecial caches its
' result in GlDataView, which the DvwMapSpecial property and FetchFirst read.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data.OleDb

Public Class ClsMapSpecial

    'local variable(s) to hold property value(s)

    Private _MapSpecialID As Long 'local copy
    ''' <summary>
    ''' CheckData rejects more than 50 characters, matching the parameter size used in Update and
    ''' AddNew.
    ''' </summary>
    Private _NameSpecialMap As String = "" 'local copy
    ''' <summary>
    ''' CheckData rejects more than 250 characters, matching the Folder parameter size.
    ''' </summary>
    Private _Folder As String = "" 'local copy
    Private _Sequence As Long 'local copy

    'property to hold sql string
    Private _SqlSpecial As String = "" 'local copy

    Private _ConnectionStringDatabase As String = "" 'local copy
    ''' <summary>
    ''' When true, OpenConnection builds and opens a private connection and Closeconnection closes
    ''' it. OpenConnection can set this flag but nothing in this class clears it.
    ''' </summary>
    Private _forcenew As Boolean 'local copy
    Private _noNewguid As Boolean 'local copy


    ''' <summary>
    ''' OpenConnection replaces this on every call, either with a new connection or with the one
    ''' ClsGlobal returns.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Set by CheckData and by the OleDbException handlers. It is never cleared on success, so it
    ''' can still hold the message from an earlier failure.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    ''' <summary>
    ''' Cache of the last list loaded by GetListMapSpecial, which the DvwMapSpecial property and
    ''' ResetList read.
    ''' </summary>
    Private GlDataView As DataView
    Public XmlFileName As String

    Public Property ConnectionStringDatabase() As String
        Get
            ConnectionStringDatabase = _ConnectionStringDatabase
        End Get
        Set(ByVal value As String)
            _ConnectionStringDatabase = value
        End Set
    End Property

    ''' <summary>
    ''' Passing fore = True makes this instance open and close its own connection instead of using
    ''' the shared one.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)

        _forcenew = fore
        ConnectionStringDatabase = ConnectionString
    End Sub
    Public Sub New(ByVal ConnectionString As String)

        ConnectionStringDatabase = ConnectionString
    End Sub
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Returns True only when the single-row query yields a row. Any exception returns False, and
    ''' if Fill produces no table the result stays at its default of False.
    ''' </summary>
    Public Function HasItems() As Boolean
        '=================================
        Try
            OpenConnection()

            '========= create sql command
            Dim Sql As String
            Dim DvwClass As DataView
            Dim SqlCommand As New OleDbCommand

            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            Sql = "Select Top 1 MapSpecialID from MapSpecial"
            SqlCommand.CommandText = Sql
            Dim DtaAdapter As New OleDbDataAdapter(SqlCommand)
            Dim MyDataSet As New DataSet
            DtaAdapter.Fill(MyDataSet)
            If MyDataSet.Tables.Count > 0 Then
                DvwClass = MyDataSet.Tables(0).DefaultView
                If DvwClass.Count > 0 Then
                    HasItems = True
                Else
                    HasItems = False

                End If

            End If
            Closeconnection()
        Catch
            Return False
        End Try

    End Function
    Public Property SqlSpecial() As String
        Get
            SqlSpecial = _SqlSpecial
        End Get
        Set(ByVal value As String)
            _SqlSpecial = value
        End Set
    End Property
    ''' <summary>
    ''' Builds the query, fills a DataSet, caches the first table's view in GlDataView and returns
    ''' it. The result is Nothing when Fill returns no table.
    ''' </summary>
    Public Function GetListMapSpecial(Optional ByVal Criteria As String = "") As DataView
        'Get list of MapSpecial
        OpenConnection()

        '========= create sql command
        Dim Sql As String
        Dim DvwMapSpecial As DataView
        Dim SqlCommand As New OleDbCommand

        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text

        DvwMapSpecial = Nothing

        ' A non-empty SqlSpecial replaces the whole base query, and Criteria is still appended
        ' after it.
        If SqlSpecial = "" Then
            Sql = "Select  MapSpecial.* "
            Sql &= "From MapSpecial "

        Else
            Sql = SqlSpecial
        End If

        ' Criteria is raw condition text. For example, "Sequence > 2" gives "Select  MapSpecial.*
        ' From MapSpecial  Where Sequence > 2".
        If Criteria <> "" Then
            Sql &= " Where " & Criteria

        End If

        ' The text goes through ClsGlobal.AdaptSql only when this object's connection string
        ' differs from ClsGlobal.ConnectionDatabase().
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase() Then
            SqlCommand.CommandText = Sql
        Else

            SqlCommand.CommandText = ClsGlobal.AdaptSql(Sql)
        End If
        Dim DtaAdapter As New OleDbDataAdapter(SqlCommand)
        Dim MyDataSet As New DataSet
        DtaAdapter.Fill(MyDataSet)
        If MyDataSet.Tables.Count > 0 Then
            DvwMapSpecial = MyDataSet.Tables(0).DefaultView

        End If
        GlDataView = DvwMapSpecial
        GetListMapSpecial = DvwMapSpecial
        Closeconnection()
    End Function
    ''' <summary>
    ''' Only a connection this object opened itself is closed; the connection from ClsGlobal is left
    ''' open for other users.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function
    ''' <summary>
    ''' Picks the connection string, decides whether a private connection is needed, and leaves
    ''' SqlConnection ready for the calling method.
    ''' </summary>
    Private Sub OpenConnection()
        Dim ConnectionString As String
        'To allow changing of the connection string
        'Need to do this to be able to read from another database
        If ConnectionStringDatabase = "" Then
            ConnectionString = ClsGlobal.GetConnectionString()
        Else
            ConnectionString = Me.ConnectionStringDatabase
        End If


        ' This is a case-insensitive substring test, so "server=TCP:..." also switches to a
        ' private connection.
        If InStr(1, ConnectionString.ToUpper, "Server=tcp".ToUpper) <> 0 Then
            _forcenew = True
        End If


        If _forcenew Then 'Used to force a new connection to pass oledbparameters correctly

            ' A private connection that is already open is reused rather than replaced.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                If ConnectionStringDatabase = "" Then
                    ' This writes the global string back into the property, so after the first
                    ' call ConnectionStringDatabase is no longer empty.
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString()
                End If

                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else 'Use an existing open connection
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(Me.ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If
    End Sub


    ''' <summary>
    ''' CheckData runs first. On failure it returns False with ErrorMessage set and the database is
    ''' not touched.
    ''' </summary>
    Public Function Update() As Boolean
        Dim Sql As String
        If CheckData() = False Then
            Return False
        End If
        DefaultRestore()
        Try
            Dim CryptoCore As New CommonLib.CryptoCore
            OpenConnection()
            Sql = "Update MapSpecial Set"
            ' OleDb binds parameters by position, so the Add calls below follow the column order
            ' in the SET and WHERE parts.
            If ClsGlobal.IsSqlServer() = False Then
                Sql &= "[NameSpecialMap] = @NameSpecialMap,"
                Sql &= "[Folder] = @Folder,"
                Sql &= "[Sequence] = @Sequence"
            Else
                Sql &= "[NameSpecialMap] = ?,"
                Sql &= "[Folder] = ?,"
                Sql &= "[Sequence] = ?"
            End If
            If ClsGlobal.IsSqlServer() = False Then
                Sql &= " Where [MapSpecialID] = @MapSpecialID"
            Else
                Sql &= " Where [MapSpecialID] = ?"
            End If
            Dim Cmd As OleDbCommand
            Cmd = New OleDbCommand(Sql, SqlConnection)
            Cmd.Parameters.Add(New OleDbParameter("NameSpecialMap", OleDbType.VarWChar))
            Cmd.Parameters("NameSpecialMap").Size = 50
            ' An empty name is stored as NULL. Fetch leaves NULL columns at "", so an empty value
            ' survives a round trip.
            If NameSpecialMap <> "" Then
                Cmd.Parameters("NameSpecialMap").Value = NameSpecialMap
            Else
                Cmd.Parameters("NameSpecialMap").Value = System.DBNull.Value
            End If

            Cmd.Parameters.Add(New OleDbParameter("Folder", OleDbType.VarWChar))
            Cmd.Parameters("Folder").Size = 250
            If Folder <> "" Then
                Cmd.Parameters("Folder").Value = Folder
            Else
                Cmd.Parameters("Folder").Value = System.DBNull.Value
            End If

            Cmd.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
            Cmd.Parameters("Sequence").Value = Sequence

            ' The ID is added last because its placeholder is in the WHERE clause at the end.
            Cmd.Parameters.Add(New OleDbParameter("MapSpecialID", OleDbType.Integer))
            Cmd.Parameters("MapSpecialID").Value = MapSpecialID

            Cmd.ExecuteNonQuery()
            Update = True
        Catch ex As OleDbException
            Update = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Inserts the current field values. The ID comes from the MapSpecialID property as it stands,
    ''' and nothing here generates a new one.
    ''' </summary>
    Public Function AddNew() As Boolean

        If CheckData() = False Then
            Return False
        End If
        DefaultRestore()
        Dim CryptoCore As New CommonLib.CryptoCore

        OpenConnection()
        Dim sqlstring As String
        Dim Sql As String
        Sql = "Insert Into MapSpecial (  [MapSpecialID],  [NameSpecialMap],  [Folder],  [Sequence])"
        If ClsGlobal.IsSqlServer() = False Then
            Sql &= "Values ( @MapSpecialID ,  @NameSpecialMap ,  @Folder ,  @Sequence )"
        Else
            Sql &= "Values ( ?,  ?,  ?,  ?)"
        End If
        sqlstring = Sql

        ' The parameters are added in the same order as the column list and placeholders: ID,
        ' name, folder, sequence.
        Dim Cmd As OleDbCommand = New OleDbCommand(sqlstring, SqlConnection)
        Cmd.Parameters.Add(New OleDbParameter("MapSpecialID", OleDbType.Integer))
        Cmd.Parameters("MapSpecialID").Value = MapSpecialID

        Cmd.Parameters.Add(New OleDbParameter("NameSpecialMap", OleDbType.VarWChar))
        Cmd.Parameters("NameSpecialMap").Size = 50
        If NameSpecialMap <> "" Then
            Cmd.Parameters("NameSpecialMap").Value = NameSpecialMap
        Else
            Cmd.Parameters("NameSpecialMap").Value = System.DBNull.Value
        End If

        Cmd.Parameters.Add(New OleDbParameter("Folder", OleDbType.VarWChar))
        Cmd.Parameters("Folder").Size = 250
        If Folder <> "" Then
            Cmd.Parameters("Folder").Value = Folder
        Else
            Cmd.Parameters("Folder").Value = System.DBNull.Value
        End If

        Cmd.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        Cmd.Parameters("Sequence").Value = Sequence

        ' Only the execute step is guarded; a failure while opening the connection reaches the
        ' caller.
        Try

            Cmd.ExecuteNonQuery()
            AddNew = True
        Catch Ex As OleDbException
            Dim messageerror As String
            messageerror = Ex.Message
            AddNew = False

            ErrorMessage = Ex.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Clear runs first, so a column read back as NULL keeps its cleared value of "" or 0.
    ''' </summary>
    Public Function Fetch(ByVal MapSpecialID As Long) As Boolean

        Try
            Clear()
            OpenConnection()
            Dim DvwMapSpecial As DataView
            Dim SqlCommand As New OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            ' The requested ID is stored before the query, so after a failed fetch MapSpecialID
            ' holds the requested value while the other fields stay cleared.
            _MapSpecialID = MapSpecialID
            Dim sql As String
            If ClsGlobal.IsSqlServer() = False Then
                sql = "Select * From MapSpecial where " & _
                                  "		MapSpecialID = @MapSpecialID"
            Else
                sql = "Select * From MapSpecial where " & _
                   "		MapSpecialID = ?"
            End If
            SqlCommand = New OleDbCommand(sql, SqlConnection)
            SqlCommand.Parameters.Add(New OleDbParameter("@MapSpecialID", OleDbType.Double, 0, "MapSpecialID"))
            SqlCommand.Parameters("@MapSpecialID").Value = MapSpecialID
            Dim DtaAdapter As New OleDbDataAdapter(SqlCommand)
            Dim MyDataSet As New DataSet
            DtaAdapter.Fill(MyDataSet)
            If MyDataSet.Tables.Count > 0 Then
                DvwMapSpecial = MyDataSet.Tables(0).DefaultView
                ' Exactly one matching row is required; zero rows returns False.
                If DvwMapSpecial.Count = 1 Then
                    ' The numeric columns are converted with CType to Integer, so a stored value
                    ' outside Integer range raises an overflow that the OleDbException handler
                    ' does not catch.
                    If Not IsDBNull(DvwMapSpecial.Item(0)("MapSpecialID")) Then MapSpecialID = CType(DvwMapSpecial.Item(0)("MapSpecialID"), Integer)
                    If Not IsDBNull(DvwMapSpecial.Item(0)("NameSpecialMap")) Then NameSpecialMap = CType(DvwMapSpecial.Item(0)("NameSpecialMap"), String)
                    If Not IsDBNull(DvwMapSpecial.Item(0)("Folder")) Then Folder = CType(DvwMapSpecial.Item(0)("Folder"), String)
                    If Not IsDBNull(DvwMapSpecial.Item(0)("Sequence")) Then Sequence = CType(DvwMapSpecial.Item(0)("Sequence"), Integer)
                    Dim CryptoCode As New CommonLib.CryptoCore
                    Fetch = True
                Else
                    Fetch = False
                End If
            End If
        Catch Ex As OleDbException
            ErrorMessage = Ex.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function
    Sub DefaultRestore()
    End Sub
    ''' <summary>
    ''' Empty values pass. The getters turn Nothing into "", so Length works even for fields never
    ''' set.
    ''' </summary>
    Public Function CheckData() As Boolean
        If NameSpecialMap.Length > 50 Then
            ErrorMessage = "NameSpecialMap can have maximum 50 characters"
            Return False
        End If
        If Folder.Length > 250 Then
            ErrorMessage = "Folder can have maximum 250 characters"
            Return False
        End If
        Return True
    End Function
    Public Property MapSpecialID() As Long
        Get
            MapSpecialID = _MapSpecialID
        End Get
        Set(ByVal Value As Long)
            _MapSpecialID = Value
        End Set
    End Property
    Public Property NameSpecialMap() As String
        Get
            ' A Nothing value is normalised to "" and stored, so callers and CheckData always see
            ' a string.
            If _NameSpecialMap = Nothing Then _NameSpecialMap = ""
            NameSpecialMap = _NameSpecialMap
        End Get
        Set(ByVal Value As String)
            _NameSpecialMap = Value
        End Set
    End Property
    Public Property Folder() As String
        Get
            If _Folder = Nothing Then _Folder = ""
            Folder = _Folder
        End Get
        Set(ByVal Value As String)
            _Folder = Value
        End Set
    End Property
    Public Property Sequence() As Long
        Get
            Sequence = _Sequence
        End Get
        Set(ByVal Value As Long)
            _Sequence = Value
        End Set
    End Property

    Public Function BeforeUpdate() As Boolean

        BeforeUpdate = True
    End Function

    ''' <summary>
    ''' No WHERE clause is used, so every row in MapSpecial is removed.
    ''' </summary>
    Public Function DeleteAll() As Boolean


        'This function is used to delete all the mapspecial records
        Try
            OpenConnection()
            Dim Sql As String
            Sql = "Delete From MapSpecial "




            Dim Cmd As OleDbCommand
            Cmd = New OleDbCommand(Sql, SqlConnection)

            Cmd.ExecuteNonQuery()

            DeleteAll = True
        Catch ex As OleDbException
            DeleteAll = False


            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes the row whose ID equals the current MapSpecialID property, binding that value as a
    ''' Double parameter.
    ''' </summary>
    Public Function Delete() As Boolean

        Try
            OpenConnection()
            Dim Sql As String
            Sql = "Delete From MapSpecial Where "
            If ClsGlobal.IsSqlServer() = False Then
                Sql &= " MapSpecialID = @MapSpecialID"

            Else
                Sql &= " MapSpecialID = ?"

            End If
            Dim Cmd As OleDbCommand
            Cmd = New OleDbCommand(Sql, SqlConnection)

            Cmd.Parameters.Add(New OleDbParameter("MapSpecialID", OleDbType.Double, 0, "MapSpecialID"))
            Cmd.Parameters("MapSpecialID").Value = MapSpecialID

            Cmd.ExecuteNonQuery()

            Delete = True
        Catch ex As OleDbException
            Delete = False


            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Returns the current maximum ID, not the next one; for a maximum of 7 it returns 7. On an
    ''' empty table Max yields NULL, the cast throws, the empty Catch swallows it, and the default
    ''' result of 0 is returned.
    ''' </summary>
    Private Function GetNewId() As Long

        Try
            OpenConnection()
            Dim DvwMapSpecial As DataView
            Dim SqlCommand As New OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            Dim MyDataSet As DataSet
            Dim Sql As String
            Sql = "Select Max(MapSpecialID) as MaxID From MapSpecial"
            SqlCommand = New OleDbCommand(Sql, SqlConnection)
            Dim DtaAdapter As New OleDbDataAdapter(SqlCommand)
            MyDataSet = New DataSet
            DtaAdapter.Fill(MyDataSet)
            If MyDataSet.Tables.Count > 0 Then
                DvwMapSpecial = MyDataSet.Tables(0).DefaultView
                If DvwMapSpecial.Count = 1 Then
                    GetNewId = CType(DvwMapSpecial.Item(0)("MaxID"), Integer)
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' On an empty list this resets ID and Sequence to 0, inserts that row through AddNew and
    ''' returns False without fetching it. The cached view is not reloaded afterwards.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwMapSpecial.Count = 0 Then
            GetDefaulValues()
            AddNew()
            Exit Function
        End If
        'Allows Fetchfirst after AddNew due to the possible Guid id
        FetchFirst = Me.Fetch(CInt(DvwMapSpecial.Item(0)("MapSpecialID")))

    End Function

    Public Sub GetDefaulValues()

        MapSpecialID = CType(0, Integer)
        Sequence = CType(0, Integer)
    End Sub
    ''' <summary>
    ''' The assignments are followed by GetDefaulValues, so ID and Sequence end as 0 either way.
    ''' </summary>
    Public Sub Clear()
        '======================================
        'This function will set all default values
        _MapSpecialID = 0
        _NameSpecialMap = ""
        _Folder = ""
        _Sequence = 0

        'Set Default Values
        GetDefaulValues()


    End Sub
    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Reloads the cache with the current SqlSpecial and no criteria, and discards the earlier
    ''' list.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListMapSpecial()
    End Sub
    ''' <summary>
    ''' Loads the list on first read and returns the cached view after that. The setter only shows a
    ''' message box and discards the value.
    ''' </summary>
    Public Property DvwMapSpecial() As DataView
        Get
            If GlDataView Is Nothing Then
                Me.GlDataView = Me.GetListMapSpecial()
            End If
            DvwMapSpecial = GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property
    ''' <summary>
    ''' Only stores and returns the flag; no other member of this class reads it.
    ''' </summary>
    Public Property NoNewGuid() As Boolean
        Get

            NoNewGuid = _noNewguid
        End Get
        Set(ByVal value As Boolean)
            _noNewguid = value
        End Set
    End Property
End Class
