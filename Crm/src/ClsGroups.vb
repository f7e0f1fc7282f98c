' Reads and writes rows of a Groups table over OleDb, one record at a time, through the public
' fields GroupID, GroupName, Description, Fixed and DefaultValue. Fetch loads a row into those
' fields, Update and AddNew write them back, and Delete removes the row keyed by GroupID. Every
' database method calls OpenConnection first and Closeconnection last, and _forcenew decides
' whether that pair opens and closes a private connection or reuses a shared one from ClsGlobal.
' DefaultRestore and PutDefaultOff keep at most one row flagged as default. GetListGroups caches
' its list view in GlDataView, which DvwGroups, FetchFirst and ResetList share.
Imports System.Data.OleDb
Imports CommonLib

Public Class ClsGroups
    Public XmlFileName As String 'Xml
    ''' <summary>
    ''' Cached result of the last GetListGroups call. It is filled lazily by DvwGroups and refreshed
    ''' only by GetListGroups or ResetList.
    ''' </summary>
    Private GlDataView As DataView
    ''' <summary>
    ''' Backing fields for the Groups columns, in the column order the numbers note. Clear resets
    ''' them and Fetch overwrites them.
    ''' </summary>
    Private _GroupID As Guid '(0)
    Private _GroupName As String = "" '(1)
    Private _Description As String = "" '(2)
    Private _Fixed As Boolean '(3)
    Private _DefaultValue As Boolean '(4)
    ''' <summary>
    ''' Replaced by OpenConnection on every call: either a fresh connection in forced mode or the
    ''' shared one returned by ClsGlobal.GetConnection.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Holds the message of the last caught OleDbException, or the CheckData text. A later
    ''' successful call never clears it.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' An empty value makes OpenConnection fall back to ClsGlobal.GetConnectionString.
    ''' GetListGroups compares it with ClsGlobal.ConnectionDatabase to decide whether to pass its
    ''' SQL through AdaptSql.
    ''' </summary>
    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get

        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value

        End Set
    End Property
    ''' <summary>
    ''' Passing True for fore puts the object in forced mode, where each operation opens its own
    ''' connection and closes it afterwards.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        ConnectionStringDatabase = ConnectionString
    End Sub

    Public Sub New(ByVal ConnectionString As String)
        ConnectionStringDatabase = ConnectionString
    End Sub
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns True when the Groups table holds at least one row. Any exception, or a fill that
    ''' yields no table, leaves the result False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Dim ResultSql As Boolean
        Dim DvResults As DataView
        Dim DaCommand As OleDbCommand
        Dim DsResults As DataSet
        Dim DaResults As OleDbDataAdapter

        Try
            OpenConnection()

            DaCommand = New OleDbCommand
            With DaCommand
                .Connection = SqlConnection
                .CommandType = CommandType.Text
                .CommandText = "Select Top 1 GroupID from Groups"
            End With

            DaResults = New OleDbDataAdapter(DaCommand)
            DsResults = New DataSet
            DaResults.Fill(DsResults)

            If DsResults.Tables.Count > 0 Then
                DvResults = DsResults.Tables(0).DefaultView
                If DvResults.Count > 0 Then
                    ResultSql = True
                Else
                    ResultSql = False
                End If
            End If
            Closeconnection()

        Catch
            ResultSql = False
            Closeconnection()
        End Try
        Return ResultSql
    End Function

    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' When set, replaces the whole default select in GetListGroups. It must not already end in a
    ''' Where clause, because the Criteria text is appended after " Where ".
    ''' </summary>
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get

        Set(ByVal Value As String)
            _SqlSpecial = Value

        End Set
    End Property
    ''' <summary>
    ''' Criteria is raw SQL text joined onto the query. For example, Criteria "Fixed = 1" gives
    ''' "Select  Groups.* From Groups  Where Fixed = 1". The resulting view is also stored in
    ''' GlDataView, so DvwGroups returns this filtered list until the next call.
    ''' </summary>
    Public Function GetListGroups(Optional ByVal Criteria As String = "") As DataView

        Dim DvResults As DataView
        Dim StrSqlSelect As String
        Dim DaCommand As New OleDbCommand
        Dim OleDbDataAdapter As OleDbDataAdapter
        Dim DsResults As DataSet
        OpenConnection()
        DvResults = Nothing
        With DaCommand
            .Connection = SqlConnection
            .CommandType = CommandType.Text

            If SqlSpecial = "" Then
                StrSqlSelect = "Select  Groups.* "
                StrSqlSelect = StrSqlSelect & "From Groups "
            Else
                StrSqlSelect = SqlSpecial
            End If

            If Criteria <> "" Then
                StrSqlSelect = StrSqlSelect & " Where " & Criteria
            End If
            ' SQL written for the main database is sent as is; for any other connection string it
            ' is first rewritten by ClsGlobal.AdaptSql.
            If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase() Then
                .CommandText = StrSqlSelect
            Else
                .CommandText = ClsGlobal.AdaptSql(StrSqlSelect)
            End If

            OleDbDataAdapter = New OleDbDataAdapter(DaCommand)
            DsResults = New DataSet
            Try
                ' On a failed fill the connection is closed before the exception is rethrown, so
                ' the caller sees the original error.
                OleDbDataAdapter.Fill(DsResults)
            Catch
                Closeconnection()
                Throw
            End Try
            If DsResults.Tables.Count > 0 Then
                DvResults = DsResults.Tables(0).DefaultView
            End If

        End With


        GlDataView = DvResults
        GetListGroups = DvResults
        Closeconnection()
    End Function

    ''' <summary>
    ''' Closes only in forced mode. A shared connection obtained from ClsGlobal is left open for
    ''' other users.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If

    End Function

    ''' <summary>
    ''' Picks the connection string, switches to forced mode for connection strings containing
    ''' "SERVER=TCP" (any case), then either opens a private connection or borrows the shared one.
    ''' </summary>
    Private Sub OpenConnection()

        Dim Conn As String
        If ConnectionStringDatabase = "" Then
            Conn = ClsGlobal.GetConnectionString()
        Else
            Conn = ConnectionStringDatabase
        End If
        If InStr(1, Conn.ToUpper, "Server=tcp".ToUpper) <> 0 Then
            ' Once set here, _forcenew is never reset, so the object stays in forced mode for
            ' later calls.
            _forcenew = True
        End If
        If _forcenew Then
            ' An already open private connection is reused, so nested calls do not open a second
            ' one.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                If ConnectionStringDatabase = "" Then
                    ' Saves the fallback string so later calls and DefaultRestore use the same
                    ' database.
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
    ''' Writes the current field values to the row whose GroupID matches. It returns False when
    ''' validation fails or an OleDbException occurs, with ErrorMessage set; other exceptions
    ''' propagate.
    ''' </summary>
    Public Function Update() As Boolean

        Dim cmdToExecute As OleDbCommand
        Dim StrSqlUpdate As String

        If Not CheckData() Then
            Update = False
            Exit Function
        End If
        ' When this record is the default, clears the flag on every row first, so that after the
        ' update this row is the only default.
        DefaultRestore()
        Try

            Dim MyCrypto As New CommonLib.CryptoCore

            OpenConnection()

            StrSqlUpdate = "Update Groups Set"
            If ClsGlobal.IsSqlServer() = False Then
                StrSqlUpdate = StrSqlUpdate & "[GroupName] = @GroupName,"
                StrSqlUpdate = StrSqlUpdate & "[Description] = @Description,"
                StrSqlUpdate = StrSqlUpdate & "[Fixed] = @Fixed,"
                StrSqlUpdate = StrSqlUpdate & "[DefaultValue] = @DefaultValue"
            Else
                ' OleDb binds parameters by position, so the parameters below are added in the
                ' same order as the placeholders: the four SET values, then GroupID for the Where
                ' clause.
                StrSqlUpdate = StrSqlUpdate & "[GroupName] = ?,"
                StrSqlUpdate = StrSqlUpdate & "[Description] = ?,"
                StrSqlUpdate = StrSqlUpdate & "[Fixed] = ?,"
                StrSqlUpdate = StrSqlUpdate & "[DefaultValue] = ?"
            End If
            If ClsGlobal.IsSqlServer() = False Then
                StrSqlUpdate = StrSqlUpdate & " Where [GroupID] = @GroupID"
            Else
                StrSqlUpdate = StrSqlUpdate & " Where [GroupID] = ?"
            End If

            cmdToExecute = New OleDbCommand(StrSqlUpdate, SqlConnection)

            'La propriet GroupName del tipo VarWChar ha dimensione 50

            cmdToExecute.Parameters.Add(New OleDbParameter("GroupName", OleDbType.VarWChar))
            cmdToExecute.Parameters("GroupName").Size = 50
            ' An empty GroupName is stored as NULL rather than as an empty string, and Description
            ' below is handled the same way.
            If GroupName <> "" Then
                cmdToExecute.Parameters("GroupName").Value = GroupName
            Else
                cmdToExecute.Parameters("GroupName").Value = DBNull.Value
            End If

            'La propriet Description del tipo VarWChar ha dimensione 0
            cmdToExecute.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
            cmdToExecute.Parameters("Description").Size = 0
            If Description <> "" Then
                cmdToExecute.Parameters("Description").Value = Description
            Else
                cmdToExecute.Parameters("Description").Value = DBNull.Value
            End If

            'La propriet Fixed del tipo Boolean ha dimensione 8
            cmdToExecute.Parameters.Add(New OleDbParameter("Fixed", OleDbType.Boolean))
            cmdToExecute.Parameters("Fixed").Value = Fixed

            'La propriet DefaultValue del tipo Boolean ha dimensione 8
            cmdToExecute.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
            cmdToExecute.Parameters("DefaultValue").Value = DefaultValue

            'La propriet GroupID del tipo Guid ha dimensione 8
            cmdToExecute.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
            cmdToExecute.Parameters("GroupID").Value = GroupID
            cmdToExecute.ExecuteNonQuery()
            Update = True
        Catch SQLexc As OleDb.OleDbException
            Update = False
            ErrorMessage = SQLexc.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts the current fields as a new row. In normal mode it generates a fresh GroupID and
    ''' writes it back to the GroupID property, so the caller can read the new key afterwards.
    ''' </summary>
    Public Function AddNew() As Boolean

        If Not CheckData() Then
            AddNew = False
            Exit Function
        End If
        ' Clears the default flag on all existing rows when the new row is the default, keeping a
        ' single default row.
        DefaultRestore()

        Dim MyCrypto As New CommonLib.CryptoCore

        ' OpenConnection runs outside the Try, so a connection failure throws instead of returning
        ' False.
        OpenConnection()
        Dim StrSqlInsert As String
        StrSqlInsert = "Insert Into Groups (  [GroupID]," & _
        "  [GroupName]," & _
        "  [Description]," & _
        "  [Fixed]," & _
        "  [DefaultValue])"
        If ClsGlobal.IsSqlServer() = False Then
            StrSqlInsert = StrSqlInsert & "Values ( @GroupID , " & _
    " @GroupName , " & _
    " @Description , " & _
    " @Fixed , " & _
    " @DefaultValue )"
        Else
            StrSqlInsert = StrSqlInsert & "Values ( ?, " & _
" ?, " & _
" ?, " & _
" ?, " & _
" ?)"
        End If

        Dim StrSqlCommand As String
        StrSqlCommand = StrSqlInsert

        Dim cmdToExecute As OleDbCommand
        ' The parameters are added in column-list order, GroupID first, to match positional
        ' binding.
        cmdToExecute = New OleDbCommand(StrSqlCommand, SqlConnection)

        'La propriet GroupID del tipo Guid ha dimensione 8
        cmdToExecute.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
        ' NoNewGuid is set by ImportDataView so imported rows keep their source key instead of
        ' receiving a new one.
        If NoNewGuid Then
            cmdToExecute.Parameters("GroupID").Value = GroupID
        Else
            Dim NewGuid As Guid = Guid.NewGuid
            cmdToExecute.Parameters("GroupID").Value = NewGuid
            GroupID = NewGuid
        End If

        'La propriet GroupName del tipo VarWChar ha dimensione 50
        cmdToExecute.Parameters.Add(New OleDbParameter("GroupName", OleDbType.VarWChar))
        cmdToExecute.Parameters("GroupName").Size = 50

        If GroupName <> "" Then
            cmdToExecute.Parameters("GroupName").Value = GroupName
        Else
            cmdToExecute.Parameters("GroupName").Value = DBNull.Value
        End If

        'La propriet Description del tipo VarWChar ha dimensione 0
        cmdToExecute.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        cmdToExecute.Parameters("Description").Size = 0
        If Description <> "" Then
            cmdToExecute.Parameters("Description").Value = Description
        Else
            cmdToExecute.Parameters("Description").Value = DBNull.Value
        End If

        'La propriet Fixed del tipo Boolean ha dimensione 8
        cmdToExecute.Parameters.Add(New OleDbParameter("Fixed", OleDbType.Boolean))
        cmdToExecute.Parameters("Fixed").Value = Fixed

        'La propriet DefaultValue del tipo Boolean ha dimensione 8
        cmdToExecute.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
        cmdToExecute.Parameters("DefaultValue").Value = DefaultValue
        Try
            cmdToExecute.ExecuteNonQuery()
            AddNew = True

        Catch SQLexc As OleDb.OleDbException
            Dim StrError As String = SQLexc.Message
            AddNew = False
            ErrorMessage = SQLexc.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Loads the row with the given key into the fields. It returns True only when exactly one row
    ''' matches; zero rows, no table or an OleDbException give False.
    ''' </summary>
    Public Function Fetch(ByVal GroupID As Guid) As Boolean
        Try

            ' Clearing first means columns that are NULL in the database leave the fields at "",
            ' False or Guid.Empty instead of values from an earlier record.
            Clear()

            OpenConnection()
            Dim DvResults As DataView
            Dim DaCommand As New OleDbCommand
            With DaCommand
                .Connection = SqlConnection
                .CommandType = CommandType.Text
            End With
            ' The key is kept even when no row is found, which is what lets ImportDataView insert
            ' a missing row under this same key.
            _GroupID = GroupID

            Dim StrSqlCommand As String
            If ClsGlobal.IsSqlServer() = False Then
                StrSqlCommand = "Select * From Groups where " & _
                vbTab & vbTab & "GroupID = @GroupID"
            Else
                StrSqlCommand = "Select * From Groups where " & _
vbTab & vbTab & "GroupID = ?"
            End If
            DaCommand = New OleDbCommand(StrSqlCommand, SqlConnection)
            DaCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
            DaCommand.Parameters("GroupID").Value = GroupID
            Dim OleDbDataAdapter As New OleDbDataAdapter(DaCommand)
            Dim DsResults As New DataSet
            OleDbDataAdapter.Fill(DsResults)
            If DsResults.Tables.Count > 0 Then
                DvResults = DsResults.Tables(0).DefaultView
                If DvResults.Count = 1 Then
                    If Not IsDBNull(DvResults(0).Item("GroupID")) Then
                        Dim TypeConverter As New System.ComponentModel.GuidConverter
                        ' The stored value is turned into a string and parsed back, so GroupID
                        ' holds a Guid whatever type the provider returns for the column.
                        GroupID = New Guid(TypeConverter.ConvertToString(DvResults(0).Item("GroupID")))
                    End If
                    If Not IsDBNull(DvResults(0).Item("GroupName")) Then
                        _GroupName = Convert.ToString(DvResults(0).Item("GroupName"))
                    End If
                    If Not IsDBNull(DvResults(0).Item("Description")) Then
                        _Description = Convert.ToString(DvResults(0).Item("Description"))
                    End If
                    If Not IsDBNull(DvResults(0).Item("Fixed")) Then
                        _Fixed = Convert.ToBoolean(DvResults(0).Item("Fixed"))
                    End If
                    If Not IsDBNull(DvResults(0).Item("DefaultValue")) Then
                        _DefaultValue = Convert.ToBoolean(DvResults(0).Item("DefaultValue"))
                    End If
                    Dim MyCrypto As New CommonLib.CryptoCore

                    Fetch = True
                Else
                    Fetch = False
                End If
            End If


        Catch EX As OleDb.OleDbException
            ErrorMessage = EX.Message
            Fetch = False
        End Try

        Closeconnection()
    End Function

    ''' <summary>
    ''' Runs through ClsGlobal.QueryNoView rather than this object's connection, and only when
    ''' DefaultValue is True, so it must be called before the row itself is saved.
    ''' </summary>
    Public Sub DefaultRestore()
        If DefaultValue Then
            ClsGlobal.QueryNoView("Update Groups set DefaultValue = 0 ", ConnectionStringDatabase)
        End If
    End Sub

    ''' <summary>
    ''' The 50-character limit matches the size given to the GroupName parameter in Update and
    ''' AddNew. An empty name passes this check.
    ''' </summary>
    Public Function CheckData() As Boolean
        If GroupName.Length > 50 Then
            ErrorMessage = "GroupName can have maximum 50 characters"
            CheckData = False
        Else
            CheckData = True
        End If
    End Function

    Public Property GroupID() As Guid
        Get
            Return _GroupID
        End Get
        Set(ByVal Value As Guid)
            _GroupID = Value
        End Set
    End Property


    Public Property GroupName() As String
        Get
            ' Turns a Nothing name into "", so CheckData can read Length without a null check.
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


    Public Property Fixed() As Boolean
        Get
            Return _Fixed
        End Get
        Set(ByVal Value As Boolean)
            _Fixed = Value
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


    ''' <summary>
    ''' Currently always returns True; no checks run before an update.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean

        Dim Bupdate As Boolean
        Bupdate = True


        Return Bupdate
    End Function
    ''' <summary>
    ''' Removes every row from Groups without any filter and returns False on an OleDbException.
    ''' </summary>
    Public Function DeleteAll() As Boolean

        Try
            OpenConnection()
            DeleteAll = False
            Dim cmdToExecute As OleDbCommand
            Dim StrSqlDelete As String

            StrSqlDelete = "Delete From Groups "


            cmdToExecute = New OleDbCommand(StrSqlDelete, SqlConnection)
            cmdToExecute.ExecuteNonQuery()
            DeleteAll = True
        Catch sqle As OleDbException
            DeleteAll = False
            ErrorMessage = sqle.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Deletes only the row matching the current GroupID property, so Fetch or set GroupID first. A
    ''' key that matches no row still returns True.
    ''' </summary>
    Public Function Delete() As Boolean

        Try
            OpenConnection()
            Delete = False
            Dim cmdToExecute As OleDbCommand
            Dim StrSqlDelete As String

            StrSqlDelete = "Delete From Groups Where "

            If ClsGlobal.IsSqlServer() = False Then
                StrSqlDelete = StrSqlDelete & " GroupID = @GroupID"
            Else
                StrSqlDelete = StrSqlDelete & " GroupID = ?"
            End If


            cmdToExecute = New OleDbCommand(StrSqlDelete, SqlConnection)
            cmdToExecute.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
            cmdToExecute.Parameters("GroupID").Value = GroupID
            cmdToExecute.ExecuteNonQuery()
            Delete = True
        Catch sqle As OleDbException
            Delete = False
            ErrorMessage = sqle.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' The empty Catch swallows every failure, and the function then returns its default of 0.
    ''' </summary>
    Private Function GetNewId() As Long

        Try
            OpenConnection()
            Dim DvResults As DataView
            Dim DaCommand As New OleDbCommand
            With DaCommand
                .Connection = SqlConnection
                .CommandType = CommandType.Text
            End With
            Dim StrSqlCommand As String
            StrSqlCommand = "Select Max(GroupID) as MaxID From Groups"
            DaCommand = New OleDbCommand(StrSqlCommand, SqlConnection)
            Dim OleDbDataAdapter As New OleDbDataAdapter(DaCommand)
            Dim DsResults As New DataSet
            OleDbDataAdapter.Fill(DsResults)
            If DsResults.Tables.Count > 0 Then
                DvResults = DsResults.Tables(0).DefaultView
                If DvResults.Count = 1 Then
                    GetNewId = Convert.ToInt32(DvResults(0).Item("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If


        Catch

        End Try
        Closeconnection()

    End Function

    ''' <summary>
    ''' Uses the cached list. When it is empty, a new row is inserted from the current field values
    ''' after the GetDefaulValues hook; otherwise the first listed row is loaded with Fetch.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwGroups.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            FetchFirst = Fetch(New Guid(DvwGroups(0).Item("GroupID").ToString))
        End If
    End Function

    ''' <summary>
    ''' Hook called by Clear and FetchFirst to set starting field values; it sets nothing at
    ''' present.
    ''' </summary>
    Public Sub GetDefaulValues()
        'By default is empty

    End Sub
    Public Sub Clear()
        GroupID = Guid.Empty
        GroupName = ""
        Description = ""
        ' Assigning Nothing to a Boolean gives False.
        Fixed = Nothing
        DefaultValue = Nothing
        GetDefaulValues()
    End Sub

    Public Sub SaveAll()


    End Sub
    ''' <summary>
    ''' Reloads the cached list with no criteria, dropping any filter left by an earlier
    ''' GetListGroups call.
    ''' </summary>
    Public Sub ResetList()

        GlDataView = GetListGroups("")
    End Sub

    ''' <summary>
    ''' Loads the unfiltered list on first read and then returns the cached view.
    ''' </summary>
    Public Property DvwGroups() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListGroups("")
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            ' Assigning a value only shows a message box; the cache is never replaced through this
            ' setter.
            MsgBox("Unexpected")
        End Set
    End Property

    ''' <summary>
    ''' Clears the default flag on every row through this object's connection and reports success,
    ''' unlike DefaultRestore, which only acts when this record is the default.
    ''' </summary>
    Public Function PutDefaultOff() As Boolean


        Dim StrSqlUpdate As String
        Dim cmdToExecute As OleDbCommand


        Try

            OpenConnection()


            StrSqlUpdate = "Update Groups  Set"

            StrSqlUpdate = StrSqlUpdate & "[DefaultValue] = False"


            ' The SQL is adapted for the target database named by ConnectionStringDatabase before
            ' it is run.
            StrSqlUpdate = ClsGlobal.AdaptSql(StrSqlUpdate, ConnectionStringDatabase)
            cmdToExecute = New OleDbCommand(StrSqlUpdate, SqlConnection)
            cmdToExecute.ExecuteNonQuery()
            PutDefaultOff = True
        Catch SQLexc As OleDb.OleDbException
            PutDefaultOff = False
            ErrorMessage = SQLexc.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Returns the key of the first row flagged as default, or Guid.Empty when none is flagged or
    ''' any error occurs.
    ''' </summary>
    Public Function GetDefaultID() As Guid


        Try
            OpenConnection()
            Dim DvResults As DataView
            Dim DaCommand As New OleDbCommand
            With DaCommand
                .Connection = SqlConnection
                .CommandType = CommandType.Text
            End With
            Dim StrSqlCommand As String
            StrSqlCommand = "Select GroupID From Groups Where DefaultValue = true "
            StrSqlCommand = ClsGlobal.AdaptSql(StrSqlCommand, ConnectionStringDatabase)
            DaCommand = New OleDbCommand(StrSqlCommand, SqlConnection)
            Dim OleDbDataAdapter As New OleDbDataAdapter(DaCommand)
            Dim DsResults As New DataSet
            OleDbDataAdapter.Fill(DsResults)
            If DsResults.Tables.Count > 0 Then
                DvResults = DsResults.Tables(0).DefaultView
                If DvResults.Count > 0 Then
                    GetDefaultID = CType(DvResults(0).Item("GroupID"), Guid)
                Else
                    GetDefaultID = Guid.Empty
                End If
            End If

        Catch

        End Try
        Closeconnection()

    End Function
    ''' <summary>
    ''' Checks for an exact match of the name in Groups. A Nothing argument is searched as "", and
    ''' any exception makes the result False.
    ''' </summary>
    Public Function ExistsGroupName(ByVal GroupName As String) As Boolean

        Try
            OpenConnection()
            Dim DvResults As DataView
            Dim DaCommand As New OleDbCommand
            With DaCommand
                .Connection = SqlConnection
                .CommandType = CommandType.Text
            End With
            Dim StrSqlCommand As String
            StrSqlCommand = "Select [GroupName] From Groups"

            If ClsGlobal.IsSqlServer() = False Then
                StrSqlCommand = StrSqlCommand & " where GroupName = @GroupName"
            Else
                StrSqlCommand = StrSqlCommand & " where GroupName = ?"
            End If
            DaCommand = New OleDbCommand(StrSqlCommand, SqlConnection)
            DaCommand.Parameters.Add(New OleDbParameter("GroupName", OleDbType.VarWChar))
            DaCommand.Parameters("GroupName").Value = If(GroupName, "")
            Dim OleDbDataAdapter As New OleDbDataAdapter(DaCommand)
            Dim DsResults As New DataSet
            OleDbDataAdapter.Fill(DsResults)
            If DsResults.Tables(0).Rows.Count > 0 Then
                ExistsGroupName = True
            Else
                ExistsGroupName = False
            End If

        Catch

        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Copies rows from another view into Groups. Rows whose GroupID already exists are only
    ''' fetched and left unchanged, and missing rows are inserted under their original key. Failed
    ''' inserts show up only in ErrorMessage.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)

        NoNewGuid = True
        For I As Integer = 0 To Dvw.Count - 1
            ' Every source row must have a non-null GroupID that parses as a Guid; otherwise the
            ' conversion throws.
            GroupID = New Guid(CStr(Dvw(I).Item("GroupID")))
            ' A failed Fetch has already cleared the fields, so columns absent from the source
            ' view or NULL in it are inserted as "" or False.
            If Not Fetch(GroupID) Then
                If FieldExist("GroupID", Dvw) Then
                    If Not IsDBNull(Dvw(I).Item("GroupID")) Then
                        GroupID = New Guid(CStr(Dvw(I).Item("GroupID")))
                    End If
                End If
                If FieldExist("GroupName", Dvw) Then
                    If Not IsDBNull(Dvw(I).Item("GroupName")) Then
                        GroupName = CStr(Dvw(I).Item("GroupName"))
                    End If
                End If
                If FieldExist("Description", Dvw) Then
                    If Not IsDBNull(Dvw(I).Item("Description")) Then
                        Description = CStr(Dvw(I).Item("Description"))
                    End If
                End If
                If FieldExist("Fixed", Dvw) Then
                    If Not IsDBNull(Dvw(I).Item("Fixed")) Then
                        Fixed = CBool(Dvw(I).Item("Fixed"))
                    End If
                End If
                If FieldExist("DefaultValue", Dvw) Then
                    If Not IsDBNull(Dvw(I).Item("DefaultValue")) Then
                        DefaultValue = CBool(Dvw(I).Item("DefaultValue"))
                    End If
                End If
                AddNew()
            End If

        Next
        ' Restores normal mode, so later AddNew calls generate new keys again.
        NoNewGuid = False
    End Function
    ''' <summary>
    ''' Compares the name, ignoring case, with the columns of the view's underlying table.
    ''' </summary>
    Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean

        For I As Integer = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns(I).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Forced mode flag, set by the two-argument constructor or by OpenConnection. It is read by
    ''' Closeconnection.
    ''' </summary>
    Private _forcenew As Boolean
    Private _noNewguid As Boolean
    ''' <summary>
    ''' When True, AddNew keeps the current GroupID instead of generating one.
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
