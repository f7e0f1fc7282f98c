Imports System.Data.OleDb
Public Class ClsContactView

Public XmlFileName As String
''' <summary>
''' Cached list of ContactView rows. GetListContactView replaces it on every call, and
''' DvwContactView fills it when it is still Nothing. FetchFirst reads from it, so rows written
''' after it was loaded are not seen until ResetList runs.
''' </summary>
Dim GlDataView As DataView


''' <summary>
''' Chooses how the connection is handled. When True, OpenConnection builds and opens its own
''' OleDbConnection and Closeconnection closes it. When False, the connection comes from
''' ClsGlobal.GetConnection and Closeconnection leaves it open. OpenConnection also sets it to True
''' for "Server=tcp" connection strings, and no member shown here sets it back to False.
''' </summary>
Private _forcenew As Boolean

''' <summary>
''' Sets the connection mode as well as the connection string. The other constructors leave
''' _forcenew False until OpenConnection sees a "Server=tcp" string.
''' </summary>
Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
 _forcenew = fore

    _ConnectionStringDatabase = ConnectionString

End Sub
''' <summary>
''' OpenConnection reassigns this on every call, except in forced mode when it is already open, in
''' which case that open connection is reused.
''' </summary>
Public SqlConnection As New OleDbConnection
Public ErrorMessage As String
Public TheConnectionString As String
''' <summary>
''' An empty value means OpenConnection falls back to ClsGlobal.GetConnectionstring. In forced mode
''' the fallback is written back through the property, so later calls see a non-empty string.
''' </summary>
Private _ConnectionStringDatabase As String = ""
Public Property ConnectionStringDatabase() As String
    Get
        Return _ConnectionStringDatabase
    End Get
    Set(ByVal Value As String)
        _ConnectionStringDatabase = Value
    End Set
End Property
Public Sub New(ByVal ConnectionString As String)
    _ConnectionStringDatabase = ConnectionString
End Sub
Public Sub New()
    
End Sub
''' <summary>
''' Runs a one-row probe query and returns True when at least one row comes back. Any exception
''' returns False. The Finally block still runs Closeconnection after the Return statements.
''' </summary>
Public Function HasItems() As Boolean
    Try
        OpenConnection()
        Dim SqlCommand As New OleDbCommand()
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        SqlCommand.CommandText = "Select Top 1 Number from ContactView"
        Dim myAdapter As New OleDbDataAdapter(SqlCommand)
        Dim myDataSet As New DataSet
        myAdapter.Fill(myDataSet)
        If myDataSet.Tables.Count > 0 Then
            Dim myDV As DataView = myDataSet.Tables(0).DefaultView
            If myDV.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End If
    Catch
        Return False
    Finally
        Closeconnection()
    End Try
End Function
''' <summary>
''' When non-empty, GetListContactView uses this text in place of the whole "Select ... From
''' ContactView" head. Criteria is still appended after " Where ", so this text must not already
''' contain a Where clause.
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
''' Criteria is raw SQL appended as text, not a parameter. For example, "Number = 3" gives "Select
''' ContactView.* From ContactView  Where Number = 3". There is no Catch, so query errors reach the
''' caller after Finally closes. OpenConnection runs before the Try, so a failure there skips
''' Closeconnection.
''' </summary>
Function GetListContactView(Optional ByVal Criteria As String = "") As DataView
    OpenConnection()
    Try
    Dim SqlCommand As New OleDbCommand()
    Dim MyDV As DataView = Nothing
    Dim sqlstring As String

    SqlCommand.Connection = SqlConnection
    SqlCommand.CommandType = CommandType.Text
    If SqlSpecial = "" Then
        sqlstring = "Select  ContactView.* "
        sqlstring = sqlstring & "From ContactView "
    Else
        sqlstring = SqlSpecial
    End If
    If Criteria <> "" Then
        sqlstring = sqlstring & " Where " & Criteria
    End If
    ' The SQL goes out unchanged only when this object's connection string equals
    ' ClsGlobal.ConnectionDatabase. For any other string it is first passed through
    ' ClsGlobal.AdaptSql.
    If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
        SqlCommand.CommandText = sqlstring
    Else
        SqlCommand.CommandText = ClsGlobal.AdaptSql(sqlstring)
    End If
    Dim myAdapter As New OleDbDataAdapter(SqlCommand)
    Dim myDataSet As New DataSet
    myAdapter.Fill(myDataSet)
    ' With no result table, MyDV stays Nothing and is cached that way. The DvwContactView getter
    ' will then query again on its next read.
    If myDataSet.Tables.Count > 0 Then
        MyDV = myDataSet.Tables(0).DefaultView
    End If
    GlDataView = MyDV
    GetListContactView = MyDV
    Finally
        Closeconnection()
    End Try
