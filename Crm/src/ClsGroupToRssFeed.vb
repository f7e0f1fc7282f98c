' Reads and writes rows of the GroupToRssFeed table, each linking a user group to an RSS feed by
' GUID, through OleDb. The instance holds one row's three GUID values. Each data method calls
' OpenConnection, builds SQL whose parameter markers depend on ClsGlobal.IsSqlServer, runs it, and
' then calls Closeconnection. The shared SqlConnection and the _forcenew flag decide how the
' connection is handled. When _forcenew is True, this class opens and closes its own connection;
' otherwise it takes one from ClsGlobal and leaves it open. Fetch loads one row into the
' properties, AddNew, Update and Delete write the current property values, and the list methods
' cache a DataView in GlDataView.
Imports System.Data.OleDb
Imports CommonLib
Imports System.ComponentModel
Imports System.Math
Public Class ClsGroupToRssFeed
#Region "MyFeature"

Public XmlFileName As String
    ''' <summary>
    ''' Cache of the last list result. GetListGroupToRssFeed fills it, and DvwGroupToRssFeed and
    ''' FetchFirst read it.
    ''' </summary>
    Private GlDataView As DataView

#End Region

#Region "Constructors"
    ''' <summary>
    ''' A True fore makes every call open and close its own connection from the start. Otherwise
    ''' OpenConnection can still switch this on later for a "Server=tcp" connection string.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        ConnectionStringDatabase = ConnectionString
    End Sub

    Public Sub New(ByVal ConnectionString As String)
        ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' With no connection string set, OpenConnection falls back to ClsGlobal.GetConnectionString.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

#Region "Propiedades"
    'INICIO DE CAMPOS
    Private _RssFeedToGroupID As System.Guid
    Private _UserGroupID As System.Guid
    Private _RssFeedID As System.Guid

    'FIN DE CAMPOS

#End Region

#Region "Eventos y Metodos"


    ''' <summary>
    ''' Shared by every data method. OpenConnection may replace this object on each call, so callers
    ''' should not hold on to it.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Holds the message of the last OleDbException caught by Update, AddNew, Fetch, Delete or
    ''' DeleteAll. It is not cleared when a later call succeeds.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, OpenConnection creates its own OleDbConnection and Closeconnection closes it.
    ''' When False, the connection comes from ClsGlobal.GetConnection and Closeconnection leaves it
    ''' open.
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

    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' When non-empty, this replaces the whole default select in GetListGroupToRssFeed. Any
    ''' Criteria is still appended after " Where ", so the replacement query must accept a WHERE
    ''' clause at its end.
    ''' </summary>
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal value As String)
            _SqlSpecial = value
        End Set
    End Property

    Private _noNewguid As Boolean
    ''' <summary>
    ''' When True, AddNew inserts the RssFeedToGroupID already set by the caller instead of
    ''' generating a new key.
    ''' </summary>
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal value As Boolean)
            _noNewguid = value
        End Set
    End Property


