Imports System.ComponentModel
Imports System.Data
Imports System.Data.OleDb
Imports CommonLib
Imports Settings


Public Class ClsForbiddenWords


    ''' <summary>
    ''' Set only by the constructors and the ConnectionStringDatabase property; an empty value makes
    ''' OpenConnection fall back to ClsGlobal's default connection.
    ''' </summary>
    Public XmlFileName As String

    ' Para los filtros
    Private GlDataView As DataView

    Private _ForbiddenWordID As Guid
    Private _Word As String = ""
    ''' <summary>
    ''' Replaced by OpenConnection on every database call, so a reference taken from outside may
    ''' stop being the one in use.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Holds the message of the last failed call; successful calls do not clear it, so read it only
    ''' right after a method returns False.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String

    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, OpenConnection builds a private connection and Closeconnection closes it after
    ''' each call; when False, the connection comes from ClsGlobal.GetConnection and this class
    ''' never closes it.
    ''' </summary>
    Private _forcenew As Boolean
    ''' <summary>
    ''' When not empty, GetListForbiddenWords runs this text instead of its own Select, still adding
    ''' any Criteria after it.
    ''' </summary>
    Private _SqlSpecial As String = ""

    'Permite crear un registro con un GUID dado, usado para registrar la instancia de la BD en la BD central
    Private _noNewguid As Boolean
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property

    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
        End Set
    End Property

    ''' <summary>
    ''' The fore flag sets the connection mode up front; OpenConnection may still switch it on later
    ''' for a tcp server.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' Leaves the mode off, so the shared connection is used unless the string contains
    ''' "Server=tcp".
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        MyBase.New()
        _ConnectionStringDatabase = ConnectionString

    End Sub

    ''' <summary>
    ''' With no connection string, every call resolves ClsGlobal's default connection.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Reads at most one row to test whether the table has any; if the fill yields no table the
    ''' result keeps its default of False, and any exception also gives False after closing.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim MyDataView As DataView
            Dim MyDataSet As DataSet
            Dim MyDataAdapter As OleDbDataAdapter

            Dim MyCommand As New OleDbCommand
            MyCommand.Connection = SqlConnection
            MyCommand.CommandType = CommandType.Text
            MyCommand.CommandText = "Select Top 1 ForbiddenWordID from ForbiddenWords"
            MyDataAdapter = New OleDbDataAdapter(MyCommand)
            MyDataSet = New DataSet()

            MyDataAdapter.Fill(MyDataSet)

            If MyDataSet.Tables.Count > 0 Then
                MyDataView = MyDataSet.Tables(0).DefaultView
                If MyDataView.Count > 0 Then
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
    ''' The view is also cached in GlDataView, so DvwForbiddenWords and FetchFirst see the latest
    ''' list until ResetList or another call replaces it.
    ''' </summary>
    Public Function GetListForbiddenWords(Optional ByVal Criteria As String = "") As DataView

        OpenConnection()
        Dim MyDataView As DataView = Nothing
        Dim MyDataSet As DataSet
        Dim MyDataAdapter As OleDbDataAdapter
        Dim SqlQuery As String

        Dim MyCommand As New OleDbCommand
        MyCommand.Connection = SqlConnection
        MyCommand.CommandType = CommandType.Text
        'Si el parametro SqlSpecial esta asignado lo usamos como SQL
        If SqlSpecial = "" Then
            SqlQuery = "Select  ForbiddenWords.* "
            SqlQuery = SqlQuery & "From ForbiddenWords "
        Else
            SqlQuery = SqlSpecial

        End If

        'Agregamos el criterio si es que se especifico uno
        If Criteria <> "" Then
            SqlQuery &= " Where " & Criteria
        End If

        'Si es la base de datos por default usamos directamente el sql, si no usamos la funcion que lo adapta
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            MyCommand.CommandText = SqlQuery
        Else
            MyCommand.CommandText = ClsGlobal.AdaptSql(SqlQuery)
        End If

        MyDataAdapter = New OleDbDataAdapter(MyCommand)
        MyDataSet = New DataSet()

        ' A failed fill closes the connection before rethrowing, so the caller gets the original
        ' exception and no open private connection is left.
        Try
            MyDataAdapter.Fill(MyDataSet)
        Catch
            Closeconnection()
            Throw
        End Try

        If MyDataSet.Tables.Count > 0 Then
            MyDataView = MyDataSet.Tables(0).DefaultView
        End If

        GlDataView = MyDataView
        GetListForbiddenWords = MyDataView
        Closeconnection()

    End Function

    ''' <summary>
    ''' Returns no value; only a connection this class opened itself (forced mode) is closed, a
    ''' shared one from ClsGlobal stays open.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then SqlConnection.Close()
        End If
    End Function

    Private Sub OpenConnection()
        Dim MyConnectionString As String

        'Si la conexion a la base de datos es vacia, abrimos la conexion con la BD por defautl 
        If ConnectionStringDatabase = "" Then
            MyConnectionString = ClsGlobal.GetConnectionString()
        Else
            'Abrimos la conexion paraa otra Base de datos
            MyConnectionString = ConnectionStringDatabase
        End If

        ' InStr returns the 1-based match position, so any match counts as True; once set, the
        ' forced mode stays on for every later call of this instance.
        If InStr(1, MyConnectionString.ToUpper, "Server=tcp".ToUpper) Then
            _forcenew = True
        End If

        If _forcenew Then
            ' An already open private connection is reused, so a fresh one is built only after
            ' Closeconnection or on the first call.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection()

                ' Writing the default string back into ConnectionStringDatabase makes later calls
                ' of this instance use that string explicitly.
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString()
                End If

                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            'Si tiene la conexion a la base de datos especificada en el constructor, la utilizamos para abrir la conexion, 
            'de no ser asi utilizamos la conexion por default
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes Word to the row whose key is the current ForbiddenWordID, so the instance must first
    ''' be filled by Fetch or AddNew; only OleDbException is turned into False, other exceptions
    ''' propagate.
    ''' </summary>
    Public Function Update() As Boolean

        If Not CheckData() Then
            Return False
        End If

        DefaultRestore()

        Try
            Dim MyCrypto As New CryptoCore

            OpenConnection()
            Dim Sentencia As String

            Dim MyCommand As OleDbCommand

            Sentencia = "Update ForbiddenWords Set"

            ' OleDb binds parameters by position, not by name, so the parameters below must be
            ' added in the same order as their markers: Word first, then the key.
            If ClsGlobal.IsSqlServer = False Then
                Sentencia &= "[Word] = @Word"
            Else
                Sentencia &= "[Word] = ?"
            End If

            If ClsGlobal.IsSqlServer = False Then
                Sentencia &= " Where [ForbiddenWordID] = @ForbiddenWordID"
            Else
                Sentencia &= " Where [ForbiddenWordID] = ?"
            End If

            Dim SqlUpdate As String = Sentencia

            MyCommand = New OleDbCommand(SqlUpdate, SqlConnection)

            MyCommand.Parameters.Add(New OleDbParameter("Word", OleDbType.VarWChar))
            MyCommand.Parameters("Word").Size = 100
            ' An empty Word is stored as NULL rather than an empty string; Fetch then leaves Word
            ' as "".
            If Word <> "" Then
                MyCommand.Parameters("Word").Value = Word
            Else
                MyCommand.Parameters("Word").Value = System.DBNull.Value
            End If

            MyCommand.Parameters.Add(New OleDbParameter("ForbiddenWordID", OleDbType.Guid, 8, "ForbiddenWordID"))
            MyCommand.Parameters("ForbiddenWordID").Value = ForbiddenWordID

            MyCommand.ExecuteNonQuery()
            Update = True

        Catch ex As OleDbException

            Update = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' CheckData runs first, so an over-long Word returns False with ErrorMessage set and no
    ''' connection is opened.
    ''' </summary>
    Public Function AddNew() As Boolean

        If Not CheckData() Then
            Return False
        End If

        DefaultRestore()

        Dim MyCrypto As New CryptoCore
        ' Opened outside the Try, so a connection failure propagates to the caller instead of
        ' returning False.
        OpenConnection()

        Dim SqlAdd As String
        Dim Sentencia As String

        Sentencia = "Insert Into ForbiddenWords ("

        Sentencia &= "  [ForbiddenWordID],  [Word])"

        If ClsGlobal.IsSqlServer = False Then
            Sentencia &= "Values ( @ForbiddenWordID , " & _
            " @Word )"
        Else
            Sentencia &= "Values ( ?, " & _
            " ?)"
        End If

        SqlAdd = Sentencia
        Dim MyCommand As OleDbCommand

        MyCommand = New OleDbCommand(SqlAdd, SqlConnection)


        ' With NoNewGuid the caller's ForbiddenWordID is inserted as is; otherwise a new GUID is
        ' generated and written back to the property so later Update or Delete calls target the
        ' inserted row.
        If NoNewGuid Then
            MyCommand.Parameters.Add(New OleDbParameter("ForbiddenWordID", OleDbType.Guid, 8, "ForbiddenWordID"))
            MyCommand.Parameters("ForbiddenWordID").Value = ForbiddenWordID
        Else
            Dim MyGuid As Guid
            MyGuid = Guid.NewGuid()
            MyCommand.Parameters.Add(New OleDbParameter("ForbiddenWordID", OleDbType.Guid, 8, "ForbiddenWordID"))
            MyCommand.Parameters("ForbiddenWordID").Value = MyGuid
            ForbiddenWordID = MyGuid
        End If

        ' Added after the key to match the column order in the Values list, since positional
        ' binding ignores names.
        MyCommand.Parameters.Add(New OleDbParameter("Word", OleDbType.VarWChar))
        MyCommand.Parameters("Word").Size = 100
        If Word <> "" Then
            MyCommand.Parameters("Word").Value = Word
        Else
            MyCommand.Parameters("Word").Value = System.DBNull.Value
        End If


        Try
            MyCommand.ExecuteNonQuery()
            AddNew = True

        Catch ex As OleDbException
            Dim LastError As String = ex.Message
            AddNew = False
            ErrorMessage = ex.Message
        End Try

        Closeconnection()

    End Function

    ''' <summary>
    ''' Clear runs first, so on a miss Word is "" while the ID keeps the requested value; the result
    ''' is True only when exactly one row matches, and stays False when the fill yields no table.
    ''' </summary>
    Public Function Fetch(ByVal ForbiddenWordID As Guid) As Boolean

        Try
            Clear()
            OpenConnection()
            Dim MyDataView As DataView
            Dim MyCommand As New OleDbCommand
            MyCommand.Connection = SqlConnection

            MyCommand.CommandType = CommandType.Text

            _ForbiddenWordID = ForbiddenWordID

            Dim MyDataSet As DataSet

            Dim Sentencia As String

            If ClsGlobal.IsSqlServer = False Then
                Sentencia = "Select * From ForbiddenWords where " & vbTab & vbTab & _
                            "ForbiddenWordID = @ForbiddenWordID"
            Else
                Sentencia = "Select * From ForbiddenWords where " & vbTab & vbTab & _
                            "ForbiddenWordID = ?"
            End If


            MyCommand = New OleDbCommand(Sentencia, SqlConnection)

            MyCommand.Parameters.Add(New OleDbParameter("ForbiddenWordID", OleDbType.Guid, 8, "ForbiddenWordID"))
            MyCommand.Parameters("ForbiddenWordID").Value = ForbiddenWordID

            Dim MyDataAdapter As New OleDbDataAdapter(MyCommand)
            MyDataSet = New DataSet()

            MyDataAdapter.Fill(MyDataSet)

            If MyDataSet.Tables.Count > 0 Then
                MyDataView = MyDataSet.Tables(0).DefaultView
                If MyDataView.Count = 1 Then

                    ' The stored value is turned into its string form by GuidConverter and parsed
                    ' back into a Guid, so the property holds the database's key even if it came
                    ' back as a non-Guid type.
                    If Not IsDBNull(MyDataView.Item(0)("ForbiddenWordID")) Then
                        Dim myConverter As New GuidConverter
                        Me.ForbiddenWordID = New Guid(myConverter.ConvertToString(MyDataView.Item(0)("ForbiddenWordID")))
                    End If

                    If Not IsDBNull(MyDataView.Item(0)("Word")) Then
                        Word = Convert.ToString(MyDataView.Item(0)("Word"))
                    End If


                    Dim MyCrypto As New CryptoCore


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
    ''' The 100-character limit matches the Size given to the Word parameter; the Word getter turns
    ''' Nothing into "", so Length can be read on a fresh instance.
    ''' </summary>
    Public Function CheckData() As Boolean
        If Word.Length > 100 Then
            ErrorMessage = "Word can have maximum 100 characters"
            Return False
        End If
        Return True
    End Function


    Public Property ForbiddenWordID() As Guid
        Get
            Return _ForbiddenWordID
        End Get
        Set(ByVal Value As Guid)
            _ForbiddenWordID = Value
        End Set
    End Property

    Public Property Word() As String
        Get
            If _Word = Nothing Then _Word = ""
            Return _Word
        End Get
        Set(ByVal Value As String)
            _Word = Value
        End Set
    End Property

    Public Function BeforeUpdate() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Removes every row of the table, with no filter; the cached list in GlDataView is not
    ''' refreshed.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim Sentencia As String

            Dim SqlUpdate As String

            Sentencia = "Delete From ForbiddenWords "

            SqlUpdate = Sentencia
            Dim MyCommandDetalles As OleDbCommand

            MyCommandDetalles = New OleDbCommand(SqlUpdate, SqlConnection)

            MyCommandDetalles.ExecuteNonQuery()

            DeleteAll = True

        Catch ex As OleDbException
            DeleteAll = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Deletes by the current ForbiddenWordID; a key that matches no row still returns True because
    ''' the affected row count is not checked.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim Sentencia As String

            Dim SqlUpdate As String

            Sentencia = "Delete From ForbiddenWords Where "

            If ClsGlobal.IsSqlServer = False Then
                Sentencia &= " ForbiddenWordID = @ForbiddenWordID"
            Else
                Sentencia &= " ForbiddenWordID = ?"
            End If

            SqlUpdate = Sentencia
            Dim MyCommandDetalles As OleDbCommand

            MyCommandDetalles = New OleDbCommand(SqlUpdate, SqlConnection)

            MyCommandDetalles.Parameters.Add(New OleDbParameter("ForbiddenWordID", OleDbType.Guid, 8, "ForbiddenWordID"))

            MyCommandDetalles.Parameters("ForbiddenWordID").Value = ForbiddenWordID

            MyCommandDetalles.ExecuteNonQuery()
            Delete = True

        Catch ex As OleDbException
            Delete = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Any error, including a maximum that can't be converted to a number, is swallowed and the
    ''' result keeps its default of 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim MyDataView As DataView
            Dim MyCommand As New OleDbCommand
            MyCommand.Connection = SqlConnection
            MyCommand.CommandType = CommandType.Text

            Dim MyDataSet As DataSet

            Dim MyDataAdapter As OleDbDataAdapter
            Dim Sentencia As String

            Sentencia = "Select Max(ForbiddenWordID) as MaxID From ForbiddenWords"

            MyCommand = New OleDbCommand(Sentencia, SqlConnection)

            MyDataAdapter = New OleDbDataAdapter(MyCommand)
            MyDataSet = New DataSet()

            MyDataAdapter.Fill(MyDataSet)

            If MyDataSet.Tables.Count > 0 Then
                MyDataView = MyDataSet.Tables(0).DefaultView
                If MyDataView.Count = 1 Then
                    GetNewId = Convert.ToInt32(MyDataView.Item(0)("MaxID"))
                Else
                    GetNewId = 0
                End If

            End If

        Catch
        End Try
        Closeconnection()

    End Function

    ''' <summary>
    ''' Uses the cached list; when it is empty a row with the current values is inserted (an empty
    ''' Word becomes NULL) and the cache is not reloaded, so call ResetList to see it; otherwise the
    ''' first listed row is loaded.
    ''' </summary>
    Public Function FetchFirst() As Boolean

        If DvwForbiddenWords.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            FetchFirst = Fetch(New Guid(DvwForbiddenWords.Item(0)("ForbiddenWordID").ToString))
        End If

    End Function

    Public Sub GetDefaulValues()

    End Sub

    'Borra los valores actuales del objeto, asignandole sus valores por defautl
    Public Sub Clear()
        ' GetDefaulValues runs after the reset, so any defaults it sets would override these empty
        ' values.
        ForbiddenWordID = Guid.Empty
        Word = ""


        GetDefaulValues()
    End Sub

    Public Sub SaveAll()
    End Sub

    ''' <summary>
    ''' Forces a reread, for example after AddNew, Delete or DeleteAll changed the table behind the
    ''' cache.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListForbiddenWords()
    End Sub

    ''' <summary>
    ''' Loads the list on first read only; assigning shows a message box and leaves the cache
    ''' unchanged.
    ''' </summary>
    Public Property DvwForbiddenWords() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListForbiddenWords()
            End If
            Return GlDataView
        End Get
        Set(ByVal value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property

    ''' <summary>
    ''' The argument shadows the Word property, so the current instance value is not used; True
    ''' means at least one row equals it under the database's comparison rules.
    ''' </summary>
    Public Function ExistsWord(ByVal Word As String) As Boolean
        Try
            OpenConnection()

            Dim MyCommand As New OleDbCommand
            MyCommand.Connection = SqlConnection
            MyCommand.CommandType = CommandType.Text

            Dim MyDataSet As DataSet
            Dim Sentencia As String
            If ClsGlobal.IsSqlServer = False Then
                Sentencia = "Select [Word] From ForbiddenWords where Word = @Word"
            Else
                Sentencia = "Select [Word] From ForbiddenWords where Word = ?"
            End If

            MyCommand = New OleDbCommand(Sentencia, SqlConnection)

            MyCommand.Parameters.Add(New OleDbParameter("Word", OleDbType.VarWChar))
            MyCommand.Parameters("Word").Value = Word

            Dim MyDataAdapter As New OleDbDataAdapter(MyCommand)
            MyDataSet = New DataSet()

            MyDataAdapter.Fill(MyDataSet)

            ' Any exception, including a fill that yields no table, leads to the Catch, where the
            ' connection is closed and the result keeps its default of False.
            If MyDataSet.Tables(0).Rows.Count > 0 Then
                ExistsWord = True
            Else
                ExistsWord = False
            End If
        Catch
            Closeconnection()

        End Try
    End Function

End Class
