' Loads, inserts, updates and deletes rows of the UserGroups table through OleDb. One instance
' holds one group's column values in its properties. Each database method opens through
' OpenConnection and, on its normal path, ends with Closeconnection. Both depend on _forcenew:
' when it is set, the instance opens and closes its own OleDbConnection; otherwise it takes a
' connection from ClsGlobal and leaves it open. Fetch and Clear fill the properties that AddNew,
' Update and Delete then send as parameters, with the row key in UserGroupID. GetListUserGroups
' returns the table as a DataView and caches it in GlDataView, which DvwUserGroups and FetchFirst
' reuse until ResetList reloads it.
Imports System.Data.OleDb
Imports System.Data.SqlClient


Public Class ClsUserGroups

    Public XmlFileName As String
#Region "ClsUserGroups Public Property and Methods"

    ''' <summary>
    ''' Cached result of the last GetListUserGroups call. It is Nothing until the first load, is
    ''' read by DvwUserGroups and is set again by ResetList.
    ''' </summary>
    Private GlDataView As DataView


#Region "Public Properties"

    ''' <summary>
    ''' Backing fields of the public properties. Clear resets them and Fetch fills them from one
    ''' row, while AddNew, Update and Delete read them back as command parameters.
    ''' </summary>
    Dim _UserGroupID As Guid
    Dim _GroupName As String = ""
    Dim _Description As String = ""
    Dim _Administrator As Boolean
    Dim _UserCanAddPrivateLinks As Boolean
    Dim _ForbiddenIsAllowed As Boolean
    Dim _EveryThingExceptThis As Boolean
    Dim _Fixed As Boolean
    Dim _Guest As Boolean
     
    ''' <summary>
    ''' Connection shared by every database method of the instance. OpenConnection replaces it
    ''' either with a new OleDbConnection or with the one ClsGlobal.GetConnection returns.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Set by CheckData and by the OleDbException handlers and never cleared here, so it may still
    ''' hold an older message after a later call succeeds.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    ''' <summary>
    ''' When empty, OpenConnection falls back to ClsGlobal.GetConnectionString. On the
    ''' own-connection path that fallback is also written back here.
    ''' </summary>
    Private _ConnectionStringDatabase As String = ""

    ''' <summary>
    ''' When True, the instance owns its connection: OpenConnection opens a fresh one if the current
    ''' one is not open, and Closeconnection closes it. OpenConnection also turns it on for any
    ''' connection string containing Server=tcp, and nothing here turns it off again.
    ''' </summary>
    Private _forcenew As Boolean

    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
        End Set
    End Property


    ''' <summary>
    ''' fore sets _forcenew from the start; with the other constructors it is set only by the
    ''' Server=tcp check in OpenConnection.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub

    Public Sub New(ByVal ConnectionString As String)
        _ConnectionStringDatabase = ConnectionString
    End Sub
    ''' <summary>
    ''' With no connection string, OpenConnection asks ClsGlobal.GetConnectionString on each call.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Reports whether UserGroups has at least one row by reading at most one UserGroupID. Any
    ''' exception, including a failed open, gives False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try


            OpenConnection()
            Dim sqlMax As OleDbCommand = New OleDbCommand
            sqlMax.Connection = SqlConnection
            sqlMax.CommandType = CommandType.Text
            sqlMax.CommandText = "Select Top 1 UserGroupID from UserGroups"
            Dim sdaMax As OleDbDataAdapter = New OleDbDataAdapter(sqlMax)
            Dim dsMax As New DataSet

            sdaMax.Fill(dsMax)

            If dsMax.Tables.Count > 0 Then
                Dim DataViewMax As DataView = dsMax.Tables(0).DefaultView
                If DataViewMax.Count > 0 Then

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

    ''' <summary>
    ''' Full SELECT text that GetListUserGroups uses in place of its default query whenever it is
    ''' not empty.
    ''' </summary>
    Dim _SqlSpecial As String = ""
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property
    ''' <summary>
    ''' Builds the SELECT, appends Criteria as raw SQL text after " Where ", fills a DataSet and
    ''' returns the first table's DefaultView, also caching it in GlDataView. Example: Criteria
    ''' "Guest = True" with no SqlSpecial gives "Select  UserGroups.* From UserGroups  Where Guest =
    ''' True". The result is Nothing if the fill yields no table.
    ''' </summary>
    Public Function GetListUserGroups(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim Sql As OleDbCommand = New OleDbCommand
        Dim ThisDataView As DataView = Nothing
        Sql.Connection = SqlConnection
        Sql.CommandType = CommandType.Text
        Dim Mysql As String
        If SqlSpecial = "" Then
            Mysql = "Select  UserGroups.* "
            Mysql += "From UserGroups "
        Else
            ' SqlSpecial replaces the whole default query, but any Criteria is still appended with
            ' its own Where, so SqlSpecial must not already contain a Where clause when Criteria
            ' is passed.
            Mysql = SqlSpecial
        End If       

        If Criteria <> "" Then
            Mysql += " Where " & Criteria
        End If
        ' OpenConnection has already run, so ConnectionStringDatabase may have just been filled
        ' from ClsGlobal.GetConnectionString. The text is sent unchanged only when it equals
        ' ClsGlobal.ConnectionDatabase; otherwise it goes through ClsGlobal.AdaptSql first.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            Sql.CommandText = Mysql
        Else
            Sql.CommandText = ClsGlobal.AdaptSql(Mysql)
        End If

        Dim sda As OleDbDataAdapter = New OleDbDataAdapter(Sql)
        Dim ds As New DataSet

        ' A failing query throws to the caller instead of setting ErrorMessage.
        Try
            sda.Fill(ds)
        Catch
            Closeconnection()
            Throw
        End Try

        If ds.Tables.Count > 0 Then


            ThisDataView = ds.Tables(0).DefaultView

        End If

        ' The cache is replaced even when the view is Nothing, so the next DvwUserGroups read
        ' queries again.
        GlDataView = ThisDataView
        GetListUserGroups = ThisDataView
        Closeconnection()
        Return GetListUserGroups

    End Function

    ''' <summary>
    ''' Closes only a connection this instance owns (_forcenew True and the connection open). A
    ''' connection from ClsGlobal.GetConnection is left open.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function

    ''' <summary>
    ''' Chooses the connection string (ConnectionStringDatabase, else
    ''' ClsGlobal.GetConnectionString), then either opens an owned OleDbConnection or takes one from
    ''' ClsGlobal.
    ''' </summary>
    Private Sub OpenConnection()
        Dim MyConnectionString As String
        If ConnectionStringDatabase = "" Then
            MyConnectionString = ClsGlobal.GetConnectionString()
        Else
            MyConnectionString = ConnectionStringDatabase
        End If
        ' InStr returns the 1-based position or 0, and a nonzero position counts as True.
        ' Upper-casing both sides makes the match case-insensitive, so "server=TCP:..." also
        ' switches to an owned connection.
        If InStr(1, MyConnectionString.ToUpper, "Server=tcp".ToUpper) Then
            _forcenew = True
        End If
        If _forcenew Then
            ' An owned connection that is still open is kept instead of being replaced.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection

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
    ''' Validates with CheckData, then writes every property to the row whose UserGroupID matches.
    ''' Returns True whenever the statement runs, even if no row has that ID, because the affected
    ''' row count is not read. An OleDbException gives False with ErrorMessage set; other exceptions
    ''' propagate.
    ''' </summary>
    Public Function Update() As Boolean

        If CheckData() = False Then
            Return False
        End If
        DefaultRestore()
        Try
            Dim objCryptoCore As New CommonLib.CryptoCore
            OpenConnection()
            Dim strSQL As String
            strSQL = "Update UserGroups Set"
            ' Both branches emit the same column order. OleDb text commands bind parameters by
            ' position, not by name, so the Parameters.Add order below must stay GroupName,
            ' Description, the six flags, then UserGroupID.
            If ClsGlobal.IsSqlServer() = False Then
                strSQL = strSQL & "[GroupName] = @GroupName,"
                strSQL = strSQL & "[Description] = @Description,"
                strSQL = strSQL & "[Administrator] = @Administrator,"
                strSQL = strSQL & "[UserCanAddPrivateLinks] = @UserCanAddPrivateLinks,"
                strSQL = strSQL & "[ForbiddenIsAllowed] = @ForbiddenIsAllowed,"
                strSQL = strSQL & "[EveryThingExceptThis] = @EveryThingExceptThis,"
                strSQL = strSQL & "[Fixed] = @Fixed,"
                strSQL = strSQL & "[Guest] = @Guest"
            Else
                strSQL = strSQL & "[GroupName] = ?,"
                strSQL = strSQL & "[Description] = ?,"
                strSQL = strSQL & "[Administrator] = ?,"
                strSQL = strSQL & "[UserCanAddPrivateLinks] = ?,"
                strSQL = strSQL & "[ForbiddenIsAllowed] = ?,"
                strSQL = strSQL & "[EveryThingExceptThis] = ?,"
                strSQL = strSQL & "[Fixed] = ?,"
                strSQL = strSQL & "[Guest] = ?"
            End If
            If ClsGlobal.IsSqlServer() = False Then
                strSQL = strSQL & " Where [UserGroupID] = @UserGroupID"
            Else
                strSQL = strSQL & " Where [UserGroupID] = ?"
            End If
            Dim cmdToExecute As OleDbCommand = New OleDbCommand(strSQL, SqlConnection)

            cmdToExecute.Parameters.Add(New OleDbParameter("GroupName", OleDbType.VarWChar))
            ' Size 50 matches the limit CheckData enforces, so any name that passed validation
            ' fits.
            cmdToExecute.Parameters("GroupName").Size = 50
            ' An empty GroupName is stored as NULL rather than as an empty string. Fetch then
            ' skips the NULL and leaves GroupName as "" after Clear.
            If GroupName <> "" Then
                cmdToExecute.Parameters("GroupName").Value = GroupName
            Else
                cmdToExecute.Parameters("GroupName").Value = DBNull.Value
            End If

            cmdToExecute.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
            ' Size 0 is the default, so the provider takes the length from the value.
            cmdToExecute.Parameters("Description").Size = 0
            If Description <> "" Then
                cmdToExecute.Parameters("Description").Value = Description
            Else
                cmdToExecute.Parameters("Description").Value = DBNull.Value
            End If

            cmdToExecute.Parameters.Add(New OleDbParameter("Administrator", OleDbType.Boolean))
            ' Flags are always sent as values, so a flag left False is written as False, never as
            ' NULL.
            cmdToExecute.Parameters("Administrator").Value = Administrator

            cmdToExecute.Parameters.Add(New OleDbParameter("UserCanAddPrivateLinks", OleDbType.Boolean))
            cmdToExecute.Parameters("UserCanAddPrivateLinks").Value = UserCanAddPrivateLinks

            cmdToExecute.Parameters.Add(New OleDbParameter("ForbiddenIsAllowed", OleDbType.Boolean))
            cmdToExecute.Parameters("ForbiddenIsAllowed").Value = ForbiddenIsAllowed

            cmdToExecute.Parameters.Add(New OleDbParameter("EveryThingExceptThis", OleDbType.Boolean))
            cmdToExecute.Parameters("EveryThingExceptThis").Value = EveryThingExceptThis

            cmdToExecute.Parameters.Add(New OleDbParameter("Fixed", OleDbType.Boolean))
            cmdToExecute.Parameters("Fixed").Value = Fixed

            cmdToExecute.Parameters.Add(New OleDbParameter("Guest", OleDbType.Boolean))
            cmdToExecute.Parameters("Guest").Value = Guest

            ' The key goes last to match the Where placeholder at the end of the statement.
            cmdToExecute.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
            cmdToExecute.Parameters("UserGroupID").Value = UserGroupID

            cmdToExecute.ExecuteNonQuery()
            Update = True

        Catch ex As OleDbException
            Update = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts the current property values as a new row once CheckData passes. Unlike in Update,
    ''' OpenConnection and the parameter setup run outside the Try, so only a failing
    ''' ExecuteNonQuery is turned into False with ErrorMessage.
    ''' </summary>
    Public Function AddNew() As Boolean
        If CheckData() = False Then
            Return False
        End If
        DefaultRestore()
        Dim objCryptoCore As New CommonLib.CryptoCore
        OpenConnection()

        Dim strSQL As String
        strSQL = "Insert Into UserGroups (  [UserGroupID],  [GroupName],  [Description],  [Administrator],  [UserCanAddPrivateLinks],  [ForbiddenIsAllowed],  [EveryThingExceptThis],  [Fixed],  [Guest])"
        If ClsGlobal.IsSqlServer() = False Then
            strSQL = strSQL & "Values ( @UserGroupID ,  @GroupName ,  @Description ,  @Administrator ,  @UserCanAddPrivateLinks ,  @ForbiddenIsAllowed ,  @EveryThingExceptThis ,  @Fixed ,  @Guest )"
        Else
            strSQL = strSQL & "Values ( ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?)"
        End If

        Dim cmdToExecute As OleDbCommand = New OleDbCommand(strSQL, SqlConnection)
        cmdToExecute.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
        ' With NoNewGuid, the caller's UserGroupID is inserted as is. Otherwise a fresh Guid is
        ' made and written back to UserGroupID, so a following Update, Delete or Fetch addresses
        ' the new row.
        If NoNewGuid = True Then
            cmdToExecute.Parameters("UserGroupID").Value = UserGroupID
        Else
            Dim ThisNewGuid As Guid
            ThisNewGuid = Guid.NewGuid()
            cmdToExecute.Parameters("UserGroupID").Value = ThisNewGuid
            UserGroupID = ThisNewGuid
        End If

        cmdToExecute.Parameters.Add(New OleDbParameter("GroupName", OleDbType.VarWChar))
        cmdToExecute.Parameters("GroupName").Size = 50
        If GroupName <> "" Then
            cmdToExecute.Parameters("GroupName").Value = GroupName
        Else
            cmdToExecute.Parameters("GroupName").Value = DBNull.Value
        End If

        cmdToExecute.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        cmdToExecute.Parameters("Description").Size = 0
        If Description <> "" Then
            cmdToExecute.Parameters("Description").Value = Description
        Else
            cmdToExecute.Parameters("Description").Value = DBNull.Value
        End If

        cmdToExecute.Parameters.Add(New OleDbParameter("Administrator", OleDbType.Boolean))
        cmdToExecute.Parameters("Administrator").Value = Administrator

        cmdToExecute.Parameters.Add(New OleDbParameter("UserCanAddPrivateLinks", OleDbType.Boolean))
        cmdToExecute.Parameters("UserCanAddPrivateLinks").Value = UserCanAddPrivateLinks

        cmdToExecute.Parameters.Add(New OleDbParameter("ForbiddenIsAllowed", OleDbType.Boolean))
        cmdToExecute.Parameters("ForbiddenIsAllowed").Value = ForbiddenIsAllowed

        cmdToExecute.Parameters.Add(New OleDbParameter("EveryThingExceptThis", OleDbType.Boolean))
        cmdToExecute.Parameters("EveryThingExceptThis").Value = EveryThingExceptThis

        cmdToExecute.Parameters.Add(New OleDbParameter("Fixed", OleDbType.Boolean))
        cmdToExecute.Parameters("Fixed").Value = Fixed

        cmdToExecute.Parameters.Add(New OleDbParameter("Guest", OleDbType.Boolean))
        cmdToExecute.Parameters("Guest").Value = Guest

        Try
            cmdToExecute.ExecuteNonQuery()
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
    ''' Clears the properties, then loads the row with the given ID, returning True only when
    ''' exactly one row comes back. With zero rows it returns False and leaves the cleared values,
    ''' except UserGroupID, which already holds the requested ID. Only OleDbException is caught.
    ''' </summary>
    Public Function Fetch(ByVal UserGroupID As System.Guid) As Boolean
        Try
            Clear()
            OpenConnection()

            Dim selectCommand As OleDbCommand = New OleDbCommand
            selectCommand.Connection = SqlConnection
            selectCommand.CommandType = CommandType.Text


            ' Set before the query so the requested key stays in UserGroupID even when no row
            ' matches.
            _UserGroupID = UserGroupID            
            Dim strSQL As String
            ' The placeholder text differs by database, but OleDb binds the single parameter by
            ' position either way.
            If ClsGlobal.IsSqlServer() = False Then
                strSQL = "Select * From UserGroups where "
                strSQL += vbTab & vbTab & "UserGroupID = @UserGroupID"

            Else
                strSQL = "Select * From UserGroups where "
                strSQL += vbTab & vbTab & "UserGroupID = ?"
            End If
                selectCommand = New OleDbCommand(strSQL, SqlConnection)

                selectCommand.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
                selectCommand.Parameters("UserGroupID").Value = UserGroupID

                Dim sda As OleDbDataAdapter = New OleDbDataAdapter(selectCommand)

                Dim ds As New DataSet

                sda.Fill(ds)

                If ds.Tables.Count > 0 Then


                    Dim dataView As DataView = ds.Tables(0).DefaultView

                    If dataView.Count = 1 Then

                        ' Each column is copied only when it is not NULL, so a NULL column keeps
                        ' the value Clear gave it, e.g. "" for GroupName or False for a flag.
                        If Not IsDBNull(dataView.Item(0).Item("UserGroupID")) Then
                            Dim objConverter As New System.ComponentModel.GuidConverter
                            Me.UserGroupID = New Guid(objConverter.ConvertToString(dataView.Item(0).Item("UserGroupID")))
                        End If
                        If Not IsDBNull(dataView.Item(0).Item("GroupName")) Then
                            Me.GroupName = Convert.ToString(dataView.Item(0).Item("GroupName"))
                        End If
                        If Not IsDBNull(dataView.Item(0).Item("Description")) Then
                            Me.Description = Convert.ToString(dataView.Item(0).Item("Description"))
                        End If
                        If Not IsDBNull(dataView.Item(0).Item("Administrator")) Then
                            Me.Administrator = Convert.ToBoolean(dataView.Item(0).Item("Administrator"))
                        End If
                        If Not IsDBNull(dataView.Item(0).Item("UserCanAddPrivateLinks")) Then
                            Me.UserCanAddPrivateLinks = Convert.ToBoolean(dataView.Item(0).Item("UserCanAddPrivateLinks"))
                        End If
                        If Not IsDBNull(dataView.Item(0).Item("ForbiddenIsAllowed")) Then
                            Me.ForbiddenIsAllowed = Convert.ToBoolean(dataView.Item(0).Item("ForbiddenIsAllowed"))
                        End If
                        If Not IsDBNull(dataView.Item(0).Item("EveryThingExceptThis")) Then
                            Me.EveryThingExceptThis = Convert.ToBoolean(dataView.Item(0).Item("EveryThingExceptThis"))
                        End If
                        If Not IsDBNull(dataView.Item(0).Item("Fixed")) Then
                            Me.Fixed = Convert.ToBoolean(dataView.Item(0).Item("Fixed"))
                        End If
                        If Not IsDBNull(dataView.Item(0).Item("Guest")) Then
                            Me.Guest = Convert.ToBoolean(dataView.Item(0).Item("Guest"))
                        End If

                        Dim objCryptoCore As New CommonLib.CryptoCore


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

    Sub DefaultRestore()

    End Sub

    ''' <summary>
    ''' The only rule checked is that GroupName has at most 50 characters. Example: a 51-character
    ''' name returns False with ErrorMessage set, and AddNew or Update then returns False without
    ''' touching the database.
    ''' </summary>
    Public Function CheckData() As Boolean
        If GroupName.Length > 50 Then
            ErrorMessage = "GroupName can have maximum 50 characters"
            Return False
        End If

        CheckData = True
    End Function

#End Region

    Public Property UserGroupID() As System.Guid
        Get
            Return _UserGroupID
        End Get
        Set(ByVal Value As System.Guid)
            _UserGroupID = Value
        End Set
    End Property
    Public Property GroupName() As String
        Get
            ' In VB, comparing a String to Nothing is also True for "", so a Nothing assigned
            ' through the setter reads back as "".
            If _GroupName = Nothing Then
                _GroupName = ""
            End If
            Return _GroupName
        End Get
        Set(ByVal Value As String)
            _GroupName = Value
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
    Public Property Administrator() As Boolean
        Get
            Return _Administrator
        End Get
        Set(ByVal Value As Boolean)
            _Administrator = Value
        End Set
    End Property
    Public Property UserCanAddPrivateLinks() As Boolean
        Get
            Return _UserCanAddPrivateLinks
        End Get
        Set(ByVal Value As Boolean)
            _UserCanAddPrivateLinks = Value
        End Set
    End Property
    Public Property ForbiddenIsAllowed() As Boolean
        Get
            Return _ForbiddenIsAllowed
        End Get
        Set(ByVal Value As Boolean)
            _ForbiddenIsAllowed = Value
        End Set
    End Property
    Public Property EveryThingExceptThis() As Boolean
        Get
            Return _EveryThingExceptThis
        End Get
        Set(ByVal Value As Boolean)
            _EveryThingExceptThis = Value
        End Set
    End Property
    Public Property Fixed() As Boolean
        Get
            Return _Fixed
        End Get
        Set(ByVal Value As Boolean)
            _Fixed = Value
        End Set
    End Property
    Public Property Guest() As Boolean
        Get
            Return _Guest
        End Get
        Set(ByVal Value As Boolean)
            _Guest = Value
        End Set
    End Property
    Public Function BeforeUpdate() As Boolean
        BeforeUpdate = True
    End Function

    ''' <summary>
    ''' Returns True when the statement runs and False with ErrorMessage set on an OleDbException;
    ''' other exceptions propagate.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim strSQL As String
            ' Removes every row without a condition, in a form both Jet and SQL Server take.
            strSQL = "Delete From UserGroups "
            Dim cmdToExecute As OleDbCommand
            cmdToExecute = New OleDbCommand(strSQL, SqlConnection)
            cmdToExecute.ExecuteNonQuery()
            DeleteAll = True

        Catch ex As OleDbException
            DeleteAll = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes the row whose key is the current UserGroupID, so call Fetch or set UserGroupID
    ''' first; after Clear the key is Guid.Empty. Returns True even if no row matched, because the
    ''' affected count is not read.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim strSQL As String
            strSQL = "Delete From UserGroups Where "
            If ClsGlobal.IsSqlServer() = False Then
                strSQL = strSQL & " UserGroupID = @UserGroupID"
            Else
                strSQL = strSQL & " UserGroupID = ?"
            End If
            Dim cmdToExecute As OleDbCommand
            cmdToExecute = New OleDbCommand(strSQL, SqlConnection)


            cmdToExecute.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
            cmdToExecute.Parameters("UserGroupID").Value = UserGroupID

            cmdToExecute.ExecuteNonQuery()
            Delete = True

        Catch ex As OleDbException
            Delete = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Reads the largest UserGroupID and converts it with Convert.ToInt32. Any exception, including
    ''' a NULL maximum on an empty table, is swallowed and the function returns 0, the default of
    ''' Long.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim selectCommand As OleDbCommand = New OleDbCommand
            selectCommand.Connection = SqlConnection
            selectCommand.CommandType = CommandType.Text

            Dim strSQL As String
            strSQL = "Select Max(UserGroupID) as MaxID From UserGroups"
            selectCommand = New OleDbCommand(strSQL, SqlConnection)
            Dim sda As OleDbDataAdapter = New OleDbDataAdapter(selectCommand)
            Dim ds As New DataSet
            sda.Fill(ds)
            If ds.Tables.Count > 0 Then
                Dim dataView As DataView = ds.Tables(0).DefaultView
                If dataView.Count = 1 Then
                    GetNewId = Convert.ToInt32(dataView.Item(0).Item("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
        Closeconnection()

    End Function

    ''' <summary>
    ''' Works from the cached DvwUserGroups list: it loads the first row through Fetch or, when the
    ''' list is empty, inserts the current property values through AddNew. Example: with an empty
    ''' table, the instance's values are inserted under a new Guid unless NoNewGuid is set.
    ''' GlDataView is not reloaded after the insert, so call ResetList to see the new row in
    ''' DvwUserGroups.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwUserGroups.Count() = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' The row's UserGroupID is turned into text and parsed into a Guid for Fetch.
            FetchFirst = Fetch(New Guid(DvwUserGroups.Item(0)("UserGroupID").ToString))
        End If
    End Function

    Public Sub GetDefaulValues()

    End Sub

    ''' <summary>
    ''' Resets every property to its empty value. VB's Nothing for a Boolean is False, so all six
    ''' flags become False.
    ''' </summary>
    Public Sub Clear()

        UserGroupID = Guid.Empty
        GroupName = ""
        Description = ""
        Administrator = Nothing
        UserCanAddPrivateLinks = Nothing
        ForbiddenIsAllowed = Nothing
        EveryThingExceptThis = Nothing
        Fixed = Nothing
        Guest = Nothing
        GetDefaulValues()

    End Sub

    Public Sub SaveAll()
    End Sub

#End Region

#Region "ClsUserGroups Dataview functions"

    ''' <summary>
    ''' Forces a reload of the cached list, for example after AddNew, Update or Delete has changed
    ''' the table.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListUserGroups()
    End Sub
    ''' <summary>
    ''' Loads the list on first read and then returns the cached view. Assigning to it shows a
    ''' message box and stores nothing.
    ''' </summary>
    Public Property DvwUserGroups() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListUserGroups()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property
    Private _noNewguid As Boolean
    ''' <summary>
    ''' When True, AddNew inserts the existing UserGroupID instead of generating a new Guid.
    ''' </summary>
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
