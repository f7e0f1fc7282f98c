' Reads and writes rows of the MultipleLink_To_Link table through OleDb, holding one row at a time
' in its properties. Fetch loads a row by MultipleToLinkID, and AddNew, Update and Delete write
' the current property values back. GetListMultipleLink_To_Link fills a cached DataView that
' DvwMultipleLink_To_Link, FetchFirst and the sequence numbering all read from. Each data method
' opens the connection through OpenConnection and ends with Closeconnection, and whether that
' really closes anything depends on the shared _forcenew flag. ImportDataView copies rows from
' another view, inserting only those whose ID is not already stored.
Imports System.Data
Imports System.Data.OleDb
Imports System.ComponentModel

Public Class ClsMultipleLink_To_Link
Public XmlFileName As String
''' <summary>
''' Cached result of the last list query; GetNewSequence also leaves its Sort set to Sequence, which
''' changes the row order later readers see.
''' </summary>
Private GlDataView As DataView
Private _MultipleToLinkID As Guid
Private _MultipleLinkID As Guid
Private _ReferenceID As Guid
Private _Sequence As Long
Private _TypeLinkId As Long
Private _Name As String = ""
''' <summary>
''' Replaced on every OpenConnection, either by a fresh connection or by the one GetConnection
''' returns, so callers should not hold on to an earlier instance.
''' </summary>
Public SqlConnection As New OleDbConnection
Public ErrorMessage As String
Public TheConnectionString As String
Private _ConnectionStringDatabase As String = ""
''' <summary>
''' When True this object opens its own connection and closes it after each operation; otherwise the
''' connection from GetConnection is left open.
''' </summary>
Private _forcenew As Boolean
''' <summary>
''' When not empty, this replaces the whole default SELECT used by the list query, and any Criteria
''' is still appended after it with " Where ".
''' </summary>
Private _SqlSpecial As String = ""
''' <summary>
''' Tells AddNew to insert the current MultipleToLinkID instead of generating a fresh Guid.
''' </summary>
Private _noNewguid As Boolean
Private _typeLink As TypeControl = Crm.TypeControl.WebBrowser
Public Property ConnectionStringDatabase() As String
    Get
        Return _ConnectionStringDatabase
    End Get
    Set(ByVal Value As String)
        _ConnectionStringDatabase = Value
    End Set
End Property

''' <summary>
''' The second argument sets _forcenew. OpenConnection can still switch it to True later for tcp
''' connection strings.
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
Public Function HasItems() As Boolean
    ' Result stays False if the query returns no table, because the function value is only
    ' assigned inside the row check.
    Try
    OpenConnection()
    Dim cmd As New OleDbCommand
    cmd.Connection = SqlConnection
    cmd.CommandType = CommandType.Text
    cmd.CommandType = CommandType.Text
    cmd.CommandText = "Select Top 1 MultipleToLinkID from MultipleLink_To_Link"
    Dim Da As OleDbDataAdapter = New OleDbDataAdapter(cmd)
    Dim Ds As New DataSet
    Da.Fill(Ds)
    If Not Ds.Tables.Count = 0 Then
        Dim Dvw As DataView
        Dvw = Ds.Tables(0).DefaultView
        If Not Dvw.Count = 0 Then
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
''' Criteria is raw SQL appended after " Where ", so a caller passes a condition such as "Sequence
''' &gt; 3" without the keyword. The result also replaces the cached view.
''' </summary>
Public Function GetListMultipleLink_To_Link(Optional ByVal Criteria As String = "") As DataView
    OpenConnection()
    Dim TheAns As DataView = Nothing
    Dim cmd As New OleDbCommand
    cmd.Connection = SqlConnection
    cmd.CommandType = CommandType.Text
    Dim StrSql As String
    If SqlSpecial = "" Then
        StrSql = "Select  MultipleLink_To_Link.* "
        StrSql &= ", TypeLink.TypeLinkName as TypeLinkTypeLinkName "
        StrSql &= " From  MultipleLink_To_Link "
        StrSql &= " left join  TypeLink on MultipleLink_To_Link.TypeLinkId = TypeLink.TypeLinkId "
    Else
        StrSql = SqlSpecial
    End If
    If Criteria <> "" Then
        StrSql &= " Where " & Criteria
    End If
    ' Text is passed through AdaptSql only when this object's connection string differs from the
    ' one ConnectionDatabase returns.
    If ConnectionStringDatabase = ConnectionDatabase() Then
        cmd.CommandText = StrSql
    Else
        cmd.CommandText = AdaptSql(StrSql)
    End If
    Dim Da As OleDbDataAdapter = New OleDbDataAdapter(cmd)
    Dim Ds As New DataSet
    Try
        Da.Fill(Ds)
    Catch
        Closeconnection()
        Throw
    End Try
    If Not Ds.Tables.Count = 0 Then
        TheAns = Ds.Tables(0).DefaultView
    End If
    GlDataView = TheAns
    GetListMultipleLink_To_Link = TheAns
    Closeconnection()
End Function
''' <summary>
''' Does nothing unless _forcenew is True, so shared connections from GetConnection stay open across
''' calls.
''' </summary>
Public Function Closeconnection()
    If _forcenew Then
        If SqlConnection.State = ConnectionState.Open Then
            SqlConnection.Close()
        End If
    End If
End Function
''' <summary>
''' Uses the explicit connection string when set, otherwise GetConnectionString. A case-insensitive
''' match on "Server=tcp" permanently turns on _forcenew for this object.
''' </summary>
Private Sub OpenConnection()
    Dim strcon As String
    If ConnectionStringDatabase = "" Then
        strcon = GetConnectionString()
    Else
        strcon = ConnectionStringDatabase
    End If
    If InStr(1, strcon.ToUpper(), "Server=tcp".ToUpper()) Then
        _forcenew = True
    End If
    If _forcenew Then
        ' An already open connection is reused, which is why AddNew can call this twice in a row
        ' without harm.
        If SqlConnection.State <> ConnectionState.Open Then
            SqlConnection = New OleDbConnection
            If ConnectionStringDatabase = "" Then
                ' Stores the default connection string into the property, so later calls and the
                ' AdaptSql comparison use it too.
                ConnectionStringDatabase = GetConnectionString()
            End If
            SqlConnection.ConnectionString = ConnectionStringDatabase
            SqlConnection.Open()
        End If
    Else
        If ConnectionStringDatabase <> "" Then
            SqlConnection = GetConnection(ConnectionStringDatabase)
        Else
            SqlConnection = GetConnection()
        End If
    End If
End Sub
''' <summary>
''' Validates, then writes every column of the row whose key is the current MultipleToLinkID. It
''' returns False with ErrorMessage set on a validation or OleDb failure.
''' </summary>
Public Function Update() As Boolean
    If Not CheckData() Then
        Return False
    End If
    DefaultRestore()
    Dim TheUpdateSql As String
    Try
        Dim Crypt As New CommonLib.CryptoCore
        OpenConnection()


        TheUpdateSql = "Update MultipleLink_To_Link Set"
    ' Named @ markers are used when IsSqlServer is False and ? markers otherwise. Either way OleDb
    ' binds by position, so parameters must be added in the same order as the columns below.
    If IsSqlServer() = False Then
            TheUpdateSql &= "[MultipleLinkID] = @MultipleLinkID,"
            TheUpdateSql &= "[ReferenceID] = @ReferenceID,"
            TheUpdateSql &= "[Sequence] = @Sequence,"
            TheUpdateSql &= "[TypeLinkId] = @TypeLinkId,"
            TheUpdateSql &= "[Name] = @Name"
    Else
            TheUpdateSql &= "[MultipleLinkID] = ?,"
            TheUpdateSql &= "[ReferenceID] = ?,"
            TheUpdateSql &= "[Sequence] = ?,"
            TheUpdateSql &= "[TypeLinkId] = ?,"
            TheUpdateSql &= "[Name] = ?"

    End If
    If IsSqlServer() = False Then
        TheUpdateSql &= " Where [MultipleToLinkID] = @MultipleToLinkID"
    Else
        TheUpdateSql &= " Where [MultipleToLinkID] = ?"
    End If

        Dim TheCommand As New OleDbCommand(TheUpdateSql, SqlConnection)
        TheCommand.Parameters.Add(New OleDbParameter("MultipleLinkID", OleDbType.Guid, 8, "MultipleLinkID"))
        TheCommand.Parameters("MultipleLinkID").Value = MultipleLinkID

        TheCommand.Parameters.Add(New OleDbParameter("ReferenceID", OleDbType.Guid, 8, "ReferenceID"))
        TheCommand.Parameters("ReferenceID").Value = ReferenceID

        TheCommand.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        TheCommand.Parameters("Sequence").Value = Sequence

        TheCommand.Parameters.Add(New OleDbParameter("TypeLinkId", OleDbType.Integer))
        TheCommand.Parameters("TypeLinkId").Value = TypeLinkId

        TheCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        TheCommand.Parameters("Name").Size = 50
        ' An empty Name is stored as NULL. Fetch leaves Name empty for a NULL, so the round trip
        ' is preserved.
        If Not Name = "" Then
            TheCommand.Parameters("Name").Value = Name
        Else
            TheCommand.Parameters("Name").Value = DBNull.Value
        End If


        ' Key parameter is added last because the WHERE clause comes after the SET list.
        TheCommand.Parameters.Add(New OleDbParameter("MultipleToLinkID", OleDbType.Guid, 8, "MultipleToLinkID"))
        TheCommand.Parameters("MultipleToLinkID").Value = MultipleToLinkID
        TheCommand.ExecuteNonQuery()
        Update = True
    Catch oExcept As OleDbException
        Update = False
        ErrorMessage = oExcept.Message
    End Try
    ' Runs after the Try, so it also runs when the OleDb error was caught.
    Closeconnection()
End Function
''' <summary>
''' Inserts the current properties as a new row. Sequence is always overwritten with the next free
''' number, so a value set before the call is ignored.
''' </summary>
Public Function AddNew() As Boolean
    If Not CheckData() Then
        Return False
    End If
    DefaultRestore()
    Dim Crypt As New CommonLib.CryptoCore
    OpenConnection()
    ' GetNewSequence reloads the list and calls Closeconnection, which may close a forced
    ' connection, hence the second OpenConnection.
    Sequence = GetNewSequence()
    OpenConnection()
    Dim TheInsertSql As String

    TheInsertSql = "Insert Into MultipleLink_To_Link (" & _
         "  [MultipleToLinkID]" & _
         ",  [MultipleLinkID]" & _
         ",  [ReferenceID]" & _
         ",  [Sequence]" & _
         ",  [TypeLinkId]" & _
         ",  [Name]" & _
         ")"

    If IsSqlServer() = False Then
        TheInsertSql &= "Values ( @MultipleToLinkID " & _
             ",  @MultipleLinkID " & _
                   ",  @ReferenceID " & _
                   ",  @Sequence " & _
                   ",  @TypeLinkId " & _
                   ",  @Name " & _
                   ")"
    Else
        TheInsertSql &= "Values ( ?, " & _
              " ?, " & _
                   " ?, " & _
                   " ?, " & _
                   " ?, " & _
                   " ?)"
    End If
    Dim TheCommand As New OleDbCommand(TheInsertSql, SqlConnection)
    TheCommand.Parameters.Add(New OleDbParameter("MultipleToLinkID", OleDbType.Guid, 8, "MultipleToLinkID"))
    ' With NoNewGuid off, a fresh Guid is generated and copied back into MultipleToLinkID so the
    ' object refers to the row just inserted.
    If NoNewGuid Then
        TheCommand.Parameters("MultipleToLinkID").Value = MultipleToLinkID
    Else
        Dim NewGuid As Guid
        NewGuid = Guid.NewGuid()
        TheCommand.Parameters("MultipleToLinkID").Value = NewGuid
        MultipleToLinkID = NewGuid
    End If

    TheCommand.Parameters.Add(New OleDbParameter("MultipleLinkID", OleDbType.Guid, 8, "MultipleLinkID"))
    TheCommand.Parameters("MultipleLinkID").Value = MultipleLinkID

    TheCommand.Parameters.Add(New OleDbParameter("ReferenceID", OleDbType.Guid, 8, "ReferenceID"))
    TheCommand.Parameters("ReferenceID").Value = ReferenceID

    TheCommand.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
    TheCommand.Parameters("Sequence").Value = Sequence

    TheCommand.Parameters.Add(New OleDbParameter("TypeLinkId", OleDbType.Integer))
    TheCommand.Parameters("TypeLinkId").Value = TypeLinkId

    TheCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
    TheCommand.Parameters("Name").Size = 50
    If Not Name = "" Then
        TheCommand.Parameters("Name").Value = Name
    Else
        TheCommand.Parameters("Name").Value = DBNull.Value
    End If

    Try
        TheCommand.ExecuteNonQuery()
        AddNew = True
    Catch ex As OleDbException
        Dim Err As String
        With ex
            Err = .Message
        End With
        AddNew = False
        ErrorMessage = ex.Message
    End Try
    Closeconnection()
End Function
''' <summary>
''' Clears all properties first, so fields that are NULL in the database come back as the defaults
''' Clear sets. Only OleDbException is caught; other errors propagate.
''' </summary>
Public Function Fetch(ByVal MultipleToLinkID As Guid) As Boolean
    Try
        Clear()
        OpenConnection()
        Dim cmd As New OleDbCommand
        Dim TheFetchSql As String
        cmd.Connection = SqlConnection
        cmd.CommandType = CommandType.Text
        ' Keeps the requested ID even when no row matches, which ImportDataView relies on before
        ' inserting.
        _MultipleToLinkID = MultipleToLinkID

    If IsSqlServer() = False Then
        TheFetchSql = "Select * From MultipleLink_To_Link" & _
        " where " & _
        "		MultipleToLinkID = @MultipleToLinkID"
    Else
        TheFetchSql = "Select * From MultipleLink_To_Link" & _
        " where " & _
        "		MultipleToLinkID = ?"
    End If
        cmd = New OleDbCommand(TheFetchSql, SqlConnection)

        cmd.Parameters.Add(New OleDbParameter("MultipleToLinkID", OleDbType.Guid, 8, "MultipleToLinkID"))
        cmd.Parameters("MultipleToLinkID").Value = MultipleToLinkID

        Dim Da As OleDbDataAdapter = New OleDbDataAdapter(cmd)
        Dim Ds As New DataSet
        Da.Fill(Ds)
        If Not Ds.Tables.Count = 0 Then
            Dim Dvw As DataView
            Dvw = Ds.Tables(0).DefaultView
            ' Exactly one row is required. Zero rows, or duplicates, give False with the
            ' properties left cleared.
            If Dvw.Count = 1 Then
                If Not IsDBNull(Dvw(0).Item("MultipleToLinkID")) Then
                    Dim x1 As New System.ComponentModel.GuidConverter
                    ' The value is converted to text and parsed back into a Guid rather than cast
                    ' directly.
                    MultipleToLinkID = New Guid(x1.ConvertToString(Dvw(0).Item("MultipleToLinkID")))
                End If
                If Not IsDBNull(Dvw(0).Item("MultipleLinkID")) Then
                    Dim x1 As New System.ComponentModel.GuidConverter
                    MultipleLinkID = New Guid(x1.ConvertToString(Dvw(0).Item("MultipleLinkID")))
                End If
                If Not IsDBNull(Dvw(0).Item("ReferenceID")) Then
                    Dim x1 As New System.ComponentModel.GuidConverter
                    ReferenceID = New Guid(x1.ConvertToString(Dvw(0).Item("ReferenceID")))
                End If
                If Not IsDBNull(Dvw(0).Item("Sequence")) Then
                    Sequence = Dvw(0).Item("Sequence")
                End If
                If Not IsDBNull(Dvw(0).Item("TypeLinkId")) Then
                    TypeLinkId = Dvw(0).Item("TypeLinkId")
                End If
                If Not IsDBNull(Dvw(0).Item("Name")) Then
                    Name = Dvw(0).Item("Name")
                End If
                Dim Crypt As New CommonLib.CryptoCore
                Fetch = True
            Else
                Fetch = False
            End If
        End If
    Catch oExcept As OleDbException
        ErrorMessage = oExcept.Message
        Fetch = False
    End Try
    Closeconnection()
End Function
Public Sub DefaultRestore()
End Sub
''' <summary>
''' The 50-character limit matches the Size given to the Name parameter in Update and AddNew.
''' </summary>
Public Function CheckData() As Boolean
    If Name.Length() > 50 Then
        ErrorMessage = "Name can have maximum 50 characters"
        Return False
    End If
    Return True
