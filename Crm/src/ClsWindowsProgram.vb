' Maps one row of the WindowsProgram table onto properties and reads, inserts, updates and deletes
' that row through OLE DB. It also runs list and group queries over the same table. Database
' methods open through OpenConnection and finish with Closeconnection; between them, _forcenew
' decides whether the instance opens and closes its own connection or takes one from
' ClsGlobal.GetConnection and leaves it open. Writes run CheckData first, then bind the property
' values as positional parameters, turning empty strings into DBNull. Fetch reverses this after
' Clear, so missing or null columns fall back to defaults. The list query result is cached in
' GlDataView, and AddNew takes the next Sequence from a freshly loaded copy of that cache.
Imports System
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb

Public Class ClsWindowsProgram
    Public XmlFileName As String
    ''' <summary>
    ''' Cached result of GetListWindowsProgram. DvwWindowsProgram fills it on first read, ResetList
    ''' reloads it, and GetNewSequence sorts it in place by Sequence.
    ''' </summary>
    Private GlDataView As DataView
    Private _WindowProgramID As Guid
    Private _Name As String = ""
    Private _FileName As String = ""
    Private _Description As String = ""
    Private _StartUpMap As String = ""
    Private _Arguments As String = ""
    Private _Action As String = ""
    Private _InstallationFile As String = ""
    Private _InstallationKey As String = ""
    Private _PrivateItem As Boolean
    Private _UserID As Guid
    Private _GroupID As Guid
    Private _Sequence As Long
    Private _ImageBlock As String = ""
    Private _Hidden As Boolean
    Private _FavoriteID As Boolean
    ''' <summary>
    ''' Replaced in OpenConnection, either by a new connection the instance owns or by the one
    ''' ClsGlobal.GetConnection returns, so callers should not hold on to the original object.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    Public ErrorMessage As String
    Public TheConnectionString As String
    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, OpenConnection opens a private connection and Closeconnection closes it. Once
    ''' OpenConnection sets it for a "Server=tcp" connection string, nothing in this class sets it
    ''' back to False.
    ''' </summary>
    Private _forcenew As Boolean
    ''' <summary>
    ''' When not empty, replaces the built-in select in GetListWindowsProgram. Any Criteria is still
    ''' appended after it with " Where ".
    ''' </summary>
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' Read by AddNew: True keeps the current WindowProgramID as the new key instead of generating
    ''' one; ImportDataView turns it on for the length of its loop.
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
    ''' The fore argument sets _forcenew up front, so Closeconnection closes the connection after
    ''' each call even when the connection string does not contain "Server=tcp".
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub
    Public Sub New(ByVal ConnectionString As String)
        _ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' Leaves ConnectionStringDatabase empty, so OpenConnection falls back to
    ''' ClsGlobal.GetConnectionString.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Reports whether the table has at least one row by fetching a single key with Top 1. Any
    ''' exception closes the connection and yields False, and so does a fill that returns no table,
    ''' because the function's default value is False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()

            Dim SqlDataView As DataView
            Dim Sqlcommand As New OleDbCommand()
            Dim SqlDataAdapter As OleDbDataAdapter
            Dim SqlDataSet As DataSet
            Sqlcommand.Connection = SqlConnection
            Sqlcommand.CommandType = CommandType.Text

            Sqlcommand.CommandText = "Select Top 1 WindowProgramID from WindowsProgram"
            SqlDataAdapter = New OleDbDataAdapter(Sqlcommand)
            SqlDataSet = New DataSet
            SqlDataAdapter.Fill(SqlDataSet)
            If SqlDataSet.Tables.Count > 0 Then
                SqlDataView = SqlDataSet.Tables(0).DefaultView
                If SqlDataView.Count > 0 Then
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
    ''' <summary>
    ''' Returns every WindowsProgram row with its group name from a left join, so programs without a
    ''' matching group still appear with a null GroupsGroupName. The result is also stored in
    ''' GlDataView. If Fill throws, the connection is closed and the exception is rethrown; if no
    ''' table comes back, the result is Nothing.
    ''' </summary>
    Public Function GetListWindowsProgram(Optional ByVal Criteria As String = "") As DataView
        Dim SqlDataView As DataView
        OpenConnection()
        Dim Sqlcommand As New OleDbCommand()
        SqlDataView = Nothing

        Sqlcommand.Connection = SqlConnection
        Sqlcommand.CommandType = CommandType.Text
        Dim SqlExec As String
        Dim SqlDataAdapter As OleDbDataAdapter
        Dim SqlDataSet As DataSet
        If SqlSpecial = "" Then
            SqlExec = "Select  WindowsProgram.* "


            SqlExec += ", Groups.GroupName as GroupsGroupName "

            SqlExec += " From  WindowsProgram "

            SqlExec += " left join  Groups on WindowsProgram.GroupID = Groups.GroupID "

        Else
            SqlExec = SqlSpecial
        End If
        ' Criteria is raw SQL text appended after " Where ", for example "Hidden = False". It is
        ' not parameterised, so callers must pass valid SQL for the target database.
        If Criteria <> "" Then
            SqlExec = SqlExec & " Where " & Criteria
        End If
        ' For users who are not administrators, the finished statement is handed to ClsCriteria
        ' with the table and key column, and whatever its SqlOutput returns is run instead.
        If user.Administrator = False Then
            Dim Cri As New ClsCriteria(SqlExec)
            Cri.AddWhere("WindowsProgram", "WindowProgramID")
            SqlExec = Cri.SqlOutput
        End If
        ' ClsGlobal.AdaptSql is skipped only when this instance points at the same database that
        ' ClsGlobal.ConnectionDatabase returns; any other connection string gets the adapted text.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase() Then
            Sqlcommand.CommandText = SqlExec
        Else
            Sqlcommand.CommandText = ClsGlobal.AdaptSql(SqlExec)
        End If
        SqlDataAdapter = New OleDbDataAdapter(Sqlcommand)
        SqlDataSet = New DataSet
        Try
            SqlDataAdapter.Fill(SqlDataSet)
        Catch
            Closeconnection()
            Throw
        End Try
        If SqlDataSet.Tables.Count > 0 Then
            SqlDataView = SqlDataSet.Tables(0).DefaultView
        End If
        GlDataView = SqlDataView
        Closeconnection()
        Return SqlDataView

    End Function
    ''' <summary>
    ''' Closes the connection only when _forcenew is set. A connection taken from
    ''' ClsGlobal.GetConnection is left open for its other users.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function
    ''' <summary>
    ''' Picks the connection string (the instance's own, otherwise ClsGlobal.GetConnectionString)
    ''' and decides who owns the connection. Example: a string containing "server=TCP:host"
    ''' upper-cases to contain "SERVER=TCP", so _forcenew becomes True.
    ''' </summary>
    Private Sub OpenConnection()
        Dim Tsql As String
        If ConnectionStringDatabase = "" Then
            Tsql = ClsGlobal.GetConnectionString()
        Else
            Tsql = ConnectionStringDatabase
        End If
        If InStr(1, Tsql.ToUpper, "Server=tcp".ToUpper) <> 0 Then
            _forcenew = True
        End If
        ' In the forced branch the current connection is reused if it is already open. Only a
        ' closed one is replaced by a fresh OleDbConnection, so nested calls within one method do
        ' not reopen it.
        If _forcenew Then
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                ' The fallback string is stored back into ConnectionStringDatabase, so later calls
                ' on this instance no longer consult ClsGlobal for it.
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString()
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            ' Without _forcenew the connection comes from ClsGlobal.GetConnection. This class then
            ' neither opens nor closes it, leaving that to ClsGlobal.
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes all properties back to the row whose key is WindowProgramID. Returns False without
    ''' touching the database when CheckData fails, and returns False with ErrorMessage set on an
    ''' OleDbException. A key that matches no row still returns True, because the affected row count
    ''' is not checked.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then
            Return False
        End If
        DefaultRestore()
        Try
            Dim objCrypto As CommonLib.CryptoCore = New CommonLib.CryptoCore
            OpenConnection()
            Dim SqlExec As String
            SqlExec = "Update WindowsProgram Set"
            ' The two branches differ only in placeholder style: named @ markers in one, ? in the
            ' other. OLE DB binds by position in both cases, so the Parameters.Add calls below
            ' must stay in exactly the column order written here, followed by the key.
            If ClsGlobal.IsSqlServer() = False Then
                SqlExec += "[Name] = @Name,"
                SqlExec += "[FileName] = @FileName,"
                SqlExec += "[Description] = @Description,"
                SqlExec += "[StartUpMap] = @StartUpMap,"
                SqlExec += "[Arguments] = @Arguments,"
                SqlExec += "[Action] = @Action,"
                SqlExec += "[InstallationFile] = @InstallationFile,"
                SqlExec += "[InstallationKey] = @InstallationKey,"
                SqlExec += "[PrivateItem] = @PrivateItem,"
                SqlExec += "[UserID] = @UserID,"
                SqlExec += "[GroupID] = @GroupID,"
                SqlExec += "[Sequence] = @Sequence,"
                SqlExec += "[ImageBlock] = @ImageBlock,"
                SqlExec += "[Hidden] = @Hidden,"
                SqlExec += "[FavoriteID] = @FavoriteID"


            Else
                SqlExec += "[Name] = ?,"
                SqlExec += "[FileName] = ?,"
                SqlExec += "[Description] = ?,"
                SqlExec += "[StartUpMap] = ?,"
                SqlExec += "[Arguments] = ?,"
                SqlExec += "[Action] = ?,"
                SqlExec += "[InstallationFile] = ?,"
                SqlExec += "[InstallationKey] = ?,"
                SqlExec += "[PrivateItem] = ?,"
                SqlExec += "[UserID] = ?,"
                SqlExec += "[GroupID] = ?,"
                SqlExec += "[Sequence] = ?,"
                SqlExec += "[ImageBlock] = ?,"
                SqlExec += "[Hidden] = ?,"
                SqlExec += "[FavoriteID] = ?"


            End If

            If ClsGlobal.IsSqlServer() = False Then
                SqlExec += " Where [WindowProgramID] = @WindowProgramID"
            Else
                SqlExec += " Where [WindowProgramID] = ?"
            End If
            ' Parameter sizes below match the limits in CheckData (for example 250 for Name and 50
            ' for Action). A value that passed CheckData therefore fits its parameter.
            Dim SqlCommand As New OleDbCommand(SqlExec, SqlConnection)

            SqlCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            SqlCommand.Parameters("Name").Size = 250
            ' An empty string is stored as NULL, not as "". Fetch turns NULL back into "", so a
            ' blank property survives a save and reload unchanged.
            If Name <> "" Then
                SqlCommand.Parameters("Name").Value = Name
            Else
                SqlCommand.Parameters("Name").Value = DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDbParameter("FileName", OleDbType.VarWChar))
            SqlCommand.Parameters("FileName").Size = 250
            If FileName <> "" Then
                SqlCommand.Parameters("FileName").Value = FileName
            Else
                SqlCommand.Parameters("FileName").Value = DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
            ' Description has size 0 and no check in CheckData, so it is the one text column sent
            ' without a length limit from this class.
            SqlCommand.Parameters("Description").Size = 0
            If Description <> "" Then
                SqlCommand.Parameters("Description").Value = Description
            Else
                SqlCommand.Parameters("Description").Value = DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDbParameter("StartUpMap", OleDbType.VarWChar))
            SqlCommand.Parameters("StartUpMap").Size = 250
            If StartUpMap <> "" Then
                SqlCommand.Parameters("StartUpMap").Value = StartUpMap
            Else
                SqlCommand.Parameters("StartUpMap").Value = DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDbParameter("Arguments", OleDbType.VarWChar))
            SqlCommand.Parameters("Arguments").Size = 100
            If Arguments <> "" Then
                SqlCommand.Parameters("Arguments").Value = Arguments
            Else
                SqlCommand.Parameters("Arguments").Value = DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDbParameter("Action", OleDbType.VarWChar))
            SqlCommand.Parameters("Action").Size = 50
            If Action <> "" Then
                SqlCommand.Parameters("Action").Value = Action
            Else
                SqlCommand.Parameters("Action").Value = DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDbParameter("InstallationFile", OleDbType.VarWChar))
            SqlCommand.Parameters("InstallationFile").Size = 250
            If InstallationFile <> "" Then
                SqlCommand.Parameters("InstallationFile").Value = InstallationFile
            Else
                SqlCommand.Parameters("InstallationFile").Value = DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDbParameter("InstallationKey", OleDbType.VarWChar))
            SqlCommand.Parameters("InstallationKey").Size = 50
            If InstallationKey <> "" Then
                SqlCommand.Parameters("InstallationKey").Value = InstallationKey
            Else
                SqlCommand.Parameters("InstallationKey").Value = DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
            SqlCommand.Parameters("PrivateItem").Value = PrivateItem

            SqlCommand.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
            SqlCommand.Parameters("UserID").Value = UserID

            SqlCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
            SqlCommand.Parameters("GroupID").Value = GroupID

            SqlCommand.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
            SqlCommand.Parameters("Sequence").Value = Sequence

            SqlCommand.Parameters.Add(New OleDbParameter("ImageBlock", OleDbType.VarWChar))
            SqlCommand.Parameters("ImageBlock").Size = 255
            If ImageBlock <> "" Then
                SqlCommand.Parameters("ImageBlock").Value = ImageBlock
            Else
                SqlCommand.Parameters("ImageBlock").Value = DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDbParameter("Hidden", OleDbType.Boolean))
            SqlCommand.Parameters("Hidden").Value = Hidden

            SqlCommand.Parameters.Add(New OleDbParameter("FavoriteID", OleDbType.Boolean))
            SqlCommand.Parameters("FavoriteID").Value = FavoriteID

            SqlCommand.Parameters.Add(New OleDbParameter("WindowProgramID", OleDbType.Guid, 8, "WindowProgramID"))
            SqlCommand.Parameters("WindowProgramID").Value = WindowProgramID

            SqlCommand.ExecuteNonQuery()
            Update = True
        Catch ex As OleDbException
            Update = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Inserts the current property values as a new row. Sequence is replaced by one more than the
    ''' highest listed Sequence, and WindowProgramID is either kept (NoNewGuid) or newly generated
    ''' and written back. Returns False on CheckData failure or on an OleDbException, with
    ''' ErrorMessage set in that case.
    ''' </summary>
    Public Function AddNew() As Boolean
        Dim SqlExec As String
        If Not CheckData() Then
            Return False
        End If
        DefaultRestore()
        Dim objCrypto As CommonLib.CryptoCore = New CommonLib.CryptoCore
        OpenConnection()
        ' Example: listed sequences 1, 3 and 7 give 8 here, and an empty list gives 1. Any value
        ' the caller put in Sequence is overwritten.
        Sequence = GetNewSequence()
        ' GetNewSequence ends with Closeconnection, which closes a forced connection. Opening
        ' again here makes sure the insert runs on an open connection.
        OpenConnection()
        SqlExec = "Insert Into WindowsProgram (  [WindowProgramID],  [Name],  [FileName],  [Description],  [StartUpMap],  [Arguments],  [Action],  [InstallationFile],  [InstallationKey],  [PrivateItem],  [UserID],  [GroupID],  [Sequence],  [ImageBlock],  [Hidden],  [FavoriteID])"
        If ClsGlobal.IsSqlServer() = False Then
            SqlExec += "Values ( @WindowProgramID ,  @Name ,  @FileName ,  @Description ,  @StartUpMap ,  @Arguments ,  @Action ,  @InstallationFile ,  @InstallationKey ,  @PrivateItem ,  @UserID ,  @GroupID ,  @Sequence ,  @ImageBlock ,  @Hidden ,  @FavoriteID )"
        Else
            ' Sixteen ? markers, in the same order as the column list above and the Parameters.Add
            ' calls below.
            SqlExec += "Values ( ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?)"
        End If
        Dim SqlCommand As New OleDbCommand(SqlExec, SqlConnection)
        SqlCommand.Parameters.Add(New OleDbParameter("WindowProgramID", OleDbType.Guid, 8, "WindowProgramID"))
        ' With NoNewGuid the caller's key is inserted as is, so a key that already exists makes
        ' the insert fail. Otherwise the generated key is copied into WindowProgramID, so a
        ' following Update or Delete targets the new row.
        If NoNewGuid Then
            SqlCommand.Parameters("WindowProgramID").Value = WindowProgramID
        Else
            Dim id As New Guid
            id = Guid.NewGuid
            SqlCommand.Parameters("WindowProgramID").Value = id
            WindowProgramID = id
        End If

        SqlCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        SqlCommand.Parameters("Name").Size = 250
        If Name <> "" Then
            SqlCommand.Parameters("Name").Value = Name
        Else
            SqlCommand.Parameters("Name").Value = DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDbParameter("FileName", OleDbType.VarWChar))
        SqlCommand.Parameters("FileName").Size = 250
        If FileName <> "" Then
            SqlCommand.Parameters("FileName").Value = FileName
        Else
            SqlCommand.Parameters("FileName").Value = DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        SqlCommand.Parameters("Description").Size = 0
        If Description <> "" Then
            SqlCommand.Parameters("Description").Value = Description
        Else
            SqlCommand.Parameters("Description").Value = DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDbParameter("StartUpMap", OleDbType.VarWChar))
        SqlCommand.Parameters("StartUpMap").Size = 250
        If StartUpMap <> "" Then
            SqlCommand.Parameters("StartUpMap").Value = StartUpMap
        Else
            SqlCommand.Parameters("StartUpMap").Value = DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDbParameter("Arguments", OleDbType.VarWChar))
        SqlCommand.Parameters("Arguments").Size = 100
        If Arguments <> "" Then
            SqlCommand.Parameters("Arguments").Value = Arguments
        Else
            SqlCommand.Parameters("Arguments").Value = DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDbParameter("Action", OleDbType.VarWChar))
        SqlCommand.Parameters("Action").Size = 50
        If Action <> "" Then
            SqlCommand.Parameters("Action").Value = Action
        Else
            SqlCommand.Parameters("Action").Value = DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDbParameter("InstallationFile", OleDbType.VarWChar))
        SqlCommand.Parameters("InstallationFile").Size = 250
        If InstallationFile <> "" Then
            SqlCommand.Parameters("InstallationFile").Value = InstallationFile
        Else
            SqlCommand.Parameters("InstallationFile").Value = DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDbParameter("InstallationKey", OleDbType.VarWChar))
        SqlCommand.Parameters("InstallationKey").Size = 50
        If InstallationKey <> "" Then
            SqlCommand.Parameters("InstallationKey").Value = InstallationKey
        Else
            SqlCommand.Parameters("InstallationKey").Value = DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
        SqlCommand.Parameters("PrivateItem").Value = PrivateItem

        SqlCommand.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
        SqlCommand.Parameters("UserID").Value = UserID

        SqlCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
        SqlCommand.Parameters("GroupID").Value = GroupID

        SqlCommand.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        SqlCommand.Parameters("Sequence").Value = Sequence

        SqlCommand.Parameters.Add(New OleDbParameter("ImageBlock", OleDbType.VarWChar))
        SqlCommand.Parameters("ImageBlock").Size = 255
        If ImageBlock <> "" Then
            SqlCommand.Parameters("ImageBlock").Value = ImageBlock
        Else
            SqlCommand.Parameters("ImageBlock").Value = DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDbParameter("Hidden", OleDbType.Boolean))
        SqlCommand.Parameters("Hidden").Value = Hidden

        SqlCommand.Parameters.Add(New OleDbParameter("FavoriteID", OleDbType.Boolean))
        SqlCommand.Parameters("FavoriteID").Value = FavoriteID

        Try
            SqlCommand.ExecuteNonQuery()
            AddNew = True
        Catch ex As OleDbException
            Dim strError As String
            strError = ex.Message
            AddNew = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Loads the row with the given key into the properties and returns True only when exactly one
    ''' row matches. On zero rows the properties stay cleared, except that WindowProgramID already
    ''' holds the requested key. An OleDbException sets ErrorMessage and returns False.
    ''' </summary>
    Public Function Fetch(ByVal WindowProgramID As Guid) As Boolean
        Try
            ' Clearing first means a column that is NULL in the database leaves its property at
            ' the Clear default ("" , False, Guid.Empty or 0) instead of a value from an earlier
            ' fetch.
            Clear()
            OpenConnection()
            Dim SqlExec As String
            Dim Sqlcommand As New OleDbCommand()
            Sqlcommand.Connection = SqlConnection
            Sqlcommand.CommandType = CommandType.Text
            ' Set before the query runs, so the instance keeps the requested key even when no row
            ' is found.
            _WindowProgramID = WindowProgramID
            If ClsGlobal.IsSqlServer() = False Then
                SqlExec = "Select * From WindowsProgram where " &
                vbTab & vbTab & "WindowProgramID = @WindowProgramID"
            Else
                SqlExec = "Select * From WindowsProgram where " &
                vbTab & vbTab & "WindowProgramID = ?"
            End If
            Sqlcommand = New OleDbCommand(SqlExec, SqlConnection)
            Sqlcommand.Parameters.Add(New OleDbParameter("WindowProgramID", OleDbType.Guid, 8, "WindowProgramID"))
            Sqlcommand.Parameters("WindowProgramID").Value = WindowProgramID
            Dim SqlDataAdapter As OleDbDataAdapter
            Dim SqlDataSet As DataSet
            Dim SqlDataView As DataView
            SqlDataAdapter = New OleDbDataAdapter(Sqlcommand)
            SqlDataSet = New DataSet
            SqlDataAdapter.Fill(SqlDataSet)
            If SqlDataSet.Tables.Count > 0 Then
                SqlDataView = SqlDataSet.Tables(0).DefaultView
                If SqlDataView.Count = 1 Then
                    If Not IsDBNull(SqlDataView(0)("WindowProgramID")) Then
                        ' The column value is turned into text by GuidConverter and parsed back
                        ' into a Guid. The same pattern is used for UserID and GroupID below.
                        Dim s As New ComponentModel.GuidConverter
                        WindowProgramID = New Guid(s.ConvertToString(
                        SqlDataView(0)("WindowProgramID")))
                    End If

                    If Not IsDBNull(SqlDataView(0)("Name")) Then
                        Name = Convert.ToString(SqlDataView(0)("Name"))
                    End If

                    If Not IsDBNull(SqlDataView(0)("FileName")) Then
                        FileName = Convert.ToString(SqlDataView(0)("FileName"))
                    End If

                    If Not IsDBNull(SqlDataView(0)("Description")) Then
                        Description = Convert.ToString(SqlDataView(0)("Description"))
                    End If

                    If Not IsDBNull(SqlDataView(0)("StartUpMap")) Then
                        StartUpMap = Convert.ToString(SqlDataView(0)("StartUpMap"))
                    End If

                    If Not IsDBNull(SqlDataView(0)("Arguments")) Then
                        Arguments = Convert.ToString(SqlDataView(0)("Arguments"))
                    End If

                    If Not IsDBNull(SqlDataView(0)("Action")) Then
                        Action = Convert.ToString(SqlDataView(0)("Action"))
                    End If

                    If Not IsDBNull(SqlDataView(0)("InstallationFile")) Then
                        InstallationFile = Convert.ToString(SqlDataView(0)("InstallationFile"))
                    End If

                    If Not IsDBNull(SqlDataView(0)("InstallationKey")) Then
                        InstallationKey = Convert.ToString(SqlDataView(0)("InstallationKey"))
                    End If

                    If Not IsDBNull(SqlDataView(0)("PrivateItem")) Then
                        PrivateItem = Convert.ToBoolean(SqlDataView(0)("PrivateItem"))
                    End If

                    If Not IsDBNull(SqlDataView(0)("UserID")) Then
                        Dim s As New ComponentModel.GuidConverter
                        UserID = New Guid(s.ConvertToString(
                        SqlDataView(0)("UserID")))
                    End If

                    If Not IsDBNull(SqlDataView(0)("GroupID")) Then
                        Dim s As New ComponentModel.GuidConverter
                        GroupID = New Guid(s.ConvertToString(
                        SqlDataView(0)("GroupID")))
                    End If

                    If Not IsDBNull(SqlDataView(0)("Sequence")) Then
                        Sequence = Convert.ToInt32(SqlDataView(0)("Sequence"))
                    End If

                    If Not IsDBNull(SqlDataView(0)("ImageBlock")) Then
                        ImageBlock = Convert.ToString(SqlDataView(0)("ImageBlock"))
                    End If

                    If Not IsDBNull(SqlDataView(0)("Hidden")) Then
                        Hidden = Convert.ToBoolean(SqlDataView(0)("Hidden"))
                    End If

                    If Not IsDBNull(SqlDataView(0)("FavoriteID")) Then
                        FavoriteID = Convert.ToBoolean(SqlDataView(0)("FavoriteID"))
                    End If

                    Dim objCrypto As CommonLib.CryptoCore = New CommonLib.CryptoCore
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
    ''' Checks text lengths against the column limits used as parameter sizes in Update and AddNew,
    ''' and stops at the first violation. Example: a 251-character Name sets "Name can have maximum
    ''' 250 characters" and returns False without checking the rest. Description is not checked.
    ''' </summary>
    Public Function CheckData() As Boolean
        If Name.Length > 250 Then
            ErrorMessage = "Name can have maximum 250 characters"
            Return False
        End If

        If FileName.Length > 250 Then
            ErrorMessage = "FileName can have maximum 250 characters"
            Return False
        End If

        If StartUpMap.Length > 250 Then
            ErrorMessage = "StartUpMap can have maximum 250 characters"
            Return False
        End If

        If Arguments.Length > 100 Then
            ErrorMessage = "Arguments can have maximum 100 characters"
            Return False
        End If

        If Action.Length > 50 Then
            ErrorMessage = "Action can have maximum 50 characters"
            Return False
        End If

        If InstallationFile.Length > 250 Then
            ErrorMessage = "InstallationFile can have maximum 250 characters"
            Return False
        End If

        If InstallationKey.Length > 50 Then
            ErrorMessage = "InstallationKey can have maximum 50 characters"
            Return False
        End If

        If ImageBlock.Length > 255 Then
            ErrorMessage = "ImageBlock can have maximum 255 characters"
            Return False
        End If

        Return True
    End Function

    Public Property WindowProgramID() As Guid
        Get
            Return _WindowProgramID
        End Get
        Set(ByVal Value As Guid)
            _WindowProgramID = Value
        End Set
    End Property

    ''' <summary>
    ''' Like the other string properties, the getter turns a Nothing backing field into "".
    ''' CheckData and the writers can therefore call .Length and compare with "" without a null
    ''' check.
    ''' </summary>
    Public Property Name() As String
        Get
            If _Name = Nothing Then
                _Name = ""
            End If
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            If _FileName = Nothing Then
                _FileName = ""
            End If
            Return _FileName
        End Get
        Set(ByVal Value As String)
            _FileName = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            If _Description = Nothing Then
                _Description = ""
            End If
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public Property StartUpMap() As String
        Get
            If _StartUpMap = Nothing Then
                _StartUpMap = ""
            End If
            Return _StartUpMap
        End Get
        Set(ByVal Value As String)
            _StartUpMap = Value
        End Set
    End Property

    Public Property Arguments() As String
        Get
            If _Arguments = Nothing Then
                _Arguments = ""
            End If
            Return _Arguments
        End Get
        Set(ByVal Value As String)
            _Arguments = Value
        End Set
    End Property

    Public Property Action() As String
        Get
            If _Action = Nothing Then
                _Action = ""
            End If
            Return _Action
        End Get
        Set(ByVal Value As String)
            _Action = Value
        End Set
    End Property

    Public Property InstallationFile() As String
        Get
            If _InstallationFile = Nothing Then
                _InstallationFile = ""
            End If
            Return _InstallationFile
        End Get
        Set(ByVal Value As String)
            _InstallationFile = Value
        End Set
    End Property

    Public Property InstallationKey() As String
        Get
            If _InstallationKey = Nothing Then
                _InstallationKey = ""
            End If
            Return _InstallationKey
        End Get
        Set(ByVal Value As String)
            _InstallationKey = Value
        End Set
    End Property

    Public Property PrivateItem() As Boolean
        Get
            Return _PrivateItem
        End Get
        Set(ByVal Value As Boolean)
            _PrivateItem = Value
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

    Public Property GroupID() As Guid
        Get
            Return _GroupID
        End Get
        Set(ByVal Value As Guid)
            _GroupID = Value
        End Set
    End Property

    Public Property Sequence() As Long
        Get
            Return _Sequence
        End Get
        Set(ByVal Value As Long)
            _Sequence = Value
        End Set
    End Property

    Public Property ImageBlock() As String
        Get
            If _ImageBlock = Nothing Then
                _ImageBlock = ""
            End If
            Return _ImageBlock
        End Get
        Set(ByVal Value As String)
            _ImageBlock = Value
        End Set
    End Property

    Public Property Hidden() As Boolean
        Get
            Return _Hidden
        End Get
        Set(ByVal Value As Boolean)
            _Hidden = Value
        End Set
    End Property

    Public Property FavoriteID() As Boolean
        Get
            Return _FavoriteID
        End Get
        Set(ByVal Value As Boolean)
            _FavoriteID = Value
        End Set
    End Property


    Public Function BeforeUpdate() As Boolean
        Dim RetVal As Boolean = True

        Return RetVal


    End Function

    ''' <summary>
    ''' Removes every row with no user or group filter. The statement is sent unchanged, without
    ''' passing through ClsGlobal.AdaptSql, in a form both Jet and SQL Server take.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim SqlExec As String
            SqlExec = "Delete From WindowsProgram "
            Dim SqlCommand As New OleDbCommand(SqlExec, SqlConnection)
            SqlCommand.ExecuteNonQuery()
            DeleteAll = True
        Catch ex As OleDbException
            DeleteAll = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Deletes the row whose key is the current WindowProgramID. Returns True even when no row
    ''' matched, and returns False with ErrorMessage set on an OleDbException. The property values
    ''' are left unchanged.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim SqlExec As String
            SqlExec = "Delete From WindowsProgram Where "
            If ClsGlobal.IsSqlServer() = False Then
                SqlExec += " WindowProgramID = @WindowProgramID"
            Else
                SqlExec += " WindowProgramID = ?"
            End If
            Dim SqlCommand As New OleDbCommand(SqlExec, SqlConnection)
            SqlCommand.Parameters.Add(New OleDbParameter("WindowProgramID", OleDbType.Guid, 8, "WindowProgramID"))
            SqlCommand.Parameters("WindowProgramID").Value = WindowProgramID
            SqlCommand.ExecuteNonQuery()
            Delete = True
        Catch ex As OleDbException
            Delete = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()

    End Function

    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim SqlDataView As DataView
            Dim Sqlcommand As New OleDbCommand()
            Sqlcommand.Connection = SqlConnection
            Sqlcommand.CommandType = CommandType.Text
            Dim SqlExec As String
            SqlExec = "Select Max(WindowProgramID) as MaxID From WindowsProgram"
            Sqlcommand = New OleDbCommand(SqlExec, SqlConnection)

            Dim SqlDataAdapter As OleDbDataAdapter
            Dim SqlDataSet As DataSet
            SqlDataAdapter = New OleDbDataAdapter(Sqlcommand)
            SqlDataSet = New DataSet
            SqlDataAdapter.Fill(SqlDataSet)
            If SqlDataSet.Tables.Count > 0 Then
                SqlDataView = SqlDataSet.Tables(0).DefaultView
                If SqlDataView.Count = 1 Then
                    GetNewId = Convert.ToInt32(SqlDataView(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
        Closeconnection()

    End Function
    ''' <summary>
    ''' Loads the first listed program, or creates one when the list is empty. In the empty case,
    ''' GetDefaulValues sets Sequence to 0, but AddNew then replaces it: GetNewSequence sees an
    ''' empty list and returns 1, so the inserted row gets Sequence 1 along with whatever other
    ''' property values the instance currently holds.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwWindowsProgram.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' Takes row 0 of the cached view in its current order. If GetNewSequence has run on
            ' this instance, that view is sorted by Sequence, so row 0 is the lowest Sequence.
            FetchFirst = Fetch(New Guid(DvwWindowsProgram(0)("WindowProgramID").ToString))
        End If
    End Function
    ''' <summary>
    ''' The only default currently applied; Clear and FetchFirst both rely on it.
    ''' </summary>
    Public Sub GetDefaulValues()

        Sequence = 0
    End Sub

    ''' <summary>
    ''' Resets every property to its empty value and then reapplies GetDefaulValues. Fetch calls it
    ''' first so that fields it does not fill keep these values.
    ''' </summary>
    Public Sub Clear()
        WindowProgramID = Guid.Empty
        Name = ""
        FileName = ""
        Description = ""
        StartUpMap = ""
        Arguments = ""
        Action = ""
        InstallationFile = ""
        InstallationKey = ""
        PrivateItem = False
        UserID = Guid.Empty
        GroupID = Guid.Empty
        Sequence = 0
        ImageBlock = ""
        Hidden = False
        FavoriteID = False
        GetDefaulValues()
    End Sub
    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Forces a reload, so rows added or deleted since the last load show up in DvwWindowsProgram.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListWindowsProgram("")
    End Sub
    ''' <summary>
    ''' Loads the list lazily on first read and returns the same cached view afterwards; call
    ''' ResetList to refresh it.
    ''' </summary>
    Public Property DvwWindowsProgram() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListWindowsProgram("")
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected", MsgBoxStyle.OkOnly)
        End Set
    End Property
    ''' <summary>
    ''' Reloads the list and returns its highest Sequence plus one, or 1 when the list is empty. The
    ''' maximum is taken over the rows GetListWindowsProgram returns, so it includes any filtering
    ''' applied for non-administrators or through SqlSpecial. On an exception the message is shown
    ''' in a box and the result stays 0.
    ''' </summary>
    Private Function GetNewSequence() As Long
        Try
            ResetList()
            OpenConnection()
            If GlDataView.Count = 0 Then
                GetNewSequence = 1
                Exit Try
            End If
            ' The sort is ascending, so after it the last row of the view holds the largest
            ' Sequence.
            GlDataView.Sort = "Sequence"
            GetNewSequence = Convert.ToInt64(GlDataView.Item(GlDataView.Count - 1)("Sequence"))
            GetNewSequence = GetNewSequence + 1
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Returns True when at least one row has exactly this Name. The argument shadows the Name
    ''' property, so the instance's own Name is not used. A Nothing argument is searched as "".
    ''' </summary>
    Public Function ExistsName(ByVal Name As String) As Boolean
        Try
            OpenConnection()
            Dim Sqlcommand As New OleDbCommand()
            Sqlcommand.Connection = SqlConnection
            Sqlcommand.CommandType = CommandType.Text
            Dim SqlExec As String
            If ClsGlobal.IsSqlServer() = False Then
                SqlExec = "Select [Name] From WindowsProgram" &
                    " where Name = @Name"
            Else
                SqlExec = "Select [Name] From WindowsProgram" &
                    " where Name = ?"
            End If
            Sqlcommand = New OleDbCommand(SqlExec, SqlConnection)
            Sqlcommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            Sqlcommand.Parameters("Name").Value = If(Name, "")
            Dim SqlDataAdapter As OleDbDataAdapter
            Dim SqlDataSet As DataSet
            SqlDataAdapter = New OleDbDataAdapter(Sqlcommand)
            SqlDataSet = New DataSet
            SqlDataAdapter.Fill(SqlDataSet)
            ' A result with any rows means the name exists; duplicate rows still give a single
            ' True.
            If SqlDataSet.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Returns the distinct group names of programs that have a group, in the order of their first
    ''' program's Sequence. Example: rows (Sequence 1, "A"), (2, "B"), (3, "A") give ["A", "B"].
    ''' Null names are skipped.
    ''' </summary>
    Public Function GrGroupName(ByVal NoHidden As Boolean) As List(Of String)

        OpenConnection()
        Dim SqlDataView As DataView
        Dim Sqlcommand As New OleDbCommand()
        Dim MyHashtable As New Hashtable

        Dim mylist As New List(Of String)
        Sqlcommand.Connection = SqlConnection
        Sqlcommand.CommandType = CommandType.Text
        Dim SqlExec As String
        SqlExec = " Select GroupName From  " &
        " WindowsProgram inner join Groups on WindowsProgram.GroupID = Groups.GroupID "
        ' The filter is literal SQL text "False", and the whole statement passes through
        ' ClsGlobal.AdaptSql before it runs.
        If NoHidden Then
            SqlExec += " where Hidden = " & "False "
        End If
        SqlExec += " order by Sequence "
        SqlExec = ClsGlobal.AdaptSql(SqlExec)
        Sqlcommand = New OleDbCommand(SqlExec, SqlConnection)
        Dim SqlDataAdapter As OleDbDataAdapter
        Dim SqlDataSet As DataSet
        SqlDataAdapter = New OleDbDataAdapter(Sqlcommand)
        SqlDataSet = New DataSet
        SqlDataAdapter.Fill(SqlDataSet)
        If SqlDataSet.Tables.Count > 0 Then
            SqlDataView = SqlDataSet.Tables(0).DefaultView
            For i = 0 To SqlDataView.Count - 1
                If Not IsDBNull(SqlDataView(i)("GroupName")) AndAlso Not mylist.Contains(CStr(SqlDataView(i)("GroupName"))) Then
                    mylist.Add(CStr(SqlDataView(i)("GroupName")))
                End If
            Next
        End If

        Closeconnection()
        Return mylist
    End Function


    ''' <summary>
    ''' Returns one row per group that has at least one program, ordered by GroupName. With
    ''' NoHidden, hidden joins the grouping and the having clause keeps only non-hidden rows.
    ''' Example: a group with one hidden and one visible program appears once, and a group with only
    ''' hidden programs does not appear.
    ''' </summary>
    Public Function GetGroupName(ByVal NoHidden As Boolean) As DataView
        OpenConnection()
        Dim SqlDataView As DataView = Nothing
        Dim Sqlcommand As New OleDbCommand()
        Dim MyHashtable As New Hashtable

        Sqlcommand.Connection = SqlConnection
        Sqlcommand.CommandType = CommandType.Text
        Dim SqlExec As String
        If NoHidden Then
            SqlExec = " Select Groups.GroupID, GroupName, hidden "
            SqlExec += " From  Groups  "
            SqlExec += " Inner join  " &
            "WindowsProgram  on WindowsProgram.GroupID = Groups.GroupID " &
            " Group by Groups.GroupID, GroupName  , hidden having hidden = false order by GroupName"

        Else
            SqlExec = " Select Groups.GroupID, GroupName From  Groups  "
            SqlExec += " Inner join  " &
            "WindowsProgram  on WindowsProgram.GroupID = Groups.GroupID " &
            " Group by Groups.GroupID, GroupName order by GroupName"
        End If
        SqlExec = ClsGlobal.AdaptSql(SqlExec)
        Sqlcommand = New OleDbCommand(SqlExec, SqlConnection)
        Dim SqlDataAdapter As OleDbDataAdapter
        Dim SqlDataSet As DataSet
        SqlDataAdapter = New OleDbDataAdapter(Sqlcommand)
        SqlDataSet = New DataSet
        SqlDataAdapter.Fill(SqlDataSet)
        If SqlDataSet.Tables.Count > 0 Then
            SqlDataView = SqlDataSet.Tables(0).DefaultView
        End If

        Closeconnection()
        Return SqlDataView

    End Function
    ''' <summary>
    ''' Inserts each row of Dvw whose WindowProgramID does not already exist, keeping the row's own
    ''' key. Rows whose key Fetch finds are skipped, not updated. Each row must carry a
    ''' WindowProgramID that CStr and the Guid constructor accept, because it is read before any
    ''' column check.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        NoNewGuid = True
        For i = 0 To Dvw.Count - 1
            WindowProgramID = New Guid(CStr(Dvw(i)("WindowProgramID")))

            ' A failed Fetch leaves the properties cleared (with the key set), so columns that are
            ' missing or null in Dvw are inserted with the Clear defaults.
            If Not Fetch(WindowProgramID) Then
                If FieldExist("WindowProgramID", Dvw) Then
                    If Not IsDBNull(Dvw(i)("WindowProgramID")) Then
                        WindowProgramID = New Guid(CStr(Dvw(i)("WindowProgramID")))
                    End If
                End If

                If FieldExist("Name", Dvw) Then
                    If Not IsDBNull(Dvw(i)("Name")) Then
                        ' Assigned through implicit conversion from the row's Object value. This
                        ' relies on the column holding something convertible to the property type,
                        ' here and in the other assignments below.
                        Name = Dvw(i)("Name")
                    End If
                End If

                If FieldExist("FileName", Dvw) Then
                    If Not IsDBNull(Dvw(i)("FileName")) Then
                        FileName = Dvw(i)("FileName")
                    End If
                End If

                If FieldExist("Description", Dvw) Then
                    If Not IsDBNull(Dvw(i)("Description")) Then
                        Description = Dvw(i)("Description")
                    End If
                End If

                If FieldExist("StartUpMap", Dvw) Then
                    If Not IsDBNull(Dvw(i)("StartUpMap")) Then
                        StartUpMap = Dvw(i)("StartUpMap")
                    End If
                End If

                If FieldExist("Arguments", Dvw) Then
                    If Not IsDBNull(Dvw(i)("Arguments")) Then
                        Arguments = Dvw(i)("Arguments")
                    End If
                End If

                If FieldExist("Action", Dvw) Then
                    If Not IsDBNull(Dvw(i)("Action")) Then
                        Action = Dvw(i)("Action")
                    End If
                End If

                If FieldExist("InstallationFile", Dvw) Then
                    If Not IsDBNull(Dvw(i)("InstallationFile")) Then
                        InstallationFile = Dvw(i)("InstallationFile")
                    End If
                End If

                If FieldExist("InstallationKey", Dvw) Then
                    If Not IsDBNull(Dvw(i)("InstallationKey")) Then
                        InstallationKey = Dvw(i)("InstallationKey")
                    End If
                End If

                If FieldExist("PrivateItem", Dvw) Then
                    If Not IsDBNull(Dvw(i)("PrivateItem")) Then
                        PrivateItem = Dvw(i)("PrivateItem")
                    End If
                End If

                If FieldExist("UserID", Dvw) Then
                    If Not IsDBNull(Dvw(i)("UserID")) Then
                        UserID = New Guid(CStr(Dvw(i)("UserID")))
                    End If
                End If

                If FieldExist("GroupID", Dvw) Then
                    If Not IsDBNull(Dvw(i)("GroupID")) Then
                        GroupID = New Guid(CStr(Dvw(i)("GroupID")))
                    End If
                End If

                If FieldExist("Sequence", Dvw) Then
                    If Not IsDBNull(Dvw(i)("Sequence")) Then
                        Sequence = Dvw(i)("Sequence")
                    End If
                End If

                If FieldExist("ImageBlock", Dvw) Then
                    If Not IsDBNull(Dvw(i)("ImageBlock")) Then
                        ImageBlock = Dvw(i)("ImageBlock")
                    End If
                End If

                If FieldExist("Hidden", Dvw) Then
                    If Not IsDBNull(Dvw(i)("Hidden")) Then
                        Hidden = Dvw(i)("Hidden")
                    End If
                End If

                If FieldExist("FavoriteID", Dvw) Then
                    If Not IsDBNull(Dvw(i)("FavoriteID")) Then
                        FavoriteID = Dvw(i)("FavoriteID")
                    End If
                End If

                ' AddNew still replaces Sequence with the next free value, so an imported Sequence
                ' column does not survive the insert. Its result is not checked, and a failed
                ' insert only leaves ErrorMessage set.
                AddNew()
            End If
        Next
        ' Restores normal key generation for later AddNew calls on this instance.
        NoNewGuid = False
    End Function

    ''' <summary>
    ''' Case-insensitive search of the view's table columns. Example: "name" matches a column called
    ''' "Name". A table with no columns returns False.
    ''' </summary>
    Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        For i = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns(i).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal value As Boolean)
            _noNewguid = value
        End Set
    End Property
End Class
