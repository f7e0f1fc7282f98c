Option Strict Off
Option Explicit On 
Imports System.ComponentModel
Imports System.Data.OleDb
Imports CommonLib

Public Class ClsPageSpecial

#Region "Declaration"
    ' Connection for Sql server
    Public XmlFileName As String 'full path to the xml file
    ''' <summary>
    ''' Cached result of the last GetListPageSpecial call; DvwPageSpecial fills it lazily, ResetList
    ''' and GetNewSequence refill it, and GetNewSequence also sets its Sort to Sequence.
    ''' </summary>
    Dim GlDataView As DataView
    Dim _PageSpecialID As Guid
    Dim _Name As String = ""
    Dim _Sequence As Long
    Dim _Code As String = ""
    Dim _Icon As String = ""
    Dim _Rights As String = ""
    Dim _Description As String = ""
    ''' <summary>
    ''' OpenConnection replaces this object on every call, either with a freshly opened
    ''' OleDbConnection or with the one returned by ClsGlobal.GetConnection.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    Public ErrorMessage As String
    Public TheConnectionString As String
    Dim _ConnectionStringDatabase As String = "" 'this property allows you to set from anywhere a specific
    ' connection string instead of getting it from the ClsGlobal module.

    Private _forcenew As Boolean   'this property will force
    ' a new connection with sql server.
    ' It comes in very handy when windows 2000 locks sql server

#End Region

#Region "ConnectionString"
    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal value As String)
            _ConnectionStringDatabase = value
        End Set
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Passing True for fore makes every operation open its own connection and close it afterwards.
    ''' OpenConnection can also turn this mode on by itself for any "Server=tcp" connection string.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String,
                   ByVal fore As Boolean)

        MyBase.New()
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' Uses the given connection string with the shared-connection mode, unless OpenConnection
    ''' later finds "Server=tcp" in it.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        MyBase.New()
        _ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' With no connection string, OpenConnection falls back to ClsGlobal.GetConnectionString or
    ''' ClsGlobal.GetConnection.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "List"
    ''' <summary>
    ''' Reads at most one key to decide whether the table holds any row. It returns False both for
    ''' an empty table and for any exception, so a caller cannot tell a failed query from an empty
    ''' table.
    ''' </summary>
    Function HasItems() As Boolean
        Dim MyView As DataView
        Dim MyCommand As New OleDbCommand
        Dim MyDataSet As DataSet
        Try

            OpenConnection()
            MyCommand.Connection = SqlConnection
            MyCommand.CommandType = CommandType.Text
            MyCommand.CommandText = "Select Top 1 PageSpecialID from PageSpecial"
            Dim MyDatAdapter As New OleDbDataAdapter(MyCommand)
            MyDataSet = New System.Data.DataSet
            MyDatAdapter.Fill(MyDataSet)
            ' If the fill returns no table at all, HasItems keeps the Boolean default of False.
            If MyDataSet.Tables.Count > 0 Then
                MyView = MyDataSet.Tables(0).DefaultView
                If MyView.Count > 0 Then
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

    Dim _SqlSpecial As String = ""
    ''' <summary>
    ''' When set, this text replaces the default "Select PageSpecial.* From PageSpecial" in
    ''' GetListPageSpecial. Any Criteria is still appended with " Where ", so the replacement text
    ''' must not already end in a WHERE clause when criteria are passed.
    ''' </summary>
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal value As String)
            _SqlSpecial = value
        End Set
    End Property
    ''' <summary>
    ''' Builds the select, fills a DataSet and returns the first table's DefaultView, also caching
    ''' it in GlDataView. Criteria is raw SQL text concatenated after " Where ". For example,
    ''' Criteria "Code = 'AB'" yields "Select  PageSpecial.* From PageSpecial  Where Code = 'AB'".
    ''' </summary>
    Function GetListPageSpecial(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim MyView As DataView
        GetListPageSpecial = Nothing
        Dim MyCommand As New OleDbCommand
        MyView = Nothing
        MyCommand.Connection = SqlConnection
        MyCommand.CommandType = CommandType.Text
        Dim MySql As String
        If SqlSpecial = "" Then
            MySql = "Select  PageSpecial.* "
            MySql += "From PageSpecial "
        Else
            MySql = SqlSpecial
        End If
        If Criteria <> "" Then
            MySql += " Where " & Criteria
        End If

        ' SQL runs unchanged only when this instance uses ClsGlobal.ConnectionDatabase. Every
        ' other connection string sends the text through ClsGlobal.AdaptSql first.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            MyCommand.CommandText = MySql
        Else
            MyCommand.CommandText = ClsGlobal.AdaptSql(MySql)
        End If

        Dim MyDatAdapter As New OleDbDataAdapter(MyCommand)
        Dim MyDataSet As DataSet = New System.Data.DataSet
        ' A failed fill closes the connection in forced mode and then rethrows, so unlike the
        ' other methods this one reports errors by exception, not through ErrorMessage.
        Try
            MyDatAdapter.Fill(MyDataSet)
        Catch
            Closeconnection()
            Throw
        End Try
        ' With no result table, both the return value and GlDataView become Nothing, and
        ' DvwPageSpecial will query again on its next read.
        If MyDataSet.Tables.Count > 0 Then
            MyView = MyDataSet.Tables(0).DefaultView
        End If
        GlDataView = MyView
        GetListPageSpecial = MyView
        Closeconnection()
    End Function

#End Region

#Region "Connections"

    ''' <summary>
    ''' Closes only in forced mode. Otherwise the connection obtained from ClsGlobal.GetConnection
    ''' is left as it is. The function declares no return type and sets no value.
    ''' </summary>
    Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function

    ''' <summary>
    ''' Must run before any command is built, because it may replace SqlConnection. Once _forcenew
    ''' is True it stays True for the life of the instance.
    ''' </summary>
    Private Sub OpenConnection()
        Dim TheConnection As String
        If ConnectionStringDatabase = "" Then
            TheConnection = ClsGlobal.GetConnectionString
        Else
            TheConnection = ConnectionStringDatabase
        End If

        ' Both sides are upper-cased, so "server=TCP" also switches this instance to forced mode.
        If InStr(1, TheConnection.ToUpper, "Server=tcp".ToUpper) <> 0 Then
            _forcenew = True
        End If

        If _forcenew Then 'this will force a new connection with
            ' sql server. Avoid typical 2000 problem
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                ' Copies the global connection string into ConnectionStringDatabase. From then on
                ' GetListPageSpecial compares that stored value with ClsGlobal.ConnectionDatabase.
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
                SqlConnection = ClsGlobal.GetConnection
            End If
        End If
    End Sub
#End Region

#Region "Update"
    ''' <summary>
    ''' Writes every field to the row whose key equals PageSpecialID. A key matching no row still
    ''' returns True, because the affected-row count is not checked.
    ''' </summary>
    Function Update() As Boolean
        ' CheckData stops the update when a length limit is exceeded and sets ErrorMessage.
        If CheckData() = False Then Return False
        ' DefaultRestore has no body, so this call leaves the fields unchanged.
        DefaultRestore()
        Try
            Dim myCoder As New CryptoCore
            OpenConnection()

            Dim MySql As String
            MySql = "Update PageSpecial Set"
            ' Non-SQL-Server databases get named @ markers and SQL Server gets ? markers. Both run
            ' through OleDb, which binds parameters by position, so the Parameters.Add calls below
            ' must keep the same order as the markers: Name, Sequence, Code, Icon, Rights,
            ' Description, then PageSpecialID.
            If ClsGlobal.IsSqlServer = False Then
                MySql += "[Name] = @Name,"
                MySql += "[Sequence] = @Sequence,"
                MySql += "[Code] = @Code,"
                MySql += "[Icon] = @Icon,"
                MySql += "[Rights] = @Rights,"
                MySql += "[Description] = @Description"
            Else
                MySql += "[Name] = ?,"
                MySql += "[Sequence] = ?,"
                MySql += "[Code] = ?,"
                MySql += "[Icon] = ?,"
                MySql += "[Rights] = ?,"
                MySql += "[Description] = ?"
            End If

            If ClsGlobal.IsSqlServer = False Then
                MySql += " Where [PageSpecialID] = @PageSpecialID"
            Else
                MySql += " Where [PageSpecialID] = ?"
            End If

            Dim SqlCommand As OleDbCommand
            SqlCommand = New OleDbCommand(MySql, SqlConnection)

            ' Empty strings are stored as NULL. Fetch skips NULL columns after Clear, so they come
            ' back as "".
            SqlCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            SqlCommand.Parameters("Name").Size = 50
            If Name <> "" Then
                SqlCommand.Parameters("Name").Value = Name
            Else
                SqlCommand.Parameters("Name").Value = DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
            SqlCommand.Parameters("Sequence").Value = Sequence

            SqlCommand.Parameters.Add(New OleDbParameter("Code", OleDbType.VarWChar))
            SqlCommand.Parameters("Code").Size = 5
            If Code <> "" Then
                SqlCommand.Parameters("Code").Value = Code
            Else
                SqlCommand.Parameters("Code").Value = DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDbParameter("Icon", OleDbType.VarWChar))
            SqlCommand.Parameters("Icon").Size = 50
            If Icon <> "" Then
                SqlCommand.Parameters("Icon").Value = Icon
            Else
                SqlCommand.Parameters("Icon").Value = DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDbParameter("Rights", OleDbType.VarWChar))
            SqlCommand.Parameters("Rights").Size = 5
            If Rights <> "" Then
                SqlCommand.Parameters("Rights").Value = Rights
            Else
                SqlCommand.Parameters("Rights").Value = DBNull.Value
            End If

            ' Description has no length check in CheckData and no fixed Size here, unlike the 50
            ' and 5 limits on the other text fields.
            SqlCommand.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
            SqlCommand.Parameters("Description").Size = 0
            If Description <> "" Then
                SqlCommand.Parameters("Description").Value = Description
            Else
                SqlCommand.Parameters("Description").Value = DBNull.Value
            End If


            SqlCommand.Parameters.Add(New OleDbParameter("PageSpecialID", OleDbType.Guid, 8, "PageSpecialID"))

            SqlCommand.Parameters("PageSpecialID").Value = PageSpecialID

            SqlCommand.ExecuteNonQuery()
            Update = True

        Catch em As OleDbException
            Update = False
            ErrorMessage = em.Message
        End Try
        Closeconnection()
    End Function
#End Region

#Region "Add"
    ''' <summary>
    ''' Inserts a new row with the next free Sequence and, unless NoNewGuid is set, a fresh key. It
    ''' returns False with ErrorMessage set when validation or execution fails.
    ''' </summary>
    Function AddNew() As Boolean
        If CheckData() = False Then Return False
        DefaultRestore()
        Dim MyCoder As New CryptoCore
        OpenConnection()
        ' The incoming Sequence is always overwritten. GetNewSequence reloads the list and may
        ' close the connection in forced mode, which is why OpenConnection is called again on the
        ' next line.
        Sequence = GetNewSequence()
        OpenConnection()
        Dim MySql As String
        MySql = "Insert Into PageSpecial ("
        MySql += "  [PageSpecialID],"
        MySql += "  [Name],"
        MySql += "  [Sequence],"
        MySql += "  [Code],"
        MySql += "  [Icon],"
        MySql += "  [Rights],"
        MySql += "  [Description])"

        If ClsGlobal.IsSqlServer = False Then
            ' Marker order must match the column list and the order of Parameters.Add below, since
            ' OleDb binds by position.
            MySql += "Values ( @PageSpecialID ,"
            MySql += "  @Name ,"
            MySql += "  @Sequence ,"
            MySql += "  @Code ,"
            MySql += "  @Icon ,"
            MySql += "  @Rights ,"
            MySql += "  @Description )"
        Else
            MySql += "Values ( ?, "
            MySql += " ?, "
            MySql += " ?, "
            MySql += " ?, "
            MySql += " ?, "
            MySql += " ?, "
            MySql += " ?)"
        End If

        Dim SqlCommand As OleDbCommand
        SqlCommand = New OleDbCommand(MySql, SqlConnection)

        SqlCommand.Parameters.Add(New OleDbParameter("PageSpecialID", OleDbType.Guid, 8, "PageSpecialID"))
        ' With NoNewGuid True, the caller's PageSpecialID is inserted as given. Otherwise a new
        ' Guid is generated and written back to PageSpecialID, so the caller can read the key
        ' after the insert.
        If NoNewGuid = True Then
            SqlCommand.Parameters("PageSpecialID").Value = PageSpecialID
        Else
            Dim MyGuid As Guid
            MyGuid = Guid.NewGuid
            SqlCommand.Parameters("PageSpecialID").Value = MyGuid
            PageSpecialID = MyGuid
        End If

        SqlCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        SqlCommand.Parameters("Name").Size = 50
        If Name <> "" Then
            SqlCommand.Parameters("Name").Value = Name
        Else
            SqlCommand.Parameters("Name").Value = DBNull.Value
        End If


        SqlCommand.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        SqlCommand.Parameters("Sequence").Value = Sequence

        SqlCommand.Parameters.Add(New OleDbParameter("Code", OleDbType.VarWChar))
        SqlCommand.Parameters("Code").Size = 5
        If Code <> "" Then
            SqlCommand.Parameters("Code").Value = Code
        Else
            SqlCommand.Parameters("Code").Value = DBNull.Value
        End If


        SqlCommand.Parameters.Add(New OleDbParameter("Icon", OleDbType.VarWChar))
        SqlCommand.Parameters("Icon").Size = 50
        If Icon <> "" Then
            SqlCommand.Parameters("Icon").Value = Icon
        Else
            SqlCommand.Parameters("Icon").Value = DBNull.Value
        End If


        SqlCommand.Parameters.Add(New OleDbParameter("Rights", OleDbType.VarWChar))
        SqlCommand.Parameters("Rights").Size = 5
        If Rights <> "" Then
            SqlCommand.Parameters("Rights").Value = Rights
        Else
            SqlCommand.Parameters("Rights").Value = DBNull.Value
        End If


        SqlCommand.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        SqlCommand.Parameters("Description").Size = 0
        If Description <> "" Then
            SqlCommand.Parameters("Description").Value = Description
        Else
            SqlCommand.Parameters("Description").Value = DBNull.Value
        End If


        ' Only the ExecuteNonQuery step is guarded. Errors while opening the connection or
        ' building the command propagate to the caller.
        Dim MyStr As String
        Try
            SqlCommand.ExecuteNonQuery()
            AddNew = True
        Catch em As OleDbException
            MyStr = em.Message
            AddNew = False
            ErrorMessage = em.Message
        End Try
        Closeconnection()
    End Function
#End Region

#Region "Fetch"
    ''' <summary>
    ''' Loads one row by key into the properties. It returns True only when exactly one row matches,
    ''' and False for none, for several or on an OleDbException.
    ''' </summary>
    Function Fetch(ByVal PageSpecialID As Guid) As Boolean
        Try
            ' Clear runs first, so any column that is NULL in the database leaves its property at
            ' the cleared default ("" or 0).
            Clear()
            OpenConnection()
            Dim MyView As DataView
            Dim MyCommand As New OleDbCommand
            MyView = Nothing
            MyCommand.Connection = SqlConnection
            MyCommand.CommandType = CommandType.Text
            ' The requested key is stored before the query, so PageSpecialID holds it even when no
            ' row is found.
            _PageSpecialID = PageSpecialID
            Dim MySql As String
            If ClsGlobal.IsSqlServer = False Then
                MySql = "Select * From PageSpecial where "
                MySql += vbTab & vbTab & "PageSpecialID = @PageSpecialID"
            Else
                MySql = "Select * From PageSpecial where "
                MySql += vbTab & vbTab & "PageSpecialID = ?"
            End If

            Dim mycmd As New OleDbCommand(MySql, SqlConnection)
            mycmd.Parameters.Add(New OleDbParameter("PageSpecialID", OleDbType.Guid, 8, "PageSpecialID"))
            mycmd.Parameters("PageSpecialID").Value = PageSpecialID
            Dim MyDatAdapter As New OleDbDataAdapter(mycmd)
            Dim MyDataSet As DataSet = New System.Data.DataSet
            MyDatAdapter.Fill(MyDataSet)
            If MyDataSet.Tables.Count > 0 Then
                MyView = MyDataSet.Tables(0).DefaultView
                If MyView.Count = 1 Then

                    If Not IsDBNull(MyView(0)("PageSpecialID")) Then
                        Dim MyGuidConverter As New GuidConverter
                        ' Converts the column value to text and back to a Guid, whatever form the
                        ' provider returned for the key.
                        PageSpecialID = New Guid(MyGuidConverter.ConvertToString(MyView(0)("PageSpecialID")))
                    End If
                    If Not IsDBNull(MyView(0)("Name")) Then
                        Name = Convert.ToString(MyView(0)("Name"))
                    End If
                    If Not IsDBNull(MyView(0)("Sequence")) Then
                        Sequence = Convert.ToInt32(MyView(0)("Sequence"))
                    End If
                    If Not IsDBNull(MyView(0)("Code")) Then
                        Code = Convert.ToString(MyView(0)("Code"))
                    End If
                    If Not IsDBNull(MyView(0)("Icon")) Then
                        Icon = Convert.ToString(MyView(0)("Icon"))
                    End If
                    If Not IsDBNull(MyView(0)("Rights")) Then
                        Rights = Convert.ToString(MyView(0)("Rights"))
                    End If
                    If Not IsDBNull(MyView(0)("Description")) Then
                        Description = Convert.ToString(MyView(0)("Description"))
                    End If
                    Dim MyCoder As New CryptoCore
                    Fetch = True
                Else
                    Fetch = False
                End If
            End If
        Catch em As OleDbException
            ErrorMessage = em.Message
            Fetch = False
        End Try
        ' Reached after a caught OleDbException as well. Other exception types escape before this
        ' close.
        Closeconnection()
    End Function
#End Region

#Region "DefaultValues"
    Sub DefaultRestore()

    End Sub
#End Region

#Region "CheckData"
    ''' <summary>
    ''' Limits match the parameter sizes used by Update and AddNew (Name and Icon 50, Code and
    ''' Rights 5). Only the first violation found is reported in ErrorMessage. The getters turn
    ''' Nothing into "", so Length is never taken on a null string.
    ''' </summary>
    Function CheckData() As Boolean
        If Name.Length > 50 Then
            ErrorMessage = "Name can have maximum 50 characters"
            Return False
        End If
        If Code.Length > 5 Then
            ErrorMessage = "Code can have maximum 5 characters"
            Return False
        End If
        If Icon.Length > 50 Then
            ErrorMessage = "Icon can have maximum 50 characters"
            Return False
        End If
        If Rights.Length > 5 Then
            ErrorMessage = "Rights can have maximum 5 characters"
            Return False
        End If

        Return True
    End Function