End Function
Public Property MultipleToLinkID() As Guid
    Get
        Return _MultipleToLinkID
    End Get
    Set(ByVal Value As Guid)
        _MultipleToLinkID = Value
    End Set
End Property

Public Property MultipleLinkID() As Guid
    Get
        Return _MultipleLinkID
    End Get
    Set(ByVal Value As Guid)
        _MultipleLinkID = Value
    End Set
End Property

Public Property ReferenceID() As Guid
    Get
        Return _ReferenceID
    End Get
    Set(ByVal Value As Guid)
        _ReferenceID = Value
    End Set
End Property

Public Property Sequence() As Long
    Get
        Return _Sequence
    End Get
    Set(ByVal Value As Long)
        _Sequence = Value
    End Set
End Property

Public Property TypeLinkId() As Long
    Get
        Return _TypeLinkId
    End Get
    Set(ByVal Value As Long)
        _TypeLinkId = Value
    End Set
End Property

Public Property Name() As String
    Get
        ' Turns a Nothing value into an empty string, so CheckData can read Length without a null
        ' check.
        If _Name = Nothing Then
            _Name = ""
        End If
        Return _Name
    End Get
    Set(ByVal Value As String)
        _Name = Value
    End Set
End Property



Public Function BeforeUpdate() As Boolean

    Return True
