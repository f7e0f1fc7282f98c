' Maps rows of the ContactLinkType table to an object with an ID, a link type text of up to 50
' characters and a default flag, and runs the table's list, fetch, insert, update and delete
' commands over OLE DB. Each database method calls OpenConnection first and Closeconnection last,
' and the _forcenew flag decides whether the connection is opened and closed here or is taken from
' GetConnection and left open. Fetch fills the properties from one row, and AddNew and Update
' write them back after CheckData and DefaultRestore have run. The list view is cached in
' GlDataView, and FetchFirst relies on it to load the first record or insert a blank one.
Imports System.Data
Imports System.Data.OleDb
Imports CommonLib

Public Class ClsContactLinkType
#Region " Declarations "
    Public XmlFileName As String
    ''' <summary>
    ''' Cached result of GetListContactLinkType; DvwContactLinkType fills it on first read and
    ''' ResetList refreshes it.
    ''' </summary>
    Private GlDataView As DataView
    '====================================================
    ' Public variables for every Field in DB
    '====================================================
    Private _ContactLinkTypeID As Long
    Private _LinkType As String = ""
    Private _DefaultValue As Boolean
    '====================================================
    '   Database variables
    '====================================================
    Public SqlConnection As New OleDbConnection
    Public ErrorMessage As String
    Public TheConnectionString As String
    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, OpenConnection creates and opens its own connection and Closeconnection closes
    ''' it; when False, the connection comes from GetConnection and Closeconnection leaves it open.
    ''' </summary>
    Private _forcenew As Boolean
    ''' <summary>
    ''' When set, replaces the whole base SELECT in GetListContactLinkType, and any criteria are
    ''' still appended after it.
    ''' </summary>
    Private _SqlSpecial As String = ""
    Private _noNewguid As Boolean
    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
        End Set
    End Property
#End Region

#Region " Special Functions first instanciate with Connection String "

    ''' <summary>
    ''' The flag sets _forcenew, so this caller can ask for a private connection that is closed
    ''' after each call.
    ''' </summary>
    Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        ConnectionStringDatabase = ConnectionString
    End Sub
    Sub New(ByVal ConnectionString As String)
        ConnectionStringDatabase = ConnectionString
    End Sub
    Sub New()

    End Sub
    ''' <summary>
    ''' Returns True only if the table holds at least one row; if the fill yields no table the
    ''' function returns its default False, and any exception closes the connection and returns
    ''' False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            Dim dvw As DataView
            'Connect to the database
            OpenConnection()

            Dim SqlCommand As New OleDbCommand
            Dim sqlAdapter As OleDbDataAdapter
            Dim SqlDataSet As DataSet


            'Grab a DataView with the first record
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            SqlCommand.CommandText = "Select Top 1 ContactLinkTypeID from ContactLinkType"
            sqlAdapter = New OleDbDataAdapter(SqlCommand)

            'Use a Data Set to fill the DataView
            SqlDataSet = New DataSet
            sqlAdapter.Fill(SqlDataSet)

            If SqlDataSet.Tables.Count > 0 Then
                dvw = SqlDataSet.Tables(0).DefaultView
                If dvw.Count > 0 Then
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
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property

#End Region

