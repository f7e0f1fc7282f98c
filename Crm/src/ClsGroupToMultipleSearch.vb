' Holds one row of the GroupToMultipleSearch table, made of three Guid columns, and reads and
' writes it through OleDb. Fetch loads a row by key into the properties, and AddNew, Update and
' Delete write the current property values back. GetListGroupToMultipleSearch loads the whole
' table, or a filtered part of it, into a DataView that is cached in GlDataView and used by
' DvwGroupToMultipleSearch and FetchFirst. The database methods call OpenConnection before their
' command and Closeconnection after it, and the _forcenew flag decides whether the connection is
' really closed. Most write and read methods catch OleDbException, store its message in
' ErrorMessage and return False.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.ComponentModel
Public Class ClsGroupToMultipleSearch

#Region " Class Member Declarations "
    Public XmlFileName As String
    ''' <summary>
    ''' Cache of the last list loaded by GetListGroupToMultipleSearch. It is filled on first read of
    ''' DvwGroupToMultipleSearch and reloaded by ResetList, but AddNew, Update and Delete do not
    ''' refresh it.
    ''' </summary>
    Private GlDataView As DataView
    ''' <summary>
    ''' Backing fields for the three Guid columns of the current row; Clear sets all three to
    ''' Guid.Empty.
    ''' </summary>
    Private _MultipleSearchToGroupID, _UserGroupID, _MultipeSearchID As System.Guid
    ''' <summary>
    ''' OpenConnection replaces this object on each call, either with a new OleDbConnection or with
    ''' the one ClsGlobal.GetConnection returns.
    ''' </summary>
    Public SqlConnection As New System.Data.OleDb.OleDbConnection
    ''' <summary>
    ''' ErrorMessage keeps the text of the last caught OleDbException and is not cleared when a
    ''' later call succeeds.
    ''' </summary>
    Public ErrorMessage, TheConnectionString As String
    ''' <summary>
    ''' When empty, OpenConnection falls back to ClsGlobal.GetConnectionString.
    ''' </summary>
    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, this instance opens its own connection and Closeconnection closes it. When False,
    ''' Closeconnection leaves the connection open. OpenConnection can set it to True but never back
    ''' to False.
    ''' </summary>
    Private _forcenew As Boolean
    ''' <summary>
    ''' When not empty, replaces the default SELECT text in GetListGroupToMultipleSearch.
    ''' </summary>
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' When True, AddNew inserts the current MultipleSearchToGroupID instead of a freshly generated
    ''' Guid.
    ''' </summary>
    Private _noNewguid As Boolean

    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
        End Set
    End Property

    ''' <summary>
    ''' The fore argument sets _forcenew, so a caller can ask for a private connection that is
    ''' closed after each call.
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

#End Region

    ''' <summary>
    ''' Selects at most one key from the table and returns True when a row exists. Any exception
    ''' closes the connection and returns False. If Fill produced no table, the result keeps the
    ''' default False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim MyDataSet As DataSet
            Dim MyDataAdapter As System.Data.OleDb.OleDbDataAdapter
            Dim MyDataView As DataView
            Dim mycommand As New System.Data.OleDb.OleDbCommand
            mycommand.Connection = SqlConnection
            mycommand.CommandType = CommandType.Text
            mycommand.CommandText = "Select Top 1 MultipleSearchToGroupID from GroupToMultipleSearch"
            MyDataAdapter = New System.Data.OleDb.OleDbDataAdapter(mycommand)
            MyDataSet = New DataSet
            MyDataAdapter.Fill(MyDataSet)
            If MyDataSet.Tables.Count > 0 Then
                MyDataView = MyDataSet.Tables(0).DefaultView
                If MyDataView.Count > 0 Then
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

    Public Property SqlSpecial() As String
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
        Get
            Return _SqlSpecial
        End Get
    End Property

    ''' <summary>
    ''' Criteria is appended after " Where ", so it must be a bare condition. For example,
    ''' "UserGroupID = x" gives "Select  GroupToMultipleSearch.* From GroupToMultipleSearch  Where
    ''' UserGroupID = x". With SqlSpecial set, the condition is appended to that text in the same
    ''' way.
    ''' </summary>
    Public Function GetListGroupToMultipleSearch(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim MyDataSet As DataSet
        Dim MyDataAdapter As System.Data.OleDb.OleDbDataAdapter
        Dim MyDataView As DataView = Nothing
        Dim mycommand As New System.Data.OleDb.OleDbCommand
        Dim mySqlstring As String

        mycommand.Connection = SqlConnection
        mycommand.CommandType = CommandType.Text
        If SqlSpecial = "" Then
            mySqlstring = "Select  GroupToMultipleSearch.* "
            mySqlstring &= "From GroupToMultipleSearch "
        Else
            mySqlstring = SqlSpecial
        End If
        If Criteria <> "" Then
            mySqlstring &= " Where " & Criteria
        End If
        ' The SQL is sent as written only when this instance's connection string equals
        ' ClsGlobal.ConnectionDatabase(). Otherwise it is passed through ClsGlobal.AdaptSql first.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase() Then
            mycommand.CommandText = mySqlstring
        Else
            mycommand.CommandText = ClsGlobal.AdaptSql(mySqlstring)
        End If

        MyDataAdapter = New System.Data.OleDb.OleDbDataAdapter(mycommand)
        MyDataSet = New DataSet
        ' The connection is closed before the exception is rethrown, so the caller still receives
        ' the original error.
        Try
            MyDataAdapter.Fill(MyDataSet)
        Catch
            Closeconnection()
            Throw
        End Try
        ' When Fill returns no table, both the result and the cache are Nothing, so the next read
        ' of DvwGroupToMultipleSearch queries again.
        If MyDataSet.Tables.Count > 0 Then MyDataView = MyDataSet.Tables(0).DefaultView
        GlDataView = MyDataView
        Closeconnection()
        Return MyDataView
    End Function


    ''' <summary>
    ''' Closes only when _forcenew is set and the connection is open. A shared connection from
    ''' ClsGlobal is left as it is.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then SqlConnection.Close()
        End If
    End Function

    ''' <summary>
    ''' Picks the connection string, then either opens a private connection or takes one from
    ''' ClsGlobal.
    ''' </summary>
    Private Sub OpenConnection()
        Dim temstring As String

        If ConnectionStringDatabase = "" Then
            temstring = ClsGlobal.GetConnectionString()
        Else
            temstring = ConnectionStringDatabase
        End If

        ' The match ignores case because both sides are upper-cased. For example,
        ' "...;server=TCP:host" contains "SERVER=TCP", so InStr returns a nonzero position and
        ' this instance switches to private connections.
        If InStr(1, temstring.ToUpper, "Server=tcp".ToUpper) Then
            _forcenew = True
        End If

        If _forcenew Then
            ' An already open connection is reused. Otherwise a new one is built, and
            ' ConnectionStringDatabase is filled from ClsGlobal first, so later calls use the same
            ' string.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New System.Data.OleDb.OleDbConnection
                If ConnectionStringDatabase = "" Then ConnectionStringDatabase = ClsGlobal.GetConnectionString()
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
    ''' Runs CheckData and DefaultRestore, then writes UserGroupID and MultipeSearchID to the row
    ''' whose key is MultipleSearchToGroupID. The affected row count is not read, so True is
    ''' returned even when no row matches.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then Return False
        DefaultRestore()
        Try
            Dim mycryptocore As New CommonLib.CryptoCore
            Dim MySqlString As String
            OpenConnection()
            '  Write the Sql Update Command
            MySqlString = "Update GroupToMultipleSearch Set"
            ' Named @ placeholders are used when IsSqlServer is False and ? otherwise. Because
            ' OleDb binds ? by position, the parameters below are added in the same order as in
            ' the text: the two values, then the key.
            If ClsGlobal.IsSqlServer() = False Then
                MySqlString &= "[UserGroupID] = @UserGroupID,"
                MySqlString &= "[MultipeSearchID] = @MultipeSearchID"
            Else
                MySqlString &= "[UserGroupID] = ?,"
                MySqlString &= "[MultipeSearchID] = ?"
            End If
            If ClsGlobal.IsSqlServer() = False Then
                MySqlString &= " Where [MultipleSearchToGroupID] = @MultipleSearchToGroupID"
            Else
                MySqlString &= " Where [MultipleSearchToGroupID] = ?"
            End If
            Dim mySqlCommand As New System.Data.OleDb.OleDbCommand(MySqlString, SqlConnection)
            ' Each parameter is declared as a Guid with size 8 and its source column name, and
            ' takes its value from the matching property.
            mySqlCommand.Parameters.Add(New System.Data.OleDb.OleDbParameter("UserGroupID", System.Data.OleDb.OleDbType.Guid, 8, "UserGroupID"))
            mySqlCommand.Parameters("UserGroupID").Value = UserGroupID
            mySqlCommand.Parameters.Add(New System.Data.OleDb.OleDbParameter("MultipeSearchID", System.Data.OleDb.OleDbType.Guid, 8, "MultipeSearchID"))
            mySqlCommand.Parameters("MultipeSearchID").Value = MultipeSearchID
            mySqlCommand.Parameters.Add(New System.Data.OleDb.OleDbParameter("MultipleSearchToGroupID", System.Data.OleDb.OleDbType.Guid, 8, "MultipleSearchToGroupID"))
            mySqlCommand.Parameters("MultipleSearchToGroupID").Value = MultipleSearchToGroupID
            mySqlCommand.ExecuteNonQuery()
            Update = True
        Catch ex As OleDbException
            Update = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Inserts the current property values as a new row. CheckData, DefaultRestore and
    ''' OpenConnection run outside the Try, so their exceptions reach the caller.
    ''' </summary>
    Public Function AddNew() As Boolean
        '  Check if all Business Rules are satisfied
        If Not CheckData() Then Return False

        ' Set default values for parameters not set by user
        DefaultRestore()
        Dim mycryptocore As New CommonLib.CryptoCore
        Dim MySqlString As String
        OpenConnection()
        '  Write the Sql Insert Command
        MySqlString = "Insert Into GroupToMultipleSearch (" &
        "  [MultipleSearchToGroupID]," &
        "  [UserGroupID]," &
        "  [MultipeSearchID])"
        If ClsGlobal.IsSqlServer() = False Then
            MySqlString &= "Values ( @MultipleSearchToGroupID , " & " @UserGroupID , " &
            " @MultipeSearchID )"
        Else
            MySqlString &= "Values ( ?, " & " ?, " &
            " ?)"
        End If
        Dim mySqlCommand As New System.Data.OleDb.OleDbCommand(MySqlString, SqlConnection)
        mySqlCommand.Parameters.Add(New System.Data.OleDb.OleDbParameter("MultipleSearchToGroupID", System.Data.OleDb.OleDbType.Guid, 8, "MultipleSearchToGroupID"))
        ' With NoNewGuid set, the existing key is inserted as is. Otherwise a new Guid is created
        ' and stored in MultipleSearchToGroupID before the insert runs, so the property holds that
        ' key even if the insert then fails.
        If NoNewGuid Then
            mySqlCommand.Parameters("MultipleSearchToGroupID").Value = MultipleSearchToGroupID
        Else
            Dim id As Guid = System.Guid.NewGuid
            mySqlCommand.Parameters("MultipleSearchToGroupID").Value = id
            MultipleSearchToGroupID = id
        End If
        mySqlCommand.Parameters.Add(New System.Data.OleDb.OleDbParameter("UserGroupID", System.Data.OleDb.OleDbType.Guid, 8, "UserGroupID"))
        mySqlCommand.Parameters("UserGroupID").Value = UserGroupID
        mySqlCommand.Parameters.Add(New System.Data.OleDb.OleDbParameter("MultipeSearchID", System.Data.OleDb.OleDbType.Guid, 8, "MultipeSearchID"))
        mySqlCommand.Parameters("MultipeSearchID").Value = MultipeSearchID
        Try
            mySqlCommand.ExecuteNonQuery()
            AddNew = True
        Catch ex As OleDbException
            Dim s As String = ex.Message
            AddNew = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Clear runs first, but the requested key is written to _MultipleSearchToGroupID before the
    ''' query. After a miss, the key keeps the requested value and the other two properties are
    ''' Guid.Empty.
    ''' </summary>
    Public Function Fetch(ByVal MultipleSearchToGroupID As System.Guid) As Boolean
        Try
            Dim MyDataView As DataView
            Clear()
            OpenConnection()
            Dim mycommand As New System.Data.OleDb.OleDbCommand
            Dim mySqlstring As String
            mycommand.Connection = SqlConnection
            mycommand.CommandType = CommandType.Text
            _MultipleSearchToGroupID = MultipleSearchToGroupID
            If ClsGlobal.IsSqlServer() = False Then
                mySqlstring = "Select * From GroupToMultipleSearch" + " where 		MultipleSearchToGroupID = @MultipleSearchToGroupID"

            Else
                mySqlstring = "Select * From GroupToMultipleSearch" + " where " &
		"		MultipleSearchToGroupID = ?"
            End If

            mycommand = New System.Data.OleDb.OleDbCommand(mySqlstring, SqlConnection)
            mycommand.Parameters.Add(New System.Data.OleDb.OleDbParameter("MultipleSearchToGroupID", System.Data.OleDb.OleDbType.Guid, 8, "MultipleSearchToGroupID"))
            mycommand.Parameters("MultipleSearchToGroupID").Value = MultipleSearchToGroupID

            Dim MyDataAdapter As New System.Data.OleDb.OleDbDataAdapter(mycommand)
            Dim MyDataSet As New DataSet
            MyDataAdapter.Fill(MyDataSet)
            If MyDataSet.Tables.Count > 0 Then
                MyDataView = MyDataSet.Tables(0).DefaultView
                ' Only exactly one matching row counts as found. Zero rows return False, and so
                ' does a result with no table.
                If MyDataView.Count() = 1 Then
                    ' Each column goes through GuidConverter to text and back into a Guid. A
                    ' DBNull column leaves the Guid.Empty value set by Clear.
                    If Not IsDBNull(MyDataView(0)("MultipleSearchToGroupID")) Then
                        Dim myguidconverter As New System.ComponentModel.GuidConverter
                        MultipleSearchToGroupID = New System.Guid(myguidconverter.ConvertToString(MyDataView(0)("MultipleSearchToGroupID")))
                    End If
                    Dim mycryptocore As New CommonLib.CryptoCore
                    If Not IsDBNull(MyDataView(0)("UserGroupID")) Then
                        Dim myguidconverter As New System.ComponentModel.GuidConverter
                        UserGroupID = New System.Guid(myguidconverter.ConvertToString(MyDataView(0)("UserGroupID")))
                    End If
                    If Not IsDBNull(MyDataView(0)("MultipeSearchID")) Then
                        Dim myguidconverter As New System.ComponentModel.GuidConverter
                        MultipeSearchID = New System.Guid(myguidconverter.ConvertToString(MyDataView(0)("MultipeSearchID")))
                    End If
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
    ''' Has no body. Update and AddNew call it before writing, so any defaults set here would be
    ''' saved.
    ''' </summary>
    Public Sub DefaultRestore()
        '  This Subroutine resets all business databound variables to their default value, when appropiate
    End Sub


    ''' <summary>
    ''' Returns True unconditionally. When it returns False, Update and AddNew stop and return False
    ''' without touching the database.
    ''' </summary>
    Public Function CheckData() As Boolean
        Dim mybooleantoreturn As Boolean = True
        '  Perform Bussiness Rules Validation before Updating Here 
        Return mybooleantoreturn
    End Function

#Region " Properties "

    Public Property MultipleSearchToGroupID() As System.Guid
        Get
            Return _MultipleSearchToGroupID
        End Get
        Set(ByVal Value As System.Guid)
            _MultipleSearchToGroupID = Value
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

    Public Property MultipeSearchID() As System.Guid
        Get
            Return _MultipeSearchID
        End Get
        Set(ByVal Value As System.Guid)
            _MultipeSearchID = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Returns True and has no other effect.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean
        ' Insert Code in this function to Perform any Event
        ' Before Update Method
        Dim myreturn As Boolean = True
        Return myreturn
    End Function


    ''' <summary>
    ''' Deletes every row of the table with no condition and leaves the cached list unchanged.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim MySqlString As String
            '  Write the Sql Delete Command
            MySqlString = "Delete From GroupToMultipleSearch "
            Dim mySqlCommand As New System.Data.OleDb.OleDbCommand(MySqlString, SqlConnection)
            mySqlCommand.ExecuteNonQuery()
            DeleteAll = True
        Catch ex As OleDbException
            DeleteAll = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Deletes the row whose key equals the current MultipleSearchToGroupID and returns True even
    ''' when no row matched.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim MySqlString As String
            '  Write the Sql Delete Command
            MySqlString = "Delete From GroupToMultipleSearch" + " Where "
            If ClsGlobal.IsSqlServer() = False Then
                MySqlString &= " MultipleSearchToGroupID = @MultipleSearchToGroupID"
            Else
                MySqlString &= " MultipleSearchToGroupID = ?"
            End If
            Dim mySqlCommand As New System.Data.OleDb.OleDbCommand(MySqlString, SqlConnection)
            mySqlCommand.Parameters.Add(New System.Data.OleDb.OleDbParameter("MultipleSearchToGroupID", System.Data.OleDb.OleDbType.Guid, 8, "MultipleSearchToGroupID"))
            mySqlCommand.Parameters("MultipleSearchToGroupID").Value = MultipleSearchToGroupID
            mySqlCommand.ExecuteNonQuery()
            Delete = True
        Catch ex As OleDbException
            Delete = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Reads Max(MultipleSearchToGroupID) and converts it with Convert.ToInt32. Any exception, or a
    ''' result that is not exactly one row, gives 0, and Finally closes the connection in every
    ''' case.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim MyDataView As DataView
            Dim mycommand As New System.Data.OleDb.OleDbCommand
            Dim mySqlstring As String
            mycommand.Connection = SqlConnection
            mycommand.CommandType = CommandType.Text
            mySqlstring = "Select Max(MultipleSearchToGroupID) as MaxID From GroupToMultipleSearch"
            mycommand = New System.Data.OleDb.OleDbCommand(mySqlstring, SqlConnection)
            Dim MyDataAdapter As New System.Data.OleDb.OleDbDataAdapter(mycommand)
            Dim MyDataSet As New DataSet
            MyDataAdapter.Fill(MyDataSet)
            If MyDataSet.Tables.Count > 0 Then
                MyDataView = MyDataSet.Tables(0).DefaultView
                If MyDataView.Count() = 1 Then
                    Return Convert.ToInt32(MyDataView(0)("MaxID"))
                Else
                    Return 0
                End If
            End If
        Catch
            Return 0
        Finally
            Closeconnection()
        End Try

    End Function


    ''' <summary>
    ''' Uses the cached list, which may be older than the table. An empty list triggers
    ''' GetDefaulValues and AddNew, which inserts the current property values as a new row.
    ''' Otherwise the first listed row is loaded.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwGroupToMultipleSearch.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' The key is read through its text form and parsed back into a Guid before the row is fetched.
            FetchFirst = Fetch(New System.Guid(DvwGroupToMultipleSearch(0)("MultipleSearchToGroupID").ToString))
        End If

    End Function