End Function

''' <summary>
''' Removes every row in the table with no condition.
''' </summary>
Public Function DeleteAll() As Boolean
    Try
        OpenConnection()
        Dim TheDeleteSql As String

        TheDeleteSql = "Delete From MultipleLink_To_Link "
        Dim TheCommand As New OleDbCommand(TheDeleteSql, SqlConnection)
        TheCommand.ExecuteNonQuery()
        DeleteAll = True
    Catch oExcept As OleDbException
        DeleteAll = False
        ErrorMessage = oExcept.Message
    End Try
    Closeconnection()
End Function

Public Function Delete() As Boolean
    Try
        OpenConnection()
        Dim TheDeleteSql As String

        TheDeleteSql = "Delete From MultipleLink_To_Link Where "
        If IsSqlServer() = False Then
        TheDeleteSql &= " MultipleToLinkID = @MultipleToLinkID"
        Else
          TheDeleteSql &= " MultipleToLinkID = ?"
        End If
        Dim TheCommand As New OleDbCommand(TheDeleteSql, SqlConnection)
        TheCommand.Parameters.Add(New OleDbParameter("MultipleToLinkID", OleDbType.Guid, 8, "MultipleToLinkID"))
        TheCommand.Parameters("MultipleToLinkID").Value = MultipleToLinkID
        TheCommand.ExecuteNonQuery()
        Delete = True
    Catch oExcept As OleDbException
        Delete = False
        ErrorMessage = oExcept.Message
    End Try
    Closeconnection()
End Function
Private Function GetNewId() As Long
    ' Any exception is swallowed, and the function then returns its default of 0.
    Try
        OpenConnection()
        Dim cmd As New OleDbCommand
        cmd.Connection = SqlConnection
        cmd.CommandType = CommandType.Text
        Dim StrSql As String
        StrSql = "Select Max(MultipleToLinkID) as MaxID From MultipleLink_To_Link"
        cmd = New OleDbCommand(StrSql, SqlConnection)
        Dim Da As OleDbDataAdapter = New OleDbDataAdapter(cmd)
        Dim Ds As New DataSet
        Da.Fill(Ds)
        If Not Ds.Tables.Count = 0 Then
            Dim Dvw As DataView
            Dvw = Ds.Tables(0).DefaultView
            If Dvw.Count = 1 Then
                GetNewId = CType(Dvw(0).Item("MaxID"), Integer)
            Else
                GetNewId = 0
            End If
        End If
    Catch
    End Try
    Closeconnection()
End Function
''' <summary>
''' Loads the first row of the cached list, or if the table is empty, inserts a new row with default
''' values. If GetNewSequence ran earlier, the first row is the lowest Sequence.
''' </summary>
Public Function FetchFirst() As Boolean
    If DvwMultipleLink_To_Link.Count = 0 Then
        GetDefaulValues()
        FetchFirst = AddNew()
    Else
        ' The key is read as text from the view and parsed into a Guid before fetching.
        FetchFirst = Fetch(New Guid(DvwMultipleLink_To_Link(0)("MultipleToLinkID").ToString))
    End If
End Function
Public Sub GetDefaulValues()
    Sequence = Convert.ToInt32(0)
    TypeLinkId = Convert.ToInt32(0)
End Sub
''' <summary>
''' Guid properties become Guid.Empty. Sequence and TypeLinkId end at 0 through GetDefaulValues.
''' </summary>
Public Sub Clear()
    MultipleToLinkID = Nothing
    MultipleLinkID = Nothing
    ReferenceID = Nothing
    Sequence = Nothing
    TypeLinkId = Nothing
    Name = ""
    GetDefaulValues()
