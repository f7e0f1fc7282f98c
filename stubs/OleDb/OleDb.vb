' Stand-in for the OLE DB provider (System.Data.OleDb), which Mono does not implement: the Jet/Access
' engine can't be had here, so these classes hand the program's SQL on to SQLite through
' Mono.Data.Sqlite. Only the members the code calls. A connection string names the SQLite file by its
' "Data Source=" (the Jet string ClsGlobal builds) or is the file path itself; the file must exist
' (it is made from Crm/src/Schema.sql). Parameters bind by position, for "@name" and "?" alike.
' Jet SQL that SQLite does not take is rewritten: Delete * From, Select Top N, {guid {...}}, #date#, = -1
' and @@IDENTITY.
' Guids are stored as lower-case text (BinaryGUID=False), so quoted Guid text compares as it does in Jet;
' dates are stored as text "yyyy-MM-dd HH:mm:ss" (with a fraction of a second when there is one), so a
' #date# becomes that text in quotes and compares as the stored dates do;
' text columns are declared COLLATE NOCASE in the schema, as Jet compares text without regard to case.
' The source is compiled into each project that names OleDb types (see the README).
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Enum OleDbType
        VarWChar
        Guid
        [Boolean]
        [Integer]
        [Date]
        [Double]
    End Enum

    Public Class OleDbException
        Inherits Common.DbException

        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class OleDbConnection
        Implements IDisposable

        Private _ConnectionString As String = ""
        Friend Sqlite As SqliteConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Property ConnectionString() As String
            Get
                Return _ConnectionString
            End Get
            Set(ByVal value As String)
                If State = ConnectionState.Open Then Throw New InvalidOperationException("The connection is open.")
                _ConnectionString = If(value, "")
            End Set
        End Property

        Public ReadOnly Property State() As ConnectionState
            Get
                If Sqlite Is Nothing Then Return ConnectionState.Closed
                Return ConnectionState.Open
            End Get
        End Property

        Public Sub Open()
            If State = ConnectionState.Open Then Throw New InvalidOperationException("The connection is already open.")
            Dim builder As New SqliteConnectionStringBuilder
            builder.DataSource = DatabaseFile(ConnectionString)
            builder.BinaryGUID = False
            builder.FailIfMissing = True
            Dim connection As New SqliteConnection(builder.ConnectionString)
            Try
                connection.Open()
            Catch ex As Exception
                connection.Dispose()
                Throw New OleDbException("Could not open the database '" & builder.DataSource & "': " & ex.Message, ex)
            End Try
            Sqlite = connection
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Dispose()
            Sqlite = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ' The file a connection string names: its "Data Source", or the whole string when it has no "=".
        Private Shared Function DatabaseFile(ByVal connectionString As String) As String
            Dim file As String = ""
            For Each part As String In connectionString.Split(";"c)
                Dim pair() As String = part.Split(New Char() {"="c}, 2)
                If pair.Length = 2 AndAlso pair(0).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then file = pair(1).Trim()
            Next
            If file = "" AndAlso Not connectionString.Contains("=") Then file = connectionString.Trim()
            If file = "" Then Throw New OleDbException("The connection string names no database file: " & connectionString, Nothing)
            Return file.Replace("\"c, IO.Path.DirectorySeparatorChar)
        End Function
    End Class

    Public Class OleDbParameter
        Public ParameterName As String
        Public OleDbType As OleDbType
        Public Size As Integer
        Public Precision As Byte
        Public SourceColumn As String
        Public Value As Object
        Private _typed As Boolean

        Public Sub New(ByVal name As String, ByVal dataType As OleDbType)
            ParameterName = name
            OleDbType = dataType
            _typed = True
        End Sub

        Public Sub New(ByVal name As String, ByVal dataType As OleDbType, ByVal size As Integer)
            Me.New(name, dataType)
            Me.Size = size
        End Sub

        Public Sub New(ByVal name As String, ByVal dataType As OleDbType, ByVal size As Integer, ByVal sourceColumn As String)
            Me.New(name, dataType, size)
            Me.SourceColumn = sourceColumn
        End Sub

        Public Sub New(ByVal name As String, ByVal value As Object)
            ParameterName = name
            Me.Value = value
        End Sub

        ' The value as the provider sends it: converted to the parameter's type, as OleDb does. Size is
        ' not applied (the code binds ciphertext longer than the Size it gives).
        Friend Function BoundValue() As Object
            If Value Is Nothing OrElse IsDBNull(Value) Then Return DBNull.Value
            If Not _typed Then Return Value
            Select Case OleDbType
                Case OleDbType.Guid
                    If TypeOf Value Is Guid Then Return Value
                    Return New Guid(Convert.ToString(Value))
                Case OleDbType.Boolean
                    Return Convert.ToBoolean(Value)
                Case OleDbType.Integer
                    Return Convert.ToInt32(Value)
                Case OleDbType.Date
                    Return Convert.ToDateTime(Value)
                Case OleDbType.Double
                    Return Convert.ToDouble(Value)
                Case Else
                    Return Convert.ToString(Value)
            End Select
        End Function
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly List As New List(Of OleDbParameter)

        Public Function Add(ByVal value As OleDbParameter) As OleDbParameter
            List.Add(value)
            Return value
        End Function

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, value))
        End Function

        Public Sub Clear()
            List.Clear()
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As OleDbParameter
            Get
                Return List(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal parameterName As String) As OleDbParameter
            Get
                For Each p As OleDbParameter In List
                    If String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase) Then Return p
                Next
                Throw New IndexOutOfRangeException("No parameter named '" & parameterName & "'.")
            End Get
        End Property
    End Class

    Public Class OleDbCommand
        Public CommandText As String = ""
        Public CommandType As CommandType = CommandType.Text
        Public Connection As OleDbConnection
        Public ReadOnly Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using command As SqliteCommand = ToSqlite()
                Try
                    Return command.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw New OleDbException(ex.Message, ex)
                End Try
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using command As SqliteCommand = ToSqlite()
                Try
                    Return command.ExecuteScalar()
                Catch ex As SqliteException
                    Throw New OleDbException(ex.Message, ex)
                End Try
            End Using
        End Function

        ' The SQLite command: the text in SQLite's dialect, the values bound in the order they were added.
        Friend Function ToSqlite() As SqliteCommand
            If Connection Is Nothing OrElse Connection.State <> ConnectionState.Open Then
                Throw New InvalidOperationException("The command's connection is not open.")
            End If
            Dim command As SqliteCommand = Connection.Sqlite.CreateCommand()
            command.CommandText = JetToSqlite(CommandText)
            For Each p As OleDbParameter In Parameters.List
                Dim bound As New SqliteParameter
                bound.Value = p.BoundValue()
                command.Parameters.Add(bound)
            Next
            Return command
        End Function

        ' Rewrites the Jet SQL that SQLite does not take; the text inside quotes is left alone, except
        ' that a quoted Guid is written in lower case, the form the Guids are stored in.
        Friend Shared Function JetToSqlite(ByVal sql As String) As String
            Dim limit As String = ""
            Dim top As Match = Regex.Match(sql, "^\s*Select\s+Top\s+(\d+)\s", RegexOptions.IgnoreCase)
            If top.Success Then
                limit = " LIMIT " & top.Groups(1).Value
                sql = "Select " & sql.Substring(top.Length)
            End If
            Dim parts() As String = Regex.Split(sql, "('(?:[^']|'')*')")
            For i As Integer = 0 To parts.Length - 1
                If parts(i).StartsWith("'") Then
                    parts(i) = Regex.Replace(parts(i), "^'\{?([0-9A-Fa-f]{8}(-[0-9A-Fa-f]{4}){3}-[0-9A-Fa-f]{12})\}?'$", New MatchEvaluator(AddressOf QuotedGuid))
                Else
                    Dim part As String = parts(i)
                    part = Regex.Replace(part, "\{guid\s*\{\s*([0-9A-Fa-f-]*)\s*\}\s*\}", New MatchEvaluator(AddressOf QuotedGuid), RegexOptions.IgnoreCase)
                    part = Regex.Replace(part, "#([^#]*)#", New MatchEvaluator(AddressOf JetDate))
                    part = Regex.Replace(part, "@@IDENTITY\b", "last_insert_rowid()", RegexOptions.IgnoreCase)
                    part = Regex.Replace(part, "@\w+", "?")
                    part = Regex.Replace(part, "\bDelete\s+\*\s+From\b", "Delete From", RegexOptions.IgnoreCase)
                    ' Jet's True is -1; SQLite keeps booleans as 1 and 0.
                    part = Regex.Replace(part, "=\s*-1\b", "<> 0")
                    parts(i) = part
                End If
            Next
            Return String.Join("", parts).TrimEnd() & limit
        End Function

        ' The Guid a match caught, quoted and in lower case, the form the Guids are stored in.
        Private Shared Function QuotedGuid(ByVal m As Match) As String
            Return "'" & m.Groups(1).Value.ToLowerInvariant() & "'"
        End Function

        ' A Jet #date# (month first, as Jet reads it, or year first) as the quoted text SQLite stores
        ' dates in; text between # that is no date is left as it is.
        Private Shared Function JetDate(ByVal m As Match) As String
            Dim value As DateTime
            If Not DateTime.TryParse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, value) Then Return m.Value
            Return "'" & value.ToString("yyyy-MM-dd HH:mm:ss.FFFFFFF", Globalization.CultureInfo.InvariantCulture) & "'"
        End Function
    End Class

    Public Class OleDbDataAdapter
        Public SelectCommand As OleDbCommand

        Public Sub New(ByVal selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        ' As the provider's adapter: a closed connection is opened for the fill and closed again.
        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Dim connection As OleDbConnection = SelectCommand.Connection
            Dim opened As Boolean = connection IsNot Nothing AndAlso connection.State = ConnectionState.Closed
            If opened Then connection.Open()
            Try
                Using command As SqliteCommand = SelectCommand.ToSqlite(), adapter As New SqliteDataAdapter(command)
                    Try
                        Return adapter.Fill(dataSet)
                    Catch ex As SqliteException
                        Throw New OleDbException(ex.Message, ex)
                    End Try
                End Using
            Finally
                If opened Then connection.Close()
            End Try
        End Function
    End Class

End Namespace