End Function
''' <summary>
''' Closes only in forced mode and only when the connection is open. Shared connections obtained
''' from ClsGlobal are left open. The function returns no value.
''' </summary>
Function Closeconnection()
    If _forcenew Then
        If SqlConnection.State = ConnectionState.Open Then
            SqlConnection.Close()
        End If
    End If
End Function
Private Sub OpenConnection()
    Dim ConnectionString As String
    If ConnectionStringDatabase = "" Then
        ConnectionString = ClsGlobal.GetConnectionstring
    Else
        ConnectionString = ConnectionStringDatabase
    End If
    ' InStr returns the 1-based match position, so any match, in any letter case, counts as True.
    ' A string with no match gives 0 and leaves the flag as it was.
    If InStr(1, ConnectionString.ToUpper, "Server=tcp".ToUpper) Then _forcenew = True
    If _forcenew = True Then
        If SqlConnection.State <> ConnectionState.Open Then
            SqlConnection = New OleDbConnection()
            If ConnectionStringDatabase = "" Then
                ConnectionStringDatabase = ClsGlobal.GetConnectionstring
            End If

            SqlConnection.ConnectionString = ConnectionStringDatabase
            SqlConnection.Open()
        End If
    Else
        ' Shared mode takes whatever ClsGlobal.GetConnection returns for the explicit string, or
        ' for its default when the string is empty.
        If ConnectionStringDatabase <> "" Then
            SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
        Else
            SqlConnection = ClsGlobal.GetConnection()
        End If

    End If
End Sub
''' <summary>
''' Validates first. When this record is flagged as default, DefaultRestore then clears DefaultValue
''' on every row. The row written below sets the flag again, so after a successful update it is the
''' only default row. DefaultRestore runs before the Try, so its change stands even when the update
''' fails.
''' </summary>
Function Update() As Boolean
'** Routine for updating the Table                             **
    If CheckData() = False Then Return False
    DefaultRestore()
    Try
        Dim theconversion As New CommonLib.CryptoCore
        OpenConnection()
        Dim sqlstring As String
        sqlstring = "Update ContactView Set"
        ' Named markers are used when not IsSqlServer and "?" otherwise. OleDb binds parameters by
        ' position, so they must be added in the order the markers appear: TitleView,
        ' DefaultValue, then Number.
        If ClsGlobal.IsSqlServer = False Then
            sqlstring = sqlstring & "[TitleView] = @TitleView,"
            sqlstring = sqlstring & "[DefaultValue] = @DefaultValue"
        Else
            sqlstring = sqlstring & "[TitleView] = ?,"
            sqlstring = sqlstring & "[DefaultValue] = ?"
        End If
        If ClsGlobal.IsSqlServer = False Then
            sqlstring = sqlstring & " Where [Number] = @Number"
        Else
            sqlstring = sqlstring & " Where [Number] = ?"
        End If
        Dim sqlcommand As OleDbCommand = New OleDbCommand(sqlstring, SqlConnection)
        sqlcommand.Parameters.Add(New OleDbParameter("TitleView", OleDbType.VarWChar))
        sqlcommand.Parameters("TitleView").Size = 50
        ' An empty TitleView is stored as NULL rather than an empty string. Fetch then leaves the
        ' property at "" for such a row.
        If TitleView <> "" Then
            sqlcommand.Parameters("TitleView").Value = TitleView
        Else
            sqlcommand.Parameters("TitleView").Value = DBNull.Value
        End If
        sqlcommand.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
        sqlcommand.Parameters("DefaultValue").Value = DefaultValue
        sqlcommand.Parameters.Add(New OleDbParameter("Number", OleDbType.Integer))
        sqlcommand.Parameters("Number").Value = Number
        sqlcommand.ExecuteNonQuery()
        Update = True
    Catch ex1 As OleDbException
        Dim exp As OleDbException = ex1
        Update = False
        ErrorMessage = exp.Message

    End Try
    Closeconnection()