End Sub
Public Sub SaveAll()
End Sub
''' <summary>
''' Requeries with no Criteria but does use SqlSpecial, so numbering covers whatever that query
''' returns.
''' </summary>
Public Sub ResetList()
    GlDataView = GetListMultipleLink_To_Link()
End Sub
Public Property DvwMultipleLink_To_Link() As DataView
    Get
        ' Loads lazily on first read. After that the cached view is returned until ResetList or
        ' another list query replaces it.
        If GlDataView Is Nothing Then
            GlDataView = GetListMultipleLink_To_Link()
        End If
        Return GlDataView
    End Get
    Set(ByVal Value As DataView)
        ' Assignment only shows a message box; the value is discarded.
        MsgBox("Unexpected")
    End Set
End Property
''' <summary>
''' Returns one more than the highest Sequence in the reloaded list, or 1 when it is empty. For
''' stored sequences 1, 3 and 7 the sorted last row gives 7, so the result is 8. Errors are shown in
''' a message box and the result stays 0.
''' </summary>
Private Function GetNewSequence() As Long
    Try
        ResetList()
        OpenConnection()
        If GlDataView.Count = 0 Then
            GetNewSequence = 1
            Exit Try
        End If
        GlDataView.Sort = ("Sequence")
        GetNewSequence = Convert.ToInt64(GlDataView(GlDataView.Count - 1)("Sequence"))
        GetNewSequence = GetNewSequence + 1
    Catch ex As Exception
        MsgBox(ex.Message)
    End Try
    Closeconnection()
End Function

''' <summary>
''' For each source row, an existing ID is skipped. Otherwise the columns present and not NULL are
''' copied and the row is inserted under the same ID. The MultipleToLinkID column must exist,
''' because it is read before any FieldExist check.
''' </summary>
Public Function ImportDataView(ByVal Dvw As DataView)
    NoNewGuid = True

    Dim Cnt As Integer

    For Cnt = 0 To Dvw.Count - 1
        MultipleToLinkID = New Guid(CStr(Dvw(Cnt)("MultipleToLinkID")))
        ' A successful Fetch means the row is already stored, so nothing is written for it.
        If Fetch(MultipleToLinkID) Then
        Else
            If FieldExist("MultipleToLinkID", Dvw) AndAlso Not IsDBNull(Dvw(Cnt)("MultipleToLinkID")) Then
                MultipleToLinkID = New Guid(CStr(Dvw(Cnt)("MultipleToLinkID")))
            End If
            If FieldExist("MultipleLinkID", Dvw) AndAlso Not IsDBNull(Dvw(Cnt)("MultipleLinkID")) Then
                MultipleLinkID = New Guid(CStr(Dvw(Cnt)("MultipleLinkID")))
            End If
            If FieldExist("ReferenceID", Dvw) AndAlso Not IsDBNull(Dvw(Cnt)("ReferenceID")) Then
                ReferenceID = New Guid(CStr(Dvw(Cnt)("ReferenceID")))
            End If
            If FieldExist("Sequence", Dvw) AndAlso Not IsDBNull(Dvw(Cnt)("Sequence")) Then
                Sequence = Dvw(Cnt)("Sequence")
            End If
            If FieldExist("TypeLinkId", Dvw) AndAlso Not IsDBNull(Dvw(Cnt)("TypeLinkId")) Then
                TypeLinkId = Dvw(Cnt)("TypeLinkId")
            End If
            If FieldExist("Name", Dvw) AndAlso Not IsDBNull(Dvw(Cnt)("Name")) Then
                Name = Dvw(Cnt)("Name")
            End If
            ' Sequence copied above is replaced inside AddNew by the next free number.
            AddNew()
        End If
    Next
    ' Reached only if no row raised an exception; otherwise NoNewGuid stays True for later AddNew
    ' calls.
    NoNewGuid = False
