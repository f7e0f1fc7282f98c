' Reads and writes rows of the QueryField table through OleDb, holding one row's columns in
' private fields that are exposed by properties. OpenConnection chooses a connection before each
' database call, and Closeconnection closes it only when a fresh connection is forced. Callers set
' the properties and then call AddNew or Update, which validate with CheckData and bind each
' property as a command parameter; Fetch loads one row by id into the same properties after Clear
' resets them. A whole-table DataView is cached in GlDataView, loaded lazily by DvwQueryField and
' rebuilt by ResetList, and no write refreshes it.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb

Public Class ClsQueryField

    Public XmlFileName As String

    ''' <summary>
    ''' Cache of the last list result, set by GetListQueryField and read through DvwQueryField and
    ''' FetchFirst; AddNew, Update, Delete and DeleteAll leave it stale until ResetList runs.
    ''' </summary>
    Private GlDataView As DataView


    Private _QeryFieldID As Long
    Private _QueryID As Long
    Private _FieldType As Long

    Private _Field As String = ""
    Private _Condition As String = ""
    Private _Value As String = ""
    Private _ConditionAfter As String = ""


    ''' <summary>
    ''' OpenConnection replaces this on each database call, either with a new OleDbConnection or
    ''' with the one ClsGlobal.GetConnection returns, so a connection assigned from outside is not
    ''' kept.
    ''' </summary>
    Public SqlConnection As New OleDbConnection

    ''' <summary>
    ''' Set by CheckData and by the OleDbException handlers, and never cleared on success, so it may
    ''' still hold a message from an earlier call.
    ''' </summary>
    Public ErrorMessage As String 'To retrieve error info
    Public TheConnectionString As String
    Private _ConnectionStringDatabase As String = ""
    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal strConnectionStringDatabase As String)
            _ConnectionStringDatabase = strConnectionStringDatabase
        End Set

    End Property

    'Needed a forcenew parameter
    Private _forcenew As Boolean

    ''' <summary>
    ''' fore decides whether OpenConnection opens a private connection and Closeconnection closes
    ''' it; a connection string containing "Server=tcp" turns this on later in any case.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        MyBase.New()
        _forcenew = fore
        ConnectionStringDatabase = ConnectionString
    End Sub

    Public Sub New(ByVal ConnectionString As String)
        MyBase.New()
        ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' With no connection string, OpenConnection falls back to ClsGlobal.GetConnectionString in
    ''' forced mode, or to ClsGlobal.GetConnection() otherwise.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Returns True when QueryField has at least one row; any exception, or a result with no table,
    ''' gives False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim Sqlc As New OleDbCommand
            Sqlc.Connection = SqlConnection
            Sqlc.CommandType = CommandType.Text

            Sqlc.CommandText = "Select Top 1 QeryFieldID from QueryField"
            Dim da As New OleDbDataAdapter(Sqlc)
            Dim ds As New DataSet
            da.Fill(ds)
            If ds.Tables.Count > 0 Then
                Dim dv As DataView = ds.Tables(0).DefaultView
                If dv.Count > 0 Then
                    HasItems = True
                Else
                    HasItems = False
                End If
            End If
            Closeconnection()
        Catch
            HasItems = False
        End Try
    End Function

    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' When non-empty, GetListQueryField runs this text instead of its default select and still
    ''' appends " Where " plus any Criteria, so it should be a statement that a Where clause can
    ''' follow.
    ''' </summary>
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal strSqlSpecial As String)
            _SqlSpecial = strSqlSpecial
        End Set

    End Property

    ''' <summary>
    ''' Criteria is raw SQL inserted as is after " Where "; for example Criteria "QueryID = 5" gives
    ''' "Select  QueryField.* From QueryField  Where QueryID = 5". An empty Criteria returns the
    ''' whole table.
    ''' </summary>
    Public Function GetListQueryField(Optional ByVal Criteria As String = "") As DataView

        OpenConnection()
        Dim Sqlc As New OleDbCommand
        Dim dv As DataView
        dv = Nothing

        Dim strSql As String
        Sqlc.Connection = SqlConnection
        Sqlc.CommandType = CommandType.Text

        If SqlSpecial = "" Then
            strSql = "Select  QueryField.* "
            strSql &= "From QueryField "
        Else
            strSql = SqlSpecial
        End If


        If Criteria <> "" Then
            strSql = strSql & " Where " & Criteria
        End If
        ' The SQL goes through unchanged only when the connection string equals
        ' ClsGlobal.ConnectionDatabase; any other connection string gets ClsGlobal.AdaptSql
        ' applied first.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            Sqlc.CommandText = strSql
        Else
            Sqlc.CommandText = ClsGlobal.AdaptSql(strSql)
        End If

        Dim da As New OleDbDataAdapter(Sqlc)
        Dim ds As New DataSet
        ' The Finally closes the connection in forced mode even when Fill throws, and the
        ' exception still reaches the caller.
        Try
            da.Fill(ds)
        Finally
            Closeconnection()
        End Try
        If ds.Tables.Count > 0 Then
            dv = ds.Tables(0).DefaultView
        End If
        ' The result also replaces the cache, so DvwQueryField and ResetList see the same view.
        GlDataView = dv
        GetListQueryField = dv
        Closeconnection()
    End Function


    ''' <summary>
    ''' Closes only in forced mode; connections obtained from ClsGlobal.GetConnection are not closed
    ''' here. The function sets no return value.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function

    Private Sub OpenConnection()

        Dim Conx As String

        If ConnectionStringDatabase = "" Then
            Conx = ClsGlobal.GetConnectionString
        Else
            Conx = ConnectionStringDatabase
        End If

        ' The test ignores case. InStr returns the match position, and under Option Strict Off any
        ' nonzero position counts as True; once set, _forcenew stays True for the life of the
        ' object.
        If InStr(1, Conx.ToUpper, "Server=tcp".ToUpper) Then
            _forcenew = True
        End If

        ' In forced mode an already open connection is reused. Otherwise a new one is built, and
        ' an empty ConnectionStringDatabase is filled from the global string and kept for later
        ' calls.
        If _forcenew Then
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString
                End If

                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If

        ElseIf ConnectionStringDatabase <> "" Then
            SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
        Else
            SqlConnection = ClsGlobal.GetConnection()

        End If
    End Sub


    ''' <summary>
    ''' Returns True whenever the statement executes, including when no row has this QeryFieldID;
    ''' only OleDbException is caught, so other failures reach the caller.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then Return False
        DefaultRestore()
        Try
            Dim cryp As New CommonLib.CryptoCore
            OpenConnection()
            Dim strSql As String
            strSql = "Update QueryField Set"
            ' The two branches differ only in placeholder style, named @ markers or positional ?
            ' markers.
            If ClsGlobal.IsSqlServer() = False Then

                strSql &= "[QueryID] = @QueryID,"
                strSql &= "[FieldType] = @FieldType,"
                strSql &= "[Field] = @Field,"
                strSql &= "[Condition] = @Condition,"
                strSql &= "[Value] = @Value,"
                strSql &= "[ConditionAfter] = @ConditionAfter"
            Else

                strSql &= "[QueryID] = ?,"
                strSql &= "[FieldType] = ?,"
                strSql &= "[Field] = ?,"
                strSql &= "[Condition] = ?,"
                strSql &= "[Value] = ?,"
                strSql &= "[ConditionAfter] = ?"

            End If


            If ClsGlobal.IsSqlServer() = False Then
                strSql &= " Where [QeryFieldID] = @QeryFieldID"
            Else
                strSql &= " Where [QeryFieldID] = ?"
            End If
            Dim Sqlc As New OleDbCommand(strSql, SqlConnection)

            ' Parameters are added in the same order as the placeholders, which matters with ?
            ' markers because OleDb binds them by position; QeryFieldID goes last to match the
            ' Where clause.
            Sqlc.Parameters.Add(New OleDbParameter("QueryID", OleDbType.Integer))
            Sqlc.Parameters("QueryID").Value = QueryID
            Sqlc.Parameters.Add(New OleDbParameter("FieldType", OleDbType.Integer))
            Sqlc.Parameters("FieldType").Value = FieldType
            Sqlc.Parameters.Add(New OleDbParameter("Field", OleDbType.VarWChar))
            ' The sizes 100, 10, 100 and 15 match the limits CheckData enforces, and an empty
            ' string is written as DBNull rather than as an empty value.
            Sqlc.Parameters("Field").Size = 100
            If Field <> "" Then
                Sqlc.Parameters("Field").Value = Field
            Else
                Sqlc.Parameters("Field").Value = DBNull.Value
            End If
            Sqlc.Parameters.Add(New OleDbParameter("Condition", OleDbType.VarWChar))
            Sqlc.Parameters("Condition").Size = 10
            If Condition <> "" Then
                Sqlc.Parameters("Condition").Value = Condition
            Else
                Sqlc.Parameters("Condition").Value = DBNull.Value
            End If
            Sqlc.Parameters.Add(New OleDbParameter("Value", OleDbType.VarWChar))
            Sqlc.Parameters("Value").Size = 100
            If Value <> "" Then
                Sqlc.Parameters("Value").Value = Value
            Else
                Sqlc.Parameters("Value").Value = DBNull.Value
            End If
            Sqlc.Parameters.Add(New OleDbParameter("ConditionAfter", OleDbType.VarWChar))
            Sqlc.Parameters("ConditionAfter").Size = 15
            If ConditionAfter <> "" Then
                Sqlc.Parameters("ConditionAfter").Value = ConditionAfter
            Else
                Sqlc.Parameters("ConditionAfter").Value = DBNull.Value
            End If
            Sqlc.Parameters.Add(New OleDbParameter("QeryFieldID", OleDbType.Integer))
            Sqlc.Parameters("QeryFieldID").Value = QeryFieldID
            Sqlc.ExecuteNonQuery()
            Update = True
        Catch myerror As OleDbException
            Update = False
            ErrorMessage = myerror.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Unlike Update, OpenConnection and the command building run outside the Try, so a failure
    ''' there throws to the caller. After a successful insert QeryFieldID holds the new row id.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then Return False
        DefaultRestore()
        Dim Cryp As New CommonLib.CryptoCore
        OpenConnection()
        Dim strSql As String
        strSql = "Insert Into QueryField (  [QueryID],  [FieldType],  [Field],  [Condition],  [Value],  [ConditionAfter])"
        If ClsGlobal.IsSqlServer() = False Then

            strSql &= "Values ( @QueryID , " & " @FieldType , " & " @Field , " & " @Condition , " & " @Value , " & " @ConditionAfter )"
        Else
            strSql &= "Values ( ?, " & " ?, " & " ?, " & " ?, " & " ?, " & " ?)"

        End If

        Dim Sqlc As New OleDbCommand(strSql, SqlConnection)

        Sqlc.Parameters.Add(New OleDbParameter("QueryID", OleDbType.Integer))
        Sqlc.Parameters("QueryID").Value = QueryID
        Sqlc.Parameters.Add(New OleDbParameter("FieldType", OleDbType.Integer))
        Sqlc.Parameters("FieldType").Value = FieldType
        Sqlc.Parameters.Add(New OleDbParameter("Field", OleDbType.VarWChar))
        Sqlc.Parameters("Field").Size = 100
        If Field <> "" Then
            Sqlc.Parameters("Field").Value = Field
        Else
            Sqlc.Parameters("Field").Value = DBNull.Value
        End If
        Sqlc.Parameters.Add(New OleDbParameter("Condition", OleDbType.VarWChar))
        Sqlc.Parameters("Condition").Size = 10
        If Condition <> "" Then
            Sqlc.Parameters("Condition").Value = Condition
        Else
            Sqlc.Parameters("Condition").Value = DBNull.Value
        End If
        Sqlc.Parameters.Add(New OleDbParameter("Value", OleDbType.VarWChar))
        Sqlc.Parameters("Value").Size = 100
        If Value <> "" Then
            Sqlc.Parameters("Value").Value = Value
        Else
            Sqlc.Parameters("Value").Value = DBNull.Value
        End If
        Sqlc.Parameters.Add(New OleDbParameter("ConditionAfter", OleDbType.VarWChar))
        Sqlc.Parameters("ConditionAfter").Size = 15
        If ConditionAfter <> "" Then
            Sqlc.Parameters("ConditionAfter").Value = ConditionAfter
        Else
            Sqlc.Parameters("ConditionAfter").Value = DBNull.Value
        End If
        Try
            Sqlc.ExecuteNonQuery()
            AddNew = True
            ' The new id is the identity value generated by this insert on the same connection.
            Sqlc.Parameters.Clear()
            Sqlc.CommandText = "Select @@IDENTITY"
            Dim NewId As Object = Sqlc.ExecuteScalar()
            ' The id is taken only when the scalar is present and not null; otherwise QeryFieldID
            ' keeps its earlier value.
            If NewId IsNot Nothing AndAlso Not IsDBNull(NewId) Then QeryFieldID = Convert.ToInt64(NewId)

        Catch myerror As OleDbException
            Dim MyImte As String
            MyImte = myerror.Message
            AddNew = False
            ErrorMessage = myerror.Message
        End Try
        Closeconnection()

    End Function

    ''' <summary>
    ''' The parameter QeryFieldID hides the property, so Me.QeryFieldID is needed below to reach the
    ''' property. Clear runs first, so after a False result the object holds reset values; the
    ''' result is True only when exactly one row comes back.
    ''' </summary>
    Public Function Fetch(ByVal QeryFieldID As Long) As Boolean

        'Returns a boolean : TRUE if successful 
        'FALSE if nothing to fetch
        Try
            Clear()
            OpenConnection()
            Dim Sqlc As New OleDbCommand
            Sqlc.Connection = SqlConnection
            Sqlc.CommandType = CommandType.Text
            _QeryFieldID = QeryFieldID
            Dim strSql As String
            If ClsGlobal.IsSqlServer() = False Then

                strSql = "Select * From QueryField " &
    "where 		QeryFieldID = @QeryFieldID"
            Else
                strSql = "Select * From QueryField " &
    "where 		QeryFieldID = ?"

            End If

            Sqlc = New OleDbCommand(strSql, SqlConnection)
            ' The id is bound as Double, and the parameter is looked up by the same @-prefixed
            ' name in the next line.
            Sqlc.Parameters.Add(New OleDbParameter("@QeryFieldID", OleDbType.Double, 0, "QeryFieldID"))
            Sqlc.Parameters("@QeryFieldID").Value = QeryFieldID
            Dim da As New OleDbDataAdapter(Sqlc)
            Dim ds As New DataSet
            da.Fill(ds)
            If ds.Tables.Count > 0 Then
                Dim dv As DataView = ds.Tables(0).DefaultView
                If dv.Count = 1 Then
                    ' A null column keeps the value Clear set, 0 or ""; numeric columns go through
                    ' Convert.ToInt32 before being stored in the Long properties.
                    If Not IsDBNull(dv.Item(0).Item("QeryFieldID")) Then
                        Me.QeryFieldID = Convert.ToInt32(dv.Item(0).Item("QeryFieldID"))
                    End If

                    If Not IsDBNull(dv.Item(0).Item("QueryID")) Then
                        Me.QueryID = Convert.ToInt32(dv.Item(0).Item("QueryID"))
                    End If

                    If Not IsDBNull(dv.Item(0).Item("FieldType")) Then
                        Me.FieldType = Convert.ToInt32(dv.Item(0).Item("FieldType"))
                    End If

                    If Not IsDBNull(dv.Item(0).Item("Field")) Then
                        Me.Field = Convert.ToString(dv.Item(0).Item("Field"))
                    End If

                    If Not IsDBNull(dv.Item(0).Item("Condition")) Then
                        Me.Condition = Convert.ToString(dv.Item(0).Item("Condition"))
                    End If

                    If Not IsDBNull(dv.Item(0).Item("Value")) Then
                        Me.Value = Convert.ToString(dv.Item(0).Item("Value"))
                    End If

                    If Not IsDBNull(dv.Item(0).Item("ConditionAfter")) Then
                        Me.ConditionAfter = Convert.ToString(dv.Item(0).Item("ConditionAfter"))
                    End If
                    Dim cryp As New CommonLib.CryptoCore

                    Fetch = True
                Else
                    Fetch = False
                End If
            End If
        Catch myerror As OleDbException
            ErrorMessage = myerror.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Called by Update and AddNew after CheckData and before the command is built; it has no body.
    ''' </summary>
    Public Sub DefaultRestore()
    End Sub

    ''' <summary>
    ''' Checks run in order and stop at the first failure, which leaves its message in ErrorMessage;
    ''' for example an 11-character Condition returns False with the Condition message even if Value
    ''' is also too long. Reading Length is safe because the getters never return Nothing.
    ''' </summary>
    Public Function CheckData() As Boolean

        If Field.Length > 100 Then
            ErrorMessage = "Field can have maximum 100 characters"
            Return False
        End If


        If Condition.Length > 10 Then
            ErrorMessage = "Condition can have maximum 10 characters"
            Return False
        End If


        If Value.Length > 100 Then
            ErrorMessage = "Value can have maximum 100 characters"
            Return False
        End If


        If ConditionAfter.Length > 15 Then
            ErrorMessage = "ConditionAfter can have maximum 15 characters"
            Return False
        End If

        Return True

    End Function

    Public Property QeryFieldID() As Long
        Get
            QeryFieldID = _QeryFieldID
        End Get
        Set(ByVal Value As Long)
            _QeryFieldID = Value
        End Set
    End Property

    Public Property QueryID() As Long
        Get
            QueryID = _QueryID
        End Get
        Set(ByVal Value As Long)
            _QueryID = Value
        End Set
    End Property

    Public Property FieldType() As Long
        Get
            FieldType = _FieldType
        End Get
        Set(ByVal Value As Long)
            _FieldType = Value
        End Set
    End Property


    Public Property Field() As String
        Get
            ' In VB, comparing a String with Nothing is also true for "", so this turns a Nothing
            ' field into "" and leaves other values as they are.
            If _Field = Nothing Then _Field = ""
            Field = _Field
        End Get
        Set(ByVal Value As String)
            _Field = Value
        End Set
    End Property


    Public Property Condition() As String
        Get
            If _Condition = Nothing Then _Condition = ""
            Condition = _Condition
        End Get
        Set(ByVal Value As String)
            _Condition = Value
        End Set
    End Property


    Public Property Value() As String
        Get
            If _Value = Nothing Then _Value = ""
            Value = _Value
        End Get
        Set(ByVal Value As String)
            _Value = Value
        End Set
    End Property


    Public Property ConditionAfter() As String
        Get
            If _ConditionAfter = Nothing Then _ConditionAfter = ""
            ConditionAfter = _ConditionAfter
        End Get
        Set(ByVal Value As String)
            _ConditionAfter = Value
        End Set
    End Property


    Public Function BeforeUpdate() As Boolean
        Dim value As Boolean = True
        BeforeUpdate = value
    End Function

    ''' <summary>
    ''' Deletes every row of QueryField with no filter, and returns True even when the table was
    ''' already empty.
    ''' </summary>
    Public Function DeleteAll() As Boolean

        Dim Sqlc As OleDbCommand
        Try
            OpenConnection()
            Dim strSql As String = "Delete From QueryField "

            Sqlc = New OleDbCommand(strSql, SqlConnection)

            Sqlc.ExecuteNonQuery()

            DeleteAll = True

        Catch myerror As OleDbException
            DeleteAll = False
            ErrorMessage = myerror.Message
        End Try
        Closeconnection()

    End Function


    ''' <summary>
    ''' Deletes by the current QeryFieldID property, so call Fetch or set the id first; it returns
    ''' True even when no row matched.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim Sqlc As OleDbCommand
        Try
            OpenConnection()
            Dim strSql As String
            strSql = "Delete From QueryField Where "
            If ClsGlobal.IsSqlServer() = False Then

                strSql &= " QeryFieldID = @QeryFieldID"
            Else
                strSql &= " QeryFieldID = ?"
            End If

            Sqlc = New OleDbCommand(strSql, SqlConnection)

            Sqlc.Parameters.Add(New OleDbParameter("QeryFieldID", OleDbType.Double, 0, "QeryFieldID"))
            Sqlc.Parameters("QeryFieldID").Value = QeryFieldID
            Sqlc.ExecuteNonQuery()

            Delete = True

        Catch myerror As OleDbException
            Delete = False
            ErrorMessage = myerror.Message
        End Try
        Closeconnection()

    End Function

    'Writing the function to get the new entry id
    Private Function GetNewId() As Long
        ' Reads the largest existing id. On an empty table MAX returns null, Convert.ToInt32
        ' throws, the empty Catch swallows the error, and the function returns its default of 0.
        Try
            Dim ReturnValue As Long
            OpenConnection()

            Dim sqlc1 As New OleDbCommand
            sqlc1.Connection = SqlConnection
            sqlc1.CommandType = CommandType.Text

            Dim strSql As String
            strSql = "Select Max(QeryFieldID) as MaxID From QueryField"
            Dim sqlcom As New OleDbCommand(strSql, SqlConnection)


            Dim da As New OleDbDataAdapter(sqlcom)
            Dim ds As New DataSet
            da.Fill(ds)
            If ds.Tables.Count > 0 Then
                Dim dv As DataView = ds.Tables(0).DefaultView
                If dv.Count = 1 Then
                    ReturnValue = Convert.ToInt32(dv.Item(0).Item("MaxID"))
                Else
                    ReturnValue = 0
                End If
                GetNewId = ReturnValue
            End If

        Catch
        End Try
        Closeconnection()

    End Function


    ''' <summary>
    ''' Uses the cached list. With no rows it applies the defaults and inserts a row built from the
    ''' current property values; otherwise it loads the first row of the view, in whatever order the
    ''' query returned.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwQueryField.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            FetchFirst = Fetch(CInt(DvwQueryField(0)("QeryFieldID")))
        End If
    End Function


    ''' <summary>
    ''' Only the two numeric columns have defaults; the string columns are left as they are.
    ''' </summary>
    Public Sub GetDefaulValues()
        QueryID = Convert.ToInt32(0)
        FieldType = Convert.ToInt32(0)
    End Sub

    ''' <summary>
    ''' Resets every column and then applies GetDefaulValues, so the defaults take precedence over
    ''' the zeros set here.
    ''' </summary>
    Public Sub Clear()

        'Clearing up the values            

        QeryFieldID = 0
        QueryID = 0
        FieldType = 0
        Field = ""
        Condition = ""
        Value = ""
        ConditionAfter = ""
        GetDefaulValues()

    End Sub

    Public Sub SaveAll()
    End Sub

    ''' <summary>
    ''' Reuses the current SqlSpecial, so a special query set earlier also shapes the refreshed
    ''' list.
    ''' </summary>
    Public Sub ResetList()
        'This must be called when the database is modified
        GlDataView = GetListQueryField()
    End Sub


    ''' <summary>
    ''' The getter loads the list on first read. The setter stores nothing and only shows a message
    ''' box.
    ''' </summary>
    Public Property DvwQueryField() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListQueryField()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property


    Private _noNewguid As Boolean
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal EditValue As Boolean)
            _noNewguid = EditValue
        End Set
    End Property

End Class