End Function
''' <summary>
''' The Number value is written exactly as set by the caller; nothing here generates it. Parameters
''' are added in column order (Number, TitleView, DefaultValue) to match the positional markers.
''' OpenConnection and parameter setup sit outside the Try.
''' </summary>
Function AddNew() As Boolean
'** Routine for adding a new record in the File                **
    If CheckData() = False Then Return False
    DefaultRestore()

    Dim theconversion As New CommonLib.CryptoCore
    OpenConnection()
	Dim sqlstring As String
    sqlstring = "Insert Into ContactView ("
    sqlstring = sqlstring & "  [Number],"
    sqlstring = sqlstring & "  [TitleView],"
    sqlstring = sqlstring & "  [DefaultValue])"
    If ClsGlobal.IsSqlServer = False Then
        sqlstring = sqlstring & "Values ( @Number ,  @TitleView ,  @DefaultValue )"
    Else
        sqlstring = sqlstring & "Values ( ?,  ?,  ?)"
    End If
	Dim SqlCommand As OleDbCommand = New OleDbCommand(sqlstring, SqlConnection)
    SqlCommand.Parameters.Add(New OleDbParameter("Number", OleDbType.Integer))
    SqlCommand.Parameters("Number").Value = Number
    SqlCommand.Parameters.Add(New OleDbParameter("TitleView", OleDbType.VarWChar))
    SqlCommand.Parameters("TitleView").Size = 50
    If TitleView <> "" Then
        SqlCommand.Parameters("TitleView").Value = TitleView
    Else
        SqlCommand.Parameters("TitleView").Value = DBNull.Value
    End If
    SqlCommand.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
    SqlCommand.Parameters("DefaultValue").Value = DefaultValue
    Try
        SqlCommand.ExecuteNonQuery()
        AddNew = True
    Catch ex1 As OleDbException
        Dim exp As OleDbException = ex1
        Dim tempstring As String
        tempstring = exp.Message
        AddNew = False
        ErrorMessage = exp.Message
    End Try
    Closeconnection()

End Function
''' <summary>
''' Clear runs first, so any column that is NULL in the row keeps its cleared default, for example
''' TitleView "" and DefaultValue False. _Number is set to the argument before the query, so it
''' holds that value even when no row is found.
''' </summary>
Public Function Fetch(ByVal Number As Long) As Boolean
    Try
        Clear()
        OpenConnection()
        Dim SqlCommand As New OleDbCommand()
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        _Number = Number
        Dim sqlstring As String
        If ClsGlobal.IsSqlServer = False Then
            sqlstring = "Select * From ContactView where " & _
                    vbTab & vbTab & "Number = @Number"
        Else
            sqlstring = "Select * From ContactView where " & _
                    vbTab & vbTab & "Number = ?"
        End If
        SqlCommand = New OleDbCommand(sqlstring, SqlConnection)
        SqlCommand.Parameters.Add(New OleDbParameter("@Number", OleDbType.Double, 0, "Number"))
        SqlCommand.Parameters("@Number").Value = Number
        Dim myAdapter As New OleDbDataAdapter(SqlCommand)
        Dim myDataSet As New DataSet
        myAdapter.Fill(myDataSet)
        If myDataSet.Tables.Count > 0 Then
            Dim myDV As DataView = myDataSet.Tables(0).DefaultView
            ' Only an exact single match loads values. Zero rows, or duplicate rows with the same
            ' Number, return False.
            If myDV.Count = 1 Then

                If Not IsDBNull(myDV.Item(0).Item("Number")) Then
                    _Number = Convert.ToInt32(myDV.Item(0).Item("Number"))
                End If
                If Not IsDBNull(myDV.Item(0).Item("TitleView")) Then
                    _TitleView = Convert.ToString(myDV.Item(0).Item("TitleView"))
                End If
                If Not IsDBNull(myDV.Item(0).Item("DefaultValue")) Then
                    _DefaultValue = Convert.ToBoolean(myDV.Item(0).Item("DefaultValue"))
                End If

                Dim tconversion As New CommonLib.CryptoCore
                Fetch = True
            Else
                Fetch = False
            End If
        End If
    Catch ex As OleDbException
        Dim oleExp As OleDbException = ex
        ErrorMessage = oleExp.Message
        Fetch = False
    End Try
    Closeconnection()
