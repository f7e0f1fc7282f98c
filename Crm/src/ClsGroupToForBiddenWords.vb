' Reads and writes rows of the GroupToForBiddenWords table, each linking a user group ID to a
' forbidden word ID, through OLE DB commands. Every database method first calls OpenConnection,
' then builds its SQL, and finally calls Closeconnection, which closes only when _forcenew is set.
' The three Guid properties are the record buffer: Fetch fills them from a row, while AddNew,
' Update and Delete read them. GlDataView caches the list that DvwGroupToForBiddenWords and
' FetchFirst use until ResetList reloads it.
Imports System.Data
Imports System.Data.Sql
Imports System.Data.OleDb
Imports CommonLib


Public Class ClsGroupToForBiddenWords

    Public XmlFileName As String
    '*******************************************
    'Declaracion de Variables de la clase
    '******************************************
    Private GlDataView As System.Data.DataView

    Private _GroupToForBiddenWordsID As Guid
    Private _UserGroupID As Guid
    Private _ForbiddenWordID As Guid

    '**************************************************
    'Conexion a la base de datos
    '**************************************************
    Public SqlConnection As New System.Data.OleDb.OleDbConnection
    Public ErrorMessage As String
    Public TheConnectionString As String
    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, OpenConnection builds and opens its own OleDbConnection and Closeconnection
    ''' closes it. OpenConnection also sets it for any "Server=tcp" connection string, and nothing
    ''' in this class resets it.
    ''' </summary>
    Private _forcenew As Boolean

    ''' <summary>
    ''' When not empty, this text replaces the default SELECT in GetListGroupToForBiddenWords, and
    ''' any Criteria is still appended after it.
    ''' </summary>
    Private _SqlSpecial As String = ""

    ''' <summary>
    ''' When True, AddNew inserts the current GroupToForBiddenWordsID instead of generating a new
    ''' one.
    ''' </summary>
    Private _noNewguid As Boolean


    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal value As String)
            _ConnectionStringDatabase = value
        End Set
    End Property
    ''' <summary>
    ''' fore seeds _forcenew. OpenConnection can still switch it on later for a "Server=tcp"
    ''' connection string.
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

    ''' <summary>
    ''' Runs a SELECT Top 1, so at most one row is read; True means the table has at least one row.
    ''' Any exception returns False, and if the fill yields no table the result stays at its
    ''' default, False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim UserDataView As DataView
            Dim MyCommand As New OleDb.OleDbCommand
            Dim CustomerAdapter As OleDbDataAdapter
            Dim CustomerDataSet As DataSet
            MyCommand.Connection = SqlConnection
            MyCommand.CommandType = CommandType.Text

            MyCommand.CommandText = "Select Top 1 GroupToForBiddenWordsID from GroupToForBiddenWords"

            CustomerAdapter = New OleDbDataAdapter(MyCommand)
            CustomerDataSet = New DataSet
            CustomerAdapter.Fill(CustomerDataSet)
            If CustomerDataSet.Tables.Count > 0 Then
                UserDataView = CustomerDataSet.Tables(0).DefaultView
                If UserDataView.Count > 0 Then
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

    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial

        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value

        End Set
    End Property

    ''' <summary>
    ''' Criteria is appended as raw text after " Where ", so it must be a complete condition with no
    ''' WHERE keyword of its own. For example, Criteria "UserGroupID = X" gives "Select
    ''' GroupToForBiddenWords.* From GroupToForBiddenWords  Where UserGroupID = X". The result is
    ''' also stored in GlDataView.
    ''' </summary>
    Public Function GetListGroupToForBiddenWords(Optional ByVal Criteria As String = "") As System.Data.DataView
        OpenConnection()

        Dim MyCommand As New OleDb.OleDbCommand
        Dim UserDataView As DataView = Nothing
        MyCommand.Connection = SqlConnection
        MyCommand.CommandType = CommandType.Text
        Dim strsql As String

        If SqlSpecial = "" Then


            strsql = "Select  GroupToForBiddenWords.* "
            strsql += "From GroupToForBiddenWords "

        Else
            strsql = SqlSpecial
        End If


        If Criteria <> "" Then
            strsql = strsql & " Where " & Criteria
        End If

        ' The SQL is passed through ClsGlobal.AdaptSql only when this object's connection string
        ' differs from ClsGlobal.ConnectionDatabase.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            MyCommand.CommandText = strsql
        Else
            MyCommand.CommandText = ClsGlobal.AdaptSql(strsql)
        End If

        Dim CustomerAdapter As New OleDbDataAdapter(MyCommand)
        Dim CustomerDataSet As New DataSet
        Try
            CustomerAdapter.Fill(CustomerDataSet)
        Catch
            Closeconnection()
            Throw
        End Try
        If CustomerDataSet.Tables.Count > 0 Then
            UserDataView = CustomerDataSet.Tables(0).DefaultView

        End If
        GlDataView = UserDataView
        GetListGroupToForBiddenWords = UserDataView
        Closeconnection()
    End Function

    ''' <summary>
    ''' When _forcenew is False, the connection obtained from ClsGlobal.GetConnection is left as it
    ''' is.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function


    ''' <summary>
    ''' Picks this object's ConnectionStringDatabase, or ClsGlobal.GetConnectionString when that is
    ''' empty. The "Server=tcp" test is case-insensitive because both sides are upper-cased.
    ''' </summary>
    Private Sub OpenConnection()
        Dim Constr As String
        If ConnectionStringDatabase = "" Then
            Constr = ClsGlobal.GetConnectionString()
        Else
            Constr = ConnectionStringDatabase
        End If
        If InStr(1, Constr.ToUpper, "Server=tcp".ToUpper) <> 0 Then
            _forcenew = True
        End If

        If _forcenew Then

            ' A connection that is already open is reused, so calls made while it stays open share
            ' it.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDb.OleDbConnection()
                If ConnectionStringDatabase = "" Then
                    ' The global string is written into ConnectionStringDatabase here, so later
                    ' calls skip the global lookup.
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString()
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()

            End If

            Exit Sub
        End If
        ' This path runs only when _forcenew is False, and the connection comes from
        ' ClsGlobal.GetConnection.
        If ConnectionStringDatabase <> "" Then
            SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
        Else
            SqlConnection = ClsGlobal.GetConnection()
        End If

    End Sub

    ''' <summary>
    ''' Writes UserGroupID and ForbiddenWordID onto the row whose key is the current
    ''' GroupToForBiddenWordsID. CheckData currently always returns True, so the early False return
    ''' never happens.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then
            Return False
        End If
        DefaultRestore()
        Try
            Dim u As New CryptoCore
            Dim strsql As String
            OpenConnection()


            strsql = "Update GroupToForBiddenWords Set"
            ' The placeholder style depends on ClsGlobal.IsSqlServer. When IsSqlServer is False
            ' the statement uses @names, and when True it uses ? markers.
            If ClsGlobal.IsSqlServer = False Then
                strsql = strsql & "[UserGroupID] = @UserGroupID,"
                strsql = strsql & "[ForbiddenWordID] = @ForbiddenWordID"
            Else
                strsql = strsql & "[UserGroupID] = ?,"
                strsql = strsql & "[ForbiddenWordID] = ?"
            End If

            If ClsGlobal.IsSqlServer = False Then
                strsql = strsql & " Where [GroupToForBiddenWordsID] = @GroupToForBiddenWordsID"
            Else
                strsql = strsql & " Where [GroupToForBiddenWordsID] = ?"
            End If

            Dim MyTransAction1 As OleDbCommand

            MyTransAction1 = New OleDbCommand(strsql, SqlConnection)

            ' OLE DB binds parameters by position, so they are added in placeholder order:
            ' UserGroupID, ForbiddenWordID, then the key for the WHERE clause.
            MyTransAction1.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))

            MyTransAction1.Parameters("UserGroupID").Value = UserGroupID


            MyTransAction1.Parameters.Add(New OleDbParameter("ForbiddenWordID", OleDbType.Guid, 8, "ForbiddenWordID"))

            MyTransAction1.Parameters("ForbiddenWordID").Value = ForbiddenWordID


            'params
            MyTransAction1.Parameters.Add(New OleDbParameter("GroupToForBiddenWordsID", OleDbType.Guid, 8, "GroupToForBiddenWordsID"))
            MyTransAction1.Parameters("GroupToForBiddenWordsID").Value = GroupToForBiddenWordsID

            MyTransAction1.ExecuteNonQuery()
            Update = True
        Catch ex As OleDb.OleDbException

            Update = False
            ErrorMessage = ex.Message
        Finally
        End Try

        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts a new row from the three properties. CheckData currently always accepts, so the
    ''' insert is always attempted.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then
            Return False
        End If

        DefaultRestore()
        Dim u As New CryptoCore
        OpenConnection()
        Dim strsql As String
        strsql = "Insert Into GroupToForBiddenWords (  [GroupToForBiddenWordsID],  [UserGroupID],  [ForbiddenWordID])"
        If ClsGlobal.IsSqlServer = False Then
            strsql = strsql & "Values ( @GroupToForBiddenWordsID ,  @UserGroupID ,  @ForbiddenWordID )"
        Else
            strsql = strsql & "Values ( ?,  ?,  ?)"
        End If

        Dim MyTransAction1 As OleDbCommand

        MyTransAction1 = New OleDbCommand(strsql, SqlConnection)

        'params
        MyTransAction1.Parameters.Add(New OleDbParameter("GroupToForBiddenWordsID", OleDbType.Guid, 8, "GroupToForBiddenWordsID"))
        ' When NoNewGuid is False, a fresh Guid is generated and written back to
        ' GroupToForBiddenWordsID, so after a successful insert the caller can read the new key.
        If NoNewGuid Then
            MyTransAction1.Parameters("GroupToForBiddenWordsID").Value = GroupToForBiddenWordsID
        Else
            Dim dd As Guid = Guid.NewGuid
            MyTransAction1.Parameters("GroupToForBiddenWordsID").Value = dd
            GroupToForBiddenWordsID = dd
        End If
        ' These parameters are added in the same order as the column list: key, UserGroupID,
        ' ForbiddenWordID.
        MyTransAction1.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
        MyTransAction1.Parameters("UserGroupID").Value = UserGroupID
        MyTransAction1.Parameters.Add(New OleDbParameter("ForbiddenWordID", OleDbType.Guid, 8, "ForbiddenWordID"))
        MyTransAction1.Parameters("ForbiddenWordID").Value = ForbiddenWordID

        Try
            MyTransAction1.ExecuteNonQuery()
            AddNew = True
        Catch ex As OleDb.OleDbException
            Dim msg As String = ex.Message
            AddNew = False
            ErrorMessage = ex.Message
        Finally
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Clear runs first, so any column that is NULL, and any failed lookup, leaves the matching
    ''' property at Guid.Empty. The requested key is then stored in the field before the query, so
    ''' it stays set even when no row matches.
    ''' </summary>
    Public Function Fetch(ByVal GroupToForBiddenWordsID As Guid) As Boolean

        Try

            Clear()
            OpenConnection()

            Dim strsql As String
            Dim MyCommand As New OleDbCommand
            MyCommand.Connection = SqlConnection
            MyCommand.CommandType = CommandType.Text
            Me._GroupToForBiddenWordsID = GroupToForBiddenWordsID
            If ClsGlobal.IsSqlServer = False Then
                strsql = "Select * From GroupToForBiddenWords where 		GroupToForBiddenWordsID = @GroupToForBiddenWordsID"
            Else
                strsql = "Select * From GroupToForBiddenWords where 		GroupToForBiddenWordsID = ?"
            End If

            MyCommand = New OleDbCommand(strsql, SqlConnection)
            MyCommand.Parameters.Add(New OleDbParameter("GroupToForBiddenWordsID", OleDbType.Guid, 8, "GroupToForBiddenWordsID"))
            MyCommand.Parameters("GroupToForBiddenWordsID").Value = GroupToForBiddenWordsID

            Dim CustomerAdapter As New OleDbDataAdapter(MyCommand)
            Dim CustomerDataSet As New DataSet
            Dim UserDataView As DataView

            CustomerAdapter.Fill(CustomerDataSet)
            If CustomerDataSet.Tables.Count > 0 Then
                UserDataView = CustomerDataSet.Tables(0).DefaultView
                ' Only exactly one matching row counts as found; zero rows return False. If the
                ' fill yields no table at all, the result stays at its default, False.
                If UserDataView.Count = 1 Then
                    If Not IsDBNull(UserDataView(0)("GroupToForBiddenWordsID")) Then
                        Dim bufGroupToForBiddenWordsID As New GuidConverter
                        ' Each value goes through GuidConverter.ConvertToString and then New Guid,
                        ' which gives a Guid from whatever value the provider returns for the
                        ' column.
                        Me.GroupToForBiddenWordsID = New Guid(bufGroupToForBiddenWordsID.ConvertToString(UserDataView(0)("GroupToForBiddenWordsID")))
                    End If
                    If Not IsDBNull(UserDataView(0)("UserGroupID")) Then
                        Dim bufUserGroupID As New GuidConverter
                        UserGroupID = New Guid(bufUserGroupID.ConvertToString(UserDataView(0)("UserGroupID")))
                    End If
                    If Not IsDBNull(UserDataView(0)("ForbiddenWordID")) Then
                        Dim bufForbiddenWordID As New GuidConverter
                        ForbiddenWordID = New Guid(bufForbiddenWordID.ConvertToString(UserDataView(0)("ForbiddenWordID")))
                    End If
                    Dim u As New CryptoCore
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


    ''' <summary>
    ''' An empty hook that Update and AddNew call before building their SQL.
    ''' </summary>
    Public Sub DefaultRestore()

    End Sub

    ''' <summary>
    ''' A validation hook that currently accepts every record.
    ''' </summary>
    Public Function CheckData() As Boolean
        Dim flag As Boolean = True
        Return flag
    End Function


    '*******************************************
    'Propiedades de la entidad
    '*******************************************
    '*****************************************************************
    'Propiedad GroupToForBiddenWordsID de tipo System.Guid
    'PermitNulls: False
    '*****************************************************************
    Public Property GroupToForBiddenWordsID As Guid
        Get
            Return _GroupToForBiddenWordsID
        End Get
        Set(ByVal Value As Guid)
            _GroupToForBiddenWordsID = Value
        End Set
    End Property

    '*****************************************************************
    'Propiedad UserGroupID de tipo System.Guid
    'PermitNulls: False
    '*****************************************************************
    Public Property UserGroupID As Guid
        Get
            Return _UserGroupID
        End Get
        Set(ByVal Value As Guid)
            _UserGroupID = Value
        End Set
    End Property

    '*****************************************************************
    'Propiedad ForbiddenWordID de tipo System.Guid
    'PermitNulls: False
    '*****************************************************************
    Public Property ForbiddenWordID As Guid
        Get
            Return _ForbiddenWordID
        End Get
        Set(ByVal Value As Guid)
            _ForbiddenWordID = Value
        End Set
    End Property

    ''' <summary>
    ''' A hook that always returns True, and nothing in this class calls it.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean
        Dim flag As Boolean = True


        Return flag

    End Function
    ''' <summary>
    ''' The DELETE has no WHERE clause, so every row of the table is removed.
    ''' </summary>
    Public Function DeleteAll() As Boolean

        Try
            OpenConnection()
            Dim strsql As String
            strsql = "Delete From GroupToForBiddenWords "

            Dim MyTransAction1 As OleDbCommand
            MyTransAction1 = New OleDbCommand(strsql, SqlConnection)
            MyTransAction1.ExecuteNonQuery()
            DeleteAll = True
        Catch ex As OleDbException
            DeleteAll = False
            ErrorMessage = ex.Message
        Finally

        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes by the current GroupToForBiddenWordsID property, so set it or call Fetch first. If
    ''' no row has that key, the statement affects nothing and the method still returns True.
    ''' </summary>
    Public Function Delete() As Boolean

        Try
            OpenConnection()
            Dim strsql As String
            strsql = "Delete From GroupToForBiddenWords Where "
            If ClsGlobal.IsSqlServer = False Then
                strsql = strsql & " GroupToForBiddenWordsID = @GroupToForBiddenWordsID"
            Else
                strsql = strsql & " GroupToForBiddenWordsID = ?"
            End If


            Dim MyTransAction1 As OleDbCommand
            MyTransAction1 = New OleDbCommand(strsql, SqlConnection)
            MyTransAction1.Parameters.Add(New OleDbParameter("GroupToForBiddenWordsID", OleDbType.Guid, 8, "GroupToForBiddenWordsID"))
            MyTransAction1.Parameters("GroupToForBiddenWordsID").Value = GroupToForBiddenWordsID
            MyTransAction1.ExecuteNonQuery()
            Delete = True
        Catch ex As OleDbException
            Delete = False
            ErrorMessage = ex.Message
        Finally

        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Converts the maximum of the key column with Convert.ToInt32. Every exception is swallowed,
    ''' so the result falls back to the Long default of 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try


            OpenConnection()
            Dim MyCommand As New OleDbCommand
            MyCommand.Connection = SqlConnection
            MyCommand.CommandType = CommandType.Text
            Dim CustomerAdapter As OleDbDataAdapter
            Dim CustomerDataSet As DataSet
            Dim UserDataView As DataView
            Dim strsql As String
            strsql = "Select Max(GroupToForBiddenWordsID) as MaxID From GroupToForBiddenWords"
            MyCommand = New OleDbCommand(strsql, SqlConnection)
            CustomerAdapter = New OleDbDataAdapter(MyCommand)
            CustomerDataSet = New DataSet
            CustomerAdapter.Fill(CustomerDataSet)
            If CustomerDataSet.Tables.Count > 0 Then
                UserDataView = CustomerDataSet.Tables(0).DefaultView
                If UserDataView.Count = 1 Then
                    GetNewId = Convert.ToInt32(UserDataView(0)("MaxID"))

                Else
                    GetNewId = 0
                End If
            End If
        Catch ex As Exception
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Works on the cached list. When the list is empty, this inserts a row built from the current
    ''' property values through AddNew. Otherwise it loads the first row of the view by its key.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwGroupToForBiddenWords.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' The key is read from the view as text and parsed back into a Guid before it is
            ' passed to Fetch.
            FetchFirst = Fetch(New Guid(DvwGroupToForBiddenWords(0)("GroupToForBiddenWordsID").ToString))
        End If
    End Function

    ''' <summary>
    ''' An empty hook for default values, called from Clear and FetchFirst.
    ''' </summary>
    Public Sub GetDefaulValues()

    End Sub

    ''' <summary>
    ''' For Guid properties, Nothing is Guid.Empty, so all three IDs become the all-zero Guid.
    ''' </summary>
    Public Sub Clear()

        GroupToForBiddenWordsID = Nothing
        UserGroupID = Nothing
        ForbiddenWordID = Nothing
        GetDefaulValues()

    End Sub


    Public Sub SaveAll()

    End Sub

    ''' <summary>
    ''' Requeries the table, honouring the current SqlSpecial with no Criteria, and replaces the
    ''' cached view.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListGroupToForBiddenWords()
    End Sub

    ''' <summary>
    ''' The getter loads the list on first use and afterwards returns the cached view. The setter
    ''' only shows a message box and ignores the assigned value.
    ''' </summary>
    Public Property DvwGroupToForBiddenWords() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListGroupToForBiddenWords()
            End If
            Return GlDataView
        End Get

        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value

        End Set
    End Property

End Class
