' Maps rows of the Browsers table (id, name, registry key, executable path, download) to one
' in-memory record over OLE DB, and lists, fetches, inserts, updates and deletes those rows. Every
' database method calls OpenConnection first and Closeconnection last. In forced mode a private
' connection is built from ConnectionStringDatabase and closed after each call; otherwise the
' connection comes from ClsGlobal.GetConnection and stays open. Update and AddNew run CheckData
' before touching the database, and OLE DB errors are reported through ErrorMessage with a False
' result. The list view is cached in GlDataView; DvwBrowsers fills it lazily, and GetListBrowsers
' or ResetList refresh it.
Option Explicit On
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Settings


Public Class ClsBrowsers
    Public XmlFileName As String
    ''' <summary>
    ''' Cached result of the last list query, returned by DvwBrowsers; Nothing until a list has been
    ''' loaded.
    ''' </summary>
    Private GlDataView As DataView
    Private _BrowserID As Guid
    ''' <summary>
    ''' The string fields start as "" so that CheckData's Length calls work on a new instance before
    ''' any value is set.
    ''' </summary>
    Private _BrowserName As String = ""
    Private _RegistryKey As String = ""
    Private _Executable As String = ""
    Private _Download As String = ""

    'Variables for Database Connection
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Set by CheckData and by the OLE DB catch blocks, and never cleared on success, so it is only
    ''' meaningful right after a False result.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    ''' <summary>
    ''' Empty means OpenConnection falls back to ClsGlobal.GetConnectionString in forced mode or
    ''' ClsGlobal.GetConnection otherwise; forced mode also stores the fallback string here.
    ''' </summary>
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
    ''' When True, OpenConnection builds its own OleDbConnection and Closeconnection closes it; when
    ''' False, the connection is taken from ClsGlobal and left open. OpenConnection sets this to
    ''' True once the connection string contains "Server=tcp", and nothing in this class sets it
    ''' back to False.
    ''' </summary>
    Private _forcenew As Boolean

    'Constructor del the class
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        MyBase.New()
        ' Passing True here selects forced mode up front, whatever the connection string contains.
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub
    ''' <summary>
    ''' Leaves _forcenew False, so the connection mode is decided later by OpenConnection's
    ''' "Server=tcp" check.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        MyBase.New()
        _ConnectionStringDatabase = ConnectionString
    End Sub
    ''' <summary>
    ''' With no connection string, OpenConnection uses the ClsGlobal defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Asks for at most one BrowserID and returns True only if a row comes back; any exception, an
    ''' empty table or a result with no table gives False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()

            Dim SqlCmd As New OleDbCommand
            SqlCmd.Connection = SqlConnection
            SqlCmd.CommandType = CommandType.Text
            SqlCmd.CommandText = "Select Top 1 BrowserID from Browsers"
            Dim da As New OleDbDataAdapter(SqlCmd)
            Dim ds As New DataSet
            da.Fill(ds)

            If ds.Tables.Count > 0 Then
                Dim dv As DataView = ds.Tables(0).DefaultView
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
    ''' When non-empty, GetListBrowsers sends this text in place of its default select, and still
    ''' appends any criteria after " Where ".
    ''' </summary>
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
    ''' Criteria is appended verbatim as a Where clause: with SqlSpecial empty and Criteria
    ''' "BrowserName = 'X'", the text becomes "Select  Browsers.* From Browsers  Where BrowserName =
    ''' 'X'". The result becomes the new cached GlDataView, or Nothing if the fill returns no table.
    ''' </summary>
    Public Function GetListBrowsers(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()

        Dim SqlCmd As New OleDbCommand
        Dim dv As DataView = Nothing
        SqlCmd.Connection = SqlConnection
        SqlCmd.CommandType = CommandType.Text
        Dim mySelectQuery As String
        If SqlSpecial = "" Then
            mySelectQuery = "Select  Browsers.* "
            mySelectQuery += "From Browsers "
        Else
            mySelectQuery = SqlSpecial
        End If

        If Criteria <> "" Then
            mySelectQuery &= " Where " & Criteria
        End If

        ' The text is sent unchanged only when this instance targets ClsGlobal.ConnectionDatabase;
        ' for any other connection string it is passed through ClsGlobal.AdaptSql first.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            SqlCmd.CommandText = mySelectQuery
        Else
            SqlCmd.CommandText = ClsGlobal.AdaptSql(mySelectQuery)
        End If

        Dim da As New OleDbDataAdapter(SqlCmd)
        Dim ds As New DataSet
        ' Unlike the other methods, a fill failure here is not turned into ErrorMessage. The
        ' connection is closed and the original exception is rethrown to the caller.
        Try
            da.Fill(ds)
        Catch
            Closeconnection()
            Throw
        End Try
        If ds.Tables.Count > 0 Then
            dv = ds.Tables(0).DefaultView
        End If
        ' Storing the view here means a direct call also refreshes what DvwBrowsers returns.
        GlDataView = dv

        GetListBrowsers = dv
        Closeconnection()
    End Function


    ''' <summary>
    ''' Closes only in forced mode; the shared connection from ClsGlobal is left open for other
    ''' users.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then SqlConnection.Close()
        End If
    End Function
    ''' <summary>
    ''' InStr returns a 1-based position, or 0 when the text is absent. Both sides are upper-cased,
    ''' so "server=TCP" matches as well as "Server=tcp".
    ''' </summary>
    Private Sub OpenConnection()
        Dim myStr As String
        If ConnectionStringDatabase = "" Then
            myStr = ClsGlobal.GetConnectionString
        Else
            myStr = ConnectionStringDatabase
        End If

        If InStr(1, myStr.ToUpper, "Server=tcp".ToUpper) <> 0 Then
            _forcenew = True
        End If

        If _forcenew Then
            ' An already-open forced connection is reused; only a closed one is replaced by a
            ' fresh object.
            If SqlConnection.State <> ConnectionState.Open Then

                SqlConnection = New OleDbConnection

                ' Writing the fallback into the property means later calls in forced mode reuse
                ' the same string without asking ClsGlobal again.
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

    ''' <summary>
    ''' Returns False with ErrorMessage set, without opening a connection, when CheckData fails.
    ''' Otherwise it writes all four text columns of the row whose BrowserID matches the current
    ''' one, storing empty strings as NULL. The affected-row count is not checked, so True also
    ''' results when no row matched. Only OleDbException is caught; any other exception propagates
    ''' and skips Closeconnection.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then Return False

        DefaultRestore()
        Try
            Dim cryptoCore As New CommonLib.CryptoCore
            OpenConnection()
            Dim mySql As String = "Update Browsers Set"

            ' OLE DB binds parameters by position, so the Add calls below must follow the
            ' placeholder order: name, registry key, executable, download, then BrowserID.
            If ClsGlobal.IsSqlServer = False Then
                mySql &= "[BrowserName] = @BrowserName,"
                mySql &= "[RegistryKey] = @RegistryKey,"
                mySql &= "[Executable] = @Executable,"
                mySql &= "[Download] = @Download"
            Else
                mySql &= "[BrowserName] = ?,"
                mySql &= "[RegistryKey] = ?,"
                mySql &= "[Executable] = ?,"
                mySql &= "[Download] = ?"
            End If
            If ClsGlobal.IsSqlServer = False Then
                mySql &= " Where [BrowserID] = @BrowserID"
            Else
                mySql &= " Where [BrowserID] = ?"
            End If

            Dim SqlCmd As OleDbCommand
            SqlCmd = New OleDbCommand(mySql, SqlConnection)
            SqlCmd.Parameters.Add(New OleDbParameter("BrowserName", OleDbType.VarWChar))
            ' These sizes (50, then 250 for the others) match the limits CheckData enforces.
            SqlCmd.Parameters("BrowserName").Size = 50
            If BrowserName <> "" Then
                SqlCmd.Parameters("BrowserName").Value = BrowserName
            Else
                SqlCmd.Parameters("BrowserName").Value = System.DBNull.Value
            End If
            SqlCmd.Parameters.Add(New OleDbParameter("RegistryKey", OleDbType.VarWChar))
            SqlCmd.Parameters("RegistryKey").Size = 250
            If RegistryKey <> "" Then
                SqlCmd.Parameters("RegistryKey").Value = RegistryKey
            Else
                SqlCmd.Parameters("RegistryKey").Value = System.DBNull.Value
            End If
            SqlCmd.Parameters.Add(New OleDbParameter("Executable", OleDbType.VarWChar))
            SqlCmd.Parameters("Executable").Size = 250
            If Executable <> "" Then
                SqlCmd.Parameters("Executable").Value = Executable
            Else
                SqlCmd.Parameters("Executable").Value = System.DBNull.Value
            End If
            SqlCmd.Parameters.Add(New OleDbParameter("Download", OleDbType.VarWChar))
            SqlCmd.Parameters("Download").Size = 250
            If Download <> "" Then
                SqlCmd.Parameters("Download").Value = Download
            Else
                SqlCmd.Parameters("Download").Value = System.DBNull.Value
            End If
            ' BrowserID is added last because it fills the final placeholder, in the Where clause.
            SqlCmd.Parameters.Add(New OleDbParameter("BrowserID", OleDbType.Guid, 8, "BrowserID"))
            SqlCmd.Parameters("BrowserID").Value = BrowserID
            SqlCmd.ExecuteNonQuery()
            Update = True
        Catch SqlException As OleDbException
            Update = False
            ErrorMessage = SqlException.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Validates like Update, then inserts the current field values. If NoNewGuid is False, a fresh
    ''' Guid is generated and written back to BrowserID so the caller can Update or Delete the new
    ''' row. If it is True, the existing BrowserID is inserted as is, which is Guid.Empty after
    ''' Clear. Only ExecuteNonQuery sits inside the Try, so a failure while opening the connection
    ''' propagates.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then Return False

        DefaultRestore()
        Dim cryptoCore As New CommonLib.CryptoCore
        OpenConnection()
        Dim mySql As String
        mySql = "Insert Into Browsers ("
        mySql &= "  [BrowserID],"
        mySql &= "  [BrowserName],"
        mySql &= "  [RegistryKey],"
        mySql &= "  [Executable],"
        mySql &= "  [Download])"

        ' The Values list follows the column list, so BrowserID is the first parameter added
        ' below.
        If ClsGlobal.IsSqlServer = False Then
            mySql &= "Values ( @BrowserID ,  @BrowserName ,  @RegistryKey ,  @Executable ,  @Download )"
        Else
            mySql &= "Values ( ?,  ?,  ?,  ?,  ?)"
        End If

        Dim SqlCmd As New OleDbCommand(mySql, SqlConnection)
        SqlCmd.Parameters.Add(New OleDbParameter("BrowserID", OleDbType.Guid, 8, "BrowserID"))
        If NoNewGuid Then
            SqlCmd.Parameters("BrowserID").Value = BrowserID
        Else
            Dim myGuidID As Guid
            myGuidID = Guid.NewGuid
            SqlCmd.Parameters("BrowserID").Value = myGuidID
            BrowserID = myGuidID
        End If
        SqlCmd.Parameters.Add(New OleDbParameter("BrowserName", OleDbType.VarWChar))
        SqlCmd.Parameters("BrowserName").Size = 50
        If BrowserName <> "" Then
            SqlCmd.Parameters("BrowserName").Value = BrowserName
        Else
            SqlCmd.Parameters("BrowserName").Value = DBNull.Value
        End If
        SqlCmd.Parameters.Add(New OleDbParameter("RegistryKey", OleDbType.VarWChar))
        SqlCmd.Parameters("RegistryKey").Size = 250
        If RegistryKey <> "" Then
            SqlCmd.Parameters("RegistryKey").Value = RegistryKey
        Else
            SqlCmd.Parameters("RegistryKey").Value = DBNull.Value
        End If
        SqlCmd.Parameters.Add(New OleDbParameter("Executable", OleDbType.VarWChar))
        SqlCmd.Parameters("Executable").Size = 250
        If Executable <> "" Then
            SqlCmd.Parameters("Executable").Value = Executable
        Else
            SqlCmd.Parameters("Executable").Value = DBNull.Value
        End If
        SqlCmd.Parameters.Add(New OleDbParameter("Download", OleDbType.VarWChar))
        SqlCmd.Parameters("Download").Size = 250
        If Download <> "" Then
            SqlCmd.Parameters("Download").Value = Download
        Else
            SqlCmd.Parameters("Download").Value = DBNull.Value
        End If

        Try
            SqlCmd.ExecuteNonQuery()
            AddNew = True

        Catch SqlException As OleDbException
            AddNew = False
            Dim temp As String = SqlException.Message
            ErrorMessage = SqlException.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Clear runs first, so any NULL column reads back as "". Returns True only when exactly one
    ''' row matches. With zero rows the result is False and the text fields stay empty. An
    ''' OleDbException gives False and sets ErrorMessage.
    ''' </summary>
    Public Function Fetch(ByVal BrowserID As Guid) As Boolean

        Try
            Clear()
            OpenConnection()

            Dim SqlCmd As New OleDbCommand
            SqlCmd.Connection = SqlConnection
            SqlCmd.CommandType = CommandType.Text
            ' Because this is set before the query, BrowserID holds the requested id even when no
            ' row is found.
            _BrowserID = BrowserID
            Dim mySql As String
            If ClsGlobal.IsSqlServer = False Then
                mySql = "Select * From Browsers where "
                mySql &= vbTab & vbTab & "BrowserID = @BrowserID"
            Else
                mySql = "Select * From Browsers where "
                mySql &= vbTab & vbTab & "BrowserID = ?"
            End If

            SqlCmd = New OleDbCommand(mySql, SqlConnection)
            SqlCmd.Parameters.Add(New OleDbParameter("BrowserID", OleDbType.Guid, 8, "BrowserID"))
            SqlCmd.Parameters("BrowserID").Value = BrowserID
            Dim da As New OleDbDataAdapter(SqlCmd)
            Dim ds As New DataSet
            da.Fill(ds)
            If ds.Tables.Count > 0 Then
                Dim dv As DataView = ds.Tables(0).DefaultView
                If dv.Count = 1 Then

                    If Not IsDBNull(dv(0).Item("BrowserID")) Then
                        Dim idConverter As New GuidConverter
                        ' The Guid is rebuilt from the converter's string form of the column
                        ' value, rather than by casting the provider's object.
                        Me.BrowserID = New Guid(idConverter.ConvertToString(dv(0).Item("BrowserID")))
                    End If

                    If Not IsDBNull(dv(0).Item("BrowserName")) Then
                        Me.BrowserName = Convert.ToString(dv(0).Item("BrowserName"))
                    End If

                    If Not IsDBNull(dv(0).Item("RegistryKey")) Then
                        Me.RegistryKey = Convert.ToString(dv(0).Item("RegistryKey"))
                    End If

                    If Not IsDBNull(dv(0).Item("Executable")) Then
                        Me.Executable = Convert.ToString(dv(0).Item("Executable"))
                    End If

                    If Not IsDBNull(dv(0).Item("Download")) Then
                        Me.Download = Convert.ToString(dv(0).Item("Download"))
                    End If

                    Dim cryptoCore As New CommonLib.CryptoCore
                    Fetch = True

                Else
                    Fetch = False
                End If
            End If
        Catch SqlException As OleDbException
            ErrorMessage = SqlException.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Empty hook that Update and AddNew call after validation and before writing.
    ''' </summary>
    Public Sub DefaultRestore()

    End Sub
    ''' <summary>
    ''' Checks the fields in order and stops at the first failure: a 51-character BrowserName
    ''' returns False with the BrowserName message, and the later fields are not examined. The
    ''' limits match the parameter sizes used by Update and AddNew.
    ''' </summary>
    Public Function CheckData() As Boolean
        If BrowserName.Length > 50 Then
            ErrorMessage = "BrowserName can have maximum 50 characters"
            Return False
        End If

        If RegistryKey.Length > 250 Then
            ErrorMessage = "RegistryKey can have maximum 250 characters"
            Return False
        End If

        If Executable.Length > 250 Then
            ErrorMessage = "Executable can have maximum 250 characters"
            Return False
        End If

        If Download.Length > 250 Then
            ErrorMessage = "Download can have maximum 250 characters"
            Return False
        End If


        Return True
    End Function


    Public Property BrowserID() As Guid
        Get
            Return _BrowserID
        End Get
        Set(ByVal Value As Guid)
            _BrowserID = Value
        End Set
    End Property

    Public Property BrowserName() As String
        Get
            ' In Visual Basic a string compared with Nothing also equals "", so this turns Nothing
            ' into "". Length and <> "" tests elsewhere therefore never see Nothing.
            If _BrowserName = Nothing Then _BrowserName = ""
            Return _BrowserName
        End Get
        Set(ByVal Value As String)
            _BrowserName = Value
        End Set
    End Property

    Public Property RegistryKey() As String
        Get
            If _RegistryKey = Nothing Then _RegistryKey = ""
            Return _RegistryKey
        End Get
        Set(ByVal Value As String)
            _RegistryKey = Value
        End Set
    End Property

    Public Property Executable() As String
        Get
            If _Executable = Nothing Then _Executable = ""
            Return _Executable
        End Get
        Set(ByVal Value As String)
            _Executable = Value
        End Set
    End Property

    Public Property Download() As String
        Get
            If _Download = Nothing Then _Download = ""
            Return _Download
        End Get
        Set(ByVal Value As String)
            _Download = Value
        End Set
    End Property


    Public Function BeforeUpdate() As Boolean
        Dim myReturn As Boolean = True

        Return myReturn

    End Function

    ''' <summary>
    ''' There is no Where clause, so every row in Browsers is removed. The cached view is not
    ''' refreshed; call ResetList afterwards.
    ''' </summary>
    Public Function DeleteAll() As Boolean

        Try
            OpenConnection()

            Dim mySql As String = "Delete From Browsers "
            Dim SqlCmd As OleDbCommand
            SqlCmd = New OleDbCommand(mySql, SqlConnection)

            SqlCmd.ExecuteNonQuery()
            DeleteAll = True
        Catch SqlException As OleDbException
            DeleteAll = False
            ErrorMessage = SqlException.Message

        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes by the current BrowserID and returns True even when no row matched; the cached view
    ''' keeps the deleted row until ResetList.
    ''' </summary>
    Public Function Delete() As Boolean


        Try
            OpenConnection()

            Dim mySql As String
            mySql = "Delete From Browsers Where "

            If ClsGlobal.IsSqlServer = False Then
                mySql &= " BrowserID = @BrowserID"
            Else
                mySql &= " BrowserID = ?"
            End If

            Dim SqlCmd As OleDbCommand
            SqlCmd = New OleDbCommand(mySql, SqlConnection)
            SqlCmd.Parameters.Add(New OleDbParameter("BrowserID", OleDbType.Guid, 8, "BrowserID"))
            SqlCmd.Parameters("BrowserID").Value = BrowserID
            SqlCmd.ExecuteNonQuery()
            Delete = True
        Catch SqlException As OleDbException
            Delete = False
            ErrorMessage = SqlException.Message

        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Any exception is swallowed, leaving the default result of 0; the connection is still closed
    ''' afterwards.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()

            Dim SqlCmd As New OleDbCommand
            SqlCmd.Connection = SqlConnection
            SqlCmd.CommandType = CommandType.Text
            Dim mySql As String
            mySql = "Select Max(BrowserID) as MaxID From Browsers"
            SqlCmd = New OleDbCommand(mySql, SqlConnection)
            Dim da As New OleDbDataAdapter(SqlCmd)
            Dim ds As New DataSet
            da.Fill(ds)
            If ds.Tables.Count > 0 Then
                Dim dv As DataView = ds.Tables(0).DefaultView
                If dv.Count = 1 Then
                    GetNewId = Convert.ToInt32(dv(0).Item("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Reading DvwBrowsers loads the list if it is not cached yet. With an empty list, the defaults
    ''' hook runs and AddNew inserts a row from the current field values, but the cache is not
    ''' reloaded, so DvwBrowsers stays empty until ResetList. Otherwise the first row of the cached
    ''' view is loaded through Fetch.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwBrowsers.Count = 0 Then
            GetDefaulValues()
            AddNew()
            Return False
        Else
            Me.Fetch(New Guid(DvwBrowsers(0).Item("BrowserID").ToString))
        End If
    End Function


    ''' <summary>
    ''' Empty hook called by Clear and FetchFirst, where default field values would be applied.
    ''' </summary>
    Public Sub GetDefaulValues()
    End Sub
    ''' <summary>
    ''' Resets the record to Guid.Empty and empty strings, then applies the defaults hook.
    ''' </summary>
    Public Sub Clear()

        BrowserID = Guid.Empty
        BrowserName = ""
        RegistryKey = ""
        Executable = ""
        Download = ""


        GetDefaulValues()
    End Sub


    Public Sub SaveAll()

    End Sub
    ''' <summary>
    ''' Forces a new query, so later reads of DvwBrowsers reflect the current table contents,
    ''' including changes made by AddNew, Delete or DeleteAll.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListBrowsers()
    End Sub
    ''' <summary>
    ''' The first read runs GetListBrowsers with the current SqlSpecial and no criteria. Assigning
    ''' to the property only shows a message box and leaves the cache unchanged.
    ''' </summary>
    Public Property DvwBrowsers() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListBrowsers()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property

    ''' <summary>
    ''' When True, AddNew inserts the caller-supplied BrowserID instead of generating a new Guid.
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
