' Reads and writes rows of the History table through OLE DB, holding one row at a time in the
' instance's fields. Fetch loads a row by HistoryID into those fields; callers change the
' properties, then Update writes them back keyed on HistoryID, AddNew inserts them as a new row
' and Delete removes the row whose HistoryID is current. GetListHistory returns the table joined
' to the Users logon and caches the view, which DvwHistory and FetchFirst read. Each database
' method opens through OpenConnection and ends with Closeconnection, and _forcenew decides whether
' that connection is private and closed afterwards or obtained from ClsGlobal and left open.
' ClsGlobal.IsSqlServer chooses between @name and ? placeholders in the generated SQL.
Option Strict Off
Option Explicit On 
Imports System.Data
Imports System.Data.OleDb
Imports CommonLib.CryptoCore
Imports System.ComponentModel


Public Class ClsHistory

    Public XmlFileName As String
    ''' <summary>
    ''' Cached result of the last GetListHistory call, returned by DvwHistory. HasItems, Fetch and
    ''' GetNewId declare locals with the same name, so they never touch this cache.
    ''' </summary>
    Dim GlDataView As DataView

    Private _HistoryID As Guid

    Private _NavigateDate As Date

    Private _NavigateDateBack As Date

    Private _Icon As String = ""

    Private _NameUrl As String = ""

    Private _Name As String = ""

    Private _Url As String = ""

    Private _UserID As Guid

    ''' <summary>
    ''' Starts as an unopened connection; OpenConnection replaces it with either a fresh private
    ''' connection or the one returned by ClsGlobal.GetConnection.
    ''' </summary>
    Public SqlConnection As New System.Data.OleDb.OleDbConnection

    ''' <summary>
    ''' Filled from OleDbException messages or by CheckData. No method clears it on success, so it
    ''' can still hold the text of an earlier failure.
    ''' </summary>
    Public ErrorMessage As String

    Public TheConnectionString As String

    Private _ConnectionStringDatabase As String = ""
    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get

        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, OpenConnection opens a private OleDbConnection and Closeconnection closes it. It
    ''' is set here or by OpenConnection when the connection string targets Server=tcp, and nothing
    ''' sets it back to False.
    ''' </summary>
    Private _forcenew As Boolean
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        ConnectionStringDatabase = ConnectionString
    End Sub

    Public Sub New(ByVal ConnectionString As String)
        ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' Leaves ConnectionStringDatabase empty, so OpenConnection falls back to
    ''' ClsGlobal.GetConnectionString().
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Returns True when the History table has at least one row. Any exception, not just
    ''' OleDbException, is swallowed and reported as False. If the fill yields no table, the result
    ''' stays at its default of False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()

            Dim cmdToExecute As New OleDbCommand
            cmdToExecute.Connection = SqlConnection
            cmdToExecute.CommandType = CommandType.Text
            cmdToExecute.CommandText = "Select Top 1 HistoryID from History"

            Dim Ad As New OleDbDataAdapter(cmdToExecute)
            Dim DsPages As New DataSet()
            Ad.Fill(DsPages)

            If DsPages.Tables.Count > 0 Then
                Dim GlDataView As DataView
                GlDataView = DsPages.Tables(0).DefaultView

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

    Private _SqlSpecial As String = ""
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get

        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property
    ''' <summary>
    ''' Criteria is appended verbatim after " Where ", so it must be a complete SQL condition. For
    ''' example, Criteria "Name = 'x'" produces "Select History.*, Users.Logon as UsersLogon From
    ''' History left join Users on History.UserID = Users.UserID Where Name = 'x'". When SqlSpecial
    ''' is set, it replaces the whole select and join part, and Criteria is still appended after it.
    ''' </summary>
    Public Function GetListHistory(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim cmdToExecute As New OleDbCommand
        GetListHistory = Nothing
        cmdToExecute.Connection = SqlConnection
        cmdToExecute.CommandType = CommandType.Text
        Dim stSql As String
        If SqlSpecial = "" Then
            stSql = "Select  History.* "
            stSql &= ", Users.Logon as UsersLogon " ' CRM_CODE__CUSTOM_CHANGE
            stSql &= " From  History "
            stSql &= " left join  Users on History.UserID = Users.UserID " ' CRM_CODE__CUSTOM_CHANGE
        Else
            stSql = SqlSpecial
        End If

        If Criteria <> "" Then

            stSql &= " Where " & Criteria
        End If

        ' OpenConnection has already run at this point, and with _forcenew set it may have filled
        ' ConnectionStringDatabase from ClsGlobal.GetConnectionString(), which affects this
        ' comparison. A match runs the SQL as written; otherwise the text goes through
        ' ClsGlobal.AdaptSql first.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase() Then
            cmdToExecute.CommandText = stSql
        Else
            cmdToExecute.CommandText = ClsGlobal.AdaptSql(stSql)
        End If


        Dim Ad As New OleDbDataAdapter(cmdToExecute)
        Dim DsPages As New DataSet()
        ' A failed fill closes the connection and rethrows, so callers see the exception rather
        ' than Nothing.
        Try
            Ad.Fill(DsPages)
        Catch
            Closeconnection()
            Throw
        End Try

        If DsPages.Tables.Count > 0 Then
            GetListHistory = DsPages.Tables(0).DefaultView
        End If

        ' Caches the view so that DvwHistory and FetchFirst reuse it until ResetList or the next
        ' GetListHistory call.
        GlDataView = GetListHistory
        Dim vw As DataView
        vw = GetListHistory
        Closeconnection()
        Return vw
    End Function

    ''' <summary>
    ''' Acts only when _forcenew is True; otherwise the connection from ClsGlobal.GetConnection is
    ''' left as it is. It returns nothing.
    ''' </summary>
    Public Function Closeconnection()

        If _forcenew = True Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function


    ''' <summary>
    ''' Uses ConnectionStringDatabase when set and falls back to ClsGlobal.GetConnectionString()
    ''' otherwise.
    ''' </summary>
    Private Sub OpenConnection()
        Dim ConnString As String
        If ConnectionStringDatabase = "" Then
            ConnString = ClsGlobal.GetConnectionString()
        Else
            ConnString = ConnectionStringDatabase
        End If

        ' Case-insensitive substring check. For example, "Provider=SQLOLEDB;Server=tcp:host,1433"
        ' upper-cases to contain "SERVER=TCP", which switches this instance to private connections
        ' from then on.
        If InStr(1, ConnString.ToUpper(), "Server=tcp".ToUpper()) <> 0 Then
            _forcenew = True
        End If
        If _forcenew = True Then
            ' An already open connection is reused as is. Otherwise a new one is built, and an
            ' empty ConnectionStringDatabase is filled permanently from the global string.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString()
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
            Exit Sub
        End If

        If ConnectionStringDatabase <> "" Then
            SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
        Else
            SqlConnection = ClsGlobal.GetConnection()
        End If
    End Sub
    ''' <summary>
    ''' Returns False without touching the database when CheckData fails, with ErrorMessage
    ''' explaining why. Only OleDbException is caught; any other exception leaves the method before
    ''' Closeconnection runs.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then Return False
        Dim stSql As String
        DefaultRestore()
        Try
            Dim MyCrypto As New CommonLib.CryptoCore
            OpenConnection()

            stSql = "Update History Set"
            If ClsGlobal.IsSqlServer = False Then
                stSql &= "[NavigateDate] = @NavigateDate,"
                stSql &= "[NavigateDateBack] = @NavigateDateBack,"
                stSql &= "[Icon] = @Icon,"
                stSql &= "[NameUrl] = @NameUrl,"
                stSql &= "[Name] = @Name,"
                stSql &= "[Url] = @Url,"
                stSql &= "[UserID] = @UserID"
            Else
                stSql &= "[NavigateDate] = ?,"
                stSql &= "[NavigateDateBack] = ?,"
                stSql &= "[Icon] = ?,"
                stSql &= "[NameUrl] = ?,"
                stSql &= "[Name] = ?,"
                stSql &= "[Url] = ?,"
                stSql &= "[UserID] = ?"
            End If
            If ClsGlobal.IsSqlServer = False Then
                stSql &= " Where [HistoryID] = @HistoryID"
            Else
                stSql &= " Where [HistoryID] = ?"
            End If
            ' OleDb binds parameters by position, so the Add calls below must follow the order of
            ' the placeholders in stSql. HistoryID comes last because it belongs to the WHERE
            ' clause.
            Dim cmdToExecute As OleDbCommand = New OleDbCommand(stSql, SqlConnection)

            cmdToExecute.Parameters.Add(New OleDbParameter("NavigateDate", OleDbType.Date, 8, "NavigateDate"))
            ' An unset date (the zero Date, as left by Clear) is sent as NULL here, whereas
            ' AddNew sends Date.MinValue.
            If NavigateDate = #12:00:00 AM# Then
                cmdToExecute.Parameters("NavigateDate").Value = DBNull.Value
            Else
                cmdToExecute.Parameters("NavigateDate").Value = NavigateDate
            End If

            cmdToExecute.Parameters.Add(New OleDbParameter("NavigateDateBack", OleDbType.Date, 8, "NavigateDateBack"))
            If NavigateDateBack = #12:00:00 AM# Then
                cmdToExecute.Parameters("NavigateDateBack").Value = DBNull.Value
            Else
                cmdToExecute.Parameters("NavigateDateBack").Value = NavigateDateBack
            End If

            cmdToExecute.Parameters.Add(New OleDbParameter("Icon", OleDbType.VarWChar))
            ' Each parameter size matches the limit that CheckData enforces: Icon 6, NameUrl 100,
            ' Name 100, Url 250. Empty strings are sent as NULL.
            cmdToExecute.Parameters("Icon").Size = 6
            If Icon <> "" Then
                cmdToExecute.Parameters("Icon").Value = Icon
            Else
                cmdToExecute.Parameters("Icon").Value = DBNull.Value
            End If

            cmdToExecute.Parameters.Add(New OleDbParameter("NameUrl", OleDbType.VarWChar))
            cmdToExecute.Parameters("NameUrl").Size = 100
            If NameUrl <> "" Then
                cmdToExecute.Parameters("NameUrl").Value = NameUrl
            Else
                cmdToExecute.Parameters("NameUrl").Value = DBNull.Value
            End If

            cmdToExecute.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            cmdToExecute.Parameters("Name").Size = 100
            If Name <> "" Then
                cmdToExecute.Parameters("Name").Value = Name
            Else
                cmdToExecute.Parameters("Name").Value = DBNull.Value
            End If

            cmdToExecute.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))
            cmdToExecute.Parameters("Url").Size = 250
            If Url <> "" Then
                cmdToExecute.Parameters("Url").Value = Url
            Else
                cmdToExecute.Parameters("Url").Value = DBNull.Value
            End If

            cmdToExecute.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
            ' A cleared UserID is Guid.Empty and is sent as that value, not as NULL.
            cmdToExecute.Parameters("UserID").Value = UserID

            cmdToExecute.Parameters.Add(New OleDbParameter("HistoryID", OleDbType.Guid, 8, "HistoryID"))
            cmdToExecute.Parameters("HistoryID").Value = HistoryID

            cmdToExecute.ExecuteNonQuery()
            Update = True
        Catch ex As OleDbException
            Update = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' OpenConnection runs outside the Try here, so a connection failure propagates to the caller.
    ''' Only the execute step reports failure through a False return and ErrorMessage.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then Return False
        DefaultRestore()
        Dim MyCrypto As New CommonLib.CryptoCore
        OpenConnection()

        Dim stSql As String
        stSql = "Insert Into History ( "
        stSql &= " [HistoryID], "
        stSql &= " [NavigateDate], "
        stSql &= " [NavigateDateBack], "
        stSql &= " [Icon], "
        stSql &= " [NameUrl], "
        stSql &= " [Name], "
        stSql &= " [Url], "
        stSql &= " [UserID])"
        If ClsGlobal.IsSqlServer = False Then
            stSql &= "Values ( @HistoryID , "
            stSql &= " @NavigateDate , "
            stSql &= " @NavigateDateBack , "
            stSql &= " @Icon , "
            stSql &= " @NameUrl , "
            stSql &= " @Name , "
            stSql &= " @Url , "
            stSql &= " @UserID )"
        Else
            stSql &= "Values ( ?, "
            stSql &= " ?, "
            stSql &= " ?, "
            stSql &= " ?, "
            stSql &= " ?, "
            stSql &= " ?, "
            stSql &= " ?, "
            stSql &= " ?)"
        End If
        ' Parameters are added in the column order of the INSERT, starting with HistoryID, because
        ' OleDb binds them by position.
        Dim cmdToExecute As OleDbCommand = New OleDbCommand(stSql, SqlConnection)

        cmdToExecute.Parameters.Add(New OleDbParameter("HistoryID", OleDbType.Guid, 8, "HistoryID"))
        ' With NoNewGuid set, the caller's HistoryID is inserted unchanged. Otherwise a fresh Guid
        ' is used and written back to HistoryID, so a later Update or Delete on this instance
        ' targets the inserted row.
        If Me.NoNewGuid Then
            cmdToExecute.Parameters("HistoryID").Value = HistoryID
        Else
            Dim guidNewForAutonumer As Guid = Guid.NewGuid
            cmdToExecute.Parameters("HistoryID").Value = guidNewForAutonumer
            HistoryID = guidNewForAutonumer
        End If

        cmdToExecute.Parameters.Add(New OleDbParameter("NavigateDate", OleDbType.Date, 8, "NavigateDate"))
        If NavigateDate = #12:00:00 AM# Then
            cmdToExecute.Parameters("NavigateDate").Value = Date.MinValue
        Else
            cmdToExecute.Parameters("NavigateDate").Value = NavigateDate
        End If

        cmdToExecute.Parameters.Add(New OleDbParameter("NavigateDateBack", OleDbType.Date, 8, "NavigateDateBack"))
        If NavigateDateBack = #12:00:00 AM# Then
            cmdToExecute.Parameters("NavigateDateBack").Value = Date.MinValue
        Else
            cmdToExecute.Parameters("NavigateDateBack").Value = NavigateDateBack
        End If

        cmdToExecute.Parameters.Add(New OleDbParameter("Icon", OleDbType.VarWChar))
        cmdToExecute.Parameters("Icon").Size = 6
        If Icon <> "" Then
            cmdToExecute.Parameters("Icon").Value = Icon
        Else
            cmdToExecute.Parameters("Icon").Value = DBNull.Value
        End If

        cmdToExecute.Parameters.Add(New OleDbParameter("NameUrl", OleDbType.VarWChar))
        cmdToExecute.Parameters("NameUrl").Size = 100
        If NameUrl <> "" Then
            cmdToExecute.Parameters("NameUrl").Value = NameUrl
        Else
            cmdToExecute.Parameters("NameUrl").Value = DBNull.Value
        End If

        cmdToExecute.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        cmdToExecute.Parameters("Name").Size = 100
        If Name <> "" Then
            cmdToExecute.Parameters("Name").Value = Name
        Else
            cmdToExecute.Parameters("Name").Value = DBNull.Value
        End If

        cmdToExecute.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))
        cmdToExecute.Parameters("Url").Size = 250
        If Url <> "" Then
            cmdToExecute.Parameters("Url").Value = Url
        Else
            cmdToExecute.Parameters("Url").Value = DBNull.Value
        End If

        cmdToExecute.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
        cmdToExecute.Parameters("UserID").Value = UserID

        Try
            cmdToExecute.ExecuteNonQuery()
            AddNew = True
        Catch Ex As OleDbException
            Dim Err As String = Ex.Message
            AddNew = False
            ErrorMessage = Ex.Message

        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Clear runs first so that columns that are NULL in the row leave defaults behind rather than
    ''' values from a previously loaded record. The method returns True only when exactly one row
    ''' matches; with no match the fields stay cleared, except HistoryID, which keeps the argument.
    ''' </summary>
    Public Function Fetch(ByVal HistoryID As Guid) As Boolean
        Try
            Clear()
            OpenConnection()
            Dim cmdToExecute As New OleDbCommand
            cmdToExecute.Connection = SqlConnection
            cmdToExecute.CommandType = CommandType.Text
            _HistoryID = HistoryID

            Dim stSql As String
            If ClsGlobal.IsSqlServer = False Then
                stSql = "Select * From History where " & _
                vbTab & vbTab & "HistoryID = @HistoryID"
            Else
                stSql = "Select * From History where " & _
                vbTab & vbTab & "HistoryID = ?"
            End If

            cmdToExecute = New OleDbCommand(stSql, SqlConnection)

            cmdToExecute.Parameters.Add(New OleDbParameter("HistoryID", OleDbType.Guid, 8, "HistoryID"))
            cmdToExecute.Parameters("HistoryID").Value = HistoryID

            Dim Ad As New OleDbDataAdapter(cmdToExecute)
            Dim DsPages As New DataSet()
            Ad.Fill(DsPages)

            If DsPages.Tables.Count > 0 Then
                Dim GlDataView As DataView
                GlDataView = DsPages.Tables(0).DefaultView

                If GlDataView.Count = 1 Then
                    If Not IsDBNull(GlDataView(0)("HistoryID")) Then
                        Dim MyFieldConverter As New GuidConverter()
                        ' The Guid is rebuilt by converting the column value to its string form
                        ' and parsing it back.
                        HistoryID = New Guid(MyFieldConverter.ConvertToString(GlDataView(0)("HistoryID")))
                    End If
                    If Not IsDBNull(GlDataView(0)("NavigateDate")) Then
                        ' Option Strict Off lets the column object be assigned to the Date
                        ' property through implicit conversion. The same applies to the string
                        ' fields below.
                        NavigateDate = GlDataView(0)("NavigateDate")
                    End If
                    If Not IsDBNull(GlDataView(0)("NavigateDateBack")) Then
                        NavigateDateBack = GlDataView(0)("NavigateDateBack")
                    End If
                    If Not IsDBNull(GlDataView(0)("Icon")) Then
                        Icon = GlDataView(0)("Icon")
                    End If
                    If Not IsDBNull(GlDataView(0)("NameUrl")) Then
                        NameUrl = GlDataView(0)("NameUrl")
                    End If
                    If Not IsDBNull(GlDataView(0)("Name")) Then
                        Name = GlDataView(0)("Name")
                    End If
                    If Not IsDBNull(GlDataView(0)("Url")) Then
                        Url = GlDataView(0)("Url")
                    End If
                    If Not IsDBNull(GlDataView(0)("UserID")) Then
                        Dim MyFieldConverter As New GuidConverter()
                        UserID = New Guid(MyFieldConverter.ConvertToString(GlDataView(0)("UserID")))
                    End If
                    Dim MyCrypto As New CommonLib.CryptoCore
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
    ''' Has an empty body. Update and AddNew call it after validation and before building their SQL.
    ''' </summary>
    Sub DefaultRestore()

    End Sub
    ''' <summary>
    ''' Checks fields in the order Icon, NameUrl, Name, Url and reports only the first one that is
    ''' too long. For example, a 101-character Name sets "Name can have maximum 100 characters" and
    ''' returns False. The string getters never return Nothing, so Length is always safe to call.
    ''' </summary>
    Function CheckData() As Boolean
        If Icon.Length > 6 Then
            ErrorMessage = "Icon can have maximum 6 characters"
            Return False
        End If
        If NameUrl.Length > 100 Then
            ErrorMessage = "NameUrl can have maximum 100 characters"
            Return False
        End If
        If Name.Length > 100 Then
            ErrorMessage = "Name can have maximum 100 characters"
            Return False
        End If
        If Url.Length > 250 Then
            ErrorMessage = "Url can have maximum 250 characters"
            Return False
        End If
        Return True
    End Function
    Public Property HistoryID() As Guid
        Get
            Return _HistoryID
        End Get

        Set(ByVal Value As Guid)

            _HistoryID = Value
        End Set
    End Property
    Public Property NavigateDate() As Date
        Get
            Return _NavigateDate
        End Get

        Set(ByVal Value As Date)

            _NavigateDate = Value
        End Set
    End Property
    Public Property NavigateDateBack() As Date
        Get
            Return _NavigateDateBack
        End Get

        Set(ByVal Value As Date)

            _NavigateDateBack = Value
        End Set
    End Property
    Public Property Icon() As String
        Get
            ' In VB, a string equal to Nothing compares equal to "", so both null and empty are
            ' stored and returned as "". The same applies to NameUrl, Name and Url.
            If _Icon = Nothing Then _Icon = ""
            Return _Icon
        End Get

        Set(ByVal Value As String)

            _Icon = Value
        End Set
    End Property
    Public Property NameUrl() As String
        Get
            If _NameUrl = Nothing Then _NameUrl = ""
            Return _NameUrl
        End Get

        Set(ByVal Value As String)

            _NameUrl = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            If _Name = Nothing Then _Name = ""
            Return _Name
        End Get

        Set(ByVal Value As String)

            _Name = Value
        End Set
    End Property
    Public Property Url() As String
        Get
            If _Url = Nothing Then _Url = ""
            Return _Url
        End Get

        Set(ByVal Value As String)

            _Url = Value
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
    ''' Always returns True.
    ''' </summary>
    Function BeforeUpdate() As Boolean
        BeforeUpdate = True
    End Function
    ''' <summary>
    ''' Removes every row of History with no condition.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()

            Dim stSql As String
            stSql = "Delete From History "

            Dim cmdToExecute As OleDbCommand = New OleDbCommand(stSql, SqlConnection)
            cmdToExecute.ExecuteNonQuery()
            DeleteAll = True
        Catch ex As OleDbException
            DeleteAll = False
            ErrorMessage = ex.Message

        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Deletes by the current HistoryID property, not by an argument, so call Fetch or set
    ''' HistoryID first. It returns True even when no row matched, because the affected-row count is
    ''' ignored.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()

            Dim stSql As String
            stSql = "Delete From History Where "
            If ClsGlobal.IsSqlServer = False Then
                stSql &= " HistoryID = @HistoryID"
            Else
                stSql &= " HistoryID = ?"
            End If

            Dim cmdToExecute As OleDbCommand = New OleDbCommand(stSql, SqlConnection)
            cmdToExecute.Parameters.Add(New OleDbParameter("HistoryID", OleDbType.Guid, 8, "HistoryID"))
            cmdToExecute.Parameters("HistoryID").Value = HistoryID

            cmdToExecute.ExecuteNonQuery()
            Delete = True
        Catch ex As OleDbException
            Delete = False
            ErrorMessage = ex.Message

        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' All exceptions are swallowed. The result stays 0 when the query fails or returns no table.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()

            Dim cmdToExecute As New OleDbCommand
            cmdToExecute.Connection = SqlConnection
            cmdToExecute.CommandType = CommandType.Text

            Dim stSql As String
            stSql = "Select Max(HistoryID) as MaxID From History"

            cmdToExecute = New OleDbCommand(stSql, SqlConnection)

            Dim Ad As New OleDbDataAdapter(cmdToExecute)
            Dim DsPages As New DataSet()
            Ad.Fill(DsPages)

            If DsPages.Tables.Count > 0 Then
                Dim GlDataView As DataView
                GlDataView = DsPages.Tables(0).DefaultView

                If GlDataView.Count = 1 Then
                    GetNewId = CInt(GlDataView(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' On an empty list, it inserts a new row from the current field values through AddNew.
    ''' Otherwise it loads the first row of the cached view, which may be stale until ResetList is
    ''' called. The cell value reaches Fetch's Guid parameter through implicit conversion.
    ''' </summary>
    Function FetchFirst() As Boolean
        If DvwHistory.Count = 0 Then
            Call GetDefaulValues()
            FetchFirst = AddNew()

        Else
            FetchFirst = Fetch(DvwHistory(0)("HistoryID"))
        End If
    End Function
    Sub GetDefaulValues()

    End Sub
    ''' <summary>
    ''' Setting a Date to Nothing gives #12:00:00 AM#, which Update turns into NULL and AddNew into
    ''' Date.MinValue. Setting a Guid to Nothing gives Guid.Empty.
    ''' </summary>
    Sub Clear()
        HistoryID = Nothing
        NavigateDate = Nothing
        NavigateDateBack = Nothing
        Icon = ""
        NameUrl = ""
        Name = ""
        Url = ""
        UserID = Nothing
        GetDefaulValues()

    End Sub
    Sub SaveAll()

    End Sub
    ''' <summary>
    ''' Re-queries with no criteria and replaces the cached view.
    ''' </summary>
    Sub ResetList()
        GlDataView = GetListHistory()
    End Sub
    ''' <summary>
    ''' Loads the list on first read and then returns the cache. Assigning a value only shows a
    ''' message box and stores nothing.
    ''' </summary>
    Public Property DvwHistory() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListHistory()
            End If
            Return GlDataView
        End Get
        Set(ByVal value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property

    Private _noNewguid As Boolean
    ''' <summary>
    ''' Read by AddNew to decide whether to keep the caller's HistoryID or generate a new one.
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
