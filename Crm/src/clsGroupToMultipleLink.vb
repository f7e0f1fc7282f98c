' Maps the GroupToMultipleLink table, whose three Guid columns are keyed by MultipleLinkToGroupID,
' onto an object that holds one row in its properties and offers list, fetch, insert, update and
' delete over OleDb. Each database method calls OpenConnection first and Closeconnection last.
' OpenConnection either builds a private connection or takes one from ClsGlobal, and
' Closeconnection closes it only in the first case. Fetch loads the properties from one row, while
' AddNew, Update and Delete act on the current property values. A cached DataView from the list
' query backs DvwGroupToMultipleLink and FetchFirst.
Option Strict Off
Option Explicit On 
Imports System
Imports System.Data.OleDb
Public Class ClsGroupToMultipleLink
    Public XmlFileName As String

    ''' <summary>
    ''' Cache of the last list result. GetListGroupToMultipleLink and ResetList write it, and
    ''' DvwGroupToMultipleLink fills it on first read when it is still Nothing.
    ''' </summary>
    Private GlDataView As DataView


    ' Primary Key is [MultipleLinkToGroupID]

    ' Automatic Key  is nothing 


    ' Declaration of local columns of the table GroupToMultipleLink
    ' Database table 'GroupToMultipleLink' mapped to this class

    Private _MultipleLinkToGroupID As Guid
    Private _UserGroupID As Guid
    Private _MutipleLinkID As Guid

    ''' <summary>
    ''' OpenConnection replaces this object. In the ClsGlobal branch that happens on every call; in
    ''' the private-connection branch it happens only when the current one is not open.
    ''' </summary>
    Public SqlConnection As System.Data.OleDb.OleDbConnection = New OleDbConnection()
    Public ErrorMessage As String
    Public TheConnectionString As String
    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, the class owns its connection: OpenConnection creates and opens a new one, and
    ''' Closeconnection closes it. The two-argument constructor sets it, and OpenConnection also
    ''' sets it once the connection string contains "Server=tcp". Nothing in the class sets it back
    ''' to False.
    ''' </summary>
    Private _forcenew As Boolean


    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal value As String)
            _ConnectionStringDatabase = value
        End Set
    End Property


    ''' <summary>
    ''' The fore flag presets _forcenew, so even non-tcp connection strings get a private connection
    ''' that is closed after every call.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        MyBase.new()
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub
    Public Sub New(ByVal ConnectionString As String)
        MyBase.new()
        _ConnectionStringDatabase = ConnectionString
    End Sub
    Public Sub New()
        MyBase.new()
    End Sub

    ''' <summary>
    ''' Returns True when a Top 1 query on the key finds at least one row. Any exception, including
    ''' a failure to open the connection, yields False. If the fill produces no table, the function
    ''' keeps its default False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim SelectCommand As New OleDbCommand()
            SelectCommand.Connection = SqlConnection
            SelectCommand.CommandType = CommandType.Text
            SelectCommand.CommandText = "Select Top 1 MultipleLinkToGroupID from GroupToMultipleLink"
            Dim SqlDa As New OleDbDataAdapter(SelectCommand)
            Dim Ds As New DataSet()
            SqlDa.Fill(Ds)
            Dim Dv As DataView
            If Ds.Tables.Count > 0 Then
                Dv = Ds.Tables(0).DefaultView
                If Dv.Count > 0 Then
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
    ''' When set, replaces the whole default SELECT in GetListGroupToMultipleLink. A non-empty
    ''' Criteria is still appended after it as " Where " plus the criteria, so the special text must
    ''' be able to take that suffix.
    ''' </summary>
    Private _SqlSpecial As String = ""
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal value As String)
            _SqlSpecial = value
        End Set
    End Property
    ''' <summary>
    ''' Criteria is inserted as literal SQL text, not as a parameter. For example, Criteria
    ''' "UserGroupID = x" gives "Select  GroupToMultipleLink.* From GroupToMultipleLink  Where
    ''' UserGroupID = x". The text goes through ClsGlobal.AdaptSql unless ConnectionStringDatabase
    ''' equals ClsGlobal.ConnectionDatabase. A fill error closes the connection and is rethrown to
    ''' the caller.
    ''' </summary>
    Public Function GetListGroupToMultipleLink(Optional ByVal Criteria As String = "") As DataView

        OpenConnection()
        Dim SelectCommand As New OleDbCommand()
        Dim Dv As DataView = Nothing
        SelectCommand.Connection = SqlConnection
        SelectCommand.CommandType = CommandType.Text
        Dim StrSql As String
        If SqlSpecial = "" Then
            StrSql = "Select  GroupToMultipleLink.* "
            StrSql &= "From GroupToMultipleLink "
        Else
            StrSql = SqlSpecial
        End If
        If Criteria <> "" Then
            StrSql &= " Where " & Criteria
        End If
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            SelectCommand.CommandText = StrSql
        Else
            SelectCommand.CommandText = ClsGlobal.AdaptSql(StrSql)
        End If
        Dim SqlDa As New OleDbDataAdapter(SelectCommand)
        Dim Ds As New DataSet()
        Try
            SqlDa.Fill(Ds)
        Catch
            Closeconnection()
            Throw
        End Try
        If Ds.Tables.Count > 0 Then
            Dv = Ds.Tables(0).DefaultView
        End If
        ' Overwrites the cache, so a filtered call changes what DvwGroupToMultipleLink and
        ' FetchFirst see afterwards.
        GlDataView = Dv
        Closeconnection()
        Return Dv
    End Function


    ''' <summary>
    ''' Closes only a connection this class owns (_forcenew). A connection obtained from ClsGlobal
    ''' is left open. It returns no value despite being declared as a Function.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If

    End Function

    ''' <summary>
    ''' Picks the connection string, preferring ConnectionStringDatabase and falling back to
    ''' ClsGlobal.GetConnectionString, and decides between a private connection and one handed out
    ''' by ClsGlobal.GetConnection.
    ''' </summary>
    Private Sub OpenConnection()
        Dim TestConnectionString As String
        If ConnectionStringDatabase = "" Then
            TestConnectionString = ClsGlobal.GetConnectionString()
        Else
            TestConnectionString = ConnectionStringDatabase
        End If
        ' The comparison is case-insensitive because both sides are upper-cased. For example,
        ' "Provider=x;Server=tcp:host" becomes "...SERVER=TCP:HOST", InStr returns a nonzero
        ' position, and _forcenew becomes True.
        If InStr(1, TestConnectionString.ToUpper(), "Server=tcp".ToUpper(), CompareMethod.Binary) <> 0 Then
            _forcenew = True
        End If
        If _forcenew Then
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection()
                If ConnectionStringDatabase = "" Then
                    ' Stores the global string in the property, so later calls and the AdaptSql
                    ' comparison in the list method use the stored value.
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
    ''' Writes UserGroupID and MutipleLinkID to the row whose key equals MultipleLinkToGroupID. The
    ''' affected-row count is not checked, so a key that matches nothing still returns True. It
    ''' returns False when CheckData fails or an OleDbException occurs, with the message in
    ''' ErrorMessage.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then
            Return False
        End If
        DefaultRestore()
        Try
            Dim cripto As New CommonLib.CryptoCore()
            OpenConnection()


            Dim StrSql As String

            StrSql = "Update GroupToMultipleLink Set"
            ' The @name placeholders are used when IsSqlServer is False and ? otherwise.
            If ClsGlobal.IsSqlServer = False Then
                StrSql &= "[UserGroupID] = @UserGroupID,"
                StrSql &= "[MutipleLinkID] = @MutipleLinkID"
            Else
                StrSql &= "[UserGroupID] = ?,"
                StrSql &= "[MutipleLinkID] = ?"
            End If
            If ClsGlobal.IsSqlServer = False Then
                StrSql &= " Where [MultipleLinkToGroupID] = @MultipleLinkToGroupID"
            Else
                StrSql &= " Where [MultipleLinkToGroupID] = ?"
            End If

            Dim StrCmd As String = StrSql
            Dim Update_OleDbCommand As New OleDbCommand(StrCmd, SqlConnection)
            ' OleDb binds parameters by position, so these Add calls must stay in placeholder
            ' order: UserGroupID, MutipleLinkID, then the key.
            Update_OleDbCommand.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
            Update_OleDbCommand.Parameters("UserGroupID").Value = UserGroupID
            Update_OleDbCommand.Parameters.Add(New OleDbParameter("MutipleLinkID", OleDbType.Guid, 8, "MutipleLinkID"))
            Update_OleDbCommand.Parameters("MutipleLinkID").Value = MutipleLinkID
            Update_OleDbCommand.Parameters.Add(New OleDbParameter("MultipleLinkToGroupID", OleDbType.Guid, 8, "MultipleLinkToGroupID"))
            Update_OleDbCommand.Parameters("MultipleLinkToGroupID").Value = MultipleLinkToGroupID
            Update_OleDbCommand.ExecuteNonQuery()

            Update = True

        Catch SqlError As OleDbException
            Update = False
            ErrorMessage = SqlError.Message
        End Try

        Closeconnection()

    End Function

    Private _noNewguid As Boolean
    ''' <summary>
    ''' Inserts the current property values as a new row. Unless NoNewGuid is True, it generates a
    ''' fresh key and stores it in MultipleLinkToGroupID, so later Update, Delete or Fetch calls
    ''' address the inserted row. OpenConnection and command building run outside the Try, so their
    ''' exceptions reach the caller.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then
            Return False
        End If
        DefaultRestore()
        Dim cripto As New CommonLib.CryptoCore()
        OpenConnection()

        Dim StrSql As String
        ' String with [] for access  
        StrSql = "Insert Into GroupToMultipleLink (  [MultipleLinkToGroupID],  [UserGroupID],  [MutipleLinkID])"
        If ClsGlobal.IsSqlServer = False Then
            StrSql &= "Values ( @MultipleLinkToGroupID ,  @UserGroupID ,  @MutipleLinkID )"
        Else
            StrSql &= "Values ( ?,  ?,  ?)"
        End If

        Dim StrCmd As String = StrSql

        Dim Cmd As New OleDbCommand(StrCmd, SqlConnection)

        Cmd.Parameters.Add(New OleDbParameter("MultipleLinkToGroupID", OleDbType.Guid, 8, "MultipleLinkToGroupID"))
        ' With NoNewGuid set, the key already held in MultipleLinkToGroupID is inserted as is.
        If NoNewGuid = True Then
            Cmd.Parameters("MultipleLinkToGroupID").Value = MultipleLinkToGroupID
        Else
            Dim tmpnewguid As Guid = System.Guid.NewGuid
            Cmd.Parameters("MultipleLinkToGroupID").Value = tmpnewguid
            MultipleLinkToGroupID = tmpnewguid
        End If
        Cmd.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
        Cmd.Parameters("UserGroupID").Value = UserGroupID
        Cmd.Parameters.Add(New OleDbParameter("MutipleLinkID", OleDbType.Guid, 8, "MutipleLinkID"))
        Cmd.Parameters("MutipleLinkID").Value = MutipleLinkID
        Try
            Cmd.ExecuteNonQuery()
            AddNew = True

        Catch SqlError As OleDbException
            Dim strerr As String = SqlError.Message

            AddNew = False
            ErrorMessage = SqlError.Message
        End Try
        Closeconnection()

    End Function
    ''' <summary>
    ''' Loads one row into the properties. Clear runs first, so after a failed lookup UserGroupID
    ''' and MutipleLinkID are Guid.Empty while the key holds the argument. Exactly one matching row
    ''' gives True; zero rows give False. If the fill yields no table, the result stays False.
    ''' </summary>
    Public Function Fetch(ByVal MultipleLinkToGroupID As Guid) As Boolean


        Try
            Clear()
            OpenConnection()

            Dim SelectCommand As New OleDbCommand()
            SelectCommand.Connection = SqlConnection
            SelectCommand.CommandType = CommandType.Text
            _MultipleLinkToGroupID = MultipleLinkToGroupID

            Dim StrSql As String
            If ClsGlobal.IsSqlServer = False Then
                StrSql = "Select * From GroupToMultipleLink where 		MultipleLinkToGroupID = @MultipleLinkToGroupID"
            Else
                StrSql = "Select * From GroupToMultipleLink where 		MultipleLinkToGroupID = ?"
            End If

            Dim SelectCommand1 As New OleDbCommand(StrSql, SqlConnection)
            SelectCommand1.Parameters.Add(New OleDbParameter("MultipleLinkToGroupID", OleDbType.Guid, 8, "MultipleLinkToGroupID"))
            SelectCommand1.Parameters("MultipleLinkToGroupID").Value = MultipleLinkToGroupID

            Dim SqlDa As New OleDbDataAdapter(SelectCommand1)
            Dim Ds As New DataSet()
            SqlDa.Fill(Ds)
            If Ds.Tables.Count > 0 Then

                Dim Dv As DataView
                Dv = Ds.Tables(0).DefaultView()

                If Dv.Count = 1 Then

                    If Not IsDBNull(Dv.Item(0)("MultipleLinkToGroupID")) Then

                        ' Each column value is rebuilt as a Guid through its string form, whatever
                        ' type the provider returned. DBNull columns are skipped and keep
                        ' Guid.Empty from Clear.
                        Dim gc As New System.ComponentModel.GuidConverter()
                        MultipleLinkToGroupID = New Guid(gc.ConvertToString(Dv.Item(0)("MultipleLinkToGroupID")))
                    End If

                    If Not IsDBNull(Dv.Item(0)("UserGroupID")) Then

                        Dim gc As New System.ComponentModel.GuidConverter()
                        UserGroupID = New Guid(gc.ConvertToString(Dv.Item(0)("UserGroupID")))
                    End If

                    If Not IsDBNull(Dv.Item(0)("MutipleLinkID")) Then

                        Dim gc As New System.ComponentModel.GuidConverter()
                        MutipleLinkID = New Guid(gc.ConvertToString(Dv.Item(0)("MutipleLinkID")))
                    End If


                    Dim cripto As New CommonLib.CryptoCore()

                    Fetch = True
                Else
                    Fetch = False
                End If

            End If


        Catch SqlError As OleDbException
            ErrorMessage = SqlError.Message
            Fetch = False
        End Try
        Closeconnection()

    End Function


    ''' <summary>
    ''' Hook run by AddNew and Update after CheckData passes and before the command is built. It is
    ''' empty here.
    ''' </summary>
    Public Sub DefaultRestore()

    End Sub
    ''' <summary>
    ''' AddNew and Update return False without touching the database when this returns False. Here
    ''' it always returns True.
    ''' </summary>
    Public Function CheckData() As Boolean

        Dim Result As Boolean = True


        Return Result

    End Function



    'Colums names 


    Public Property MultipleLinkToGroupID() As Guid
        Get
            Return _MultipleLinkToGroupID

        End Get
        Set(ByVal Value As Guid)
            _MultipleLinkToGroupID = Value

        End Set
    End Property

    Public Property UserGroupID() As Guid
        Get
            Return _UserGroupID

        End Get
        Set(ByVal Value As Guid)
            _UserGroupID = Value

        End Set
    End Property

    Public Property MutipleLinkID() As Guid
        Get
            Return _MutipleLinkID

        End Get
        Set(ByVal Value As Guid)
            _MutipleLinkID = Value

        End Set
    End Property

    Public Function BeforeUpdate() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Deletes every row in the table, with no condition. It returns False with ErrorMessage set
    ''' only on an OleDbException.
    ''' </summary>
    Public Function DeleteAll() As Boolean

        Try
            OpenConnection()
            Dim StrSql As String = "Delete From GroupToMultipleLink "

            Dim Cmd As New OleDbCommand(StrSql, SqlConnection)
            Cmd.ExecuteNonQuery()
            DeleteAll = True
        Catch SqlError As OleDbException
            DeleteAll = False
            ErrorMessage = SqlError.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes the row matching the current MultipleLinkToGroupID. It returns True even when no row
    ''' matched.
    ''' </summary>
    Public Function Delete() As Boolean


        Try
            OpenConnection()
            Dim StrSql As String = "Delete From GroupToMultipleLink Where "
            If ClsGlobal.IsSqlServer = False Then
                StrSql &= " MultipleLinkToGroupID = @MultipleLinkToGroupID"
            Else
                StrSql &= " MultipleLinkToGroupID = ?"
            End If

            Dim Cmd As New OleDbCommand(StrSql, SqlConnection)
            Cmd.Parameters.Add(New OleDbParameter("MultipleLinkToGroupID", OleDbType.Guid, 8, "MultipleLinkToGroupID"))
            Cmd.Parameters("MultipleLinkToGroupID").Value = MultipleLinkToGroupID
            Cmd.ExecuteNonQuery()
            Delete = True

        Catch SqlError As OleDbException
            Delete = False
            ErrorMessage = SqlError.Message
        End Try
        Closeconnection()

    End Function
    ''' <summary>
    ''' Reads Max of the key column and converts it with Convert.ToInt32. Any exception is
    ''' swallowed, leaving the Long default of 0, and the connection is still closed.
    ''' </summary>
    Private Function GetNewId() As Long

        Try
            OpenConnection()

            Dim SelectCommand As New OleDbCommand()
            Dim Dv As DataView
            SelectCommand.Connection = SqlConnection
            SelectCommand.CommandType = CommandType.Text

            Dim StrSql As String = "Select Max(MultipleLinkToGroupID) as MaxID From GroupToMultipleLink"

            Dim SelectCommand1 As New OleDbCommand(StrSql, SqlConnection)
            Dim SqlDa As New OleDbDataAdapter(SelectCommand1)
            Dim Ds As New DataSet()
            SqlDa.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                Dv = Ds.Tables(0).DefaultView()
                If Dv.Count = 1 Then
                    GetNewId = Convert.ToInt32(Dv.Item(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If

        Catch
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Uses the cached list, loading it on first use. An empty list triggers GetDefaulValues and
    ''' then AddNew, which inserts the current property values under a new key. Otherwise it fetches
    ''' the key of the first view row. The cache may predate recent inserts or deletes until
    ''' ResetList runs.
    ''' </summary>
    Public Function FetchFirst() As Boolean


        If DvwGroupToMultipleLink.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            FetchFirst = Fetch(New Guid(DvwGroupToMultipleLink(0)("MultipleLinkToGroupID").ToString))
        End If

    End Function

    Public Sub GetDefaulValues()

    End Sub


    ''' <summary>
    ''' Assigning Nothing to a Guid gives Guid.Empty, so all three properties become the empty Guid
    ''' before the GetDefaulValues hook runs.
    ''' </summary>
    Public Sub Clear()
        MultipleLinkToGroupID = Nothing
        UserGroupID = Nothing
        MutipleLinkID = Nothing
        GetDefaulValues()
    End Sub
    Public Sub SaveAll()

    End Sub
    ''' <summary>
    ''' Reloads the unfiltered list into the cache. The assignment repeats what
    ''' GetListGroupToMultipleLink already did internally.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListGroupToMultipleLink("")
    End Sub
    ''' <summary>
    ''' Lazily loads the unfiltered list on first read. The setter discards the value and only shows
    ''' a message box, so the cache cannot be replaced from outside.
    ''' </summary>
    Public Property DvwGroupToMultipleLink() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListGroupToMultipleLink("")
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property
    ''' <summary>
    ''' Read by AddNew: True keeps the caller's MultipleLinkToGroupID, and False replaces it with a
    ''' new Guid on every insert.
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