''' <summary>
''' Criteria is raw SQL text appended as a WHERE clause. For example, "RssFeedID IS NOT NULL" gives
''' "Select  GroupToRssFeed.* From GroupToRssFeed  Where RssFeedID IS NOT NULL". The result also
''' replaces the cached GlDataView.
''' </summary>
Public Function GetListGroupToRssFeed(Optional ByVal Criteria As String = "") As DataView

        OpenConnection()
        Dim Query As New OleDbCommand
        Dim Dvw As DataView = Nothing
        Query.Connection = SqlConnection
        Query.CommandType = CommandType.Text

        Dim strSql As String
        If SqlSpecial = "" Then
            strSql = "Select  GroupToRssFeed.* "
strSql &= "From GroupToRssFeed "
        Else
            strSql = SqlSpecial
        End If

        If Criteria <> "" Then
            strSql &= " Where " & Criteria

        End If

        ' The SQL goes out unchanged only when this instance's connection string equals
        ' ClsGlobal.ConnectionDatabase. Any other database gets the text rewritten by
        ' ClsGlobal.AdaptSql.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            Query.CommandText = strSql
        Else
            Query.CommandText = ClsGlobal.AdaptSql(strSql)
        End If
        Dim DataAdapter As New OleDbDataAdapter(Query)
        Dim DS As New DataSet
        Try
            DataAdapter.Fill(DS)
        Catch
            Closeconnection()
            Throw
        End Try
        ' With no result table, Nothing is returned and the cache is reset to Nothing, so the next
        ' DvwGroupToRssFeed read queries again.
        If DS.Tables.Count > 0 Then
            Dvw = DS.Tables(0).DefaultView
        End If

        GlDataView = Dvw
        Closeconnection()
        Return Dvw
    End Function


    ''' <summary>
    ''' Does nothing unless _forcenew is set, and returns no value.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()

            End If
        End If
    End Function
    ''' <summary>
    ''' Picks the instance's connection string, or the global one when it is empty. A "Server=tcp"
    ''' match, compared case-insensitively, sets _forcenew permanently for this instance, since
    ''' nothing resets it.
    ''' </summary>
    Private Sub OpenConnection()
        Dim connectstring As String
        If ConnectionStringDatabase = "" Then
            connectstring = ClsGlobal.GetConnectionString
        Else
            connectstring = ConnectionStringDatabase
        End If
        If InStr(1, connectstring.ToUpper, "Server=tcp".ToUpper) Then
            _forcenew = True

        End If

        If _forcenew Then
            ' In forced mode a connection that is already open is reused. Otherwise a new one is
            ' built, and an empty ConnectionStringDatabase is first filled from ClsGlobal, so
            ' later calls also take the AdaptSql branch of the list query unless that string
            ' equals ClsGlobal.ConnectionDatabase.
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
                SqlConnection = ClsGlobal.GetConnection()

            End If
        End If
    End Sub


    ''' <summary>
    ''' Writes UserGroupID and RssFeedID to the row whose key equals RssFeedToGroupID. It returns
    ''' True even when no row matched, because the affected-row count is not checked. Only
    ''' OleDbException is caught; other errors propagate.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then Return False
        DefaultRestore()

        Try


            Dim Seguridad As New CommonLib.CryptoCore
            OpenConnection()
            Dim strSql As String = "Update GroupToRssFeed Set"

            ' Named @ markers are used when IsSqlServer is False and ? markers otherwise. OleDb
            ' binds ? markers by position, so the parameters must be added in SQL order below.
            If ClsGlobal.IsSqlServer() = False Then
                strSql &= "[UserGroupID] = @UserGroupID,"
                strSql &= "[RssFeedID] = @RssFeedID"
            Else
                strSql &= "[UserGroupID] = ?,"
                strSql &= "[RssFeedID] = ?"

            End If


            If ClsGlobal.IsSqlServer() = False Then
                strSql &= " Where [RssFeedToGroupID] = @RssFeedToGroupID"
            Else
                strSql &= " Where [RssFeedToGroupID] = ?"
            End If


            ' The parameters follow the statement's order: UserGroupID, then RssFeedID, then the
            ' key in the WHERE clause. Reordering these Add calls would bind values to the wrong
            ' columns under ? markers.
            Dim CmdUpdate As New OleDbCommand(strSql, SqlConnection)
            CmdUpdate.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
            CmdUpdate.Parameters("UserGroupID").Value = UserGroupID
            CmdUpdate.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
            CmdUpdate.Parameters("RssFeedID").Value = RssFeedID

            CmdUpdate.Parameters.Add(New OleDbParameter("RssFeedToGroupID", OleDbType.Guid, 8, "RssFeedToGroupID"))
            CmdUpdate.Parameters("RssFeedToGroupID").Value = RssFeedToGroupID
            CmdUpdate.ExecuteNonQuery()


            Update = True
        Catch exc As OleDbException
            Update = False
            ErrorMessage = exc.Message
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Inserts the current property values as a new row. OpenConnection runs outside the Try, so
    ''' connection failures reach the caller instead of setting ErrorMessage.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then Return False
        DefaultRestore()

        Dim Seguridad As New CommonLib.CryptoCore
        OpenConnection()

        Dim strSql As String

        strSql = "Insert Into GroupToRssFeed (" & _
        "  [RssFeedToGroupID]," & _
    "  [UserGroupID]," & _
    "  [RssFeedID]" & _
    ")"

        If ClsGlobal.IsSqlServer() = False Then
            strSql &= "Values ( @RssFeedToGroupID , " & _
" @UserGroupID , " & _
" @RssFeedID " & _
")"
        Else
            strSql &= "Values ( ?, " & _
" ?, " & _
" ?)"
        End If

        Dim Cmd1 As New OleDbCommand(strSql, SqlConnection)

        Cmd1.Parameters.Add(New OleDbParameter("RssFeedToGroupID", OleDbType.Guid, 8, "RssFeedToGroupID"))
        ' Unless NoNewGuid is set, a fresh key is generated and written back to RssFeedToGroupID.
        ' The caller can then Update, Delete or Fetch the row just inserted.
        If NoNewGuid Then
            Cmd1.Parameters("RssFeedToGroupID").Value = RssFeedToGroupID

        Else
            Dim auxRssFeedToGroupID As Guid = Guid.NewGuid
            Cmd1.Parameters("RssFeedToGroupID").Value = auxRssFeedToGroupID
            RssFeedToGroupID = auxRssFeedToGroupID

        End If

        Cmd1.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
        Cmd1.Parameters("UserGroupID").Value = UserGroupID
        Cmd1.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
        Cmd1.Parameters("RssFeedID").Value = RssFeedID
        Try

            Cmd1.ExecuteNonQuery()
            AddNew = True
        Catch EX As OleDbException
            Dim aa As String = EX.Message
            AddNew = False
            ErrorMessage = EX.Message
        End Try
        Closeconnection()

    End Function

''' <summary>
''' Clear runs first, so every property starts as Guid.Empty, and a DBNull column or a failed lookup
''' leaves it that way. The result is True only when exactly one row matches. Zero or several rows,
''' or no result table, give False.
''' </summary>
Public Function Fetch(ByVal RssFeedToGroupID As System.Guid) As Boolean
        Try
            Clear()
            OpenConnection()
            Dim Query As New OleDbCommand()
            Query.Connection = SqlConnection
            Query.CommandType = CommandType.Text
            _RssFeedToGroupID = RssFeedToGroupID

            Dim strSql As String
            If ClsGlobal.IsSqlServer() = False Then
                strSql = "Select * From GroupToRssFeed where " & _
