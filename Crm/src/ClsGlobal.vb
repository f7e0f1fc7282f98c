' Centralizes database access over OLE DB and chooses between a password-protected Jet database
' and SQL Server by looking at the configured file name or a given connection string. Callers get
' connections from GetConnection, which keeps one shared connection per kind of database. It
' reuses that connection while its connection string still matches and otherwise closes and
' reopens it. Query and QueryNoView run SQL through that shared path after AdaptSql rewrites Jet
' boolean and guid literals for SQL Server. MSAccesFile drives GetConnectionString and the
' no-argument IsSqlServer, so it decides which database every call without an explicit connection
' string reaches.
Imports System.Data.OleDb
Imports System.Data
Imports Crm.FileIo
Imports System.io
Imports Crm.FileIo.FileSystem
Imports Crm.options

Public Class ClsGlobal
    ''' <summary>
    ''' Shared Jet connection, reused across calls while its connection string matches;
    ''' CloseConnection replaces it with a fresh object.
    ''' </summary>
    Shared GlConnection As New OleDbConnection
    Shared GlConnectionSqlServer As New OleDbConnection
    ''' <summary>
    ''' Used only for the options database string returned by ConnectionDatabase, matched by exact
    ''' equality in GetConnection.
    ''' </summary>
    Shared GlConnectionGlobal As New OleDbConnection
    ''' <summary>
    ''' Holds the shared object that GetConnection returned to the last Query or QueryNoView, not a
    ''' private connection.
    ''' </summary>
    Shared SqlConnection As New OleDbConnection
    Public Shared Connectionstring As String

    ''' <summary>
    ''' Opens a separate connection to the configured database, retrying at once with no delay; if
    ''' it fails 50 times it returns False, and a success on the third attempt returns True.
    ''' </summary>
    Public Shared Function TestConnection() As Boolean
        Try
            Dim L_nb As Integer
            Dim l_connection As OleDbConnection
            l_connection = New OleDbConnection
            l_connection.ConnectionString = GetConnectionString()
            While True
                Try
                    L_nb += 1
                    l_connection.Open()
                    Exit While
                Catch
                    If L_nb < 50 Then
                        Continue While
                    Else
                        Return False
                    End If
                End Try
            End While
            l_connection.Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared refresh As Boolean

    ''' <summary>
    ''' Builds a Jet 4.0 OLE DB string for the given file with the database password embedded.
    ''' </summary>
    Public Shared Function buidconnectionStringAccess(ByVal file As String) As String
        Dim ls_conn As String
        ls_conn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + file + ";Jet OLEDB:Database Password=YOUR_DATABASE_PASSWORD;"
        Return ls_conn
    End Function

    ''' <summary>
    ''' An extension of ".alb" in any letter case means Jet; any other value of MSAccesFile is taken
    ''' to be a complete SQL Server connection string and returned unchanged.
    ''' </summary>
    Public Shared Function GetConnectionString() As String
        If Path.GetExtension(MSAccesFile).ToUpper = ".ALB" Then
            Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + MSAccesFile + ";Jet OLEDB:Database Password=YOUR_DATABASE_PASSWORD;"
        End If

        Return MSAccesFile ' sqlserver

    End Function

    ''' <summary>
    ''' An empty connection string falls back to the global MSAccesFile setting; otherwise the given
    ''' string decides. For Jet the SQL is returned untouched.
    ''' </summary>
    Public Shared Function AdaptSql(ByVal Sql As String, ByVal connection As String) As String
        If connection = "" Then
            If IsSqlServer() Then
                Return AdaptSql(Sql)
            End If
        Else
            If IsSqlServer(connection) Then
                Return ToSqlServer(Sql)
            End If
        End If
        Return Sql

    End Function

    Public Shared Function AdaptSql(ByVal Sql As String) As String
        ' if sql server 
        If IsSqlServer() Then
            Return ToSqlServer(Sql)
        End If

        'MsAccess 
        Return Sql

    End Function


    ''' <summary>
    ''' Plain text replacements on the whole statement, string literals included, and only for the
    ''' exact spellings listed. "Active = True" becomes "Active = 1", "{guid {abc}}" becomes
    ''' "'abc'", and "= TRUE" stays as it is.
    ''' </summary>
    Public Shared Function ToSqlServer(ByVal sql As String) As String

        sql = sql.Replace("= true", "= 1")
        sql = sql.Replace("= True", "= 1")
        sql = sql.Replace("= False", "= 0")
        sql = sql.Replace("= false", "= 0")
        sql = sql.Replace("{guid {", "'")
        sql = sql.Replace("}}", "'")

        Return sql


    End Function

    ''' <summary>
    ''' A path ending in ".alb" is turned into a Jet connection string; anything else is assumed to
    ''' already be a connection string.
    ''' </summary>
    Public Shared Function ToConnectionstring(ByVal connection As String)

        If Path.GetExtension(connection).ToUpper = ".ALB" Then
            Return buidconnectionStringAccess(connection)
        End If
        Return connection
    End Function

    ''' <summary>
    ''' Chooses one of three shared connections. The options database needs an exact match to be
    ''' reused. SQL Server is reused when the requested string starts with the open connection's
    ''' string. Jet needs an exact match.
    ''' </summary>
    Public Shared Function GetConnection(ByVal Connectionstring As String) As OleDbConnection
        Try
            If Connectionstring = ConnectionDatabase() Then

                If GlConnectionGlobal.State = System.Data.ConnectionState.Open Then
                    If GlConnectionGlobal.ConnectionString = Connectionstring Then
                        Return GlConnectionGlobal
                    Else
                        GlConnectionGlobal.Close()
                        ' A new object is created here so that the ConnectionString can be
                        ' assigned on the next line.
                        GlConnectionGlobal = New OleDbConnection
                    End If
                End If
                GlConnectionGlobal.ConnectionString = Connectionstring
                GlConnectionGlobal.Open()
                Return GlConnectionGlobal
            End If

            If IsSqlServer(Connectionstring) = True Then
                If GlConnectionSqlServer.State = System.Data.ConnectionState.Open Then
                    If Connectionstring.StartsWith(GlConnectionSqlServer.ConnectionString) Then
                        Return GlConnectionSqlServer
                    Else
                        GlConnectionSqlServer.Close()
                    End If
                End If
                GlConnectionSqlServer.ConnectionString = Connectionstring
                GlConnectionSqlServer.Open()
                Return GlConnectionSqlServer
            End If

            If IsSqlServer(Connectionstring) = False Then
                If GlConnection.State = System.Data.ConnectionState.Open Then
                    If GlConnection.ConnectionString = Connectionstring Then

                        Return GlConnection
                    Else

                        GlConnection.Close()
                    End If
                End If

                GlConnection.ConnectionString = Connectionstring
                GlConnection.Open()
                Return GlConnection
            End If
        Catch ex As Exception
            ' The user is told of the failure and the exception is then rethrown, so callers still
            ' see it.
            MsgBox("Error opening the database connection. Check the connection. It's possible too many connections are open.", MsgBoxStyle.Information, "Connection Error")
            If System.Diagnostics.Debugger.IsAttached Then
                System.Diagnostics.Debugger.Break()
            End If
            Throw
        End Try
    End Function

    Public Shared Function ConnectionDatabase() As String
        ' Assumes the options value is a Jet file path, since it is always wrapped as a Jet
        ' connection string.
        Return buidconnectionStringAccess(options.ConnectionDatabase)

    End Function

    Public Shared Function IsSqlServer()
        ' Reads the same ".alb" extension rule as GetConnectionString, so both always agree on the
        ' database kind.
        If Path.GetExtension(MSAccesFile).ToUpper = ".ALB" Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Shared Function IsSqlServer(ByVal Connection As String)
        ' A substring test anywhere in the string: "Data Source=Clouds.Alb" contains ".ALB" and
        ' yields False, and a string with neither ".ALB" nor ".DB" yields True.
        If InStr(1, Connection.ToUpper, ".ALB") = 0 And InStr(1, Connection.ToUpper, ".DB") = 0 Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' The same reuse-or-reopen logic as the overload, driven by the global setting. It is used by
    ''' Query.
    ''' </summary>
    Public Shared Function GetConnection() As OleDbConnection

        Try
            If IsSqlServer() Then
                If GlConnectionSqlServer.State = System.Data.ConnectionState.Open Then
                    If GlConnectionSqlServer.ConnectionString = GetConnectionString() Then
                        Return GlConnectionSqlServer
                    Else
                        GlConnectionSqlServer.Close()
                    End If
                End If
                Dim connectionstring = GetConnectionString()
                If GlConnectionSqlServer.State = System.Data.ConnectionState.Open Then
                    Return getNewConnection()
                End If
                GlConnectionSqlServer.ConnectionString = connectionstring
                GlConnectionSqlServer.Open()
                Return GlConnectionSqlServer
            End If

            If IsSqlServer() = False Then
                If GlConnection.State = System.Data.ConnectionState.Open Then
                    If GlConnection.ConnectionString = GetConnectionString() Then
                        Return GlConnection
                    Else
                        GlConnection.Close()
                    End If
                End If

                Dim connectionstring = GetConnectionString()
                If GlConnection.State = System.Data.ConnectionState.Open Then
                    Return getNewConnection()
                End If
                GlConnection.ConnectionString = connectionstring
                GlConnection.Open()
                Return GlConnection
            End If

        Catch ex As Exception
            ' For SQL Server the error is rethrown after the message. For Jet it is swallowed and
            ' the method falls through to the return below.
            MsgBox(ex.Message() + " Connection Problem Albatross")
            If IsSqlServer() Then
                Throw
            End If
        End Try

        ' After an error on the Jet database the shared Jet connection is returned whatever its state.
        Return GlConnection
    End Function


    ''' <summary>
    ''' Returns an independent, already open connection that the shared fields do not track, so the
    ''' caller owns it and must close it.
    ''' </summary>
    Public Shared Function getNewConnection() As OleDbConnection
        Dim l_connection As OleDbConnection
        l_connection = New OleDbConnection
        l_connection.ConnectionString = GetConnectionString()
        l_connection.Open()
        Return l_connection
    End Function

    Public Shared Sub Test()

    End Sub


    ''' <summary>
    ''' Closes and disposes the Jet and SQL Server shared connections and swaps in fresh objects so
    ''' a later GetConnection can assign a new string. The options-database connection is left open.
    ''' Any error is ignored.
    ''' </summary>
    Public Shared Function CloseConnection() As Boolean
        Try
            If GlConnection.State = System.Data.ConnectionState.Open Then
                GlConnection.Close()
                GlConnection.Dispose()
                GlConnection = New OleDbConnection
            End If
            If GlConnectionSqlServer.State = System.Data.ConnectionState.Open Then
                GlConnectionSqlServer.Close()
                GlConnectionSqlServer.Dispose()
                GlConnectionSqlServer = New OleDbConnection
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' An empty connection string means the configured database. Any failure, including a failed
    ''' connection that GetConnection has already reported in a message box, returns False instead
    ''' of throwing.
    ''' </summary>
    Public Shared Function QueryNoView(ByVal LsSql As String, ByVal ConnectionString As String) As Boolean
        Try
            If ConnectionString = "" Then
                ConnectionString = GetConnectionString()
            End If
            SqlConnection = GetConnection(ConnectionString)
            Dim command = New OleDb.OleDbCommand
            Dim dataview As DataView
            dataview = Nothing
            command.Connection = SqlConnection
            command.CommandType = System.Data.CommandType.Text
            command.CommandText = AdaptSql(LsSql, ConnectionString)
            command.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Runs against the configured database and returns the default view of the first result table,
    ''' or Nothing if the statement produced no table. Exceptions from GetConnection or Fill
    ''' propagate to the caller.
    ''' </summary>
    Public Shared Function Query(ByVal LsSql As String) As DataView
        SqlConnection = GetConnection()
        Dim command = New OleDb.OleDbCommand
        Dim dataview As DataView
        dataview = Nothing
        command.Connection = SqlConnection
        command.CommandType = System.Data.CommandType.Text
        command.CommandText = AdaptSql(LsSql)
        Dim da = New OleDbDataAdapter(command)
        Dim ds As New DataSet
        da.Fill(ds)
        If ds.Tables.Count > 0 Then
            dataview = ds.Tables(0).DefaultView
        End If
        Return dataview
    End Function
    Private Shared _MSAccesFile As String = ""

    ''' <summary>
    ''' Reading an empty value yields the built-in default path, so setting it to "" reverts to that
    ''' default on the next read.
    ''' </summary>
    Public Shared Property MSAccesFile() As String
        Get
            If _MSAccesFile = "" Then
                _MSAccesFile = "C:\AP\Clouds\Code\Clouds.Alb"
            End If
            Return _MSAccesFile
        End Get
        Set(ByVal value As String)
            _MSAccesFile = value
        End Set
    End Property

End Class