#End Region

#Region "Properties"
    Public Property PageSpecialID() As Guid
        Get
            Return _PageSpecialID
        End Get
        Set(ByVal value As Guid)
            _PageSpecialID = value
        End Set
    End Property
    Public Property Name() As String
        Get
            ' A Nothing backing field reads as "", so callers and CheckData can compare and
            ' measure the value without null checks.
            If _Name = Nothing Then
                _Name = ""
            End If
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    ''' <summary>
    ''' Long in memory, but Update and AddNew send it as OleDbType.Integer and Fetch reads it with
    ''' Convert.ToInt32.
    ''' </summary>
    Public Property Sequence() As Long
        Get
            Return _Sequence
        End Get
        Set(ByVal value As Long)
            _Sequence = value
        End Set
    End Property
    Public Property Code() As String
        Get
            If _Code = Nothing Then
                _Code = ""
            End If
            Return _Code
        End Get
        Set(ByVal value As String)
            _Code = value
        End Set
    End Property
    Public Property Icon() As String
        Get
            If _Icon = Nothing Then
                _Icon = ""
            End If
            Return _Icon
        End Get
        Set(ByVal value As String)
            _Icon = value
        End Set
    End Property
    Public Property Rights() As String
        Get
            If _Rights = Nothing Then
                _Rights = ""
            End If
            Return _Rights
        End Get
        Set(ByVal value As String)
            _Rights = value
        End Set
    End Property
    Public Property Description() As String
        Get
            If _Description = Nothing Then
                _Description = ""
            End If
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property
#End Region