End Function

''' <summary>
''' Sets DefaultValue to 0 on every row through ClsGlobal.QueryNoView, using this object's
''' connection string. It does nothing when this record is not flagged as default.
''' </summary>
Public Sub DefaultRestore()
    If DefaultValue Then
        ClsGlobal.QueryNoView("Update ContactView set DefaultValue = 0 ", ConnectionStringDatabase)
    End If
End Sub
''' <summary>
''' The only check is TitleView length, matching the 50-character size given to the TitleView
''' parameter. A 51-character title returns False and sets ErrorMessage.
''' </summary>
Public Function CheckData() As Boolean
    If TitleView.Length > 50 Then
        ErrorMessage = "TitleView can have maximum 50 characters"
        Return False
    End If

    CheckData = True
End Function
Dim _Number As Long
Public Property Number() As Long
    Get
        Return _Number
    End Get
    Set(ByVal Value As Long)
        _Number = Value
    End Set
End Property
Dim _TitleView As String = ""
Public Property TitleView() As String
    Get
        ' Nothing is turned into "" so that Length and comparisons against "" in CheckData, Update
        ' and AddNew never meet a null string.
        If _TitleView = Nothing Then _TitleView = ""
        Return _TitleView
    End Get
    Set(ByVal Value As String)
        _TitleView = Value
    End Set
End Property
Dim _DefaultValue As Boolean
Public Property DefaultValue() As Boolean
    Get
        Return _DefaultValue
    End Get
    Set(ByVal Value As Boolean)
        _DefaultValue = Value
    End Set
End Property
Public Function BeforeUpdate() As Boolean
    BeforeUpdate = True
End Function
''' <summary>
''' Removes every row of ContactView with no filter. Failures are reported through ErrorMessage and
''' a False result.
''' </summary>
Public Function DeleteAll() As Boolean
    Try
        OpenConnection()
        Dim sqlstring As String
        sqlstring = "Delete From ContactView "
        Dim SqlCommand As OleDbCommand = New OleDbCommand(sqlstring, SqlConnection)
        SqlCommand.ExecuteNonQuery()
        DeleteAll = True
    Catch ex As OleDbException
        Dim oleExp As OleDbException = ex
        ErrorMessage = oleExp.Message
        DeleteAll = False
    End Try
    Closeconnection()

End Function
''' <summary>
''' Deletes by the current Number property, not by a parameter, so Fetch or a Number assignment must
''' happen first.
''' </summary>
Public Function Delete() As Boolean
    Try
        OpenConnection()
        Dim sqlstring As String
        sqlstring = "Delete From ContactView Where "
        If ClsGlobal.IsSqlServer = False Then
            sqlstring = sqlstring & " Number = @Number"
        Else
            sqlstring = sqlstring & " Number = ?"
        End If
        Dim SqlCommand As OleDbCommand = New OleDbCommand(sqlstring, SqlConnection)
        SqlCommand.Parameters.Add(New OleDbParameter("Number", OleDbType.Double, 0, "Number"))
        SqlCommand.Parameters("Number").Value = Number
        SqlCommand.ExecuteNonQuery()
        Delete = True
    Catch ex As OleDbException
        Dim oleExp As OleDbException = ex
        ErrorMessage = oleExp.Message
        Delete = False
    End Try
    Closeconnection()

End Function
''' <summary>
''' On an empty table Max(Number) comes back as DBNull, and Convert.ToInt32 throws on it. The
''' exception is swallowed and the function falls through to return 0.
''' </summary>
Private Function GetNewId() As Long
    Try
        OpenConnection()
        Dim SqlCommand As New OleDbCommand()
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        Dim sqlstring As String = "Select Max(Number) as MaxID From ContactView"
        SqlCommand = New OleDbCommand(sqlstring, SqlConnection)
        Dim myAdapter As New OleDbDataAdapter(SqlCommand)
        Dim myDataSet As New DataSet
        myAdapter.Fill(myDataSet)
        If myDataSet.Tables.Count > 0 Then
            Dim myDV As DataView = myDataSet.Tables(0).DefaultView
            If myDV.Count = 1 Then
                Return Convert.ToInt32(myDV.Item(0).Item("MaxID"))
            Else
                Return 0
            End If
        End If
    Catch ex As Exception
    End Try
    Closeconnection()