End Function

''' <summary>
''' Matches column names ignoring case, so "name" finds a column called "Name".
''' </summary>
Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean

    Dim Cnt As Integer

    For Cnt = 0 To dvw.Table.Columns.Count - 1
        If Name.ToUpper = dvw.Table.Columns(Cnt).ColumnName.ToUpper Then
            Return True
        End If
    Next

    Return False
End Function

Public Property NoNewGuid() As Boolean
    Get
        Return _noNewguid

    End Get
    Set(ByVal Value As Boolean)

        _noNewguid = Value

    End Set
End Property

''' <summary>
''' Maps TypeLinkId values 1 to 7 onto TypeControl members. Any other value, including the 0 that
''' Clear sets, reads as WebBrowser.
''' </summary>
Public Property TypeFavorite() As Crm.TypeControl
    Get
        If TypeLinkId = 1 Then
            Return TypeControl.WebBrowser
        ElseIf TypeLinkId = 2 Then
            Return TypeControl.RssFeed
        ElseIf TypeLinkId = 3 Then
            Return TypeControl.SearchPage
        ElseIf TypeLinkId = 4 Then
            Return TypeControl.Map
        ElseIf TypeLinkId = 5 Then
            Return TypeControl.CloudsApp
        ElseIf TypeLinkId = 6 Then
            Return TypeControl.SearchPlus
        ElseIf TypeLinkId = 7 Then
            Return TypeControl.Group
        End If
        Return TypeControl.WebBrowser
    End Get
    Set(ByVal Value As Crm.TypeControl)
        ' The setter writes _typeLink, which the getter does not read, so the getter's result
        ' depends only on TypeLinkId.
        _typeLink = Value
    End Set
End Property

End Class
