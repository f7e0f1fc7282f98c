' Reads and writes rows of the GroupToForbidden table through OleDb, where each row links a user
' group to a forbidden item by three Guid columns. The three private Guid fields hold one current
' row: Fetch fills them, while AddNew, Update and Delete send them to the database. Each data
' method calls OpenConnection first and Closeconnection last. The SQL uses named placeholders
' unless ClsGlobal.IsSqlServer is True, in which case it uses positional "?" marks. Whole-table
' lists are cached in GlDataView, which DvwGroupToForbidden reads and ResetList refreshes. Write
' and fetch methods catch OleDbException, return False and leave the provider's message in
' ErrorMessage.
Imports System.Data.OleDb
Imports System.Security.Cryptography
Public Class ClsGroupToForbidden

    Public XmlFileName As String

    ''' <summary>
    ''' Cache of the last list read by GetListGroupToForbidden; DvwGroupToForbidden loads it only
    ''' while it is Nothing.
    ''' </summary>
    Dim GlDataView As DataView

    'Private variables
    Private _ForbiddenToGroupID As System.Guid
    Private _UserGroupID As System.Guid
    Private _ForbiddenID As System.Guid


    ''' <summary>
    ''' OpenConnection replaces this object, either with a private connection or with the one
    ''' returned by ClsGlobal.GetConnection.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Set only when an OleDbException is caught, and never cleared by a later success, so it may
    ''' hold text from an earlier call.
    ''' </summary>
    Public ErrorMessage As String

    Public TheConnectionString As String
    Private _ConnectionStringDatabase As String = ""

    ''' <summary>
    ''' When True, this object opens and closes its own connection. OpenConnection also sets it
    ''' whenever the connection string contains "Server=tcp", and nothing resets it afterwards.
    ''' </summary>
    Private _forcenew As Boolean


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
    ''' The second argument forces a private connection from the start. An empty ConnectionString
    ''' makes OpenConnection fall back to ClsGlobal.GetConnectionString.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        MyBase.New()
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString

    End Sub
    Public Sub New(ByVal ConnectionString As String)
        MyBase.New()
        _ConnectionStringDatabase = ConnectionString

    End Sub
    Public Sub New()
        MyBase.New()


    End Sub
    ''' <summary>
    ''' Returns True only if at least one row exists. If the fill returns no table, the result keeps
    ''' its default of False, and any exception also yields False.
    ''' </summary>
    Public Function HasItems() As Boolean

        Try
            OpenConnection()
            Dim dvo As DataView
            Dim co As OleDbCommand = New OleDbCommand
            co.Connection = SqlConnection
            co.CommandType = CommandType.Text

            co.CommandText = "Select Top 1 ForbiddenToGroupID from GroupToForbidden"

            Dim doc As OleDbDataAdapter
            Dim dso As DataSet
            doc = New System.Data.OleDb.OleDbDataAdapter(co)
            dso = New DataSet
            doc.Fill(dso)
            If (dso.Tables.Count > 0) Then
                dvo = dso.Tables(0).DefaultView
                If dvo.Count > 0 Then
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
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal value As String)
            _SqlSpecial = value
        End Set
    End Property
    ''' <summary>
    ''' Criteria is appended after " Where ", so a SqlSpecial query that already has its own WHERE
    ''' clause cannot also take Criteria. For example, Criteria "UserGroupID = ..." on the default
    ''' SQL gives "Select GroupToForbidden.* From GroupToForbidden  Where UserGroupID = ...".
    ''' </summary>
    Public Function GetListGroupToForbidden(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()

        GetListGroupToForbidden = Nothing
        Dim dvGroupToForbidden As DataView
        Dim co As OleDbCommand = New OleDbCommand
        co.Connection = SqlConnection
        co.CommandType = CommandType.Text

        Dim sql As String
        If SqlSpecial = "" Then
            sql = "Select  GroupToForbidden.* "
            sql = sql & "From GroupToForbidden "
        Else
            sql = SqlSpecial
        End If
        If Criteria <> "" Then
            sql = sql & " Where " & Criteria
        End If

        ' SQL is passed through ClsGlobal.AdaptSql unless this object targets the database named
        ' by ClsGlobal.ConnectionDatabase.
        If (ConnectionStringDatabase = ClsGlobal.ConnectionDatabase) Then
            co.CommandText = sql
        Else
            co.CommandText = ClsGlobal.AdaptSql(sql)
        End If

        Dim doGroupToForbidden As DataView = Nothing
        Dim doc As OleDbDataAdapter
        Dim dsp As DataSet
        doc = New System.Data.OleDb.OleDbDataAdapter(co)
        dsp = New DataSet
        ' Unlike the write methods, a failed fill does not set ErrorMessage; it closes the
        ' connection and rethrows to the caller.
        Try
            doc.Fill(dsp)
        Catch
            Closeconnection()
            Throw
        End Try
        If (dsp.Tables.Count > 0) Then
            doGroupToForbidden = dsp.Tables(0).DefaultView
        End If
        ' Every list query also replaces the cached view, so a filtered call changes what
        ' DvwGroupToForbidden and FetchFirst see.
        GlDataView = doGroupToForbidden
        dvGroupToForbidden = doGroupToForbidden
        Closeconnection()
        Return dvGroupToForbidden
    End Function
    ''' <summary>
    ''' Only a private connection is closed here. A connection from ClsGlobal.GetConnection is left
    ''' open.
    ''' </summary>
    Public Function Closeconnection()


        If (_forcenew) Then
            If (SqlConnection.State = ConnectionState.Open) Then
                SqlConnection.Close()
            End If
        End If

    End Function

    Private Sub OpenConnection()
        Dim lScn As String
        If ConnectionStringDatabase = "" Then
            lScn = ClsGlobal.GetConnectionString
        Else
            lScn = ConnectionStringDatabase
        End If

        ' The test compares upper-cased copies, so "server=TCP" also matches. A private connection
        ' is opened only while the current one is not already open.
        If InStr(1, lScn.ToUpper, "Server=tcp".ToUpper) <> 0 Then
            _forcenew = True
        End If
        If (_forcenew) Then
            If (SqlConnection.State <> ConnectionState.Open) Then
                SqlConnection = New OleDb.OleDbConnection
                If (ConnectionStringDatabase = "") Then
                    ' Writing the fallback string into the property means later calls and
                    ' GetListGroupToForbidden compare against the resolved string instead of an
                    ' empty one.
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            If (ConnectionStringDatabase <> "") Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes UserGroupID and ForbiddenID to the row whose key is ForbiddenToGroupID. It returns
    ''' True even when no row matches, because the affected count is not checked.
    ''' </summary>
    Public Function Update() As Boolean
        Update = False
        If Not CheckData() Then
            Update = False
            Exit Function
        End If

        DefaultRestore()
        Try

            Dim mySecurity = New CommonLib.CryptoCore


            OpenConnection()
            Dim cts As String
            cts = "Update GroupToForbidden Set"
            If ClsGlobal.IsSqlServer = False Then
                cts = cts & "[UserGroupID] = @UserGroupID,"
                cts = cts & "[ForbiddenID] = @ForbiddenID"
            Else
                cts = cts & "[UserGroupID] = ?,"
                cts = cts & "[ForbiddenID] = ?"

            End If

            If ClsGlobal.IsSqlServer = False Then
                cts = cts & " Where [ForbiddenToGroupID] = @ForbiddenToGroupID"
            Else
                cts = cts & " Where [ForbiddenToGroupID] = ?"
            End If

            Dim ctsSql As String = cts

            ' OleDb binds parameters by position, so they are added in the same order as the
            ' placeholders: the two SET values first, then the WHERE key.
            Dim co As OleDbCommand = New OleDbCommand(ctsSql, SqlConnection)

            co.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))

            co.Parameters("UserGroupID").Value = UserGroupID
            co.Parameters.Add(New OleDbParameter("ForbiddenID", OleDbType.Guid, 8, "ForbiddenID"))

            co.Parameters("ForbiddenID").Value = ForbiddenID
            co.Parameters.Add(New OleDbParameter("ForbiddenToGroupID", OleDbType.Guid, 8, "ForbiddenToGroupID"))

            co.Parameters("ForbiddenToGroupID").Value = ForbiddenToGroupID
            co.ExecuteNonQuery()
            Update = True
        Catch ErrorCode As System.Data.OleDb.OleDbException
            Update = False
            ErrorMessage = ErrorCode.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Inserts the current field values as a new row. The connection is opened outside the Try, so
    ''' a failure to open propagates instead of returning False.
    ''' </summary>
    Public Function AddNew() As Boolean
        AddNew = False

        If Not CheckData() Then
            AddNew = False
            Exit Function
        End If
        DefaultRestore()
        Dim mySecurity = New CommonLib.CryptoCore

        OpenConnection()

        Dim ctsSql As String
        Dim cts As String
        cts = "Insert Into GroupToForbidden (  [ForbiddenToGroupID]," & _
        "  [UserGroupID]," & _
        "  [ForbiddenID])"


        If ClsGlobal.IsSqlServer = False Then
            cts = cts & "Values ( @ForbiddenToGroupID ,  @UserGroupID ,  @ForbiddenID )"
        Else
            cts = cts & "Values ( ?,  ?,  ?)"
        End If
        ctsSql = cts
        Dim co As OleDbCommand = New OleDbCommand(ctsSql, SqlConnection)

        co.Parameters.Add(New OleDbParameter("ForbiddenToGroupID", OleDbType.Guid, 8, "ForbiddenToGroupID"))

        ' With NoNewGuid True, the caller's ForbiddenToGroupID is inserted as given. Otherwise a
        ' fresh Guid is generated and stored back into the property, so after a successful call
        ' the caller can read the new row's key.
        If (NoNewGuid()) Then

            co.Parameters("ForbiddenToGroupID").Value = ForbiddenToGroupID
        Else
            Dim newguid As System.Guid
            newguid = Guid.NewGuid()

            co.Parameters("ForbiddenToGroupID").Value = newguid
            ForbiddenToGroupID = newguid
        End If
        ' Parameters follow the column list order: key, UserGroupID, ForbiddenID.
        co.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))

        co.Parameters("UserGroupID").Value = UserGroupID
        co.Parameters.Add(New OleDbParameter("ForbiddenID", OleDbType.Guid, 8, "ForbiddenID"))

        co.Parameters("ForbiddenID").Value = ForbiddenID

        Try
            co.ExecuteNonQuery()
            AddNew = True
        Catch ErrorCode As System.Data.OleDb.OleDbException
            Dim strErrorCode As String
            strErrorCode = ErrorCode.Message
            AddNew = False
            ErrorMessage = ErrorCode.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Clear runs first, so after a miss UserGroupID and ForbiddenID are Guid.Empty. Only exactly
    ''' one matching row counts as success; zero rows, or a fill that returns no table, leaves the
    ''' result False.
    ''' </summary>
    Public Function Fetch(ByVal ForbiddenToGroupID As System.Guid) As Boolean
        Try
            Clear()
            OpenConnection()
            Dim dvGroupToForbidden As DataView
            Dim co As OleDbCommand = New OleDbCommand
            co.Connection = SqlConnection
            co.CommandType = CommandType.Text

            ' The argument is stored as the object's key before the query runs. Inside this method
            ' the name ForbiddenToGroupID refers to the parameter, not the property.
            _ForbiddenToGroupID = ForbiddenToGroupID

            Dim sql As String
            If (ClsGlobal.IsSqlServer() = False) Then

                sql = "Select * From GroupToForbidden where " & _
                "		ForbiddenToGroupID = @ForbiddenToGroupID"

            Else
                sql = "Select * From GroupToForbidden where " & _
                "		ForbiddenToGroupID = ?"

            End If
            co = New OleDbCommand(sql, SqlConnection)
            co.Parameters.Add(New OleDbParameter("ForbiddenToGroupID", OleDbType.Guid, 8, "ForbiddenToGroupID"))
            co.Parameters("ForbiddenToGroupID").Value = ForbiddenToGroupID

            Dim do1 As OleDbDataAdapter
            Dim ds1 As DataSet

            do1 = New System.Data.OleDb.OleDbDataAdapter(co)
            ds1 = New DataSet
            do1.Fill(ds1)
            If (ds1.Tables.Count > 0) Then

                dvGroupToForbidden = ds1.Tables(0).DefaultView
                If dvGroupToForbidden.Count = 1 Then
                    If Not IsDBNull(dvGroupToForbidden(0)("ForbiddenToGroupID")) Then
                        ' The column value is converted to a string and parsed back into a Guid,
                        ' whatever type the provider returned. A DBNull column keeps the
                        ' Guid.Empty set by Clear.
                        Dim mcurrGuidConverter As New System.ComponentModel.GuidConverter

                        ForbiddenToGroupID = New Guid(mcurrGuidConverter.ConvertToString(dvGroupToForbidden(0)("ForbiddenToGroupID")))
                    End If
                    If Not IsDBNull(dvGroupToForbidden(0)("UserGroupID")) Then
                        Dim mcurrGuidConverter As New System.ComponentModel.GuidConverter

                        UserGroupID = New Guid(mcurrGuidConverter.ConvertToString(dvGroupToForbidden(0)("UserGroupID")))
                    End If
                    If Not IsDBNull(dvGroupToForbidden(0)("ForbiddenID")) Then
                        Dim mcurrGuidConverter As New System.ComponentModel.GuidConverter

                        ForbiddenID = New Guid(mcurrGuidConverter.ConvertToString(dvGroupToForbidden(0)("ForbiddenID")))
                    End If
                    Dim mySecurity = New CommonLib.CryptoCore

                    Fetch = True
                Else
                    Fetch = False


                End If

            End If
        Catch errorCode As System.Data.OleDb.OleDbException
            ErrorMessage = errorCode.Message
            Fetch = False
        End Try
        Closeconnection()

    End Function
    ''' <summary>
    ''' Empty hook called by Update and AddNew just before they open the connection.
    ''' </summary>
    Public Sub DefaultRestore()

    End Sub
    ''' <summary>
    ''' Always True, so the validation branches in Update and AddNew never stop a write.
    ''' </summary>
    Public Function CheckData() As Boolean
        CheckData = True
    End Function
    Public Property ForbiddenToGroupID() As System.Guid
        Get
            Return _ForbiddenToGroupID
        End Get
        Set(ByVal Value As System.Guid)
            _ForbiddenToGroupID = Value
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
    Public Property ForbiddenID() As System.Guid
        Get
            Return _ForbiddenID
        End Get
        Set(ByVal Value As System.Guid)
            _ForbiddenID = Value
        End Set
    End Property

    Public Function BeforeUpdate() As Boolean

        BeforeUpdate = True

    End Function
    ''' <summary>
    ''' Removes every row of the table with no filter. The cached GlDataView is not refreshed
    ''' afterwards.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim cts As String
            cts = "Delete From GroupToForbidden "
            Dim ctsSql As String = cts
            Dim co As OleDbCommand = New OleDbCommand(ctsSql, SqlConnection)

            co.ExecuteNonQuery()

            DeleteAll = True
        Catch ErrorCode As System.Data.OleDb.OleDbException
            DeleteAll = False
            ErrorMessage = ErrorCode.Message

        End Try
        Closeconnection()

    End Function
    ''' <summary>
    ''' Deletes by the current ForbiddenToGroupID and returns True even when no row matched.
    ''' </summary>
    Public Function Delete() As Boolean

        Try
            OpenConnection()
            Dim cts As String
            cts = "Delete From GroupToForbidden Where "


            If ClsGlobal.IsSqlServer = False Then
                cts = cts & " ForbiddenToGroupID = @ForbiddenToGroupID"
            Else
                cts = cts & " ForbiddenToGroupID = ?"
            End If

            Dim ctsSql As String = cts

            Dim co As OleDbCommand = New OleDbCommand(ctsSql, SqlConnection)
            co.Parameters.Add(New OleDbParameter("ForbiddenToGroupID", OleDbType.Guid, 8, "ForbiddenToGroupID"))

            co.Parameters("ForbiddenToGroupID").Value = ForbiddenToGroupID
            co.ExecuteNonQuery()

            Delete = True
        Catch ErrorCode As System.Data.OleDb.OleDbException
            Delete = False
            ErrorMessage = ErrorCode.Message

        End Try
        Closeconnection()

    End Function

    ''' <summary>
    ''' Returns Max of the key column converted to Int32, or 0 when the query does not give exactly
    ''' one row. Any exception is swallowed, and the function then returns its default of 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim dvGroupToForbidden As DataView
            Dim co As OleDbCommand = New OleDbCommand
            co.Connection = SqlConnection
            co.CommandType = CommandType.Text

            Dim sql As String
            sql = "Select Max(ForbiddenToGroupID) as MaxID From GroupToForbidden"
            co = New OleDbCommand(sql, SqlConnection)

            Dim do1 As OleDbDataAdapter
            Dim ds1 As DataSet

            do1 = New System.Data.OleDb.OleDbDataAdapter(co)
            ds1 = New DataSet
            do1.Fill(ds1)
            If (ds1.Tables.Count > 0) Then

                dvGroupToForbidden = ds1.Tables(0).DefaultView

                If dvGroupToForbidden.Count = 1 Then
                    GetNewId = Convert.ToInt32(dvGroupToForbidden(0)("MaxID"))
                Else
                    GetNewId = 0
                End If

            End If

            Closeconnection()
        Catch
        End Try

    End Function


    ''' <summary>
    ''' With an empty cached list, this inserts a row from the current field values through AddNew,
    ''' which also gets a generated key unless NoNewGuid is True. Otherwise it loads the first row
    ''' of the cached view; the cache is not reloaded after the insert.
    ''' </summary>
    Public Function FetchFirst() As Boolean

        If DvwGroupToForbidden.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' The key is parsed from the cell's string form, so the column must hold text that
            ' Guid accepts.
            FetchFirst = Fetch(New Guid(DvwGroupToForbidden(0).Item("ForbiddenToGroupID").ToString))
        End If
    End Function

    Public Sub GetDefaulValues()
    End Sub
    ''' <summary>
    ''' Resets all three Guids to Guid.Empty, then calls the GetDefaulValues hook.
    ''' </summary>
    Public Sub Clear()

        Me.ForbiddenToGroupID = System.Guid.Empty
        Me.UserGroupID = System.Guid.Empty
        Me.ForbiddenID = System.Guid.Empty


        GetDefaulValues()
    End Sub
    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Forces a fresh unfiltered read, replacing the cache even if it was built with criteria.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListGroupToForbidden("")
    End Sub
    ''' <summary>
    ''' Loads the unfiltered list lazily on first read. The setter shows a message box and discards
    ''' the value.
    ''' </summary>
    Public Property DvwGroupToForbidden() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListGroupToForbidden("")
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property

    ''' <summary>
    ''' Read by AddNew to choose between keeping the caller's key and generating a new Guid.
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