End Function
''' <summary>
''' With an empty cached list, Number is reset to 0 and a new row is inserted with the current
''' TitleView and DefaultValue. Otherwise the first cached row is loaded by its Number.
''' </summary>
Public Function FetchFirst() As Boolean
    If DvwContactView.Count = 0 Then
        GetDefaulValues()
        FetchFirst = AddNew()
    Else
        FetchFirst = Fetch(CInt(DvwContactView.Item(0).Item("Number")))
    End If
End Function
Public Sub GetDefaulValues()
    Number = 0

End Sub
''' <summary>
''' Assigning Nothing to a Boolean sets it to False. GetDefaulValues then sets Number to 0 again.
''' </summary>
Public Sub Clear()
    Number = 0

    TitleView = ""

    DefaultValue = Nothing

    GetDefaulValues()
End Sub
Public Sub SaveAll()
End Sub
''' <summary>
''' Forces a fresh query so DvwContactView reflects rows written since the list was cached.
''' </summary>
Public Sub ResetList()
    GlDataView = GetListContactView("")
End Sub

''' <summary>
''' Loads lazily on first read. Assigning a value does not replace the cached view; it only shows a
''' message box.
''' </summary>
Public Property DvwContactView() As DataView
    Get
        If GlDataView Is Nothing Then
            GlDataView = GetListContactView("")
        End If
        Return GlDataView
    End Get
    Set(ByVal Value As DataView)
        MsgBox("Unexpected")
    End Set
End Property
''' <summary>
''' Clears DefaultValue on all rows using this class's own connection, and reports failure through
''' ErrorMessage. The SQL passes through ClsGlobal.AdaptSql with this object's connection string.
''' </summary>
Public Function PutDefaultOff() As Boolean
    Dim sqlstring As String
    Dim SqlCommand As OleDbCommand
    Try
        OpenConnection()
        sqlstring = "Update ContactView  Set"
        sqlstring = sqlstring & "[DefaultValue] = False"
        sqlstring = ClsGlobal.AdaptSql(sqlstring, ConnectionStringDatabase)
        SqlCommand = New OleDbCommand(sqlstring, SqlConnection)
        SqlCommand.ExecuteNonQuery()
        PutDefaultOff = True
    Catch ex As OleDbException
        PutDefaultOff = False
        ErrorMessage = ex.Message

    End Try
    Closeconnection()

End Function

''' <summary>
''' Returns the Number of the first row whose DefaultValue is true, or 0 when there is none. On any
''' exception ErrorMessage is set and the result stays 0.
''' </summary>
Public Function GetDefaultID() As Long
    Try
        OpenConnection()
        Dim SqlCommand As New OleDbCommand()
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        Dim sqlstring As String
        sqlstring = "Select Number From ContactView Where DefaultValue = true "
        sqlstring = ClsGlobal.AdaptSql(sqlstring, ConnectionStringDatabase)
        SqlCommand = New OleDbCommand(sqlstring, SqlConnection)
        Dim myAdapter As New OleDbDataAdapter(SqlCommand)
        Dim myDataSet As New DataSet
        myAdapter.Fill(myDataSet)
        If myDataSet.Tables.Count > 0 Then
            Dim myDV As DataView = myDataSet.Tables(0).DefaultView
            If myDV.Count > 0 Then
                GetDefaultID = myDV.Item(0).Item("Number")
            Else
                GetDefaultID = 0
            End If
        End If
    Catch ex As Exception
        ErrorMessage = ex.Message
    End Try
    Closeconnection()

End Function
Dim _noNewguid As Boolean
Property NoNewGuid() As Boolean
    Get
        Return _noNewguid
    End Get
    Set(ByVal Value As Boolean)
        _noNewguid = Value
    End Set
End Property
End Class