#Region "Before Update"
    ''' <summary>
    ''' Always returns True.
    ''' </summary>
    Function BeforeUpdate() As Boolean
        Dim MyResult As Boolean = True

        Return MyResult
    End Function
#End Region

#Region "Delete All"
    ''' <summary>
    ''' Removes every row of PageSpecial with no condition. It returns False and sets ErrorMessage
    ''' only on an OleDbException.
    ''' </summary>
    Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim MySql As String
            MySql = "Delete From PageSpecial "

            Dim SqlCommand As OleDbCommand
            SqlCommand = New OleDbCommand(MySql, SqlConnection)

            SqlCommand.ExecuteNonQuery()
            DeleteAll = True
        Catch em As OleDbException
            DeleteAll = False
            ErrorMessage = em.Message
        End Try
        Closeconnection()
    End Function
#End Region

#Region "Delete"
    ''' <summary>
    ''' Deletes by the current PageSpecialID, not by a parameter. As with Update, a key matching no
    ''' row still returns True.
    ''' </summary>
    Function Delete() As Boolean
        Try
            OpenConnection()
            Dim MySql As String
            MySql = "Delete From PageSpecial Where "

            If ClsGlobal.IsSqlServer = False Then
                MySql += " PageSpecialID = @PageSpecialID"
            Else
                MySql += " PageSpecialID = ?"
            End If

            Dim SqlCommand As OleDbCommand
            SqlCommand = New OleDbCommand(MySql, SqlConnection)

            SqlCommand.Parameters.Add(New OleDbParameter("PageSpecialID", OleDbType.Guid, 8, "PageSpecialID"))
            SqlCommand.Parameters("PageSpecialID").Value = PageSpecialID

            SqlCommand.ExecuteNonQuery()
            Delete = True
        Catch em As OleDbException
            Delete = False
            ErrorMessage = em.Message
        End Try
        Closeconnection()
    End Function
#End Region

#Region "GetNewId"
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim MyView As DataView
            Dim MyCommand As New OleDbCommand
            MyView = Nothing
            MyCommand.Connection = SqlConnection
            MyCommand.CommandType = CommandType.Text
            Dim MySql As String
            MySql = "Select Max(PageSpecialID) as MaxID From PageSpecial"
            Dim mycmd As New OleDbCommand(MySql, SqlConnection)
            Dim MyDatAdapter As New OleDbDataAdapter(mycmd)
            Dim MyDataSet As DataSet = New System.Data.DataSet
            MyDatAdapter.Fill(MyDataSet)
            If MyDataSet.Tables.Count > 0 Then
                MyView = MyDataSet.Tables(0).DefaultView
                If MyView.Count = 1 Then
                    GetNewId = Convert.ToInt32(MyView(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch ex As Exception
        End Try
        Closeconnection()
    End Function
#End Region

#Region "FetchFirst"
    ''' <summary>
    ''' Loads the first row of DvwPageSpecial. When the list is empty, it inserts a new record with
    ''' default values, and that record becomes the current one.
    ''' </summary>
    Function FetchFirst() As Boolean
        If DvwPageSpecial.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' The first row depends on the view's current Sort. After GetNewSequence has run, that
            ' is the row with the lowest Sequence.
            FetchFirst = Fetch(New Guid(DvwPageSpecial(0)("PageSpecialID").ToString))
        End If
    End Function

#End Region
 
#Region "GetDefaultValues"
    ''' <summary>
    ''' Only Sequence is given a default; text fields keep whatever Clear or the caller set.
    ''' </summary>
    Sub GetDefaulValues()
        Sequence = Convert.ToInt32(0)
    End Sub
