' Keeps one row of the Forbidden table (a Guid id, a Name and a Url) in memory and lists, reads,
' inserts, updates and deletes rows through OleDb. Each database method calls OpenConnection,
' builds a command whose placeholders depend on ClsGlobal.IsSqlServer, runs it and then calls
' Closeconnection, which closes only when _forcenew is set. Update and AddNew run CheckData first
' and return False with ErrorMessage set when a length limit is exceeded. Update, AddNew, Fetch,
' Delete and DeleteAll catch OleDbException, copy its message into ErrorMessage and return False,
' while GetListForbidden closes and rethrows. DvwForbidden caches the list in GlDataView, and
' FetchFirst uses it either to load the first row or to insert a new one.
Imports System.Data.OleDb
Imports System.Math
Public Class ClsForbidden
    Public XmlFileName As String
    ''' <summary>
    ''' Holds the last list read by GetListForbidden; any call, including a filtered one, replaces
    ''' it, so DvwForbidden then returns that filtered view.
    ''' </summary>
    Dim GlDataView As DataView
    Private _ForBiddenID As Guid

    Private _Name As String = ""
    Private _Url As String = ""

    ''' <summary>
    ''' Replaced by OpenConnection, either with a fresh connection or with the one
    ''' ClsGlobal.GetConnection returns.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    Public ErrorMessage As String
    Public TheConnectionString As String
    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, OpenConnection creates and opens its own connection and Closeconnection closes
    ''' it; OpenConnection also sets it for any connection string containing "server=tcp", and
    ''' nothing resets it to False.
    ''' </summary>
    Private _forcenew As Boolean
    ''' <summary>
    ''' When not empty, GetListForbidden uses this text in place of its own select statement, still
    ''' appending " Where " and the criteria.
    ''' </summary>
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' When True, AddNew inserts the current ForBiddenID instead of generating a new Guid.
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
    ''' Reads at most one id; any exception gives False, so a failed query looks like an empty
    ''' table, and if the fill yields no table the result keeps its default of False.
    ''' </summary>
    Public Function HasItems() As Boolean

        Try
            OpenConnection()

            ' Create the command.
            Dim OleDbCommand As New OleDbCommand
            OleDbCommand.Connection = SqlConnection
            OleDbCommand.CommandType = CommandType.Text
            OleDbCommand.CommandText = "Select Top 1 ForBiddenID from Forbidden"

            ' Create the DataAdapter.
            Dim da As New OleDbDataAdapter(OleDbCommand)
            Dim ds As New DataSet
            da.Fill(ds)
            Dim TmpDvw As DataView
            If ds.Tables.Count > 0 Then

                TmpDvw = ds.Tables(0).DefaultView
                If TmpDvw.Count > 0 Then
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
    ''' Criteria is raw SQL text appended after Where, for example "Name = 'x'" gives "Select
    ''' Forbidden.* From Forbidden  Where Name = 'x'"; it is not parameterised.
    ''' </summary>
    Public Function GetListForbidden(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()

        ' Create the command.
        Dim OleDbCommand As New OleDbCommand

        OleDbCommand.Connection = SqlConnection
        OleDbCommand.CommandType = CommandType.Text
        Dim SqlString As String
        GetListForbidden = Nothing
        If SqlSpecial = "" Then
            SqlString = "Select  Forbidden.* "
            SqlString += "From Forbidden "
        Else
            SqlString = SqlSpecial
        End If

        If Criteria <> "" Then
            SqlString = SqlString & " Where " & Criteria
        End If

        ' The statement is passed through ClsGlobal.AdaptSql only when this object's connection
        ' string differs from ClsGlobal.ConnectionDatabase().
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase() Then
            OleDbCommand.CommandText = SqlString
        Else
            OleDbCommand.CommandText = ClsGlobal.AdaptSql(SqlString)
        End If

        ' Create the DataAdapter.
        Dim da As New OleDbDataAdapter(OleDbCommand)
        Dim ds As New DataSet
        ' The connection is closed before rethrowing so the caller receives the original
        ' exception.
        Try
            da.Fill(ds)
        Catch
            Closeconnection()
            Throw
        End Try
        If ds.Tables.Count > 0 Then
            GetListForbidden = ds.Tables(0).DefaultView
        End If
        ' Caches the view so that DvwForbidden and FetchFirst reuse it without querying again.
        GlDataView = GetListForbidden
        Dim Temp As DataView = GetListForbidden
        Closeconnection()
        Return Temp

    End Function
    ''' <summary>
    ''' Leaves the connection open unless _forcenew is set, because otherwise the connection object
    ''' came from ClsGlobal.GetConnection.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then SqlConnection.Close()
        End If
    End Function
    Private Sub OpenConnection()
        Dim ConnectionString As String
        If ConnectionStringDatabase = "" Then
            ConnectionString = ClsGlobal.GetConnectionString
        Else
            ConnectionString = ConnectionStringDatabase
        End If
        ' InStr returns the match position, and any non-zero position counts as True.
        If InStr(1, ConnectionString.ToUpper, "Server=tcp".ToUpper) Then
            _forcenew = True
        End If

        If _forcenew Then
            ' An already open connection is reused, so repeated calls within one forced session do
            ' not reopen.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                ' Stores the global string into ConnectionStringDatabase, which from then on also
                ' changes the AdaptSql test in GetListForbidden.
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            If ConnectionStringDatabase <> "" Then
                ' Without _forcenew this class does not open the connection itself; it uses
                ' whatever object ClsGlobal.GetConnection returns.
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes Name and Url to the row whose id equals the current ForBiddenID, which Fetch or
    ''' AddNew must have set beforehand.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then Return False
        DefaultRestore()
        Try
            Dim cryptsystem As New CommonLib.CryptoCore
            OpenConnection()
            Dim ErrorString As String

            Dim SqlString As String = "Update Forbidden Set"

            ' OleDb binds parameters by their position, so the parameters below are added in the
            ' same order as the markers: Name, Url, then ForBiddenID.
            If ClsGlobal.IsSqlServer() = False Then
                SqlString = SqlString + "[Name] = @Name,"
                SqlString = SqlString + "[Url] = @Url"
            Else
                SqlString = SqlString + "[Name] = ?,"
                SqlString = SqlString + "[Url] = ?"
            End If

            If ClsGlobal.IsSqlServer() = False Then
                SqlString = SqlString & " Where [ForBiddenID] = @ForBiddenID"
            Else
                SqlString = SqlString & " Where [ForBiddenID] = ?"
            End If


            ErrorString = SqlString

            Dim updateCmd As New OleDbCommand(ErrorString, SqlConnection)
            updateCmd.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            updateCmd.Parameters("Name").Size = 50
            ' Empty strings are stored as DBNull; Fetch skips DBNull columns and leaves them "",
            ' so an empty value comes back as "".
            If Name <> "" Then
                updateCmd.Parameters("Name").Value = Name
            Else
                updateCmd.Parameters("Name").Value = System.DBNull.Value
            End If
            updateCmd.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))
            updateCmd.Parameters("Url").Size = 250
            If Url <> "" Then
                updateCmd.Parameters("Url").Value = Url
            Else
                updateCmd.Parameters("Url").Value = System.DBNull.Value
            End If
            updateCmd.Parameters.Add(New OleDbParameter("ForBiddenID", OleDbType.Guid, 8, "ForBiddenID"))
            updateCmd.Parameters("ForBiddenID").Value = Me.ForBiddenID

            ' The affected row count is not checked, so Update returns True even when no row has
            ' that id.
            updateCmd.ExecuteNonQuery()
            Update = True
        Catch ex As OleDbException
            Update = False
            Me.ErrorMessage = ex.Message

        End Try

        Closeconnection()

    End Function
    ''' <summary>
    ''' Inserts the current Name and Url as a new row; OpenConnection and parameter setup run
    ''' outside the Try, so their exceptions reach the caller.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then Return False
        DefaultRestore()
        Dim cryptsystem As New CommonLib.CryptoCore
        OpenConnection()

        Dim SqlString As String = "Insert Into Forbidden (" & _
        "  [ForBiddenID]," & _
        "  [Name]," & _
        "  [Url])"

        If ClsGlobal.IsSqlServer() = False Then
            SqlString = SqlString + "Values ( @ForBiddenID , " & _
            " @Name ," & _
            " @Url )"
        Else
            SqlString = SqlString + "Values ( ?, " & _
            " ?," & _
            " ?)"
        End If

        Dim ErrorString As String = SqlString
        Dim insertCmd As New OleDbCommand(ErrorString, SqlConnection)
        insertCmd.Parameters.Add(New OleDbParameter("ForBiddenID", OleDbType.Guid, 8, "ForBiddenID"))
        If NoNewGuid Then
            insertCmd.Parameters("ForBiddenID").Value = ForBiddenID
        Else
            Dim guidTemp As Guid
            ' The generated Guid is written back to ForBiddenID so later Update or Delete calls
            ' target the inserted row.
            guidTemp = System.Guid.NewGuid
            insertCmd.Parameters("ForBiddenID").Value = guidTemp
            ForBiddenID = guidTemp
        End If
        insertCmd.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        insertCmd.Parameters("Name").Size = 50
        If Name <> "" Then
            insertCmd.Parameters("Name").Value = Name
        Else
            insertCmd.Parameters("Name").Value = System.DBNull.Value
        End If
        insertCmd.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))
        insertCmd.Parameters("Url").Size = 250
        If Url <> "" Then
            insertCmd.Parameters("Url").Value = Url
        Else
            insertCmd.Parameters("Url").Value = System.DBNull.Value
        End If

        Try
            insertCmd.ExecuteNonQuery()
            AddNew = True
        Catch ex As OleDbException
            ErrorString = ex.Message
            AddNew = False
            Me.ErrorMessage = ex.Message
        End Try

        Closeconnection()

    End Function
    ''' <summary>
    ''' Clear runs first, so a fetch that finds nothing leaves Name and Url empty, while the
    ''' requested id is still kept in _ForBiddenID.
    ''' </summary>
    Public Function Fetch(ByVal ForBiddenID As Guid) As Boolean
        Try
            Me.Clear()
            OpenConnection()

            ' Create the command.
            Dim selectCmd As New OleDbCommand
            selectCmd.Connection = SqlConnection
            selectCmd.CommandType = CommandType.Text
            Me._ForBiddenID = ForBiddenID

            Dim SqlString As String

            If ClsGlobal.IsSqlServer() = False Then
                SqlString = "Select * From Forbidden" & _
                " where " & _
                vbTab & vbTab & "ForBiddenID = @ForBiddenID"
            Else
                SqlString = "Select * From Forbidden" & _
                " where " & _
                vbTab & vbTab & "ForBiddenID = ?"
            End If

            selectCmd = New OleDbCommand(SqlString, SqlConnection)

            selectCmd.Parameters.Add(New OleDbParameter("ForBiddenID", OleDbType.Guid, 8, "ForBiddenID"))
            selectCmd.Parameters("ForBiddenID").Value = ForBiddenID

            ' Create the DataAdapter.
            Dim da As New OleDbDataAdapter(selectCmd)
            Dim ds As New DataSet
            da.Fill(ds)
            If ds.Tables.Count > 0 Then
                Dim TmpDvw As DataView = ds.Tables(0).DefaultView
                ' Exactly one row is required; zero or several rows return False without loading
                ' fields.
                If TmpDvw.Count = 1 Then
                    If Not IsDBNull(TmpDvw.Item(0).Item("ForBiddenID")) Then
                        Dim conv As New System.ComponentModel.GuidConverter
                        ' The column value is turned into a string by GuidConverter and parsed
                        ' back into a Guid.
                        Me.ForBiddenID = New System.Guid(conv.ConvertToString(TmpDvw.Item(0).Item("ForBiddenID")))
                    End If
                    If Not IsDBNull(TmpDvw.Item(0).Item("Name")) Then
                        Me.Name = CType(TmpDvw.Item(0).Item("Name"), String)
                    End If
                    If Not IsDBNull(TmpDvw.Item(0).Item("Url")) Then
                        Me.Url = CType(TmpDvw.Item(0).Item("Url"), String)
                    End If
                    Dim cryptsystem As New CommonLib.CryptoCore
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
    Public Sub DefaultRestore()


    End Sub
    ''' <summary>
    ''' The limits match the parameter sizes in Update and AddNew, for example a 51-character Name
    ''' returns False with the Name message before anything is sent to the database.
    ''' </summary>
    Public Function CheckData() As Boolean
        If Len(Name) > 50 Then
            ErrorMessage = "Name can have maximum 50 characters"
            Return False
        End If
        If Len(Url) > 250 Then
            ErrorMessage = "Url can have maximum 250 characters"
            Return False
        End If
        Return True
    End Function
    Public Property ForBiddenID() As Guid
        Get
            Return _ForBiddenID
        End Get
        Set(ByVal Value As Guid)
            _ForBiddenID = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            ' Turns Nothing into "" and stores it, so Len and the <> "" tests elsewhere always see
            ' a string.
            If _Name = Nothing Then
                _Name = ""
            End If
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property Url() As String
        Get
            If _Url = Nothing Then
                _Url = ""
            End If
            Return _Url
        End Get
        Set(ByVal Value As String)
            _Url = Value
        End Set
    End Property
    Public Function BeforeUpdate() As Boolean
        BeforeUpdate = True

    End Function
    ''' <summary>
    ''' Removes every row with no condition; the cached GlDataView is not refreshed, so ResetList is
    ''' needed to see the change.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()

            Dim SqlString As String = "Delete From Forbidden "
            Dim ErrorString As String = SqlString
            Dim delete As OleDbCommand
            delete = New OleDbCommand(ErrorString, SqlConnection)
            delete.ExecuteNonQuery()
            DeleteAll = True
        Catch e As OleDbException
            DeleteAll = False
            Me.ErrorMessage = e.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Deletes by the current ForBiddenID; as in Update, a missing row still returns True.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()

            Dim SqlString As String = "Delete From Forbidden Where "

            If ClsGlobal.IsSqlServer() = False Then
                SqlString = SqlString + " ForBiddenID = @ForBiddenID"
            Else
                SqlString = SqlString + " ForBiddenID = ?"
            End If
            Dim ErrorString As String = SqlString
            Dim deleteCmd As OleDbCommand
            deleteCmd = New OleDbCommand(ErrorString, SqlConnection)
            deleteCmd.Parameters.Add(New OleDbParameter("ForBiddenID", OleDbType.Guid, 8, "ForBiddenID"))
            deleteCmd.Parameters("ForBiddenID").Value = Me.ForBiddenID

            deleteCmd.ExecuteNonQuery()
            Delete = True
        Catch ex As OleDbException
            Delete = False
            Me.ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Every exception is ignored, and the function then returns its default value of 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()

            ' Create the command.
            Dim selectCmd As New OleDbCommand
            selectCmd.Connection = SqlConnection
            selectCmd.CommandType = CommandType.Text

            Dim SqlString As String = "Select Max(ForBiddenID) as MaxID From Forbidden"
            selectCmd = New OleDbCommand(SqlString, SqlConnection)

            ' Create the DataAdapter.
            Dim da As New OleDbDataAdapter(selectCmd)
            Dim ds As New DataSet
            da.Fill(ds)
            If ds.Tables.Count > 0 Then
                Dim TmpDvw As DataView = ds.Tables(0).DefaultView
                If TmpDvw.Count = 1 Then
                    GetNewId = CType(TmpDvw.Item(0).Item("MaxID"), Integer)

                Else
                    GetNewId = 0
                End If

            End If
        Catch
        End Try
        Closeconnection()

    End Function

    ''' <summary>
    ''' Relies on the cached list, so after a filtered GetListForbidden call it works on that
    ''' filtered view.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If Me.DvwForbidden.Count = 0 Then
            Me.GetDefaulValues()
            ' An empty list leads to inserting a blank row, with a new Guid unless NoNewGuid is
            ' set.
            FetchFirst = Me.AddNew()
        Else
            FetchFirst = Me.Fetch(New Guid(Me.DvwForbidden.Item(0).Item("ForBiddenID").ToString))
        End If
    End Function
    Public Sub GetDefaulValues()


    End Sub
    ''' <summary>
    ''' Resets the id to the default Guid and both strings to "", then applies GetDefaulValues.
    ''' </summary>
    Public Sub Clear()

        ForBiddenID = Nothing
        Name = ""
        Url = ""

        GetDefaulValues()
    End Sub

    Public Sub SaveAll()

    End Sub
    ''' <summary>
    ''' Reloads without criteria, but a non-empty SqlSpecial still replaces the base query.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListForbidden()

    End Sub
    ''' <summary>
    ''' Loads the list on first read; assigning a value only shows a message box and discards the
    ''' value.
    ''' </summary>
    Public Property DvwForbidden() As DataView

        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListForbidden()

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