#Region " GetListContactLinkType "
    ''' <summary>
    ''' Builds the list query, runs it, caches the view in GlDataView and returns it, or Nothing if
    ''' the fill yields no table. For example, Criteria "LinkType = 'A'" with no SqlSpecial gives
    ''' "Select  ContactLinkType.* From ContactLinkType  Where LinkType = 'A'".
    ''' </summary>
    Public Function GetListContactLinkType(Optional ByVal Criteria As String = "") As DataView
        'This function fills a DataView object with records from
        '   the ContactLinkType table

        'Connect to the database
        OpenConnection()

        Dim SqlCommand As New OleDbCommand
        Dim sqlAdapter As OleDbDataAdapter
        Dim SqlDataSet As DataSet
        Dim StrSqlCommand As String

        'Grab a DataView with all the records
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        If SqlSpecial = "" Then

            StrSqlCommand = "Select  ContactLinkType.* "
            StrSqlCommand &= "From ContactLinkType "

        Else
            StrSqlCommand = SqlSpecial
        End If

        ' Criteria is pasted in as raw SQL text after " Where ", so a SqlSpecial that already has
        ' a WHERE clause would get a second one.
        If Not Criteria = "" Then
            StrSqlCommand &= " Where " & Criteria

        End If
        ' The SQL is sent unchanged when this object's connection string equals
        ' ConnectionDatabase(), and is passed through AdaptSql otherwise.
        If ConnectionStringDatabase = ConnectionDatabase() Then
            SqlCommand.CommandText = StrSqlCommand
        Else
            SqlCommand.CommandText = AdaptSql(StrSqlCommand)
        End If

        sqlAdapter = New OleDbDataAdapter(SqlCommand)

        'Use a Data Set to fill the DataView
        SqlDataSet = New DataSet
        sqlAdapter.Fill(SqlDataSet)

        If SqlDataSet.Tables.Count > 0 Then
            GetListContactLinkType = SqlDataSet.Tables(0).DefaultView
        End If
        GlDataView = GetListContactLinkType

        'Always close the connection
        Closeconnection()
        Return GetListContactLinkType
    End Function
#End Region

#Region "Closeconnection  - OpenConnection"

    ''' <summary>
    ''' Closes only when _forcenew is set, so a connection from GetConnection stays open for later
    ''' calls.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then SqlConnection.Close()
        End If
    End Function

    Private Sub OpenConnection()
        Dim _con As String
        ' The connection string is read only to check for "Server=tcp", a match forcing a private
        ' connection; the comparison is case-insensitive because both sides are upper-cased.
        If ConnectionStringDatabase = "" Then
            _con = GetConnectionString()
        Else
            _con = ConnectionStringDatabase
        End If
        If InStr(1, _con.ToUpper, "Server=tcp".ToUpper) <> 0 Then
            _forcenew = True
        End If
        If _forcenew Then
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                ' An empty ConnectionStringDatabase is filled from GetConnectionString here, so
                ' later calls reuse that string.
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = GetConnectionString()
                End If
                SqlConnection.ConnectionString = _
                            ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else

            If ConnectionStringDatabase <> "" Then
                SqlConnection = GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = GetConnection()
            End If

        End If

    End Sub

#End Region