#Region "default values"

    ''' <summary>
    ''' Has no body. Clear and FetchFirst call it, so defaults added here apply after every Clear
    ''' and before FetchFirst inserts a row.
    ''' </summary>
    Public Sub GetDefaulValues()

    End Sub

#End Region

    ''' <summary>
    ''' Sets all three keys to Guid.Empty and then applies GetDefaulValues.
    ''' </summary>
    Public Sub Clear()
        MultipleSearchToGroupID = System.Guid.Empty
        UserGroupID = System.Guid.Empty
        MultipeSearchID = System.Guid.Empty
        GetDefaulValues()
    End Sub


    ''' <summary>
    ''' Has no body and does nothing when called.
    ''' </summary>
    Public Sub SaveAll()
    End Sub

    ''' <summary>
    ''' Reloads the list, using SqlSpecial but no criteria, and replaces the cache.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListGroupToMultipleSearch()
    End Sub

    ''' <summary>
    ''' The getter loads the list once and then returns the cached view. The setter ignores its
    ''' value and only shows a message box.
    ''' </summary>
    Public Property DvwGroupToMultipleSearch() As DataView
        Get
            If GlDataView Is Nothing Then GlDataView = GetListGroupToMultipleSearch()
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property


    ''' <summary>
    ''' Read by AddNew to decide between the current key and a new Guid.
    ''' </summary>
    Public Property NoNewGuid() As Boolean
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
        Get
            Return _noNewguid
        End Get
    End Property

End Class
