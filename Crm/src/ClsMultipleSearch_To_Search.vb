' Maps one row of the MultipleSearch_To_Search table (its ID, FavoriteID, MultipeSearchID and
' Sequence) onto properties, and reads and writes it through OleDb. Callers set the properties and
' then call AddNew or Update, or call Fetch with an ID to load them. Each data method runs
' OpenConnection first and Closeconnection last, and the _forcenew flag decides whether that
' connection belongs to this object or comes from ClsGlobal. GlDataView holds the last list that
' was read, and AddNew also uses it, because GetNewSequence reloads it to find the next Sequence.
Imports System.Data.OleDb
Public Class ClsMultipleSearch_To_Search
    Public XmlFileName As String
    'List for Lookup
    Private GlDataView As DataView
    'local variable for properties

    Private _MultipleSearch_To_SearchID As System.Guid
    Private _FavoriteID As System.Guid
    Private _MultipeSearchID As System.Guid

    Private _Sequence As Long

    'Used by all objects
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Set only from OleDbException messages in Update, AddNew, Fetch, DeleteAll and Delete, and
    ''' never cleared on success, so it may still hold an earlier error.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, OpenConnection builds and opens a connection for this object and Closeconnection
    ''' closes it; when False the connection comes from ClsGlobal.GetConnection and Closeconnection
    ''' leaves it open.
    ''' </summary>
    Private _forcenew As Boolean
    ''' <summary>
    ''' When not empty, GetListMultipleSearch_To_Search runs this text as it stands instead of the
    ''' default select, and any Criteria is still appended after it with " Where ".
    ''' </summary>
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' When True, AddNew inserts the current MultipleSearch_To_SearchID instead of a fresh Guid;
    ''' ImportDataView turns it on while copying rows.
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
    'Constructor
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        MyBase.new()
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub
    Public Sub New(ByVal ConnectionString As String)
        MyBase.new()
        _ConnectionStringDatabase = ConnectionString
    End Sub
    ''' <summary>
    ''' With no connection string, OpenConnection falls back on ClsGlobal.GetConnectionString when
    ''' it runs.
    ''' </summary>
    Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Reads at most one ID and returns True only if a row came back; any exception, or a result
    ''' with no table, gives False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()

            'Move record to list

            Dim SqlCommand As New OleDbCommand

            SqlCommand.Connection = SqlConnection


            SqlCommand.CommandType = CommandType.Text

            SqlCommand.CommandText = "Select Top 1 MultipleSearch_To_SearchID from MultipleSearch_To_Search"
            Dim x As New OleDbDataAdapter(SqlCommand)
            Dim ds As New DataSet
            x.Fill(ds)
            Dim dvw As DataView
            If ds.Tables.Count > 0 Then


                dvw = ds.Tables(0).DefaultView
                Closeconnection()
                If dvw.Count > 0 Then
                    Return True
                Else
                    Return False

                End If

            End If
            Closeconnection()


        Catch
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
    ''' Builds the select, applies Criteria as a Where clause, fills a DataSet and returns its first
    ''' table's DefaultView, or Nothing if the fill produced no table.
    ''' </summary>
    Public Function GetListMultipleSearch_To_Search(Optional ByVal Criteria As String = "") As DataView

        OpenConnection()


        'Move record to list

        Dim SqlCommand As New OleDbCommand

        Dim up As DataView = Nothing
        SqlCommand.Connection = SqlConnection


        SqlCommand.CommandType = CommandType.Text

        Dim Sql As String
        If SqlSpecial = "" Then
            Sql = "Select  MultipleSearch_To_Search.* "

            Sql += "From MultipleSearch_To_Search "

        Else
            Sql = SqlSpecial
        End If

        If Criteria <> "" Then
            Sql += " Where " & Criteria
        End If
        ' The SQL is passed through ClsGlobal.AdaptSql unless this object's connection string
        ' equals ClsGlobal.ConnectionDatabase().
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase() Then
            SqlCommand.CommandText = Sql
        Else
            SqlCommand.CommandText = ClsGlobal.AdaptSql(Sql)
        End If
        Dim x As New OleDbDataAdapter(SqlCommand)
        Dim ds As New DataSet
        x.Fill(ds)

        If ds.Tables.Count > 0 Then


            up = ds.Tables(0).DefaultView

        End If

        ' The result also replaces the cached list that DvwMultipleSearch_To_Search and
        ' GetNewSequence read.
        GlDataView = up
        Dim temp As DataView = up
        Closeconnection()

        Return temp
    End Function
    ''' <summary>
    ''' Closes only connections opened in the _forcenew mode, so a shared connection from ClsGlobal
    ''' stays open for other users.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If

        End If

    End Function

    ''' <summary>
    ''' Chooses the connection string from ConnectionStringDatabase or, if that is empty, from
    ''' ClsGlobal.GetConnectionString, and from it whether to open a private connection.
    ''' </summary>
    Private Sub OpenConnection()
        Dim tempstring As String
        If ConnectionStringDatabase = "" Then
            tempstring = ClsGlobal.GetConnectionString

        Else
            tempstring = ConnectionStringDatabase
        End If
        ' The test ignores case, so a string holding "server=TCP:host" sets _forcenew, and it
        ' stays True for the rest of this object's life.
        If InStr(1, tempstring.ToUpper, "Server=tcp".ToUpper) <> 0 Then
            _forcenew = True
        End If

        If _forcenew Then

            If SqlConnection.State <> ConnectionState.Open Then

                ' A new connection is built only when the current one is not open, so nested calls
                ' reuse an already open private connection.
                SqlConnection = New OleDbConnection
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
    ''' Writes FavoriteID, MultipeSearchID and Sequence to the row whose key is
    ''' MultipleSearch_To_SearchID, and returns False if CheckData fails or OleDb raises an error.
    ''' </summary>
    Public Function Update() As Boolean

        If Not CheckData() Then
            Return False
        End If

        Dim sql As String
        DefaultRestore()
        Try
            Dim aCrypt As New CommonLib.CryptoCore
            OpenConnection()

            sql = "Update MultipleSearch_To_Search Set"


            If ClsGlobal.IsSqlServer = False Then

                sql = sql & "[FavoriteID] = @FavoriteID,"
                sql = sql & "[MultipeSearchID] = @MultipeSearchID,"
                sql = sql & "[Sequence] = @Sequence"
            Else
                sql = sql & "[FavoriteID] = ?,"
                sql = sql & "[MultipeSearchID] = ?,"
                sql = sql & "[Sequence] = ?"
            End If

            If ClsGlobal.IsSqlServer = False Then
                sql = sql & " Where [MultipleSearch_To_SearchID] = @MultipleSearch_To_SearchID"
            Else
                sql = sql & " Where [MultipleSearch_To_SearchID] = ?"
            End If
            ' OleDb binds parameters by position, not by name, so the Add calls below must follow
            ' the order of the placeholders: the three Set columns first, then the key.
            Dim sqlC As New OleDbCommand(sql, SqlConnection)

            sqlC.Parameters.Add(New OleDbParameter("FavoriteID", OleDbType.Guid, 8, "FavoriteID"))
            sqlC.Parameters("FavoriteID").Value = FavoriteID


            sqlC.Parameters.Add(New OleDbParameter("MultipeSearchID", OleDbType.Guid, 8, "MultipeSearchID"))
            sqlC.Parameters("MultipeSearchID").Value = MultipeSearchID

            sqlC.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
            sqlC.Parameters("Sequence").Value = Sequence
            sqlC.Parameters.Add(New OleDbParameter("MultipleSearch_To_SearchID", OleDbType.Guid, 8, "MultipleSearch_To_SearchID"))
            sqlC.Parameters("MultipleSearch_To_SearchID").Value = MultipleSearch_To_SearchID


            sqlC.ExecuteNonQuery()
            Update = True
        Catch ex As OleDbException
            Update = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()


    End Function
    ''' <summary>
    ''' Inserts the current properties as a new row with the next Sequence, and returns False if
    ''' CheckData fails or the insert raises an OleDbException.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then
            Return False
        End If

        DefaultRestore()
        'Creates new sequence number.


        Dim aCrypt As New CommonLib.CryptoCore

        OpenConnection()

        ' Any Sequence set by the caller is replaced here by the highest Sequence in the table
        ' plus one.
        Sequence = GetNewSequence()

        ' Opened again because GetNewSequence ends with Closeconnection, which in _forcenew mode
        ' closes the connection.
        OpenConnection()
        Dim sql As String

        sql = "Insert Into MultipleSearch_To_Search (  [MultipleSearch_To_SearchID],  [FavoriteID],  [MultipeSearchID],  [Sequence])"

        If ClsGlobal.IsSqlServer = False Then
            sql = sql & "Values ( @MultipleSearch_To_SearchID ,  @FavoriteID ,  @MultipeSearchID ,  @Sequence )"
        Else
            sql = sql & "Values ( ?,  ?,  ?,  ?)"
        End If

        Dim sqlC As New OleDbCommand(sql, SqlConnection)
        sqlC.Parameters.Add(New OleDbParameter("MultipleSearch_To_SearchID", OleDbType.Guid, 8, "MultipleSearch_To_SearchID"))
        ' With NoNewGuid the caller's ID is kept; otherwise a new Guid is used and written back to
        ' the property, so after the call the object holds the key of the inserted row.
        If NoNewGuid Then
            sqlC.Parameters("MultipleSearch_To_SearchID").Value = MultipleSearch_To_SearchID

        Else

            ' Create the new Guid instance
            Dim g As Guid
            g = Guid.NewGuid
            sqlC.Parameters("MultipleSearch_To_SearchID").Value = g
            MultipleSearch_To_SearchID = g

        End If

        sqlC.Parameters.Add(New OleDbParameter("FavoriteID", OleDbType.Guid, 8, "FavoriteID"))
        sqlC.Parameters("FavoriteID").Value = FavoriteID


        sqlC.Parameters.Add(New OleDbParameter("MultipeSearchID", OleDbType.Guid, 8, "MultipeSearchID"))
        sqlC.Parameters("MultipeSearchID").Value = MultipeSearchID

        sqlC.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        sqlC.Parameters("Sequence").Value = Sequence


        Try

            sqlC.ExecuteNonQuery()
            AddNew = True
        Catch ex As OleDbException
            Dim tt = ex.Message
            AddNew = False
            ErrorMessage = ex.Message
        End Try

        Closeconnection()

    End Function

    'Fetches and object by key values
    Public Function Fetch(ByVal MultipleSearch_To_SearchID As Guid) As Boolean

        ' Clears the properties first, so on a miss or an error the object is left with empty
        ' Guids and Sequence 0.
        Try
            Clear()

            OpenConnection()
            Dim comm As New OleDbCommand
            comm.Connection = SqlConnection
            comm.CommandType = CommandType.Text
            _MultipleSearch_To_SearchID = MultipleSearch_To_SearchID
            Dim sql As String

            If ClsGlobal.IsSqlServer = False Then
                sql = "Select * From MultipleSearch_To_Search where 		MultipleSearch_To_SearchID = @MultipleSearch_To_SearchID"
            Else
                sql = "Select * From MultipleSearch_To_Search where 		MultipleSearch_To_SearchID = ?"
            End If
            comm = New OleDbCommand(sql, SqlConnection)
            comm.Parameters.Add(New OleDbParameter("MultipleSearch_To_SearchID", OleDbType.Guid, 8, "MultipleSearch_To_SearchID"))
            comm.Parameters("MultipleSearch_To_SearchID").Value = MultipleSearch_To_SearchID
            Dim x As New OleDbDataAdapter(comm)
            Dim ds As New DataSet
            x.Fill(ds)
            Dim dvw As DataView
            If ds.Tables.Count > 0 Then


                dvw = ds.Tables(0).DefaultView
                ' The DataSet already holds the rows, so the connection can be released before the
                ' fields are read.
                Closeconnection()

                ' Properties are filled only when exactly one row matches; zero rows return False.
                If dvw.Count = 1 Then

                    If Not IsDBNull(dvw(0)("MultipleSearch_To_SearchID")) Then
                        ' The value is converted to its string form and parsed back into a Guid,
                        ' which accepts whatever type the provider returns for the column.
                        Dim converter As System.ComponentModel.GuidConverter = New System.ComponentModel.GuidConverter()
                        MultipleSearch_To_SearchID = New Guid(converter.ConvertToString(dvw(0)("MultipleSearch_To_SearchID")))
                    End If
                    If Not IsDBNull(dvw(0)("FavoriteID")) Then
                        Dim converter As System.ComponentModel.GuidConverter = New System.ComponentModel.GuidConverter()
                        FavoriteID = New Guid(converter.ConvertToString(dvw(0)("FavoriteID")))
                    End If
                    If Not IsDBNull(dvw(0)("MultipeSearchID")) Then
                        Dim converter As System.ComponentModel.GuidConverter = New System.ComponentModel.GuidConverter()
                        MultipeSearchID = New Guid(converter.ConvertToString(dvw(0)("MultipeSearchID")))
                    End If
                    If Not IsDBNull(dvw(0)("Sequence")) Then
                        Sequence = dvw(0)("Sequence")
                    End If
                    Dim aCrypt As New CommonLib.CryptoCore
                    Return True
                Else

                    Return False
                End If

            End If

        Catch ex As OleDbException

            ErrorMessage = ex.Message
            Return False

        End Try



        Closeconnection()


    End Function

    'Defaultrestore method reinitiates the objects
    'properties to the default values if any has been
    'Set by the GetDefaultValues method. It is called before
    'updates is done.
    Public Sub DefaultRestore()


    End Sub

    'If Checkdata returns False the insert or
    'update failes and dosnt occur. Furthermore
    'the method should notify the user of why.
    Public Function CheckData() As Boolean
        ' As written it always passes, so Update and AddNew always go on to the database.
        Dim bPass As Boolean = True


        Return bPass


    End Function

    Public Property MultipleSearch_To_SearchID() As System.Guid
        Get
            Return _MultipleSearch_To_SearchID
        End Get
        Set(ByVal Value As System.Guid)
            _MultipleSearch_To_SearchID = Value
        End Set
    End Property

    Public Property FavoriteID() As System.Guid
        Get
            Return _FavoriteID
        End Get
        Set(ByVal Value As System.Guid)
            _FavoriteID = Value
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

    Public Property Sequence() As Long
        Get
            Return _Sequence
        End Get
        Set(ByVal Value As Long)
            _Sequence = Value
        End Set
    End Property
    Public Function BeforeUpdate() As Boolean


        Return True
    End Function


    'Delete all
    Public Function DeleteAll() As Boolean

        Try
            OpenConnection()
            'Create OleDbCommand
            Dim Sql As String

            ' Has no Where clause, so it removes every row in the table.
            Sql = "Delete From MultipleSearch_To_Search "
            Dim SqlCommand As OleDbCommand
            SqlCommand = New OleDbCommand(Sql, SqlConnection)

            SqlCommand.ExecuteNonQuery()
            DeleteAll = True

        Catch ex As OleDbException

            DeleteAll = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()

    End Function
    ''' <summary>
    ''' Removes the row whose key equals the current MultipleSearch_To_SearchID property; a key that
    ''' matches nothing still returns True.
    ''' </summary>
    Public Function Delete() As Boolean


        Try
            OpenConnection()
            'Create OleDbCommand
            Dim Sql As String
            If ClsGlobal.IsSqlServer = False Then
                Sql = "Delete From MultipleSearch_To_Search Where "
                Sql = Sql & " MultipleSearch_To_SearchID = @MultipleSearch_To_SearchID"

            Else
                Sql = "Delete From MultipleSearch_To_Search Where "
                Sql = Sql & " MultipleSearch_To_SearchID = ?"

            End If


            Dim SqlCommand As OleDbCommand
            SqlCommand = New OleDbCommand(Sql, SqlConnection)

            SqlCommand.Parameters.Add(New OleDbParameter("MultipleSearch_To_SearchID", OleDbType.Guid, 8, "MultipleSearch_To_SearchID"))
            SqlCommand.Parameters("MultipleSearch_To_SearchID").Value = MultipleSearch_To_SearchID
            SqlCommand.ExecuteNonQuery()
            Delete = True

        Catch ex As OleDbException

            Delete = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()

    End Function

    ''' <summary>
    ''' Returns the MaxID of the single result row, 0 if the result is not one row, and 0 if any
    ''' exception occurs, because the empty Catch swallows it.
    ''' </summary>
    Private Function GetNewId() As Long

        Try
            OpenConnection()
            'Create OleDbCommand

            Dim SqlCommand As New OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            Dim sql As String
            sql = "Select Max(MultipleSearch_To_SearchID) as MaxID From MultipleSearch_To_Search"
            SqlCommand = New OleDbCommand(sql, SqlConnection)

            Dim x As New OleDbDataAdapter(SqlCommand)
            Dim ds As New DataSet
            x.Fill(ds)
            Dim dvw As DataView
            If ds.Tables.Count > 0 Then


                dvw = ds.Tables(0).DefaultView

                If dvw.Count = 1 Then
                    Return dvw(0)("MaxID")

                Else

                    Return 0

                End If

            End If

        Catch
        End Try

        Closeconnection()

    End Function


    'goes to first record and fetch it
    Public Function FetchFirst() As Boolean
        ' Reading DvwMultipleSearch_To_Search loads the cached list on first use.
        If DvwMultipleSearch_To_Search.Count = 0 Then
            GetDefaulValues()
            ' On an empty table a new row is inserted with a new Guid, default Sequence handling
            ' and whatever FavoriteID and MultipeSearchID the object holds.
            FetchFirst = AddNew()
        Else

            ' Takes the first row in the cached view's current order, which is the Sequence order
            ' if AddNew has sorted it.
            FetchFirst = Fetch(New Guid(DvwMultipleSearch_To_Search(0)("MultipleSearch_To_SearchID").ToString()))

        End If


    End Function
    'set all default values for record
    Public Sub GetDefaulValues()

        ' Sequence is the only field with a default, and AddNew replaces it anyway.
        Sequence = 0
    End Sub
    ''' <summary>
    ''' Fetch calls this first, so it defines the state left after a failed fetch.
    ''' </summary>
    Public Sub Clear()

        MultipleSearch_To_SearchID = Guid.Empty
        FavoriteID = Guid.Empty
        MultipeSearchID = Guid.Empty
        Sequence = 0
        GetDefaulValues()
    End Sub
    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Reloads with the default or SqlSpecial query and no criteria, replacing the cached view.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListMultipleSearch_To_Search("")


    End Sub
    'This list should be reset when an update or add is done
    Public Property DvwMultipleSearch_To_Search() As DataView


        Get
            ' Loads lazily on first read; the view is a disconnected copy, so later inserts,
            ' updates and deletes appear only after ResetList.
            If GlDataView Is Nothing Then
                GlDataView = GetListMultipleSearch_To_Search("")
            End If

            Return GlDataView
        End Get

        Set(ByVal Value As DataView)

            ' Any assignment shows a message box and is otherwise ignored.
            MsgBox("Unexpected")

        End Set

    End Property
    ''' <summary>
    ''' Reloads the list, sorts it by Sequence and returns the last value plus one; for stored
    ''' sequences 1, 3 and 7 the result is 8.
    ''' </summary>
    Private Function GetNewSequence() As Long


        Try
            ResetList()
            OpenConnection()


            ' An empty table gives 1, and the GoTo skips the sort and goes straight to the closing
            ' code.
            If GlDataView.Count = 0 Then
                GetNewSequence = 1
                GoTo ErrorHandler
            End If
            ' Setting Sort leaves the cached view ordered by Sequence for later readers such as
            ' FetchFirst.
            GlDataView.Sort = "Sequence"

            GetNewSequence = GlDataView(GlDataView.Count - 1)("Sequence")
            GetNewSequence = GetNewSequence + 1

        Catch ex As System.Exception

            ' On an exception the message is shown and the function returns whatever was assigned
            ' so far, which is 0 if nothing was.
            MsgBox(ex.Message)
        End Try
ErrorHandler:
        Closeconnection()
    End Function
    ''' <summary>
    ''' Copies rows from another view into this table, skipping rows whose ID already exists, while
    ''' keeping the incoming IDs.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)


        ' Without this, AddNew would give each copied row a new Guid.
        NoNewGuid = True

        Dim intI As Integer
        For intI = 0 To Dvw.Count - 1
            ' The ID column is read without a FieldExist check, so a view that lacks it raises an
            ' exception here.
            MultipleSearch_To_SearchID = New Guid(Dvw(intI)("MultipleSearch_To_SearchID").ToString())
            ' Fetch both tests for an existing row and clears the properties, so columns missing
            ' from Dvw are inserted as empty Guids.
            If Not Fetch(MultipleSearch_To_SearchID) Then

                If FieldExist("MultipleSearch_To_SearchID", Dvw) Then
                    If Not IsDBNull(Dvw(intI)("MultipleSearch_To_SearchID")) Then
                        MultipleSearch_To_SearchID = New Guid(Dvw(intI)("MultipleSearch_To_SearchID").ToString())
                    End If
                End If
                If FieldExist("FavoriteID", Dvw) Then
                    If Not IsDBNull(Dvw(intI)("FavoriteID")) Then
                        FavoriteID = New Guid(Dvw(intI)("FavoriteID").ToString())
                    End If
                End If
                If FieldExist("MultipeSearchID", Dvw) Then
                    If Not IsDBNull(Dvw(intI)("MultipeSearchID")) Then
                        MultipeSearchID = New Guid(Dvw(intI)("MultipeSearchID").ToString())
                    End If
                End If
                If FieldExist("Sequence", Dvw) Then
                    If Not IsDBNull(Dvw(intI)("Sequence")) Then
                        Sequence = Dvw(intI)("Sequence")
                    End If
                End If
                ' AddNew replaces the copied Sequence with its own next number, so imported rows
                ' are appended after the existing ones.
                AddNew()
            End If
        Next
        ' Reset only when the loop finishes; an exception inside it leaves NoNewGuid True for
        ' later AddNew calls.
        NoNewGuid = False


    End Function
    ''' <summary>
    ''' Compares the name with the underlying table's column names, ignoring case, so "favoriteid"
    ''' matches "FavoriteID".
    ''' </summary>
    Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        Dim intI As Integer
        For intI = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns(intI).ColumnName.ToUpper Then
                Return True
            End If

        Next
        Return False

    End Function

    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property
End Class