#Region "Update - AddNew"

    ''' <summary>
    ''' Fails without touching the database when CheckData rejects the data, leaving the reason in
    ''' ErrorMessage. Only OleDbException is caught, so other errors reach the caller and skip
    ''' Closeconnection.
    ''' </summary>
    Public Function Update() As Boolean
        If CheckData() = False Then Return False
        Dim strSqlCommand As String
        ' Clears every row's default before the update, so that when this record is saved with
        ' DefaultValue True it is the only default left.
        DefaultRestore()
        Try
            Dim acC As New CryptoCore
            OpenConnection()
            strSqlCommand = "Update ContactLinkType Set"
            If IsSqlServer() = False Then

                strSqlCommand &= "[LinkType] = @LinkType,"
                strSqlCommand &= "[DefaultValue] = @DefaultValue"
            Else
                ' OLE DB binds ? placeholders by position, so the parameters below must be added
                ' in the same order: LinkType, DefaultValue, then the ID.
                strSqlCommand &= "[LinkType] = ?,"
                strSqlCommand &= "[DefaultValue] = ?"
            End If
            If IsSqlServer() = False Then _
        strSqlCommand &= " Where [ContactLinkTypeID] = @ContactLinkTypeID" _
        Else _
        strSqlCommand &= " Where [ContactLinkTypeID] = ?"
            Dim tempDbCommand As OleDbCommand = _
                New OleDbCommand(strSqlCommand, SqlConnection)


            tempDbCommand.Parameters.Add(New OleDbParameter("LinkType", OleDbType.VarWChar))
            ' The size of 50 matches the length limit in CheckData.
            tempDbCommand.Parameters("LinkType").Size = 50
            ' An empty LinkType is stored as NULL rather than as an empty string.
            If Not LinkType = "" Then
                tempDbCommand.Parameters("LinkType").Value = LinkType
            Else
                tempDbCommand.Parameters("LinkType").Value = DBNull.Value
            End If
            tempDbCommand.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
            tempDbCommand.Parameters("DefaultValue").Value = DefaultValue
            tempDbCommand.Parameters.Add(New OleDbParameter("ContactLinkTypeID", OleDbType.Integer))
            tempDbCommand.Parameters("ContactLinkTypeID").Value = ContactLinkTypeID
            tempDbCommand.ExecuteNonQuery()
            Update = True
        Catch sqlE As OleDbException
            Update = False
            ErrorMessage = sqlE.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts the current properties as a new row, clearing other defaults first through
    ''' DefaultRestore, and writes the new ID back into ContactLinkTypeID.
    ''' </summary>
    Public Function AddNew() As Boolean
        Dim strSqlCommand As String
        Dim tempDbCommand As OleDbCommand

        If CheckData() = False Then Return False

        DefaultRestore()
        Dim acC As New CryptoCore
        'Connect to the database
        OpenConnection()

        'Make the SQL Statment string with Insert command

        strSqlCommand = "Insert Into ContactLinkType (  [LinkType],  [DefaultValue])"

        If IsSqlServer() = False Then
            strSqlCommand &= "Values ( @LinkType ,  @DefaultValue )"
        Else
            strSqlCommand &= "Values ( ?,  ?)"
        End If

        'Create a new OleDbCommand Object passing the SQL string and Connection var
        tempDbCommand = New OleDbCommand(strSqlCommand, SqlConnection)


        tempDbCommand.Parameters.Add(New OleDbParameter("LinkType", OleDbType.VarWChar))
        tempDbCommand.Parameters("LinkType").Size = 50
        If Not LinkType = "" Then
            tempDbCommand.Parameters("LinkType").Value = LinkType
        Else
            tempDbCommand.Parameters("LinkType").Value = DBNull.Value
        End If
        tempDbCommand.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
        tempDbCommand.Parameters("DefaultValue").Value = DefaultValue
        Try
            tempDbCommand.ExecuteNonQuery()
            AddNew = True
            ' The new ID is read back as the last identity value created on this connection. If
            ' that read fails, the ID comes back as 0.
            Try
                ContactLinkTypeID = Convert.ToInt64(New OleDbCommand("Select @@IDENTITY", SqlConnection).ExecuteScalar())
            Catch
                ContactLinkTypeID = 0
            End Try
        Catch sqlE As OleDbException
            Dim msg As String
            msg = sqlE.Message
            AddNew = False
            ErrorMessage = sqlE.Message
        End Try

        Closeconnection()
    End Function
#End Region

#Region "Fetch"

    ''' <summary>
    ''' Clear runs first, so if no row or more than one row matches, the properties stay blank and
    ''' only the ID keeps the requested value. Returns False also when the fill yields no table.
    ''' </summary>
    Public Function Fetch(ByVal ContactLinkTypeID As Long) As Boolean
        Dim dvw As DataView

        Try
            Clear()
            OpenConnection()

            Dim SqlCommand As New OleDbCommand
            Dim sqlAdapter As OleDbDataAdapter
            Dim SqlDataSet As DataSet

            'Grab a DataView with the requested record
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            _ContactLinkTypeID = ContactLinkTypeID
            Dim strSqlCommand As String
            If IsSqlServer() = False Then
                strSqlCommand = "Select * From ContactLinkType where " & _
                    "		ContactLinkTypeID = @ContactLinkTypeID"
            Else
                strSqlCommand = "Select * From ContactLinkType where " & _
                    "		ContactLinkTypeID = ?"

            End If
            SqlCommand = New OleDbCommand(strSqlCommand, SqlConnection)
            ' The ID is bound as a Double; the Long value converts without loss for IDs below
            ' 2^53.
            SqlCommand.Parameters.Add(New OleDbParameter("@ContactLinkTypeID", OleDbType.Double, 0, "ContactLinkTypeID"))
            SqlCommand.Parameters("@ContactLinkTypeID").Value = ContactLinkTypeID
            sqlAdapter = New OleDbDataAdapter(SqlCommand)

            'Use a Data Set to fill the DataView
            SqlDataSet = New DataSet
            sqlAdapter.Fill(SqlDataSet)

            If SqlDataSet.Tables.Count > 0 Then
                dvw = SqlDataSet.Tables(0).DefaultView
                If dvw.Count = 1 Then
                    'Set the public variables
                    Dim acC As New CryptoCore
                    ' Each column is copied only when it is not NULL, so a NULL column keeps the
                    ' blank value set by Clear.
                    If Not IsDBNull(dvw(0)("ContactLinkTypeID")) Then _
                        Me.ContactLinkTypeID = Convert.ToInt32(dvw(0)("ContactLinkTypeID"))
                    If Not IsDBNull(dvw(0)("LinkType")) Then _
                        Me.LinkType = Convert.ToString(dvw(0)("LinkType"))
                    If Not IsDBNull(dvw(0)("DefaultValue")) Then _
                        Me.DefaultValue = Convert.ToBoolean(dvw(0)("DefaultValue"))

                    Fetch = True
                Else
                    Fetch = False
                End If
            End If

        Catch sqlE As OleDbException
            ErrorMessage = sqlE.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function
#End Region

#Region "DefaultRestore - CheckData"
    ''' <summary>
    ''' Resets the flag on every row in the table, this record's row included; AddNew and Update
    ''' then write this record's True flag back.
    ''' </summary>
    Public Sub DefaultRestore()
        If DefaultValue Then
            QueryNoView("Update ContactLinkType set DefaultValue = 0 ", ConnectionStringDatabase)
        End If
    End Sub

    ''' <summary>
    ''' LinkType never returns Nothing, so reading its Length cannot fail here; a text of 51
    ''' characters or more returns False.
    ''' </summary>
    Public Function CheckData() As Boolean

        'Validate that all required fields are good
        '  Return error message in ErrorMessage.
        If LinkType.Length > 50 Then _
            ErrorMessage = "LinkType can have maximum 50 characters" : Return False
        Return True
    End Function
#End Region

#Region "Public variables for every Field in DB"

    Public Property ContactLinkTypeID() As Long
        Get
            Return _ContactLinkTypeID
        End Get
        Set(ByVal Value As Long)
            _ContactLinkTypeID = Value
        End Set
    End Property

    Public Property LinkType() As String
        Get
            ' Turns a Nothing value into an empty string, so callers and CheckData always see a
            ' string.
            If _LinkType = Nothing Then _LinkType = ""
            Return _LinkType
        End Get
        Set(ByVal Value As String)
            _LinkType = Value
        End Set
    End Property

    Public Property DefaultValue() As Boolean
        Get
            Return _DefaultValue
        End Get
        Set(ByVal Value As Boolean)
            _DefaultValue = Value
        End Set
    End Property
#End Region

    Public Function BeforeUpdate() As Boolean
        BeforeUpdate = True
    End Function

#Region "Special Process"

    ''' <summary>
    ''' Removes every row in the table with no filter; the result says whether the command ran, not
    ''' how many rows were removed.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        'Will delete all ContactLinkType in ContactLinkType table
        Try
            OpenConnection()

            Dim strSqlCommand As String
            strSqlCommand = "Delete From ContactLinkType "

            Dim tempDbCommand As OleDbCommand = _
                New OleDbCommand(strSqlCommand, SqlConnection)
            tempDbCommand.ExecuteNonQuery()
            DeleteAll = True
        Catch sqlE As OleDbException
            DeleteAll = False
            ErrorMessage = sqlE.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes by the current ContactLinkTypeID property, so Fetch or AddNew must have set it; a
    ''' missing ID removes nothing and still returns True.
    ''' </summary>
    Public Function Delete() As Boolean

        'Delete this record
        Try
            OpenConnection()

            Dim strSqlCommand As String
            strSqlCommand = "Delete From ContactLinkType Where "
            If IsSqlServer() = False Then

                strSqlCommand &= " ContactLinkTypeID = @ContactLinkTypeID"
            Else
                strSqlCommand &= " ContactLinkTypeID = ?"

            End If
            Dim tempDbCommand As OleDbCommand = _
             New OleDbCommand(strSqlCommand, SqlConnection)
            tempDbCommand.Parameters.Add(New OleDbParameter("ContactLinkTypeID", OleDbType.Double, 0, "ContactLinkTypeID"))
            tempDbCommand.Parameters("ContactLinkTypeID").Value = ContactLinkTypeID
            tempDbCommand.ExecuteNonQuery()
            Delete = True
        Catch sqlE As OleDbException
            Delete = False
            ErrorMessage = sqlE.Message
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' On an empty table MAX returns NULL, Convert.ToInt32 throws, the empty Catch swallows it, and
    ''' the function returns 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Dim dvw As DataView

        Try
            OpenConnection()

            Dim SqlCommand As New OleDbCommand
            Dim sqlAdapter As OleDbDataAdapter
            Dim SqlDataSet As DataSet

            'Grab a DataView with the highest ID
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            Dim strSqlCommand As String
            strSqlCommand = "Select Max(ContactLinkTypeID) as MaxID From ContactLinkType"
            SqlCommand = New OleDbCommand(strSqlCommand, SqlConnection)
            sqlAdapter = New OleDbDataAdapter(SqlCommand)

            'Use a Data Set to fill the DataView
            SqlDataSet = New DataSet
            sqlAdapter.Fill(SqlDataSet)

            If SqlDataSet.Tables.Count > 0 Then
                dvw = SqlDataSet.Tables(0).DefaultView
                If dvw.Count = 1 Then
                    GetNewId = Convert.ToInt32(dvw(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If

        Catch
        End Try
        Closeconnection()
    End Function

#End Region

#Region "FetchFirst, Clear, GetDefaultValues, SaveAll"

    ''' <summary>
    ''' Reading DvwContactLinkType may run the list query and cache it. An empty table gets a new
    ''' blank record through AddNew; otherwise the first row in the cached view is loaded by its ID.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwContactLinkType.Count = 0 Then
            GetDefaulValues()

            FetchFirst = AddNew()


        Else
            ' The ID goes through CInt, so an ID above the Integer range would throw here.
            FetchFirst = Fetch(CInt(DvwContactLinkType(0)("ContactLinkTypeID")))
        End If
    End Function

    Public Sub GetDefaulValues()

    End Sub

    ''' <summary>
    ''' Resets all fields to their empty values and then applies GetDefaulValues, so defaults set
    ''' there take priority over the blanks.
    ''' </summary>
    Public Sub Clear()
        ContactLinkTypeID = 0
        LinkType = ""
        DefaultValue = False
        GetDefaulValues()
    End Sub

    Public Sub SaveAll()
    End Sub
