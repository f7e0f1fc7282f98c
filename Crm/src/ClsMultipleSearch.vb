Imports System.Data.OleDb

''' <summary>
''' Keeps one MultipleSearch row in its properties and moves it to and from the database; it also
''' lists rows, group names and imports rows. Each public database method opens its connection
''' through OpenConnection first and ends with Closeconnection.
''' </summary>
Public Class ClsMultipleSearch

    Public XmlFileName As String

    ''' <summary>
    ''' Caches the list that GetListMultipleSearch last produced. DvwMultipleSearch and FetchFirst
    ''' read from this cache, and ResetList refreshes it.
    ''' </summary>
    Private GlDataView As DataView
    ''' <summary>
    ''' Returns True as soon as the table holds at least one row, since "Top 1" asks for no more
    ''' than that. Any exception closes the connection and gives False. The result also stays False
    ''' when the fill yields no table.
    ''' </summary>
    Public Function HasItems() As Boolean

        Try
            OpenConnection()
            Dim CmdSel As New OleDbCommand
            CmdSel.Connection = SqlConnection
            CmdSel.CommandType = CommandType.Text
            Dim sConsulta As String
            sConsulta = "Select Top 1 MultipeSearchID from MultipleSearch"
            CmdSel.CommandText = sConsulta
            Dim Da As New OleDbDataAdapter(CmdSel)
            Dim Ds As New DataSet
            Da.Fill(Ds)
            If Ds.Tables.Count > 0 Then

                Dim Dvw As DataView = Ds.Tables(0).DefaultView
                If Dvw.Count > 0 Then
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

    ''' <summary>
    ''' A full SELECT that replaces the default query in GetListMultipleSearch. Criteria and the
    ''' user filter are still appended to it.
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
    ''' Builds the list query and applies the optional Criteria and the non-administrator filter. It
    ''' adapts the SQL for the target database, fills a DataSet and returns the first table's
    ''' default view. It also stores that view in GlDataView, so DvwMultipleSearch returns the same
    ''' view until ResetList is called.
    ''' </summary>
    Public Function GetListMultipleSearch(Optional ByVal Criteria As String = "") As DataView


        OpenConnection()

        Dim CmdSel As New OleDbCommand

        Dim Dvw As DataView = Nothing

        CmdSel.Connection = SqlConnection
        CmdSel.CommandType = CommandType.Text

        Dim sConsulta As String
        ' The default query left-joins Groups so that searches without a matching group still
        ' appear, with a null GroupsGroupName.
        If SqlSpecial = "" Then
            sConsulta = "Select  MultipleSearch.* "
            sConsulta = sConsulta & ", Groups.GroupName as GroupsGroupName "
            sConsulta = sConsulta & " From  MultipleSearch "
            sConsulta = sConsulta & " left join  Groups on MultipleSearch.GroupID = Groups.GroupID "
        Else
            sConsulta = SqlSpecial
        End If

        ' Criteria is appended as a WHERE clause, so the base query (default or SqlSpecial) must
        ' not already end with a WHERE, GROUP BY or ORDER BY. For example, Criteria "Hidden =
        ' False" gives "... From MultipleSearch left join Groups ... Where Hidden = False".
        If Criteria <> "" Then
            sConsulta = sConsulta & " Where " & Criteria
        End If


        ' For users who are not administrators, the finished query is handed to ClsCriteria along
        ' with the table and key column names, and its SqlOutput becomes the query text.
        If Not user.Administrator Then
            Dim Cr As New ClsCriteria(sConsulta)
            Cr.AddWhere("MultipleSearch", "MultipeSearchID")
            sConsulta = Cr.SqlOutput
        End If

        ' AdaptSql is applied only when this instance's connection string differs from
        ' ClsGlobal.ConnectionDatabase. On the global connection the text runs as written.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            CmdSel.CommandText = sConsulta
        Else
            CmdSel.CommandText = ClsGlobal.AdaptSql(sConsulta)
        End If


        Dim Da As New OleDbDataAdapter(CmdSel)
        Dim Ds As New DataSet

        ' If the fill fails, the connection is closed before the exception is rethrown to the
        ' caller, so the connection is not left open on that path.
        Try
            Da.Fill(Ds)
        Catch
            Closeconnection()
            Throw
        End Try
        If Ds.Tables.Count > 0 Then
            Dvw = Ds.Tables(0).DefaultView
        End If
        GlDataView = Dvw

        Dim X As DataView = Dvw

        Closeconnection()

        Return X
    End Function

    ''' <summary>
    ''' Closes the connection only when _forcenew is set. Otherwise the connection obtained from
    ''' ClsGlobal.GetConnection is left as it is.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function

    ''' <summary>
    ''' Chooses between opening a private connection and reusing one from ClsGlobal. An empty
    ''' ConnectionStringDatabase falls back to ClsGlobal.GetConnectionString.
    ''' </summary>
    Private Sub OpenConnection()


        Dim CurrentConnectionString As String

        If ConnectionStringDatabase = "" Then
            CurrentConnectionString = ClsGlobal.GetConnectionString
        Else
            CurrentConnectionString = ConnectionStringDatabase
        End If
        ' InStr returns the position of the match, and any nonzero position counts as True. Both
        ' sides are upper-cased, so "server=TCP:..." also matches. Once set here, _forcenew stays
        ' True for the life of the object, and every later Closeconnection closes the connection.
        If InStr(1, CurrentConnectionString.ToUpper, "Server=tcp".ToUpper) Then
            _forcenew = True
        End If

        If _forcenew Then
            ' A new OleDbConnection is created only when the current one is not open, so nested
            ' calls on an open connection reuse it.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection


                ' This writes the global connection string into the property, so later calls see a
                ' non-empty ConnectionStringDatabase.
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


    ''' <summary>
    ''' Holds the message of the last caught database error or the last CheckData failure. It is not
    ''' cleared on success.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String


    Private _ConnectionStringDatabase As String = ""

    Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
        End Set
    End Property

    Private _forcenew As Boolean

    ''' <summary>
    ''' Passing True for fore makes this object open and close its own connection on every call,
    ''' whatever the connection string is.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' The connection every command in this class uses. OpenConnection may replace it with a new
    ''' instance or with one from ClsGlobal.
    ''' </summary>
    Public SqlConnection As New OleDbConnection

    Public Sub New(ByVal ConnectionString As String)

        _ConnectionStringDatabase = ConnectionString
    End Sub


    Public Sub New()

    End Sub

    ''' <summary>
    ''' Checks the field lengths first, then updates every column of the row whose key equals
    ''' MultipeSearchID. Fetch or AddNew must have set that key first. It returns False and sets
    ''' ErrorMessage on an OleDbException.
    ''' </summary>
    Public Function Update() As Boolean

        If CheckData() = False Then
            Return False
        End If

        Call DefaultRestore()

        Try

            Dim cc As New CommonLib.CryptoCore

            OpenConnection()

            Dim sql_update As String

            sql_update = "Update MultipleSearch Set"
            ' With "?" placeholders OleDb binds by position, not by name. The parameters below
            ' must therefore be added in the same order as the columns here, with the key last.
            If ClsGlobal.IsSqlServer = False Then
                sql_update = sql_update & "[Name] = @Name,"
                sql_update = sql_update & "[Description] = @Description,"
                sql_update = sql_update & "[GroupID] = @GroupID,"
                sql_update = sql_update & "[NeverClose] = @NeverClose,"
                sql_update = sql_update & "[PrivateItem] = @PrivateItem,"
                sql_update = sql_update & "[UserID] = @UserID,"
                sql_update = sql_update & "[Sequence] = @Sequence,"
                sql_update = sql_update & "[RemoveTabs] = @RemoveTabs,"
                sql_update = sql_update & "[ImageBlock] = @ImageBlock,"
                sql_update = sql_update & "[Hidden] = @Hidden"
            Else

                sql_update = sql_update & "[Name] = ?,"
                sql_update = sql_update & "[Description] = ?,"
                sql_update = sql_update & "[GroupID] = ?,"
                sql_update = sql_update & "[NeverClose] = ?,"
                sql_update = sql_update & "[PrivateItem] = ?,"
                sql_update = sql_update & "[UserID] = ?,"
                sql_update = sql_update & "[Sequence] = ?,"
                sql_update = sql_update & "[RemoveTabs] = ?,"
                sql_update = sql_update & "[ImageBlock] = ?,"
                sql_update = sql_update & "[Hidden] = ?"
            End If

            If ClsGlobal.IsSqlServer = False Then
                sql_update = sql_update & " Where [MultipeSearchID] = @MultipeSearchID"
            Else

                sql_update = sql_update & " Where [MultipeSearchID] = ?"

            End If

            Dim Upd_Command As New OleDbCommand(sql_update, SqlConnection)

            Upd_Command.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            Upd_Command.Parameters("Name").Size = 50
            ' Empty strings are stored as database nulls, not as empty text. Fetch leaves a null
            ' column at its "" default, so the value comes back as "".
            If Name <> "" Then
                Upd_Command.Parameters("Name").Value = CStr(Name)
            Else
                Upd_Command.Parameters("Name").Value = DBNull.Value
            End If
            Upd_Command.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
            ' The length limits on Name (50) and ImageBlock (255) match the checks in CheckData,
            ' so text that passes CheckData fits these parameters.
            Upd_Command.Parameters("Description").Size = 0
            If Description <> "" Then
                Upd_Command.Parameters("Description").Value = CStr(Description)
            Else
                Upd_Command.Parameters("Description").Value = DBNull.Value
            End If
            Upd_Command.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
            Upd_Command.Parameters("GroupID").Value = GroupID
            Upd_Command.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.Boolean))
            Upd_Command.Parameters("NeverClose").Value = NeverClose
            Upd_Command.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
            Upd_Command.Parameters("PrivateItem").Value = PrivateItem
            Upd_Command.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
            Upd_Command.Parameters("UserID").Value = UserID
            ' Sequence is a Long property but is sent as a 32-bit integer parameter.
            Upd_Command.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
            Upd_Command.Parameters("Sequence").Value = Sequence
            Upd_Command.Parameters.Add(New OleDbParameter("RemoveTabs", OleDbType.Boolean))
            Upd_Command.Parameters("RemoveTabs").Value = RemoveTabs
            Upd_Command.Parameters.Add(New OleDbParameter("ImageBlock", OleDbType.VarWChar))
            Upd_Command.Parameters("ImageBlock").Size = 255
            If ImageBlock <> "" Then
                Upd_Command.Parameters("ImageBlock").Value = CStr(ImageBlock)
            Else
                Upd_Command.Parameters("ImageBlock").Value = DBNull.Value
            End If
            Upd_Command.Parameters.Add(New OleDbParameter("Hidden", OleDbType.Boolean))
            Upd_Command.Parameters("Hidden").Value = Hidden
            Upd_Command.Parameters.Add(New OleDbParameter("MultipeSearchID", OleDbType.Guid, 8, "MultipeSearchID"))
            Upd_Command.Parameters("MultipeSearchID").Value = MultipeSearchID
            Upd_Command.ExecuteNonQuery()
            Update = True

        Catch ex As OleDb.OleDbException
            Update = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Inserts the current property values as a new row. Unless NoNewGuid is set, it creates a
    ''' fresh key and writes it back to MultipeSearchID. It returns False with ErrorMessage when the
    ''' insert raises an OleDbException.
    ''' </summary>
    Public Function AddNew() As Boolean

        If CheckData() = False Then
            AddNew = False
            Exit Function
        End If

        Call DefaultRestore()

        Dim ccc As New CommonLib.CryptoCore

        OpenConnection()

        Dim Sql_Insert As String


        Sql_Insert = "Insert Into MultipleSearch (" & _
        "  [MultipeSearchID]," & _
        "  [Name]," & _
        "  [Description]," & _
        "  [GroupID]," & _
        "  [NeverClose]," & _
        "  [PrivateItem]," & _
        "  [UserID]," & _
        "  [Sequence]," & _
        "  [RemoveTabs]," & _
        "  [ImageBlock]," & _
        "  [Hidden])"
        ' The VALUES list follows the column list order exactly: the key first, then Name through
        ' Hidden. The parameters added below follow the same order.
        If ClsGlobal.IsSqlServer = False Then
            Sql_Insert = Sql_Insert & "Values ( @MultipeSearchID , " & _
        " @Name , " & _
        " @Description , " & _
        " @GroupID , " & _
        " @NeverClose , " & _
        " @PrivateItem , " & _
        " @UserID , " & _
        " @Sequence , " & _
        " @RemoveTabs , " & _
        " @ImageBlock , " & _
        " @Hidden )"
        Else
            Sql_Insert = Sql_Insert & "Values ( ?, " & _
        " ?, " & _
        " ?, " & _
        " ?, " & _
        " ?, " & _
        " ?, " & _
        " ?, " & _
        " ?, " & _
        " ?, " & _
        " ?, " & _
        " ?)"
        End If


        Dim CmdInsert As New OleDbCommand(Sql_Insert, SqlConnection)
        CmdInsert.Parameters.Add(New OleDbParameter("MultipeSearchID", OleDbType.Guid, 8, "MultipeSearchID"))
        ' ImportDataView sets NoNewGuid so that imported rows keep their original keys. Otherwise
        ' the generated Guid is copied into MultipeSearchID, so a later Update or Delete on this
        ' object targets the row just inserted.
        If NoNewGuid Then
            CmdInsert.Parameters("MultipeSearchID").Value = MultipeSearchID
        Else
            Dim gId As Guid = System.Guid.NewGuid()
            CmdInsert.Parameters("MultipeSearchID").Value = gId
            MultipeSearchID = gId
        End If
        CmdInsert.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        CmdInsert.Parameters("Name").Size = 50
        If Name <> "" Then
            CmdInsert.Parameters("Name").Value = CStr(Name)
        Else
            CmdInsert.Parameters("Name").Value = DBNull.Value
        End If
        CmdInsert.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        CmdInsert.Parameters("Description").Size = 0
        If Description <> "" Then
            CmdInsert.Parameters("Description").Value = CStr(Description)
        Else
            CmdInsert.Parameters("Description").Value = DBNull.Value
        End If
        CmdInsert.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
        CmdInsert.Parameters("GroupID").Value = GroupID
        CmdInsert.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.Boolean))
        CmdInsert.Parameters("NeverClose").Value = NeverClose
        CmdInsert.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
        CmdInsert.Parameters("PrivateItem").Value = PrivateItem
        CmdInsert.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
        CmdInsert.Parameters("UserID").Value = UserID
        CmdInsert.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        CmdInsert.Parameters("Sequence").Value = Sequence
        CmdInsert.Parameters.Add(New OleDbParameter("RemoveTabs", OleDbType.Boolean))
        CmdInsert.Parameters("RemoveTabs").Value = RemoveTabs
        CmdInsert.Parameters.Add(New OleDbParameter("ImageBlock", OleDbType.VarWChar))
        CmdInsert.Parameters("ImageBlock").Size = 255
        If ImageBlock <> "" Then
            CmdInsert.Parameters("ImageBlock").Value = CStr(ImageBlock)
        Else
            CmdInsert.Parameters("ImageBlock").Value = DBNull.Value
        End If
        CmdInsert.Parameters.Add(New OleDbParameter("Hidden", OleDbType.Boolean))
        CmdInsert.Parameters("Hidden").Value = Hidden

        Try

            CmdInsert.ExecuteNonQuery()
            AddNew = True

        Catch ex As OleDb.OleDbException
            Dim nt As String = ex.Message
            AddNew = False
            ErrorMessage = ex.Message
        End Try

        Closeconnection()

    End Function

    ''' <summary>
    ''' Loads the row with the given key into the properties. It returns True only when exactly one
    ''' row comes back; zero rows, several rows or no table all give False.
    ''' </summary>
    Public Function Fetch(ByVal MultipeSearchID As Guid) As Boolean
        Try

            ' Clear runs first, so columns that are null keep their defaults, and no value is
            ' carried over from the record loaded before.
            Clear()

            OpenConnection()
            Dim CmdSel As New OleDbCommand
            CmdSel.Connection = SqlConnection
            CmdSel.CommandType = CommandType.Text
            Dim sql_fetch As String

            ' The requested key is stored before the query runs. Even when no row is found,
            ' MultipeSearchID still holds the requested key, and ImportDataView relies on this
            ' when it inserts a missing row.
            _MultipeSearchID = MultipeSearchID
            If ClsGlobal.IsSqlServer = False Then
                sql_fetch = "Select * From MultipleSearch where " & vbTab & vbTab & _
                    "MultipeSearchID = @MultipeSearchID"
            Else

                sql_fetch = "Select * From MultipleSearch where " & vbTab & vbTab & _
                    "MultipeSearchID = ?"
            End If
            CmdSel = New OleDbCommand(sql_fetch, SqlConnection)

            CmdSel.Parameters.Add(New OleDbParameter("MultipeSearchID", OleDbType.Guid, 8, "MultipeSearchID"))
            CmdSel.Parameters("MultipeSearchID").Value = MultipeSearchID
            Dim Da As New OleDbDataAdapter(CmdSel)
            Dim Ds As New DataSet
            Da.Fill(Ds)
            If Ds.Tables.Count > 0 Then

                Dim Dvw As DataView = Ds.Tables(0).DefaultView
                If Dvw.Count = 1 Then
                    If Not IsDBNull(Dvw.Item(0)("MultipeSearchID")) Then
                        ' The column value is turned into text by GuidConverter and then parsed
                        ' back into a Guid.
                        Dim cv As New System.ComponentModel.GuidConverter()
                        MultipeSearchID = New System.Guid(cv.ConvertToString(Dvw.Item(0)("MultipeSearchID")))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("Name")) Then Name = Convert.ToString(Dvw.Item(0)("Name"))
                    If Not IsDBNull(Dvw.Item(0)("Description")) Then Description = Convert.ToString(Dvw.Item(0)("Description"))
                    If Not IsDBNull(Dvw.Item(0)("GroupID")) Then
                        Dim cv As New System.ComponentModel.GuidConverter()
                        GroupID = New System.Guid(cv.ConvertToString(Dvw.Item(0)("GroupID")))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("NeverClose")) Then NeverClose = Convert.ToBoolean(Dvw.Item(0)("NeverClose"))
                    If Not IsDBNull(Dvw.Item(0)("PrivateItem")) Then PrivateItem = Convert.ToBoolean(Dvw.Item(0)("PrivateItem"))
                    If Not IsDBNull(Dvw.Item(0)("UserID")) Then
                        Dim cv As New System.ComponentModel.GuidConverter()
                        UserID = New System.Guid(cv.ConvertToString(Dvw.Item(0)("UserID")))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("Sequence")) Then Sequence = Convert.ToInt32(Dvw.Item(0)("Sequence"))
                    If Not IsDBNull(Dvw.Item(0)("RemoveTabs")) Then RemoveTabs = Convert.ToBoolean(Dvw.Item(0)("RemoveTabs"))
                    If Not IsDBNull(Dvw.Item(0)("ImageBlock")) Then ImageBlock = Convert.ToString(Dvw.Item(0)("ImageBlock"))
                    If Not IsDBNull(Dvw.Item(0)("Hidden")) Then Hidden = Convert.ToBoolean(Dvw.Item(0)("Hidden"))

                    Dim cc As New CommonLib.CryptoCore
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
    Public Sub DefaultRestore()

    End Sub

    ''' <summary>
    ''' Rejects a Name over 50 characters or an ImageBlock over 255 characters and puts the reason
    ''' in ErrorMessage. For example, a 51-character name returns False before Update or AddNew
    ''' touches the database. The getters never return Nothing, so Length is always safe here.
    ''' </summary>
    Public Function CheckData() As Boolean


        If Name.Length > 50 Then
            ErrorMessage = "Name can have maximum 50 characters"
            Return False
        End If

        If ImageBlock.Length > 255 Then
            ErrorMessage = "ImageBlock can have maximum 255 characters"
            Return False
        End If

        Return True
    End Function
    Private _MultipeSearchID As Guid

    Public Property MultipeSearchID() As Guid
        Get
            Return _MultipeSearchID
        End Get
        Set(ByVal Value As Guid)
            _MultipeSearchID = Value
        End Set
    End Property

    Private _Name As String = ""

    Public Property Name() As String
        Get
            ' For strings, VB's "= Nothing" is also true for "", so this getter hands out ""
            ' instead of Nothing. Callers can use Length and "<>" on it without a null check.
            If _Name = Nothing Then
                _Name = ""
            End If
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property
    Private _Description As String = ""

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
    Private _GroupID As Guid

    Public Property GroupID() As Guid
        Get
            Return _GroupID
        End Get
        Set(ByVal Value As Guid)
            _GroupID = Value
        End Set
    End Property
    Private _NeverClose As Boolean

    Public Property NeverClose() As Boolean
        Get
            Return _NeverClose
        End Get
        Set(ByVal Value As Boolean)
            _NeverClose = Value
        End Set
    End Property
    Private _PrivateItem As Boolean

    Public Property PrivateItem() As Boolean
        Get
            Return _PrivateItem
        End Get
        Set(ByVal Value As Boolean)
            _PrivateItem = Value
        End Set
    End Property
    Private _UserID As Guid

    Public Property UserID() As Guid
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Guid)
            _UserID = Value
        End Set
    End Property
    ''' <summary>
    ''' Held as Long, but Update and AddNew send it as a 32-bit integer parameter.
    ''' </summary>
    Private _Sequence As Long

    Public Property Sequence() As Long
        Get
            Return _Sequence
        End Get
        Set(ByVal Value As Long)
            _Sequence = Value
        End Set
    End Property
    Private _RemoveTabs As Boolean

    Public Property RemoveTabs() As Boolean
        Get
            Return _RemoveTabs
        End Get
        Set(ByVal Value As Boolean)
            _RemoveTabs = Value
        End Set
    End Property
    Private _ImageBlock As String = ""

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
    Private _Hidden As Boolean

    Public Property Hidden() As Boolean
        Get
            Return _Hidden
        End Get
        Set(ByVal Value As Boolean)
            _Hidden = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs no checks and always returns True.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean
        Dim BeforeOK As Boolean = True

        Return BeforeOK

    End Function
    ''' <summary>
    ''' Deletes every row of MultipleSearch without any condition. FillinGroups uses it before
    ''' rebuilding the table.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Dim sql_delete = "Delete From MultipleSearch "


        Try
            OpenConnection()
            Dim Del_Command = New OleDbCommand(sql_delete, SqlConnection)
            Del_Command.ExecuteNonQuery()
            DeleteAll = True
        Catch ex As OleDb.OleDbException
            DeleteAll = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes only the row whose key equals the current MultipeSearchID. It returns False with
    ''' ErrorMessage on an OleDbException.
    ''' </summary>
    Public Function Delete() As Boolean

        Dim sql_delete As String

        Try
            OpenConnection()

            sql_delete = "Delete From MultipleSearch Where "
            If ClsGlobal.IsSqlServer = False Then
                sql_delete = sql_delete & " MultipeSearchID = @MultipeSearchID"
            Else

                sql_delete = sql_delete & " MultipeSearchID = ?"

            End If

            Dim Del_Command = New OleDbCommand(sql_delete, SqlConnection)

            Del_Command.Parameters.Add(New OleDbParameter("MultipeSearchID", OleDbType.Guid, 8, "MultipeSearchID"))
            Del_Command.Parameters("MultipeSearchID").Value = MultipeSearchID
            Del_Command.ExecuteNonQuery()
            Delete = True
        Catch ex As OleDb.OleDbException
            Delete = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()

    End Function
    ''' <summary>
    ''' Reads the maximum key and converts it to Int32. It returns 0 when the result does not have
    ''' exactly one row, and any exception is swallowed.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim CmdSel As New OleDbCommand
            CmdSel.Connection = SqlConnection
            CmdSel.CommandType = CommandType.Text
            Dim sConsulta As String
            sConsulta = "Select Max(MultipeSearchID) as MaxID From MultipleSearch"
            CmdSel = New OleDbCommand(sConsulta, SqlConnection)

            Dim Da As New OleDbDataAdapter(CmdSel)

            Dim Ds As New DataSet

            Da.Fill(Ds)
            If Ds.Tables.Count > 0 Then

                Dim Dvw As DataView = Ds.Tables(0).DefaultView
                If Dvw.Count = 1 Then
                    GetNewId = Convert.ToInt32(Dvw.Item(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
        Closeconnection()

    End Function


    ''' <summary>
    ''' Uses the cached list rather than a new query. When the list is empty, it applies the
    ''' defaults and inserts a new row through AddNew. Otherwise it loads the first row of the view
    ''' in its current order.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        ' No exist item in the table, Create the default
        If DvwMultipleSearch.Count = 0 Then
            Call GetDefaulValues()
            FetchFirst = AddNew()
        Else
            FetchFirst = Fetch(New Guid(DvwMultipleSearch(0).Item("MultipeSearchID").ToString))
        End If

    End Function

    Public Sub GetDefaulValues()
        Sequence = CLng(0)
    End Sub


    ''' <summary>
    ''' Resets every property to its empty value: Guid.Empty, "", False or 0. It then applies
    ''' GetDefaulValues, so any default set there wins over the plain reset.
    ''' </summary>
    Public Sub Clear()


        MultipeSearchID = Guid.Empty
        Name = ""
        Description = ""
        GroupID = Guid.Empty
        NeverClose = False
        PrivateItem = False
        UserID = Guid.Empty
        Sequence = CLng(0)
        RemoveTabs = False
        ImageBlock = ""
        Hidden = False


        Call GetDefaulValues()

    End Sub

    Public Sub SaveAll()

    End Sub

    ''' <summary>
    ''' Runs the list query again and replaces the cached view. Use this after inserts or deletes,
    ''' because DvwMultipleSearch only queries when the cache is empty.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListMultipleSearch()
    End Sub

    ''' <summary>
    ''' The first read runs GetListMultipleSearch, and later reads return the cached view. Assigning
    ''' a value only shows a message box and does not change the cache.
    ''' </summary>
    Public Property DvwMultipleSearch() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListMultipleSearch()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property


    ''' <summary>
    ''' Looks up rows whose Name equals the argument through a positional parameter, with Nothing
    ''' sent as "". It returns True when at least one row matches. An exception is swallowed and
    ''' gives False.
    ''' </summary>
    Public Function ExistsName(ByVal Name As String) As Boolean
        Try
            OpenConnection()

            Dim CmdSel As New OleDbCommand
            CmdSel.Connection = SqlConnection
            CmdSel.CommandType = CommandType.Text
            Dim sConsulta As String
            sConsulta = "Select [Name] From MultipleSearch where Name = ?"
            CmdSel = New OleDbCommand(sConsulta, SqlConnection)
            CmdSel.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            CmdSel.Parameters("Name").Value = If(Name Is Nothing, "", Name)

            Dim Da As New OleDbDataAdapter(CmdSel)
            Dim Ds As New DataSet

            Da.Fill(Ds)
            If Ds.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If

        Catch
        End Try

        Closeconnection()
    End Function
    ''' <summary>
    ''' Returns each group name used by a search, once, in the order of the searches' Sequence. The
    ''' first occurrence fixes its position. For example, sequences 1 "A", 2 "B", 3 "A" give ["A",
    ''' "B"]. The inner join leaves out searches whose group is missing.
    ''' </summary>
    Public Function GrGroupName(ByVal NoHidden As Boolean) As List(Of String)
        OpenConnection()

        Dim CmdSel As New OleDbCommand
        Dim Ht As New Hashtable
        Dim L As New List(Of String)

        CmdSel.Connection = SqlConnection
        CmdSel.CommandType = CommandType.Text
        Dim sConsulta As String

        sConsulta = " Select GroupName From   MultipleSearch inner join Groups on MultipleSearch.GroupID = Groups.GroupID "
        ' With NoHidden, searches flagged Hidden do not contribute their group names.
        If NoHidden Then
            sConsulta = sConsulta & " where Hidden = False "
        End If
        sConsulta = sConsulta & " order by Sequence "
        sConsulta = ClsGlobal.AdaptSql(sConsulta)

        CmdSel = New OleDbCommand(sConsulta, SqlConnection)


        Dim Da As New OleDbDataAdapter(CmdSel)
        Dim Ds As New DataSet

        Da.Fill(Ds)
        If Ds.Tables.Count > 0 Then

            Dim Dvw As DataView = Ds.Tables(0).DefaultView
            For Cnt As Integer = 0 To Dvw.Count - 1

                If Not IsDBNull(Dvw.Item(Cnt)("GroupName")) Then
                    ' List.Contains compares case-sensitively, so "Sales" and "sales" would both
                    ' be kept.
                    If Not L.Contains(CStr(Dvw.Item(Cnt)("GroupName"))) Then
                        L.Add(CStr(Dvw.Item(Cnt)("GroupName")))
                    End If
                End If
            Next
        End If


        Closeconnection()
        Return L


    End Function
    ''' <summary>
    ''' Returns one row per group that at least one search uses, sorted by GroupName. It returns
    ''' Nothing when the fill yields no table.
    ''' </summary>
    Public Function GetGroupName(ByVal NoHidden As Boolean) As DataView
        OpenConnection()

        Dim CmdSel As New OleDbCommand
        Dim Ht As New Hashtable

        CmdSel.Connection = SqlConnection
        CmdSel.CommandType = CommandType.Text
        Dim sConsulta As String

        ' Hidden is part of the grouping here, so a group counts if any of its searches is not
        ' hidden. A group whose searches are all hidden is left out.
        If NoHidden Then
            sConsulta = " Select Groups.GroupID, GroupName, hidden  From  Groups  "
            sConsulta = sConsulta & " Inner join  MultipleSearch  on MultipleSearch.GroupID = Groups.GroupID " & _
                " Group by Groups.GroupID, GroupName  , hidden having hidden = false order by GroupName"

        Else
            sConsulta = " Select Groups.GroupID, GroupName From  Groups  "
            sConsulta = sConsulta & " Inner join  MultipleSearch  on MultipleSearch.GroupID = Groups.GroupID " & _
                " Group by Groups.GroupID, GroupName order by GroupName"

        End If

        sConsulta = ClsGlobal.AdaptSql(sConsulta)

        CmdSel = New OleDbCommand(sConsulta, SqlConnection)


        Dim Da As New OleDbDataAdapter(CmdSel)
        Dim Ds As New DataSet

        Da.Fill(Ds)
        If Ds.Tables.Count > 0 Then

            Dim Dvw As DataView = Ds.Tables(0).DefaultView
            GetGroupName = Dvw


        End If


        Closeconnection()

    End Function


    ''' <summary>
    ''' Copies rows from an external view into the table, keeping their keys. Rows whose key already
    ''' exists are skipped, not updated. NoNewGuid is held True for the loop so that AddNew keeps
    ''' each imported key.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)

        NoNewGuid = True
        For Cnt As Integer = 0 To Dvw.Count - 1
            ' The key column is read without a FieldExist check, so the source view must contain
            ' MultipeSearchID in the form of text that parses as a Guid.
            MultipeSearchID = New Guid(CStr(Dvw.Item(Cnt)("MultipeSearchID")))
            ' When Fetch finds no row, it has already cleared the properties. Only the columns
            ' present and non-null in the source row overwrite those defaults before the insert.
            If Not Fetch(MultipeSearchID) Then
                If FieldExist("MultipeSearchID", Dvw) AndAlso Not IsDBNull(Dvw.Item(Cnt)("MultipeSearchID")) Then
                    MultipeSearchID = New Guid(CStr(Dvw.Item(Cnt)("MultipeSearchID")))
                End If
                If FieldExist("Name", Dvw) AndAlso Not IsDBNull(Dvw.Item(Cnt)("Name")) Then
                    Name = CStr(Dvw.Item(Cnt)("Name"))
                End If
                If FieldExist("Description", Dvw) AndAlso Not IsDBNull(Dvw.Item(Cnt)("Description")) Then
                    Description = CStr(Dvw.Item(Cnt)("Description"))
                End If
                If FieldExist("GroupID", Dvw) AndAlso Not IsDBNull(Dvw.Item(Cnt)("GroupID")) Then
                    GroupID = New Guid(CStr(Dvw.Item(Cnt)("GroupID")))
                End If
                If FieldExist("NeverClose", Dvw) AndAlso Not IsDBNull(Dvw.Item(Cnt)("NeverClose")) Then
                    NeverClose = CBool(Dvw.Item(Cnt)("NeverClose"))
                End If
                If FieldExist("PrivateItem", Dvw) AndAlso Not IsDBNull(Dvw.Item(Cnt)("PrivateItem")) Then
                    PrivateItem = CBool(Dvw.Item(Cnt)("PrivateItem"))
                End If
                If FieldExist("UserID", Dvw) AndAlso Not IsDBNull(Dvw.Item(Cnt)("UserID")) Then
                    UserID = New Guid(CStr(Dvw.Item(Cnt)("UserID")))
                End If
                If FieldExist("Sequence", Dvw) AndAlso Not IsDBNull(Dvw.Item(Cnt)("Sequence")) Then
                    Sequence = CLng(Dvw.Item(Cnt)("Sequence"))
                End If
                If FieldExist("RemoveTabs", Dvw) AndAlso Not IsDBNull(Dvw.Item(Cnt)("RemoveTabs")) Then
                    RemoveTabs = CBool(Dvw.Item(Cnt)("RemoveTabs"))
                End If
                If FieldExist("ImageBlock", Dvw) AndAlso Not IsDBNull(Dvw.Item(Cnt)("ImageBlock")) Then
                    ImageBlock = CStr(Dvw.Item(Cnt)("ImageBlock"))
                End If
                If FieldExist("Hidden", Dvw) AndAlso Not IsDBNull(Dvw.Item(Cnt)("Hidden")) Then
                    Hidden = CBool(Dvw.Item(Cnt)("Hidden"))
                End If

                AddNew()
            End If
        Next
        NoNewGuid = False

    End Function



    ''' <summary>
    ''' Compares column names without regard to case over the view's underlying table, so "name"
    ''' matches a column called "Name".
    ''' </summary>
    Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        For cnt As Integer = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns(cnt).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False

    End Function

    Private _noNewguid As Boolean

    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property

    ''' <summary>
    ''' Empties the table, then adds one search for each group referenced in favorites, in
    ''' group-name order. Each new search takes its Name and Description from the group.
    ''' </summary>
    Public Sub FillinGroups()

        DeleteAll()

        Dim C As New ClsGroups

        Dim Dvw As DataView = ClsGlobal.Query("Select * from Groups where GroupID in ( select Groupid from favorites group by GroupID ) order by GroupName")

        For cnt As Integer = 0 To Dvw.Count - 1
            ' Each row is inserted through a fresh instance built with the parameterless
            ' constructor, so it connects with the global connection string, not this object's.
            ' With NoNewGuid False, AddNew replaces the empty key with a new Guid.
            Dim M As New ClsMultipleSearch
            M.MultipeSearchID = Nothing
            M.GroupID = Dvw.Item(cnt)("GroupId")
            M.Name = CStr(Dvw.Item(cnt)("GroupName"))

            If Not IsDBNull(Dvw.Item(cnt)("Description")) Then
                M.Description = CStr(Dvw.Item(cnt)("Description"))
            End If

            M.AddNew()

        Next
    End Sub


End Class