#End Region

#Region "Clear"
    ''' <summary>
    ''' Resets every property to its empty value and re-applies the defaults. Fetch relies on this
    ''' so that values from a previous record do not leak into the next one.
    ''' </summary>
    Sub Clear()
        PageSpecialID = Guid.Empty
        Name = ""
        Sequence = 0
        Code = ""
        Icon = ""
        Rights = ""
        Description = ""
        GetDefaulValues()
    End Sub
#End Region

#Region "SaveAll"
    Sub SaveAll()
        'All Upates are done in the edit grid themselves
    End Sub
#End Region
 
#Region "ResetList"
    ''' <summary>
    ''' Forces a fresh query with no criteria, still using SqlSpecial when it is set, and replaces
    ''' the cached view.
    ''' </summary>
    Sub ResetList()
        GlDataView = GetListPageSpecial("")
    End Sub
#End Region

#Region "Dvw"
    ''' <summary>
    ''' Loads the list on first read and then returns the cache until ResetList or GetNewSequence
    ''' refreshes it.
    ''' </summary>
    Property DvwPageSpecial() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListPageSpecial("")
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            ' Assignments are discarded; the setter only shows a message box.
            MsgBox("Unexpected")
        End Set
    End Property
#End Region

#Region "Sequence"
    ''' <summary>
    ''' Returns the highest Sequence in a freshly loaded list plus one, or 1 when the table is
    ''' empty. For stored sequences 3, 7 and 1, sorting gives 1, 3, 7, and the result is 7 + 1 = 8.
    ''' </summary>
    Private Function GetNewSequence() As Long
        Try
            ResetList()
            OpenConnection()
            ' Exit Try jumps past End Try, so Closeconnection still runs for the empty-table case.
            If GlDataView.Count = 0 Then
                GetNewSequence = 1
                Exit Try
            End If
            ' This sort stays on the cached GlDataView, which changes the row order DvwPageSpecial
            ' and FetchFirst see afterwards.
            GlDataView.Sort = "Sequence"
            GetNewSequence = Convert.ToInt64(GlDataView(GlDataView.Count - 1)("Sequence"))
            GetNewSequence = GetNewSequence + 1

        Catch em As Exception
            ' Errors are shown in a message box instead of being returned. The function then
            ' yields 0 unless a value was already assigned.
            MsgBox(em.Message)
        End Try
        Closeconnection()
    End Function
#End Region

#Region "newguid"
    Dim _noNewguid As Boolean

    ''' <summary>
    ''' Set to True before AddNew to insert under the PageSpecialID already assigned instead of a
    ''' generated one.
    ''' </summary>
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal value As Boolean)
            _noNewguid = value
        End Set
    End Property
#End Region

End Class