#End Region

#Region "List "

    Public Sub ResetList()
        GlDataView = GetListContactLinkType()
    End Sub


    ''' <summary>
    ''' The view is built once and kept until ResetList runs, so rows added later do not show until
    ''' then; the setter ignores the value and only shows a message.
    ''' </summary>
    Public Property DvwContactLinkType() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListContactLinkType()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")

        End Set
    End Property

#End Region

#Region " Set Default Process "
    ''' <summary>
    ''' Sets the flag to False on every row; the SQL goes through AdaptSql with this object's
    ''' connection string so the literal False suits the target database.
    ''' </summary>
    Public Function PutDefaultOff() As Boolean

        Try
            OpenConnection()
            Dim strSqlCommand As String
            strSqlCommand = "Update ContactLinkType " & " Set"
            strSqlCommand &= "[DefaultValue] = False"
            strSqlCommand = AdaptSql(strSqlCommand, ConnectionStringDatabase)
            Dim tempDbCommand As OleDbCommand = _
                New OleDbCommand(strSqlCommand, SqlConnection)
            tempDbCommand.ExecuteNonQuery()
            PutDefaultOff = True
        Catch sqlE As OleDbException
            PutDefaultOff = False
            ErrorMessage = sqlE.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Returns the ID of the first row whose flag is set, or 0 when none is set; any error is
    ''' swallowed and also gives 0.
    ''' </summary>
    Public Function GetDefaultID() As Long
        Dim dvw As DataView

        Try
            OpenConnection()

            Dim SqlCommand As New OleDbCommand
            Dim sqlAdapter As OleDbDataAdapter
            Dim SqlDataSet As DataSet

            'Grab a DataView with the default record
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            Dim strSqlCommand As String
            strSqlCommand = "Select ContactLinkTypeID From ContactLinkType Where DefaultValue = true "
            strSqlCommand = AdaptSql(strSqlCommand, ConnectionStringDatabase)
            SqlCommand = New OleDbCommand(strSqlCommand, SqlConnection)
            sqlAdapter = New OleDbDataAdapter(SqlCommand)

            'Use a Data Set to fill the DataView
            SqlDataSet = New DataSet
            sqlAdapter.Fill(SqlDataSet)

            If SqlDataSet.Tables.Count > 0 Then
                dvw = SqlDataSet.Tables(0).DefaultView
                If dvw.Count > 0 Then
                    ' If more than one row is marked as default, the one that comes first in the
                    ' result is returned.
                    GetDefaultID = CType(dvw(0)("ContactLinkTypeID"), Long)
                Else
                    GetDefaultID = 0
                End If
            End If

        Catch
        End Try
        Closeconnection()

    End Function
#End Region

#Region "NoNewGuid"
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property
#End Region

End Class
