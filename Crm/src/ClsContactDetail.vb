' Reads and writes rows of the ContactDetail table through OleDb, with one instance holding the
' columns of a single row in its properties. Fetch loads a row by ID into those properties, AddNew
' and Update run CheckData and then write the properties back, and Delete removes the row named by
' ContactDetailID. GetListContactDetail loads many rows into a DataView that is cached in
' GlDataView and reused by DvwContactDetail, FetchFirst and the sequence numbering done for
' AddNew. Database methods open through OpenConnection and finish through Closeconnection, which
' only closes the connection in forced-new mode; otherwise the connection comes from ClsGlobal and
' stays open. OleDb errors in Update, AddNew, Fetch, Delete and DeleteAll are caught and reported
' through ErrorMessage with a False return.
Imports System.Data.OleDb
Imports System.ComponentModel
Imports CommonLib

Public Class ClsContactDetail

    Public XmlFileName As String
    ''' <summary>
    ''' Cache of the last list loaded by GetListContactDetail. It is shared by DvwContactDetail,
    ''' ResetList and GetNewSequence, so a sort set by GetNewSequence stays on it afterwards.
    ''' </summary>
    Private GlDataView As DataView
    
    
    ''' <summary>
    ''' An empty value makes OpenConnection use ClsGlobal.GetConnectionString(). In forced-new mode
    ''' OpenConnection writes that global string into this property. GetListContactDetail compares
    ''' this value with ClsGlobal.ConnectionDatabase() to decide whether SQL goes through AdaptSql.
    ''' </summary>
    Public Property ConnectionStringDatabase () As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String )
        _ConnectionStringDatabase = Value
        End Set
        
    End Property
    
    ''' <summary>
    ''' With fore True, every call opens its own OleDbConnection and Closeconnection closes it again
    ''' afterwards, instead of sharing the connection handed out by ClsGlobal.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
    
            _forcenew = fore
            _ConnectionStringDatabase = ConnectionString
    
    End Sub
    
    
    
    ''' <summary>
    ''' Forced-new mode stays off here unless the string contains "Server=tcp", which OpenConnection
    ''' checks on each open.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
    
            _ConnectionStringDatabase = ConnectionString
    
    End Sub
    ''' <summary>
    ''' The connection string is left empty, so the global string from ClsGlobal is resolved at the
    ''' first open.
    ''' </summary>
    Public Sub New()
             
    End Sub
   


    ''' <summary>
    ''' Returns True when the table has at least one row. It returns False for an empty table, when
    ''' no result table comes back, and on any exception.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim Command As New OleDbCommand
            Command.Connection = SqlConnection
            Command.CommandType = CommandType.Text
            ' Only existence matters, so at most one ID is fetched.
            Command.CommandText = "Select Top 1 ContactDetailID from ContactDetail"
            Dim Adapter As New OleDbDataAdapter(Command)
            Dim Ds As New DataSet
            Adapter.Fill(Ds)
            Dim dv As DataView
            If Ds.Tables.Count > 0 Then
                dv = Ds.Tables(0).DefaultView
                If dv.Count > 0 Then
                    HasItems = True
                Else
                    HasItems = False
                End If
            End If
            Closeconnection()



        Catch
            ' An exception here skips the Closeconnection call in the Try block.
            HasItems = False
        End Try
    End Function

    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, OpenConnection builds a private connection and Closeconnection closes it.
    ''' OpenConnection also sets it to True once it sees a TCP server string, and it never resets
    ''' it.
    ''' </summary>
    Private _forcenew As Boolean
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' When non-empty, this replaces the default SELECT in GetListContactDetail entirely. Any
    ''' Criteria is still appended after it as " Where ...", so the special SQL must be able to take
    ''' a WHERE clause at its end.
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
    ''' Criteria is raw SQL text appended after " Where ". The filled DataView is cached in
    ''' GlDataView and also returned. The result is Nothing when the adapter produces no table.
    ''' </summary>
    Public Function GetListContactDetail(Optional ByVal Criteria As String = "") As DataView
    
        OpenConnection()
        Dim Command As New OleDbCommand
        Dim SqlSt As String
        Dim dv As DataView = Nothing
        
        Command.Connection = SqlConnection
        Command.CommandType = CommandType.Text

        
        If SqlSpecial = "" Then
            ' The left join keeps details whose DetailType has no matching ContactLinkType row;
            ' their ContactLinkTypeLinkType is null.
            SqlSt = "Select  ContactDetail.* "
            SqlSt &= ", ContactLinkType.LinkType as ContactLinkTypeLinkType "
            SqlSt &= " From  ContactDetail "
            SqlSt &= " left join  ContactLinkType on ContactDetail.DetailType = ContactLinkType.ContactLinkTypeID "

        Else
            SqlSt = SqlSpecial
        End If
        If Criteria <> "" Then SqlSt &= " Where " & Criteria
        ' SQL is sent unchanged only when this instance points at the database ClsGlobal reports
        ' as its own. Any other connection string gets the text rewritten by ClsGlobal.AdaptSql
        ' first.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase() Then
            Command.CommandText = sqlst
        Else
            Command.CommandText = ClsGlobal.AdaptSql( SqlSt )
        End If
      
      
        Dim Adapter As New OleDbDataAdapter(Command)
        Dim Ds As New DataSet
        Adapter.Fill(Ds)
        If Ds.Tables.Count > 0 Then

            dv = Ds.Tables(0).DefaultView
        End If

        
        GlDataView = dv
        GetListContactDetail = dv
        Closeconnection()

    End Function
   

         


    ''' <summary>
    ''' Closes only in forced-new mode, and only if the connection is open. A shared connection from
    ''' ClsGlobal is left open for the next caller.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then SqlConnection.Close()
           
        End If
    End Function
    


    ''' <summary>
    ''' Picks the connection string, switches to forced-new mode for TCP server strings, and then
    ''' either opens a private connection or takes one from ClsGlobal.
    ''' </summary>
    Private Sub OpenConnection()
        Dim st As String

        If ConnectionStringDatabase = "" Then
            st = ClsGlobal.GetConnectionString()
        Else
            st = ConnectionStringDatabase
        End If
        ' InStr returns the 1-based position, or 0 when absent, so any match counts as True. The
        ' comparison ignores case because both sides are upper-cased.
        If InStr(1, st.ToUpper, "Server=tcp".ToUpper) Then
            _forcenew = True
        End If
        If _forcenew Then
            
            ' An already open private connection is reused, so nested calls made while it is open
            ' don't create a second one.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection()
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString()
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            ' In shared mode the connection object comes from ClsGlobal, which decides whether it
            ' is opened or reused.
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validates lengths, then updates every column of the row whose ContactDetailID matches the
    ''' property. It returns False with ErrorMessage set on a length violation or an OleDb error.
    ''' Exceptions of other types propagate after the connection was opened.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then
            Return False
        End If
        DefaultRestore()

        Try

         
            Dim Crypt As New CryptoCore
            OpenConnection()
            Dim sqlst As String
            sqlst = "Update ContactDetail Set"
            ' Whichever placeholder style is used, OleDb command text binds parameters by
            ' position. The Parameters.Add calls below must therefore follow this SET order
            ' exactly, with ContactDetailID added last for the WHERE clause.
            If ClsGlobal.IsSqlServer() = False Then
                sqlst &= "[Name] = @Name,"
                sqlst &= "[DetailUrl] = @DetailUrl,"
                sqlst &= "[DetailType] = @DetailType,"
                sqlst &= "[Description] = @Description,"
                sqlst &= "[ContactID] = @ContactID,"
                sqlst &= "[Sequence] = @Sequence,"
                sqlst &= "[GroupName] = @GroupName,"
                sqlst &= "[ImageUrl] = @ImageUrl,"
                sqlst &= "[ExcludeCloudWebsite] = @ExcludeCloudWebsite,"
                sqlst &= "[CloudNewWindow] = @CloudNewWindow"
            Else
                sqlst &= "[Name] = ?,"
                sqlst &= "[DetailUrl] = ?,"
                sqlst &= "[DetailType] = ?,"
                sqlst &= "[Description] = ?,"
                sqlst &= "[ContactID] = ?,"
                sqlst &= "[Sequence] = ?,"
                sqlst &= "[GroupName] = ?,"
                sqlst &= "[ImageUrl] = ?,"
                sqlst &= "[ExcludeCloudWebsite] = ?,"
                sqlst &= "[CloudNewWindow] = ?"
            End If

            If ClsGlobal.IsSqlServer() = False Then
                sqlst &= " Where [ContactDetailID] = @ContactDetailID"
            Else
                sqlst &= " Where [ContactDetailID] = ?"

            End If

            Dim CommandStr As String = sqlst
            Dim Command As New OleDbCommand(CommandStr, SqlConnection)
            Command.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            Command.Parameters("Name").Size = 50
            ' Empty strings are stored as NULL rather than as empty text. Fetch skips NULL
            ' columns, so the property reads back as "".
            If Name <> "" Then
                Command.Parameters("Name").Value = Name
            Else
                Command.Parameters("Name").Value = System.DBNull.Value
            End If
            Command.Parameters.Add(New OleDbParameter("DetailUrl", OleDbType.VarWChar))
            Command.Parameters("DetailUrl").Size = 250
            If DetailUrl <> "" Then
                Command.Parameters("DetailUrl").Value = DetailUrl
            Else
                Command.Parameters("DetailUrl").Value = System.DBNull.Value
            End If
            Command.Parameters.Add(New OleDbParameter("DetailType", OleDbType.Integer))

            Command.Parameters("DetailType").Value = DetailType
            Command.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
            ' No size is set for Description, matching CheckData, which puts no length limit on
            ' it.
            Command.Parameters("Description").Size = 0
            If Description <> "" Then
                Command.Parameters("Description").Value = Description
            Else
                Command.Parameters("Description").Value = System.DBNull.Value
            End If
            Command.Parameters.Add(New OleDbParameter("ContactID", OleDbType.Guid, 8, "ContactID"))

            Command.Parameters("ContactID").Value = ContactID

            Command.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))

            Command.Parameters("Sequence").Value = Sequence
            Command.Parameters.Add(New OleDbParameter("GroupName", OleDbType.VarWChar))
            Command.Parameters("GroupName").Size = 100
            If GroupName <> "" Then
                Command.Parameters("GroupName").Value = GroupName
            Else
                Command.Parameters("GroupName").Value = System.DBNull.Value
            End If
            Command.Parameters.Add(New OleDbParameter("ImageUrl", OleDbType.VarWChar))
            Command.Parameters("ImageUrl").Size = 250
            If ImageUrl <> "" Then
                Command.Parameters("ImageUrl").Value = ImageUrl
            Else
                Command.Parameters("ImageUrl").Value = System.DBNull.Value
            End If
            Command.Parameters.Add(New OleDbParameter("ExcludeCloudWebsite", OleDbType.Boolean))

            Command.Parameters("ExcludeCloudWebsite").Value = ExcludeCloudWebsite
            Command.Parameters.Add(New OleDbParameter("CloudNewWindow", OleDbType.Boolean))

            Command.Parameters("CloudNewWindow").Value = CloudNewWindow
            ' Added last because it fills the WHERE placeholder, the final one in the statement.
            Command.Parameters.Add(New OleDbParameter("ContactDetailID", OleDbType.Guid, 8, "ContactDetailID"))
            Command.Parameters("ContactDetailID").Value = ContactDetailID

            Command.ExecuteNonQuery()

          
            
            Update = True
        Catch objError As OleDbException
            Update = False
            ErrorMessage = objError.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Inserts the current properties as a new row. Sequence is first replaced by one more than the
    ''' highest Sequence in the whole list, and a fresh Guid is assigned unless NoNewGuid is set. It
    ''' returns False with ErrorMessage set on a length violation or an OleDb error.
    ''' </summary>
    Public Function AddNew() As Boolean
        
        If Not CheckData() Then
            Return False
        End If
        
        DefaultRestore()
    
        Dim Crypt As New CryptoCore
        OpenConnection()
        'Eventually Make up a new Number for Sequence
        Sequence = GetNewSequence
      
        ' GetNewSequence closes the connection through Closeconnection when in forced-new mode, so
        ' the connection is opened again before the insert runs.
        OpenConnection()
        Dim SqlStr As String
        SqlStr = "Insert Into ContactDetail ("
        SqlStr &= "  [ContactDetailID]"
        SqlStr &= ",  [Name]"
        SqlStr &= ",  [DetailUrl]"
        SqlStr &= ",  [DetailType]"
        SqlStr &= ",  [Description]"
        SqlStr &= ",  [ContactID]"
        SqlStr &= ",  [Sequence]"
        SqlStr &= ",  [GroupName]"
        SqlStr &= ",  [ImageUrl]"
        SqlStr &= ",  [ExcludeCloudWebsite]"
        SqlStr &= ",  [CloudNewWindow]"
        SqlStr &= ")"
        If ClsGlobal.IsSqlServer() = False Then
            SqlStr &= "Values ( "
            SqlStr &= " @ContactDetailID "
            SqlStr &= ", " & " @Name "
            SqlStr &= ", " & " @DetailUrl "
            SqlStr &= ", " & " @DetailType "
            SqlStr &= ", " & " @Description "
            SqlStr &= ", " & " @ContactID "
            SqlStr &= ", " & " @Sequence "
            SqlStr &= ", " & " @GroupName "
            SqlStr &= ", " & " @ImageUrl "
            SqlStr &= ", " & " @ExcludeCloudWebsite "
            SqlStr &= ", " & " @CloudNewWindow "
            SqlStr &= ")"
        Else
            SqlStr &= "Values ( ?"
            SqlStr &= ",  ?"
            SqlStr &= ",  ?"
            SqlStr &= ",  ?"
            SqlStr &= ",  ?"
            SqlStr &= ",  ?"
            SqlStr &= ",  ?"
            SqlStr &= ",  ?"
            SqlStr &= ",  ?"
            SqlStr &= ",  ?"
            SqlStr &= ",  ?)"

        End If
        
        Dim Command As New OleDbCommand(SqlStr, SqlConnection)

        ' Parameters are added in the same order as the column list above, because OleDb binds
        ' them by position.
        Command.Parameters.Add(New OleDbParameter("ContactDetailID", OleDbType.Guid, 8, "ContactDetailID"))

        ' With NoNewGuid the caller's ContactDetailID is inserted as is. Otherwise the new Guid is
        ' written back to the property so the caller can Fetch, Update or Delete the inserted row.
        If NoNewGuid Then
            Command.Parameters("ContactDetailID").Value = ContactDetailID
        Else
            Dim NewID As Guid
            NewID = Guid.NewGuid()
            Command.Parameters("ContactDetailID").Value = NewID
            ContactDetailID = NewID
        End If
        Command.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        Command.Parameters("Name").Size = 50
        If Name <> "" Then
            Command.Parameters("Name").Value = Name
        Else
            Command.Parameters("Name").Value = System.DBNull.Value
        End If
        Command.Parameters.Add(New OleDbParameter("DetailUrl", OleDbType.VarWChar))
        Command.Parameters("DetailUrl").Size = 250
        If DetailUrl <> "" Then
            Command.Parameters("DetailUrl").Value = DetailUrl
        Else
            Command.Parameters("DetailUrl").Value = System.DBNull.Value
        End If
        Command.Parameters.Add(New OleDbParameter("DetailType", OleDbType.Integer))

        Command.Parameters("DetailType").Value = DetailType
        Command.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        Command.Parameters("Description").Size = 0
        If Description <> "" Then
            Command.Parameters("Description").Value = Description
        Else
            Command.Parameters("Description").Value = System.DBNull.Value
        End If
        Command.Parameters.Add(New OleDbParameter("ContactID", OleDbType.Guid, 8, "ContactID"))

        Command.Parameters("ContactID").Value = ContactID

        Command.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))

        Command.Parameters("Sequence").Value = Sequence
        Command.Parameters.Add(New OleDbParameter("GroupName", OleDbType.VarWChar))
        Command.Parameters("GroupName").Size = 100
        If GroupName <> "" Then
            Command.Parameters("GroupName").Value = GroupName
        Else
            Command.Parameters("GroupName").Value = System.DBNull.Value
        End If
        Command.Parameters.Add(New OleDbParameter("ImageUrl", OleDbType.VarWChar))
        Command.Parameters("ImageUrl").Size = 250
        If ImageUrl <> "" Then
            Command.Parameters("ImageUrl").Value = ImageUrl
        Else
            Command.Parameters("ImageUrl").Value = System.DBNull.Value
        End If
        Command.Parameters.Add(New OleDbParameter("ExcludeCloudWebsite", OleDbType.Boolean))

        Command.Parameters("ExcludeCloudWebsite").Value = ExcludeCloudWebsite
        Command.Parameters.Add(New OleDbParameter("CloudNewWindow", OleDbType.Boolean))

        Command.Parameters("CloudNewWindow").Value = CloudNewWindow

        ' Only the execution is guarded. Errors while building the command are not caught here.
        Try
            Command.ExecuteNonQuery()

            AddNew = True
        Catch objError As OleDbException
            Dim Error1 As String = objError.Message

            AddNew = False
            ErrorMessage = objError.Message
        End Try
        Closeconnection()
    End Function

    

    ''' <summary>
    ''' Clears all properties, then loads the row with the given ID. It returns True only when
    ''' exactly one row matches. With zero rows the properties stay at their cleared defaults, and
    ''' ErrorMessage is set on an OleDb error.
    ''' </summary>
    Public Function Fetch(ByVal ContactDetailID As Guid) As Boolean
        Try

            Clear()
            OpenConnection()
            Dim Command As New OleDbCommand
            Command.Connection = SqlConnection
            Command.CommandType = CommandType.Text
            ' The backing field is written because inside this method the name ContactDetailID
            ' refers to the parameter, which hides the property.
            _ContactDetailID = ContactDetailID


            Dim sqlst As String

            If ClsGlobal.IsSqlServer() = False Then

                sqlst = "Select * From ContactDetail where " & vbTab & vbTab & "ContactDetailID = @ContactDetailID"
            Else
                sqlst = "Select * From ContactDetail where " & vbTab & vbTab & "ContactDetailID = ?"

            End If

            Command = New OleDbCommand(sqlst, SqlConnection)
            Command.Parameters.Add(New OleDbParameter("ContactDetailID", OleDbType.Guid, 8, "ContactDetailID"))
            Command.Parameters("ContactDetailID").Value = ContactDetailID

            Dim Adapter As New OleDbDataAdapter(Command)
            Dim Ds As New DataSet
            Adapter.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                Dim dv As DataView
                dv = Ds.Tables(0).DefaultView
                ' A missing row leaves Fetch False. Each NULL column below is skipped, so its
                ' property keeps the value set by Clear and GetDefaulValues.
                If dv.Count = 1 Then

                    If Not IsDBNull(dv.Item(0)("ContactDetailID")) Then
                        With New GuidConverter
                            ' The column value is turned into text by GuidConverter and parsed
                            ' back into a Guid, so any value whose string form is a Guid is
                            ' accepted.
                            ContactDetailID = New Guid(.ConvertToString(dv.Item(0)("ContactDetailID")))
                        End With
                    End If
                    If Not IsDBNull(dv.Item(0)("Name")) Then
                        Name = Convert.ToString(dv.Item(0)("Name"))
                    End If
                    If Not IsDBNull(dv.Item(0)("DetailUrl")) Then
                        DetailUrl = Convert.ToString(dv.Item(0)("DetailUrl"))
                    End If
                    If Not IsDBNull(dv.Item(0)("DetailType")) Then
                        DetailType = Convert.ToInt32(dv.Item(0)("DetailType"))
                    End If
                    If Not IsDBNull(dv.Item(0)("Description")) Then
                        Description = Convert.ToString(dv.Item(0)("Description"))
                    End If
                    If Not IsDBNull(dv.Item(0)("ContactID")) Then
                        With New GuidConverter
                            ContactID = New Guid(.ConvertToString(dv.Item(0)("ContactID")))
                        End With
                    End If
                    If Not IsDBNull(dv.Item(0)("Sequence")) Then
                        Sequence = Convert.ToInt32(dv.Item(0)("Sequence"))
                    End If
                    If Not IsDBNull(dv.Item(0)("GroupName")) Then
                        GroupName = Convert.ToString(dv.Item(0)("GroupName"))
                    End If
                    If Not IsDBNull(dv.Item(0)("ImageUrl")) Then
                        ImageUrl = Convert.ToString(dv.Item(0)("ImageUrl"))
                    End If
                    If Not IsDBNull(dv.Item(0)("ExcludeCloudWebsite")) Then
                        ExcludeCloudWebsite = Convert.ToBoolean(dv.Item(0)("ExcludeCloudWebsite"))
                    End If
                    If Not IsDBNull(dv.Item(0)("CloudNewWindow")) Then
                        CloudNewWindow = Convert.ToBoolean(dv.Item(0)("CloudNewWindow"))
                    End If
                    Dim Crypt As New CryptoCore
                   
                    Fetch = True
                Else
                    Fetch = False
                End If
            End If
        Catch objError As OleDbException
            ErrorMessage = objError.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function
    'Don't update directly
    Public Sub DefaultRestore()
        
    End Sub
    'Nur intern aufrufen.Pruefen, ob Daten gemaess Tabellen-Definition korrekt sind.
    Public Function CheckData() As Boolean
        ' The limits match the parameter sizes used by Update and AddNew: Name 50, DetailUrl 250,
        ' GroupName 100 and ImageUrl 250. Only the first failing field is reported in
        ' ErrorMessage. The getters turn Nothing into "", so Length cannot hit a null string.
        If Name.Length > 50 Then
            ErrorMessage = "Name can have maximum 50 characters"
            Return False
        End If
        If DetailUrl.Length > 250 Then
            ErrorMessage = "DetailUrl can have maximum 250 characters"
            Return False
        End If
        If GroupName.Length > 100 Then
            ErrorMessage = "GroupName can have maximum 100 characters"
            Return False
        End If
        If ImageUrl.Length > 250 Then
            ErrorMessage = "ImageUrl can have maximum 250 characters"
            Return False
        End If
      
        Return True
    End Function


    
    
    Private _ContactDetailID As Guid
    Public Property ContactDetailID() As Guid
        Get
            Return _ContactDetailID
        End Get
        Set(ByVal Value As Guid)

            _ContactDetailID = Value
        End Set
    End Property
    Private _Name As String = ""
    Public Property Name() As String
        Get
            ' In Visual Basic a string equals Nothing when it is Nothing or "", so this getter
            ' normalises a Nothing assignment to "" on the next read.
            If _Name = Nothing Then
                _Name = ""
            End If
            Return _Name
        End Get
        Set(ByVal Value As String)

            _Name = Value
        End Set
    End Property
    Private _DetailUrl As String = ""
    Public Property DetailUrl() As String
        Get
            If _DetailUrl = Nothing Then
                _DetailUrl = ""
            End If
            Return _DetailUrl
        End Get
        Set(ByVal Value As String)

            _DetailUrl = Value
        End Set
    End Property
    ''' <summary>
    ''' Held as Long, but sent as OleDbType.Integer and read back with Convert.ToInt32, so values
    ''' outside the Int32 range cannot be stored.
    ''' </summary>
    Private _DetailType As Long
    Public Property DetailType() As Long
        Get
            Return _DetailType
        End Get
        Set(ByVal Value As Long)

            _DetailType = Value
        End Set
    End Property
    Private _Description As String = ""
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
    Private _ContactID As Guid
    Public Property ContactID() As Guid
        Get
            Return _ContactID
        End Get
        Set(ByVal Value As Guid)

            _ContactID = Value
        End Set
    End Property
    Private _Sequence As Long
    Public Property Sequence() As Long
        Get
            Return _Sequence
        End Get
        Set(ByVal Value As Long)

            _Sequence = Value
        End Set
    End Property
    Private _GroupName As String = ""
    Public Property GroupName() As String
        Get
            If _GroupName = Nothing Then
                _GroupName = ""
            End If
            Return _GroupName
        End Get
        Set(ByVal Value As String)

            _GroupName = Value
        End Set
    End Property
    Private _ImageUrl As String = ""
    Public Property ImageUrl() As String
        Get
            If _ImageUrl = Nothing Then
                _ImageUrl = ""
            End If
            Return _ImageUrl
        End Get
        Set(ByVal Value As String)

            _ImageUrl = Value
        End Set
    End Property
    Private _ExcludeCloudWebsite As Boolean
    Public Property ExcludeCloudWebsite() As Boolean
        Get
            Return _ExcludeCloudWebsite
        End Get
        Set(ByVal Value As Boolean)

            _ExcludeCloudWebsite = Value
        End Set
    End Property
    Private _CloudNewWindow As Boolean
    Public Property CloudNewWindow() As Boolean
        Get
            Return _CloudNewWindow
        End Get
        Set(ByVal Value As Boolean)

            _CloudNewWindow = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an unopened connection. OpenConnection replaces it with either a private or a
    ''' ClsGlobal connection before each database call.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Holds the message of the last failure from CheckData or a caught OleDbException. It is not
    ''' cleared on success.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    'Can be used to make changes before updating
    Public Function BeforeUpdate() As Boolean
        ' Always returns True as written.
        Dim Result As Boolean = True

        Return Result
    End Function
    ''' <summary>
    ''' Has no WHERE clause, so every row in ContactDetail is removed, regardless of ContactID.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim sqlst As String
            sqlst = "Delete From ContactDetail "
            Dim CommandStr As String = sqlst
            Dim Command As New OleDbCommand(CommandStr, SqlConnection)
            Command.ExecuteNonQuery()
            DeleteAll = True
        Catch objError As OleDbException
            DeleteAll = False
            ErrorMessage = objError.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Deletes by the current ContactDetailID property. It still returns True when no row matched.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim sqlst As String
            sqlst = "Delete From ContactDetail Where "
            If ClsGlobal.IsSqlServer() = False Then
                sqlst &= " ContactDetailID = @ContactDetailID"
            Else
                sqlst &= " ContactDetailID = ?"
            End If
            Dim CommandStr As String = sqlst
            Dim Command As New OleDbCommand(CommandStr, SqlConnection)
            Command.Parameters.Add(New OleDbParameter("ContactDetailID", OleDbType.Guid, 8, "ContactDetailID"))
            Command.Parameters("ContactDetailID").Value = ContactDetailID
            Command.ExecuteNonQuery()
            Delete = True
        Catch objError As OleDbException
            Delete = False
            ErrorMessage = objError.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Any exception is swallowed. For example, an empty table yields a NULL MaxID, Convert.ToInt32
    ''' throws, and the function returns its default 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim Command As New OleDbCommand
            Command.Connection = SqlConnection
            Command.CommandType = CommandType.Text
            Dim sqlst As String
            sqlst = "Select Max(ContactDetailID) as MaxID From ContactDetail"
            Command = New OleDbCommand(sqlst, SqlConnection)
            Dim Adapter As New OleDbDataAdapter(Command)
            Dim Ds As New DataSet
            Adapter.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                Dim dv As DataView
                dv = Ds.Tables(0).DefaultView
                If dv.Count = 1 Then
                    GetNewId = Convert.ToInt32(dv.Item(0)("MaxID"))
                Else
                    GetNewId = 0

                End If

            End If
        Catch
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' On an empty list this inserts a new row with default values and returns AddNew's result.
    ''' GetNewSequence then gives it Sequence 1. Otherwise it fetches row 0 of the cached view,
    ''' which is the lowest Sequence if GetNewSequence has sorted the view earlier.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwContactDetail.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()

        Else

            FetchFirst = Fetch(New Guid(DvwContactDetail(0).Item("ContactDetailID").ToString()))
        End If

    End Function
    ''' <summary>
    ''' Both values are set to 0. AddNew overwrites Sequence afterwards anyway.
    ''' </summary>
    Public Sub GetDefaulValues()
        DetailType = Convert.ToInt32(0)
        Sequence = Convert.ToInt32(0)
        
    End Sub

    'nur intern aufrufen
    Public Sub Clear()

        ContactDetailID = Guid.Empty
       
       
        Name = ""
        DetailUrl = ""
        ' Assigning Nothing to a Long gives 0, and to a Boolean gives False.
        DetailType = Nothing
        Description = ""
        ContactID = Guid.Empty
        Sequence = Nothing
        GroupName = ""
        ImageUrl = ""
        ExcludeCloudWebsite = Nothing
        CloudNewWindow = Nothing

        ' Defaults are reapplied so a cleared record matches a record that was never saved.
        GetDefaulValues()   ' If not saved before

    End Sub

    Public Sub SaveAll()
        

    End Sub
    ''' <summary>
    ''' Reloads the full list without criteria, but still through SqlSpecial if one is set.
    ''' GetListContactDetail also stores the result in GlDataView.
    ''' </summary>
    Public Sub ResetList()
        
        GlDataView = GetListContactDetail("")
    End Sub

    ''' <summary>
    ''' Loads the full list on first read and returns the cached view afterwards. Call ResetList to
    ''' see rows changed since then.
    ''' </summary>
    Public Property DvwContactDetail() As DataView
        Get

            If GlDataView Is Nothing Then
                GlDataView = GetListContactDetail("")
            End If

            Return GlDataView


        End Get
        Set(ByVal Value As DataView)
            ' Assignments are not stored. The setter only shows a message box.
            MsgBox("Unexpected")
        End Set
    End Property
    ''' <summary>
    ''' Returns 1 for an empty list, otherwise the highest Sequence plus 1. For example, sequences
    ''' 3, 7 and 5 sort to 3, 5, 7, and the result is 8. The numbering spans the whole loaded list,
    ''' not only the details of one ContactID.
    ''' </summary>
    Private Function GetNewSequence() As Long
        Try
            ResetList()
            OpenConnection()
            If GlDataView.Count = 0 Then
                GetNewSequence = 1
                Exit Try
            End If
            ' An ascending sort puts the highest Sequence last. The sort stays on the cached view
            ' for later readers such as FetchFirst.
            GlDataView.Sort = "Sequence"
            Dim intTempVar As Long = Convert.ToInt64(GlDataView.Item(GlDataView.Count - 1)("Sequence"))
            intTempVar += 1
            GetNewSequence = intTempVar


        Catch ex As Exception
            ' Any error is shown to the user, and the function returns its default 0.
            MsgBox(ex.Message)
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Set to True before AddNew to insert the row with the caller-supplied ContactDetailID instead
    ''' of a newly generated Guid.
    ''' </summary>
    Public Property NoNewGuid As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property
    Private _noNewguid As Boolean
End Class
