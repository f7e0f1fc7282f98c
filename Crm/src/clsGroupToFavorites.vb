' Wraps one row of the GroupToFavorites table, which links a user group to a favorite through
' three Guid columns, and provides list, fetch, insert, update and delete operations over OleDb.
' Each data method first calls OpenConnection to pick or build SqlConnection and ends with
' Closeconnection, which only closes it when a dedicated connection is in use. Fetch loads a row
' into the FavoriteToGroupID, UserGroupID and FavoriteID properties, and AddNew, Update and Delete
' write those same properties back. GlDataView caches the last list read, so FetchFirst and
' DvwGroupToFavorites reuse it until ResetList or GetListGroupToFavorites refreshes it.
imports CommonLib
imports System.Data.OleDb

Public Class ClsGroupToFavorites

        Public XmlFileName As String
        ''' <summary>
        ''' Cached result of the last GetListGroupToFavorites call; it stays Nothing until the list
        ''' is first read, and is not refreshed by AddNew, Update or Delete.
        ''' </summary>
        Private GlDataView As DataView
        Private _FavoriteToGroupID As Guid
        Private _UserGroupID As Guid
        Private _FavoriteID As Guid
        ''' <summary>
        ''' OpenConnection replaces this instance, either with a new connection it opens itself or
        ''' with one returned by ClsGlobal.GetConnection.
        ''' </summary>
        Public SqlConnection As New OleDbConnection
        ''' <summary>
        ''' Holds the message of the last caught OleDbException; it is never cleared, so a
        ''' successful call can leave an older message here.
        ''' </summary>
        Public ErrorMessage As String
        Public TheConnectionString As String
        Private _ConnectionStringDatabase As String = ""
        ''' <summary>
        ''' When True, OpenConnection builds and opens its own connection and Closeconnection closes
        ''' it; once set, it stays True for the life of the instance.
        ''' </summary>
        Private _forcenew As Boolean
        ''' <summary>
        ''' Optional replacement for the default select statement used by GetListGroupToFavorites.
        ''' </summary>
        Private _SqlSpecial As String = ""
        ''' <summary>
        ''' When True, AddNew inserts the caller's FavoriteToGroupID instead of generating a new
        ''' one.
        ''' </summary>
        Private _noNewguid As Boolean

        Property ConnectionStringDatabase() As String
            Get
                Return _ConnectionStringDatabase
            End Get
            Set(ByVal Value As String)
                _ConnectionStringDatabase = Value
            End Set
        End Property
        ''' <summary>
        ''' The fore argument sets _forcenew, so True makes every call use and then close a
        ''' connection of its own.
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
        ''' Returns False when the table has no rows or when any error occurs, because the bare
        ''' Catch absorbs every exception; if Fill yields no table, the result keeps its default of
        ''' False.
        ''' </summary>
        Public Function HasItems() As Boolean
        Try
                OpenConnection()
                Dim CommandSql As New OleDbCommand
                CommandSql.Connection = SqlConnection
                CommandSql.CommandType = CommandType.Text
                CommandSql.CommandText = "Select Top 1 FavoriteToGroupID from GroupToFavorites"
                Dim AdapterSql As New OleDbDataAdapter(CommandSql)
                Dim DatasetSql As New DataSet
                AdapterSql.Fill(DatasetSql)
                If DatasetSql.Tables.Count > 0 Then
                    Dim DataViewSql As DataView = DatasetSql.Tables(0).DefaultView
                    If DataViewSql.Count > 0 Then
                        HasItems = True
                    Else
                        HasItems = False
                    End If
                End If
            Catch
                HasItems = False
            Finally
                Closeconnection()
            End try
        End Function
        Property SqlSpecial() As String
            Get
                Return _SqlSpecial
            End Get
            Set(ByVal Value As String)
                _SqlSpecial = Value
            End Set
        End Property
        ''' <summary>
        ''' Criteria is appended as raw SQL after " Where ", so a SqlSpecial that already holds a
        ''' Where clause would end up with two; for example, Criteria "UserGroupID = x" gives
        ''' "Select GroupToFavorites.* From GroupToFavorites  Where UserGroupID = x".
        ''' </summary>
        Public Function GetListGroupToFavorites(Optional ByVal Criteria As String = "") As DataView
            OpenConnection()
            Dim CommandSql As New OleDbCommand
            Dim SqlString As String
            Dim DataViewSql As DataView = Nothing
            CommandSql.Connection = SqlConnection
            CommandSql.CommandType = CommandType.Text
            If SqlSpecial = "" Then
                SqlString = "Select  GroupToFavorites.* "
                SqlString &= "From GroupToFavorites "
            Else
                SqlString = SqlSpecial
            End If
            If Criteria <> "" Then
                SqlString &= " Where " & Criteria
            End If
            ' The statement is passed unchanged only when the target is
            ' ClsGlobal.ConnectionDatabase; for any other database it goes through
            ' ClsGlobal.AdaptSql first.
            If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
                CommandSql.CommandText = SqlString
            Else
                CommandSql.CommandText = ClsGlobal.AdaptSql(SqlString)
            End If
            Dim AdapterSql As OleDbDataAdapter = New OleDbDataAdapter(CommandSql)
            Dim DatasetSql As New DataSet
            ' There is no Catch here, so a failing query still closes the connection but the
            ' exception reaches the caller; if Fill produces no table, the result is Nothing.
            Try
                AdapterSql.Fill(DatasetSql)
                If DatasetSql.Tables.Count > 0 Then
                    DataViewSql = DatasetSql.Tables(0).DefaultView
                End If
                ' Storing the view here means every list read also replaces the cache used by
                ' DvwGroupToFavorites and FetchFirst.
                GlDataView = DataViewSql
                GetListGroupToFavorites = DataViewSql
            Finally
                Closeconnection()
            End Try
        End Function
        ''' <summary>
        ''' Closes only a connection that this instance opened itself (_forcenew); in the other case
        ''' the connection obtained from ClsGlobal is left open.
        ''' </summary>
        Function Closeconnection()
            If _forcenew Then
                If SqlConnection.State = ConnectionState.Open Then
                    SqlConnection.Close()
                End If
            End If
        End Function

        Private Sub OpenConnection()
            Dim connectionstring As String
            ' An empty ConnectionStringDatabase falls back to ClsGlobal.GetConnectionString, which
            ' is used only for the "Server=tcp" test below and, in the dedicated branch, is also
            ' stored back into the property.
            If ConnectionStringDatabase = "" Then
                connectionstring = ClsGlobal.GetConnectionString
            Else
                connectionstring = ConnectionStringDatabase
            End If
            ' InStr returns the 1-based position of the text or 0, and any nonzero position counts
            ' as True; for example, a string containing "SERVER=TCP:..." matches regardless of
            ' case and switches the instance to dedicated connections for good.
            If InStr(1, connectionstring.ToUpper(), ("Server=tcp").ToUpper()) Then
                _forcenew = True
            End If


            If _forcenew Then
                ' An already open dedicated connection is reused, so repeated calls within one
                ' operation do not reopen it.
                If SqlConnection.State <> ConnectionState.Open Then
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
                    SqlConnection = ClsGlobal.GetConnection
                End If

            End If
        End Sub


        ''' <summary>
        ''' Returns False without touching the database when CheckData fails; otherwise it
        ''' overwrites UserGroupID and FavoriteID of the row whose key equals FavoriteToGroupID, and
        ''' returns True even when no row matches.
        ''' </summary>
        Public Function Update() As Boolean

            If Not CheckData() Then
                Return False
            End If

            DefaultRestore()

            Try
                Dim CryptoCore As New CryptoCore()

                OpenConnection()

                Dim SqlString As String = "Update GroupToFavorites Set"
                ' Both branches put the placeholders in the order UserGroupID, FavoriteID,
                ' FavoriteToGroupID; OleDb binds parameters by position, so the Parameters.Add
                ' calls below must keep that same order.
                If ClsGlobal.IsSqlServer() = False Then

                    SqlString = SqlString & "[UserGroupID] = @UserGroupID,"
                    SqlString = SqlString & "[FavoriteID] = @FavoriteID"
                Else

                    SqlString = SqlString & "[UserGroupID] = ?,"
                    SqlString = SqlString & "[FavoriteID] = ?"
                End If

                If ClsGlobal.IsSqlServer() = False Then
                    SqlString = SqlString & " Where [FavoriteToGroupID] = @FavoriteToGroupID"
                Else
                    SqlString = SqlString & " Where [FavoriteToGroupID] = ?"
                End If
                Dim Ssql As String
                Ssql = SqlString


                Dim myCMD2 As New OleDbCommand(Ssql, SqlConnection)
                myCMD2.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
                myCMD2.Parameters.Item("UserGroupID").Value = UserGroupID
                myCMD2.Parameters.Add(New OleDbParameter("FavoriteID", OleDbType.Guid, 8, "FavoriteID"))
                myCMD2.Parameters.Item("FavoriteID").Value = FavoriteID
                myCMD2.Parameters.Add(New OleDbParameter("FavoriteToGroupID", OleDbType.Guid, 8, "FavoriteToGroupID"))
                myCMD2.Parameters.Item("FavoriteToGroupID").Value = FavoriteToGroupID

                myCMD2.ExecuteNonQuery()
                Update = True

            Catch Sqle As OleDbException
                Update = False
                ErrorMessage = Sqle.Message
            End Try
            Closeconnection()
        End Function
        ''' <summary>
        ''' Inserts the current property values as a new row; OpenConnection and the parameter setup
        ''' run outside the Try, so only a failure of the insert itself is turned into a False
        ''' result.
        ''' </summary>
        Public Function AddNew() As Boolean

            If Not CheckData() Then
                Return False
            End If
            DefaultRestore()

            Dim CryptoCore As New CryptoCore()

            OpenConnection()

            Dim SqlString As String = "Insert Into GroupToFavorites ( " & _
                " [FavoriteToGroupID], " & _
                        " [UserGroupID], " & _
                        " [FavoriteID])"
            If ClsGlobal.IsSqlServer() = False Then

                SqlString = SqlString & "Values ( @FavoriteToGroupID ,  @UserGroupID ,  @FavoriteID )"
            Else

                SqlString = SqlString & "Values ( ?,  ?,  ?)"
            End If

            Dim Ssql As String
            Ssql = SqlString

            Dim MyCommSqlIns As New OleDbCommand(Ssql, SqlConnection)
            MyCommSqlIns.Parameters.Add(New OleDbParameter("FavoriteToGroupID", OleDbType.Guid, 8, "FavoriteToGroupID"))
            ' With NoNewGuid False a fresh Guid is written both to the parameter and back to
            ' FavoriteToGroupID, so a later Update, Delete or Fetch on this instance targets the
            ' row just inserted.
            If NoNewGuid Then
                MyCommSqlIns.Parameters.Item("FavoriteToGroupID").Value = FavoriteToGroupID
            Else
                Dim NewGuid As Guid = System.Guid.NewGuid()
                MyCommSqlIns.Parameters.Item("FavoriteToGroupID").Value = NewGuid
                FavoriteToGroupID = NewGuid
            End If
            ' Parameter order must match the column list above, because OleDb binds by position.
            MyCommSqlIns.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
            MyCommSqlIns.Parameters.Item("UserGroupID").Value = UserGroupID
            MyCommSqlIns.Parameters.Add(New OleDbParameter("FavoriteID", OleDbType.Guid, 8, "FavoriteID"))
            MyCommSqlIns.Parameters.Item("FavoriteID").Value = FavoriteID
            Try
                MyCommSqlIns.ExecuteNonQuery()
                AddNew = True
            Catch Sqle As OleDbException
                Dim StrMessage As String
                StrMessage = Sqle.Message
                AddNew = False
                ErrorMessage = Sqle.Message
            End Try
            Closeconnection()
        End Function
        ''' <summary>
        ''' Clear runs first, so on a miss the properties hold Guid.Empty except FavoriteToGroupID,
        ''' which is set to the requested key; only exactly one matching row counts as found, and
        ''' zero or several rows return False.
        ''' </summary>
        Public Function Fetch(ByVal FavoriteToGroupID As Guid) As Boolean
            Try

                Clear()
                OpenConnection()


                Dim CommandSql As New OleDbCommand
                CommandSql.Connection = SqlConnection
                CommandSql.CommandType = CommandType.Text

                _FavoriteToGroupID = FavoriteToGroupID
                Dim SqlString As String
                If ClsGlobal.IsSqlServer() = False Then

                    SqlString = "Select " & _
                     "* From GroupToFavorites where " & _
                     "		FavoriteToGroupID = @FavoriteToGroupID"
                Else
                    SqlString = "Select * From GroupToFavorites where " & _
                    "		FavoriteToGroupID = ?"

                End If
                Dim CommandSqlpk As New OleDbCommand(SqlString, SqlConnection)
                CommandSqlpk.Parameters.Add(New OleDbParameter("FavoriteToGroupID", OleDbType.Guid, 8, "FavoriteToGroupID"))
                CommandSqlpk.Parameters.Item("FavoriteToGroupID").Value = FavoriteToGroupID

                Dim AdapterSql As New OleDbDataAdapter(CommandSqlpk)
                Dim DatasetSql As New DataSet
                AdapterSql.Fill(DatasetSql)
                If DatasetSql.Tables.Count > 0 Then
                    Dim DataViewSql As DataView = DatasetSql.Tables(0).DefaultView

                    If DataViewSql.Count = 1 Then
                        ' Each column is converted to its string form with GuidConverter and
                        ' parsed back into a Guid; a DBNull column keeps the Guid.Empty left by
                        ' Clear.
                        If Not IsDbNull(DataViewSql(0)("FavoriteToGroupID")) Then
                            Dim cv As ComponentModel.GuidConverter = New ComponentModel.GuidConverter
                            _FavoriteToGroupID = New Guid(CType(cv.ConvertToString(DataViewSql(0)("FavoriteToGroupID")), String))
                        End If

                        If Not IsDbNull(DataViewSql(0)("UserGroupID")) Then
                            Dim cv As ComponentModel.GuidConverter = New ComponentModel.GuidConverter
                            UserGroupID = New Guid(CType(cv.ConvertToString(DataViewSql(0)("UserGroupID")), String))
                        End If

                        If Not IsDbNull(DataViewSql(0)("FavoriteID")) Then
                            Dim cv As ComponentModel.GuidConverter = New ComponentModel.GuidConverter
                            FavoriteID = New Guid(CType(cv.ConvertToString(DataViewSql(0)("FavoriteID")), String))
                        End If


                        Dim CryptoCore As New CryptoCore()
                        Fetch = True
                    Else
                        Fetch = False
                    End If
                End If
            Catch Sqle As OleDbException
                ErrorMessage = Sqle.Message
                Fetch = False
            End Try
            Closeconnection()
        End Function
        Public Sub DefaultRestore()
        End Sub
        ''' <summary>
        ''' Always returns True, so AddNew and Update never stop on validation.
        ''' </summary>
        Public Function CheckData() As Boolean
            CheckData = True
        End Function


        Property FavoriteToGroupID() As Guid
            Get
                Return _FavoriteToGroupID
            End Get
            Set(ByVal Value As Guid)
                _FavoriteToGroupID = Value
            End Set
        End Property
        Property UserGroupID() As Guid
            Get
                Return _UserGroupID
            End Get
            Set(ByVal Value As Guid)
                _UserGroupID = Value
            End Set
        End Property
        Property FavoriteID() As Guid
            Get
                Return _FavoriteID
            End Get
            Set(ByVal Value As Guid)
                _FavoriteID = Value
            End Set
        End Property


        Public Function BeforeUpdate() As Boolean
            Return True
        End Function
        ''' <summary>
        ''' The statement has no Where clause and removes every row in GroupToFavorites.
        ''' </summary>
        Public Function DeleteAll() As Boolean
            Try
                OpenConnection()
                Dim Ssql As String
                Dim SqlString As String
                SqlString = "Delete From GroupToFavorites "

                Ssql = SqlString
                Dim myCommand As New OleDbCommand(Ssql, SqlConnection)
                myCommand.ExecuteNonQuery()
                DeleteAll = True
            Catch SqlE As OleDbException
                DeleteAll = False
                ErrorMessage = SqlE.Message
            End Try
            Closeconnection()
        End Function
        ''' <summary>
        ''' Removes only the row whose key equals the current FavoriteToGroupID and returns True
        ''' even when no row matched.
        ''' </summary>
        Public Function Delete() As Boolean
            Try
                OpenConnection()
                Dim Ssql As String
                Dim SqlString As String
                SqlString = "Delete From GroupToFavorites Where "


                If ClsGlobal.IsSqlServer() = False Then
                    SqlString = SqlString & " FavoriteToGroupID = @FavoriteToGroupID"
                Else
                    SqlString = SqlString & " FavoriteToGroupID = ?"
                End If


                Ssql = SqlString
                Dim myCommand As New OleDbCommand(Ssql, SqlConnection)
                myCommand.Parameters.Add(New OleDbParameter("FavoriteToGroupID", OleDbType.Guid, 8, "FavoriteToGroupID"))
                myCommand.Parameters.Item("FavoriteToGroupID").Value = FavoriteToGroupID

                myCommand.ExecuteNonQuery()
                Delete = True
            Catch SqlE As OleDbException
                Delete = False
                ErrorMessage = SqlE.Message
            End Try
            Closeconnection()
        End Function
        ''' <summary>
        ''' When the query yields exactly one row, MaxID is converted to Integer and returned; any
        ''' exception is absorbed by the empty Catch, leaving the default result of 0.
        ''' </summary>
        Private Function GetNewId() As Long
            Try
                OpenConnection()

                Dim CommandSql As New OleDbCommand
                CommandSql.Connection = SqlConnection
                CommandSql.CommandType = CommandType.Text
                Dim SqlString As String = "Select Max(FavoriteToGroupID) as MaxID From GroupToFavorites"
                CommandSql = New OleDbCommand(SqlString, SqlConnection)
                Dim AdapterSql As New OleDbDataAdapter(CommandSql)
                Dim DatasetSql As New DataSet
                AdapterSql.Fill(DatasetSql)
                If DatasetSql.Tables.Count > 0 Then
                    Dim DataViewSql As DataView = DatasetSql.Tables(0).DefaultView
                    If DataViewSql.Count = 1 Then
                        GetNewId = CType(DataViewSql(0)("MaxID"), Integer)

                    Else
                        GetNewId = 0

                    End If
                End If
            Catch
            End Try
            Closeconnection()
        End Function
        ''' <summary>
        ''' Works on the cached list: an empty list leads to GetDefaulValues and an insert of the
        ''' current property values, while otherwise the first row's FavoriteToGroupID is read as
        ''' text and then loaded with Fetch.
        ''' </summary>
        Function FetchFirst() As Boolean
            If DvwGroupToFavorites.Count = 0 Then
                GetDefaulValues()
                FetchFirst = AddNew()
            Else
                FetchFirst = Fetch(New Guid(DvwGroupToFavorites(0)("FavoriteToGroupID").ToString))

            End If
        End Function
        Sub GetDefaulValues()
        End Sub
        ''' <summary>
        ''' Resets all three Guid properties to Guid.Empty and then applies GetDefaulValues, which
        ''' currently does nothing.
        ''' </summary>
        Sub Clear()
            FavoriteToGroupID = System.Guid.Empty
            UserGroupID = System.Guid.Empty
            FavoriteID = System.Guid.Empty

            GetDefaulValues()

        End Sub

        Sub SaveAll()
        End Sub
        ''' <summary>
        ''' GetListGroupToFavorites already stores its result in GlDataView, so this forces the
        ''' cached list to be read again.
        ''' </summary>
        Sub ResetList()
            GlDataView = GetListGroupToFavorites("")
        End Sub
        ''' <summary>
        ''' The getter loads the list on first use and afterwards returns the cached view; the
        ''' setter ignores the value it is given and only shows a message box.
        ''' </summary>
        Property DvwGroupToFavorites() As DataView
            Get
                If GlDataView Is Nothing Then
                    GlDataView = GetListGroupToFavorites("")
                    Return GlDataView
                Else
                    Return GlDataView
                End If


            End Get
            Set(ByVal Value As DataView)
                MsgBox("Unexpected")

            End Set
        End Property
        Property NoNewGuid() As Boolean
            Get
                Return _noNewguid
            End Get
            Set(ByVal Value As Boolean)
                _noNewguid = Value
            End Set
        End Property

    End Class