vbTab & vbTab & "RssFeedToGroupID = @RssFeedToGroupID"
            Else
                strSql = "Select * From GroupToRssFeed where " & _
vbTab & vbTab & "RssFeedToGroupID = ?"
            End If



            Dim CmdSelect As New OleDbCommand(strSql, SqlConnection)

            CmdSelect.Parameters.Add(New OleDbParameter("RssFeedToGroupID", OleDbType.Guid, 8, "RssFeedToGroupID"))
            CmdSelect.Parameters("RssFeedToGroupID").Value = RssFeedToGroupID
            Dim DataAdapter As New OleDbDataAdapter(CmdSelect)
            Dim DataSet As New DataSet
            DataAdapter.Fill(DataSet)

            If DataSet.Tables.Count > 0 Then
                Dim Dvw = DataSet.Tables(0).DefaultView
                If Dvw.Count = 1 Then
                    If Not IsDBNull(Dvw.Item(0).Item("RssFeedToGroupID")) Then
                        Dim AuxRssFeedToGroupID As New GuidConverter
                        ' Each column value is turned into text by GuidConverter and parsed back
                        ' into a Guid before it is stored.
                        RssFeedToGroupID = New System.Guid(AuxRssFeedToGroupID.ConvertToString(Dvw.Item(0).Item("RssFeedToGroupID")))

                    End If
                    If Not IsDBNull(Dvw.Item(0).Item("UserGroupID")) Then
                        Dim AuxUserGroupID As New GuidConverter
                        Me.UserGroupID = New System.Guid(AuxUserGroupID.ConvertToString(Dvw.Item(0).Item("UserGroupID")))

                    End If
                    If Not IsDBNull(Dvw.Item(0).Item("RssFeedID")) Then
                        Dim AuxRssFeedID As New GuidConverter
                        Me.RssFeedID = New System.Guid(AuxRssFeedID.ConvertToString(Dvw.Item(0).Item("RssFeedID")))

                    End If


                    Dim Seguridad As New CommonLib.CryptoCore

                    Fetch = True
                Else
                    Fetch = False
                End If
            End If
        Catch exc As OleDbException
            ErrorMessage = exc.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Empty; Update and AddNew call it right after CheckData.
    ''' </summary>
    Public Sub DefaultRestore()

    End Sub

    ''' <summary>
    ''' Always returns True, so Update and AddNew never stop at validation.
    ''' </summary>
    Public Function CheckData() As Boolean
        Dim Result = True

        Return Result
    End Function
    Public Property RssFeedToGroupID() As System.Guid
        Get
            Return _RssFeedToGroupID

        End Get
        Set(ByVal Value As System.Guid)
            _RssFeedToGroupID = Value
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
    Public Property RssFeedID() As System.Guid
        Get
            Return _RssFeedID

        End Get
        Set(ByVal Value As System.Guid)
            _RssFeedID = Value
        End Set
    End Property


    Public Function BeforeUpdate() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Removes every row in the table, not just rows for this instance's group or feed.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim strSql As String = "Delete From GroupToRssFeed "
            Dim CmdUpdate As New OleDbCommand(strSql, SqlConnection)
            CmdUpdate.ExecuteNonQuery()
            DeleteAll = True
        Catch exc As OleDbException
            DeleteAll = False
            ErrorMessage = exc.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes the row whose key equals the current RssFeedToGroupID. It returns True even when no
    ''' row had that key.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim strSql As String = "Delete From GroupToRssFeed Where "

            If ClsGlobal.IsSqlServer() = False Then
                strSql &= " RssFeedToGroupID = @RssFeedToGroupID"
            Else
                strSql &= " RssFeedToGroupID = ?"
            End If



            Dim CmdDelete As New OleDbCommand(strSql, SqlConnection)
            CmdDelete.Parameters.Add(New OleDbParameter("RssFeedToGroupID", OleDbType.Guid, 8, "RssFeedToGroupID"))
            CmdDelete.Parameters("RssFeedToGroupID").Value = RssFeedToGroupID
            CmdDelete.ExecuteNonQuery()
            Delete = True
        Catch exc As OleDbException
            Delete = False
            ErrorMessage = exc.Message
        End Try
        Closeconnection()
    End Function

    Private Function GetNewId() As Long

        Try
            OpenConnection()
            Dim Query As New OleDbCommand
            Query.Connection = SqlConnection
            Query.CommandType = CommandType.Text

            Dim strSql As String = "Select Max(RssFeedToGroupID) as MaxID From GroupToRssFeed"
            Dim CmdId As New OleDbCommand(strSql, SqlConnection)
            Dim DataAdapter As New OleDbDataAdapter(CmdId)
            Dim DataSet As New DataSet
            DataAdapter.Fill(DataSet)
            If DataSet.Tables.Count > 0 Then
                Dim Dvw = DataSet.Tables(0).DefaultView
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
    ''' Reads the cached list, querying it first if needed. When the list is empty, it inserts a row
    ''' from the current property values and returns the AddNew result. Otherwise it loads the first
    ''' listed row through Fetch.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If Me.DvwGroupToRssFeed.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()

        Else
            FetchFirst = Fetch(New Guid(Me.DvwGroupToRssFeed(0)("RssFeedToGroupID").ToString))

        End If
    End Function

    Public Sub GetDefaulValues()

    End Sub

    ''' <summary>
    ''' Resets all three GUIDs to Guid.Empty, which is also what an insert from FetchFirst uses
    ''' after a Fetch that found nothing.
    ''' </summary>
    Public Sub Clear()
        RssFeedToGroupID = Guid.Empty
        UserGroupID = Guid.Empty
        RssFeedID = Guid.Empty

        GetDefaulValues()

    End Sub

    Public Sub SaveAll()


    End Sub
    ''' <summary>
    ''' Forces a new query, replacing whatever view is cached.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListGroupToRssFeed()

    End Sub
    ''' <summary>
    ''' Reading queries the list once and then returns the cached view until ResetList or another
    ''' GetListGroupToRssFeed call replaces it. Assigning a value does not change the cache.
    ''' </summary>
    Public Property DvwGroupToRssFeed() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListGroupToRssFeed()

            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")

        End Set
    End Property

    ''' <summary>
    ''' Asks for at most one key to test whether the table has any row. Any exception, including a
    ''' failure to connect, gives False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim Query As New OleDbCommand
            Query.Connection = SqlConnection
            Query.CommandType = CommandType.Text
            Query.CommandText = "Select Top 1 RssFeedToGroupID from GroupToRssFeed"
            Dim da As New OleDbDataAdapter(Query)
            Dim ds As New DataSet()
            da.Fill(ds)
            If ds.Tables.Count > 0 Then
                Dim Dvw = ds.Tables(0).DefaultView
                If Dvw.Count > 0 Then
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


#End Region

End Class
