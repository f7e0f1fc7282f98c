' Maps one row of the Users table to an object with one property per column, and reads, inserts,
' updates and deletes that row through OleDb. Fetch loads a row into the properties and decrypts
' the password, while AddNew and Update validate with CheckData, clear other users' default flag
' with DefaultRestore and write the properties back with the password encrypted. GetListUsers and
' the lazily filled DvwUsers view hold the list of users, joined to their group names. Every
' database method brackets its work with OpenConnection and Closeconnection, which share the
' SqlConnection field and the _forcenew flag. Errors are mostly caught and reported through a
' Boolean result and ErrorMessage.
#Region "Imports"
Imports System.ComponentModel
#End Region

Public Class ClsUsers


#Region "Initialize"
    Public XmlFileName As String

    ''' <summary>
    ''' Cached result of the last GetListUsers call; DvwUsers fills it on first read and ResetList
    ''' refreshes it.
    ''' </summary>
    Dim GlDataView As DataView
    ''' <summary>
    ''' Key of the current row; Fetch sets it before querying, AddNew may generate it, and Update
    ''' and Delete use it in their Where clauses.
    ''' </summary>
    Private _UserID As Guid

    ''' <summary>
    ''' String fields start as empty strings so that CheckData can read .Length without a null
    ''' check, and so that an empty value is written as DBNull by AddNew and Update.
    ''' </summary>
    Private _Logon As String = ""
    Private _Name As String = ""
    Private _FirstName As String = ""
    Private _PassWord As String = ""
    Private _UserGroupID As Guid
    Private _Fixed As Boolean
    Private _Email As String = ""
    Private _SecondEmail As String = ""
    Private _Street As String = ""
    Private _Zip As String = ""
    Private _City As String = ""
    Private _State As String = ""
    Private _Country As String = ""
    Private _MobilePhone As String = ""
    Private _PhoneWork As String = ""
    Private _PhoneHome As String = ""
    Private _Fax As String = ""
    Private _Free1 As String = ""
    Private _Free2 As String = ""
    Private _Free3 As String = ""
    Private _Free4 As String = ""
    Private _Free5 As String = ""
    Private _WebsiteProf As String = ""
    Private _WebsiteHome As String = ""
    Private _CompanyName As String = ""
    Private _JobTitle As String = ""
    Private _DefaultValue As Boolean


    ''' <summary>
    ''' Connection used by every query; OpenConnection may replace this object on each call, so
    ''' callers should not keep their own reference to it.
    ''' </summary>
    Public SqlConnection As New OleDb.OleDbConnection
    ''' <summary>
    ''' Set by CheckData and by the database methods when they fail; nothing here clears it on
    ''' success, so it may still hold the message of an earlier failure.
    ''' </summary>
    Public ErrorMessage As String

    Public TheConnectionString As String

    ''' <summary>
    ''' When left empty, OpenConnection falls back to ClsGlobal.GetConnectionString, and in the
    ''' private-connection case stores that value here.
    ''' </summary>
    Private _ConnectionStringDatabase As String = ""

    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal value As String)
            _ConnectionStringDatabase = value
        End Set
    End Property


    ''' <summary>
    ''' When True, OpenConnection creates and opens a private connection and Closeconnection closes
    ''' it; when False, the connection comes from ClsGlobal.GetConnection and is left open.
    ''' </summary>
    Private _forcenew As Boolean


    ''' <summary>
    ''' The flag asks for a private connection that is opened and closed around each operation
    ''' instead of the one from ClsGlobal.GetConnection.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' Uses the given connection string; whether the connection is private is left to the
    ''' "Server=tcp" test in OpenConnection.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        _ConnectionStringDatabase = ConnectionString
    End Sub


    ''' <summary>
    ''' Leaves the connection string empty so that OpenConnection falls back to the ClsGlobal
    ''' defaults.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

    ''' <summary>
    ''' Reports whether the Users table holds at least one row by fetching at most one UserID; a
    ''' query that fails for any reason returns False instead of throwing.
    ''' </summary>
    Public Function HasItems() As Boolean

        Try

            OpenConnection()

            Dim SqlCommand As New OleDb.OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            ' Top 1 keeps the check to a single row however large the table is; only the presence
            ' of a row matters.
            SqlCommand.CommandText = "Select Top 1 UserID from Users"
            Dim SqlAdapter As New OleDb.OleDbDataAdapter(SqlCommand)
            Dim SqlDataSet As New DataSet
            SqlAdapter.Fill(SqlDataSet)
            Dim SqlDataView As DataView
            ' If the fill produced no table the result is never assigned and the function returns
            ' the Boolean default, False.
            If SqlDataSet.Tables.Count > 0 Then
                SqlDataView = SqlDataSet.Tables(0).DefaultView
                If SqlDataView.Count > 0 Then
                    HasItems = True
                Else
                    HasItems = False
                End If
            End If

            Closeconnection()

        Catch ex As Exception
            ' Any exception, including a failure to open the connection, is reported as "no
            ' items", so the caller cannot tell an empty table from a broken connection.
            HasItems = False
            Closeconnection()
        End Try

    End Function


    ''' <summary>
    ''' When set, this text replaces the default select in GetListUsers; Criteria is still appended
    ''' to it after " Where ", so it must not end with its own Where clause when a criteria is
    ''' passed.
    ''' </summary>
    Private _SqlSpecial As String = ""
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal value As String)
            _SqlSpecial = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the list query, runs it and returns the first result table's DefaultView, also
    ''' caching it in GlDataView; the view is Nothing when the fill returns no table.
    ''' </summary>
    Public Function GetListUsers(Optional ByVal Criteria As String = "") As DataView

        OpenConnection()

        Dim SqlCommand As New OleDb.OleDbCommand
        Dim SqlDataView As DataView
        SqlDataView = Nothing

        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text

        Dim strsql As String

        ' The default query returns every Users column plus the group name from UserGroups; the
        ' left join keeps users whose UserGroupID matches no group, with a null
        ' UserGroupsGroupName.
        If SqlSpecial = "" Then
            strsql = "Select  Users.* "
            strsql += ", UserGroups.GroupName as UserGroupsGroupName "
            strsql += " From  Users "
            strsql += " left join  UserGroups on Users.UserGroupID = UserGroups.UserGroupID "
        Else
            strsql = SqlSpecial
        End If

        ' Criteria is added as raw SQL text, not as a parameter; for example Criteria "Users.Fixed
        ' = 0" gives "... left join UserGroups on ... Where Users.Fixed = 0".
        If Criteria <> "" Then strsql += " Where " & Criteria

        ' OpenConnection has already run, so a connection string it filled in is part of this
        ' comparison; text for the ClsGlobal.ConnectionDatabase connection is used as written, any
        ' other goes through ClsGlobal.AdaptSql.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase() Then
            SqlCommand.CommandText = strsql
        Else
            SqlCommand.CommandText = ClsGlobal.AdaptSql(strsql)
        End If

        Dim SqlAdapter As New OleDb.OleDbDataAdapter(SqlCommand)
        Dim SqlDataSet As New DataSet

        ' A failed fill closes the connection before rethrowing, so unlike the other methods this
        ' one passes database errors to the caller.
        Try
            SqlAdapter.Fill(SqlDataSet)
        Catch
            Closeconnection()
            Throw
        End Try

        If SqlDataSet.Tables.Count > 0 Then
            SqlDataView = SqlDataSet.Tables(0).DefaultView
        End If
        ' The cache is replaced even when the view is Nothing, which makes the next DvwUsers read
        ' query again.
        GlDataView = SqlDataView
        GetListUsers = SqlDataView

        Closeconnection()

    End Function


    ''' <summary>
    ''' Closes only a private connection opened because _forcenew was set; a connection obtained
    ''' from ClsGlobal.GetConnection is left as it is.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function

    ''' <summary>
    ''' Picks the connection for the next query: a private, freshly opened connection when _forcenew
    ''' is set, otherwise the one from ClsGlobal.GetConnection.
    ''' </summary>
    Private Sub OpenConnection()
        Dim probestring As String
        If ConnectionStringDatabase = "" Then
            probestring = ClsGlobal.GetConnectionString()
        Else
            probestring = ConnectionStringDatabase
        End If
        ' The test is case-insensitive because both sides are upper-cased, so
        ' "server=TCP:host,1433;..." matches too; once set, _forcenew stays True for the life of
        ' this object.
        If InStr(1, probestring.ToUpper, "Server=tcp".ToUpper) <> 0 Then _forcenew = True

        If _forcenew Then
            ' A private connection that is still open is reused, so two calls in a row without
            ' Closeconnection share it.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDb.OleDbConnection
                ' The fallback is written back into the property, which changes later comparisons
                ' against ClsGlobal.ConnectionDatabase in GetListUsers.
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString()
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            ' An explicit connection string is handed to ClsGlobal.GetConnection; an empty one
            ' uses its default.
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If
    End Sub


#Region "Update"
    ''' <summary>
    ''' Writes every property back to the row whose UserID matches the UserID property; returns
    ''' False with ErrorMessage set when validation or the statement fails.
    ''' </summary>
    Public Function Update() As Boolean

        ' Validation failures return before any database work, so nothing is changed and
        ' DefaultRestore does not run.
        If Not CheckData() Then Return False
        ' Runs before the row is written, because clearing DefaultValue on all users afterwards
        ' would also clear the flag just saved for this user.
        DefaultRestore()

        Try

            ' The password is stored encrypted, and Fetch decrypts it, so PassWord always holds
            ' the plain text while the object is in memory.
            Dim Crypto As New CommonLib.CryptoCore
            Dim EncryptedPassWord As String = Crypto.EncryptString(PassWord)

            ' Only OleDbException is caught below; any other exception leaves this method without
            ' reaching Closeconnection.
            OpenConnection()

            Dim SqlUpdate As String
            Dim SqlCommand As OleDb.OleDbCommand

            SqlUpdate = "Update Users Set"

            ' Both branches set the same columns in the same order; only the placeholder style
            ' differs, named @ markers or plain question marks.
            If ClsGlobal.IsSqlServer() = False Then

                SqlUpdate = SqlUpdate & "[Logon] = @Logon,"
                SqlUpdate = SqlUpdate & "[Name] = @Name,"
                SqlUpdate = SqlUpdate & "[FirstName] = @FirstName,"
                SqlUpdate = SqlUpdate & "[PassWord] = @PassWord,"
                SqlUpdate = SqlUpdate & "[UserGroupID] = @UserGroupID,"
                SqlUpdate = SqlUpdate & "[Fixed] = @Fixed,"
                SqlUpdate = SqlUpdate & "[Email] = @Email,"
                SqlUpdate = SqlUpdate & "[SecondEmail] = @SecondEmail,"
                SqlUpdate = SqlUpdate & "[Street] = @Street,"
                SqlUpdate = SqlUpdate & "[Zip] = @Zip,"
                SqlUpdate = SqlUpdate & "[City] = @City,"
                SqlUpdate = SqlUpdate & "[State] = @State,"
                SqlUpdate = SqlUpdate & "[Country] = @Country,"
                SqlUpdate = SqlUpdate & "[MobilePhone] = @MobilePhone,"
                SqlUpdate = SqlUpdate & "[PhoneWork] = @PhoneWork,"
                SqlUpdate = SqlUpdate & "[PhoneHome] = @PhoneHome,"
                SqlUpdate = SqlUpdate & "[Fax] = @Fax,"
                SqlUpdate = SqlUpdate & "[Free1] = @Free1,"
                SqlUpdate = SqlUpdate & "[Free2] = @Free2,"
                SqlUpdate = SqlUpdate & "[Free3] = @Free3,"
                SqlUpdate = SqlUpdate & "[Free4] = @Free4,"
                SqlUpdate = SqlUpdate & "[Free5] = @Free5,"
                SqlUpdate = SqlUpdate & "[WebsiteProf] = @WebsiteProf,"
                SqlUpdate = SqlUpdate & "[WebsiteHome] = @WebsiteHome,"
                SqlUpdate = SqlUpdate & "[CompanyName] = @CompanyName,"
                SqlUpdate = SqlUpdate & "[JobTitle] = @JobTitle,"
                SqlUpdate = SqlUpdate & "[DefaultValue] = @DefaultValue"

            Else  ' SQLSTRING

                SqlUpdate = SqlUpdate & "[Logon] = ?,"
                SqlUpdate = SqlUpdate & "[Name] = ?,"
                SqlUpdate = SqlUpdate & "[FirstName] = ?,"
                SqlUpdate = SqlUpdate & "[PassWord] = ?,"
                SqlUpdate = SqlUpdate & "[UserGroupID] = ?,"
                SqlUpdate = SqlUpdate & "[Fixed] = ?,"
                SqlUpdate = SqlUpdate & "[Email] = ?,"
                SqlUpdate = SqlUpdate & "[SecondEmail] = ?,"
                SqlUpdate = SqlUpdate & "[Street] = ?,"
                SqlUpdate = SqlUpdate & "[Zip] = ?,"
                SqlUpdate = SqlUpdate & "[City] = ?,"
                SqlUpdate = SqlUpdate & "[State] = ?,"
                SqlUpdate = SqlUpdate & "[Country] = ?,"
                SqlUpdate = SqlUpdate & "[MobilePhone] = ?,"
                SqlUpdate = SqlUpdate & "[PhoneWork] = ?,"
                SqlUpdate = SqlUpdate & "[PhoneHome] = ?,"
                SqlUpdate = SqlUpdate & "[Fax] = ?,"
                SqlUpdate = SqlUpdate & "[Free1] = ?,"
                SqlUpdate = SqlUpdate & "[Free2] = ?,"
                SqlUpdate = SqlUpdate & "[Free3] = ?,"
                SqlUpdate = SqlUpdate & "[Free4] = ?,"
                SqlUpdate = SqlUpdate & "[Free5] = ?,"
                SqlUpdate = SqlUpdate & "[WebsiteProf] = ?,"
                SqlUpdate = SqlUpdate & "[WebsiteHome] = ?,"
                SqlUpdate = SqlUpdate & "[CompanyName] = ?,"
                SqlUpdate = SqlUpdate & "[JobTitle] = ?,"
                SqlUpdate = SqlUpdate & "[DefaultValue] = ?"

            End If

            If ClsGlobal.IsSqlServer() = False Then
                SqlUpdate = SqlUpdate & " Where [UserID] = @UserID"
            Else
                SqlUpdate = SqlUpdate & " Where [UserID] = ?"
            End If

            ' The OleDb provider binds parameters by their position in the Parameters collection,
            ' not by name, so the Add calls below must follow the order of the columns in the text
            ' above.
            SqlCommand = New OleDb.OleDbCommand(SqlUpdate, SqlConnection)

            ' Each Size matches the length limit that CheckData enforces for the same column, for
            ' example 20 for Logon and 150 for Email.
            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Logon", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("Logon").Size = 20
            ' An empty string is stored as DBNull rather than as ""; Fetch skips DBNull columns,
            ' so the property comes back as "" after a round trip.
            If Logon <> "" Then
                SqlCommand.Parameters("Logon").Value = Logon
            Else
                SqlCommand.Parameters("Logon").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("Name").Size = 100
            If Name <> "" Then
                SqlCommand.Parameters("Name").Value = Name
            Else
                SqlCommand.Parameters("Name").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("FirstName", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("FirstName").Size = 50
            If FirstName <> "" Then
                SqlCommand.Parameters("FirstName").Value = FirstName
            Else
                SqlCommand.Parameters("FirstName").Value = System.DBNull.Value
            End If

            ' The encrypted text is what is written, so an empty result from the encryption is
            ' stored as DBNull.
            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("PassWord", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("PassWord").Size = 50
            If EncryptedPassWord <> "" Then
                SqlCommand.Parameters("PassWord").Value = EncryptedPassWord
            Else
                SqlCommand.Parameters("PassWord").Value = System.DBNull.Value
            End If

            ' Guid and Boolean values are always written as they are; an unset UserGroupID is
            ' stored as Guid.Empty, not as DBNull.
            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("UserGroupID", OleDb.OleDbType.Guid, 8, "UserGroupID"))
            SqlCommand.Parameters("UserGroupID").Value = UserGroupID

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Fixed", OleDb.OleDbType.Boolean))
            SqlCommand.Parameters("Fixed").Value = Fixed

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Email", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("Email").Size = 150
            If Email <> "" Then
                SqlCommand.Parameters("Email").Value = Email
            Else
                SqlCommand.Parameters("Email").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("SecondEmail", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("SecondEmail").Size = 50
            If SecondEmail <> "" Then
                SqlCommand.Parameters("SecondEmail").Value = SecondEmail
            Else
                SqlCommand.Parameters("SecondEmail").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Street", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("Street").Size = 50
            If Street <> "" Then
                SqlCommand.Parameters("Street").Value = Street
            Else
                SqlCommand.Parameters("Street").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Zip", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("Zip").Size = 20
            If Zip <> "" Then
                SqlCommand.Parameters("Zip").Value = Zip
            Else
                SqlCommand.Parameters("Zip").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("City", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("City").Size = 100
            If City <> "" Then
                SqlCommand.Parameters("City").Value = City
            Else
                SqlCommand.Parameters("City").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("State", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("State").Size = 50
            If State <> "" Then
                SqlCommand.Parameters("State").Value = State
            Else
                SqlCommand.Parameters("State").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Country", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("Country").Size = 75
            If Country <> "" Then
                SqlCommand.Parameters("Country").Value = Country
            Else
                SqlCommand.Parameters("Country").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("MobilePhone", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("MobilePhone").Size = 50
            If MobilePhone <> "" Then
                SqlCommand.Parameters("MobilePhone").Value = MobilePhone
            Else
                SqlCommand.Parameters("MobilePhone").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("PhoneWork", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("PhoneWork").Size = 50
            If PhoneWork <> "" Then
                SqlCommand.Parameters("PhoneWork").Value = PhoneWork
            Else
                SqlCommand.Parameters("PhoneWork").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("PhoneHome", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("PhoneHome").Size = 50
            If PhoneHome <> "" Then
                SqlCommand.Parameters("PhoneHome").Value = PhoneHome
            Else
                SqlCommand.Parameters("PhoneHome").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Fax", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("Fax").Size = 50
            If Fax <> "" Then
                SqlCommand.Parameters("Fax").Value = Fax
            Else
                SqlCommand.Parameters("Fax").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Free1", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("Free1").Size = 50
            If Free1 <> "" Then
                SqlCommand.Parameters("Free1").Value = Free1
            Else
                SqlCommand.Parameters("Free1").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Free2", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("Free2").Size = 50
            If Free2 <> "" Then
                SqlCommand.Parameters("Free2").Value = Free2
            Else
                SqlCommand.Parameters("Free2").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Free3", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("Free3").Size = 50
            If Free3 <> "" Then
                SqlCommand.Parameters("Free3").Value = Free3
            Else
                SqlCommand.Parameters("Free3").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Free4", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("Free4").Size = 50
            If Free4 <> "" Then
                SqlCommand.Parameters("Free4").Value = Free4
            Else
                SqlCommand.Parameters("Free4").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Free5", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("Free5").Size = 50
            If Free5 <> "" Then
                SqlCommand.Parameters("Free5").Value = Free5
            Else
                SqlCommand.Parameters("Free5").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("WebsiteProf", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("WebsiteProf").Size = 50
            If WebsiteProf <> "" Then
                SqlCommand.Parameters("WebsiteProf").Value = WebsiteProf
            Else
                SqlCommand.Parameters("WebsiteProf").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("WebsiteHome", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("WebsiteHome").Size = 50
            If WebsiteHome <> "" Then
                SqlCommand.Parameters("WebsiteHome").Value = WebsiteHome
            Else
                SqlCommand.Parameters("WebsiteHome").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("CompanyName", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("CompanyName").Size = 50
            If CompanyName <> "" Then
                SqlCommand.Parameters("CompanyName").Value = CompanyName
            Else
                SqlCommand.Parameters("CompanyName").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("JobTitle", OleDb.OleDbType.VarWChar))
            SqlCommand.Parameters("JobTitle").Size = 50
            If JobTitle <> "" Then
                SqlCommand.Parameters("JobTitle").Value = JobTitle
            Else
                SqlCommand.Parameters("JobTitle").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("DefaultValue", OleDb.OleDbType.Boolean))
            SqlCommand.Parameters("DefaultValue").Value = DefaultValue

            ' UserID is added last because its placeholder is the last one, in the Where clause.
            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("UserID", OleDb.OleDbType.Guid, 8, "UserID"))
            SqlCommand.Parameters("UserID").Value = UserID

            ' When no row has this UserID the statement changes nothing and the method still
            ' returns True.
            SqlCommand.ExecuteNonQuery()

            Update = True

        Catch SqlException As OleDb.OleDbException
            ' Returns False and keeps the provider's message for the caller.
            Update = False
            ErrorMessage = SqlException.Message()
        End Try

        ' Runs after both the success and the OleDbException path.
        Closeconnection()

    End Function
#End Region

#Region "Add New"
    ''' <summary>
    ''' Inserts the properties as a new Users row; the key comes from the UserID property when
    ''' NoNewGuid is set, otherwise a new Guid is generated and stored back into UserID.
    ''' </summary>
    Public Function AddNew() As Boolean
        ' As in Update, a validation failure returns before DefaultRestore and before any
        ' connection is opened.
        If Not CheckData() Then Return False
        DefaultRestore()

        Dim Crypto As New CommonLib.CryptoCore
        Dim EncryptedPassWord As String = Crypto.EncryptString(PassWord)

        ' OpenConnection runs outside any Try, so a failure to connect is thrown to the caller
        ' instead of becoming a False result.
        OpenConnection()

        Dim SqlInsert As String

        SqlInsert = "Insert Into Users (  [UserID],  [Logon],  [Name],  [FirstName],  [PassWord],  [UserGroupID],  [Fixed],  [Email],  [SecondEmail],  [Street],  [Zip],  [City],  [State],  [Country],  [MobilePhone],  [PhoneWork],  [PhoneHome],  [Fax],  [Free1],  [Free2],  [Free3],  [Free4],  [Free5],  [WebsiteProf],  [WebsiteHome],  [CompanyName],  [JobTitle],  [DefaultValue])"

        If ClsGlobal.IsSqlServer() = False Then
            SqlInsert = SqlInsert & "Values ( @UserID ,  @Logon ,  @Name ,  @FirstName ,  @PassWord ,  @UserGroupID ,  @Fixed ,  @Email ,  @SecondEmail ,  @Street ,  @Zip ,  @City ,  @State ,  @Country ,  @MobilePhone ,  @PhoneWork ,  @PhoneHome ,  @Fax ,  @Free1 ,  @Free2 ,  @Free3 ,  @Free4 ,  @Free5 ,  @WebsiteProf ,  @WebsiteHome ,  @CompanyName ,  @JobTitle ,  @DefaultValue )"
        Else  ' SQLSTRING
            ' Twenty-eight question marks, one per column listed in the insert text, in the same
            ' order.
            SqlInsert = SqlInsert & "Values ( ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?)"
        End If

        ' Parameters bind by position, so the Add calls below follow the column list, starting
        ' with UserID.
        Dim SqlCommand As New OleDb.OleDbCommand(SqlInsert, SqlConnection)

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("UserID", OleDb.OleDbType.Guid, 8, "UserID"))
        ' With NoNewGuid the caller's UserID is inserted as given, so reusing a key that already
        ' exists lets the database reject the insert and return False.
        If NoNewGuid Then
            SqlCommand.Parameters("UserID").Value = UserID
        Else
            ' The generated key is copied into UserID before the insert runs, so after a success
            ' Update, Delete or Fetch address the new row; after a failure UserID still holds the
            ' unused key.
            Dim tmpGuid As Guid = Guid.NewGuid()
            SqlCommand.Parameters("UserID").Value = tmpGuid
            Me.UserID = tmpGuid
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Logon", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("Logon").Size = 20
        If Logon <> "" Then
            SqlCommand.Parameters("Logon").Value = Logon
        Else
            SqlCommand.Parameters("Logon").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("Name").Size = 100
        If Name <> "" Then
            SqlCommand.Parameters("Name").Value = Name
        Else
            SqlCommand.Parameters("Name").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("FirstName", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("FirstName").Size = 50
        If FirstName <> "" Then
            SqlCommand.Parameters("FirstName").Value = FirstName
        Else
            SqlCommand.Parameters("FirstName").Value = System.DBNull.Value
        End If

        ' Stores the encrypted text computed above, not the plain PassWord.
        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("PassWord", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("PassWord").Size = 50
        If EncryptedPassWord <> "" Then
            SqlCommand.Parameters("PassWord").Value = EncryptedPassWord
        Else
            SqlCommand.Parameters("PassWord").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("UserGroupID", OleDb.OleDbType.Guid, 8, "UserGroupID"))
        SqlCommand.Parameters("UserGroupID").Value = UserGroupID

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Fixed", OleDb.OleDbType.Boolean))
        SqlCommand.Parameters("Fixed").Value = Fixed

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Email", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("Email").Size = 150
        If Email <> "" Then
            SqlCommand.Parameters("Email").Value = Email
        Else
            SqlCommand.Parameters("Email").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("SecondEmail", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("SecondEmail").Size = 50
        If SecondEmail <> "" Then
            SqlCommand.Parameters("SecondEmail").Value = SecondEmail
        Else
            SqlCommand.Parameters("SecondEmail").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Street", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("Street").Size = 50
        If Street <> "" Then
            SqlCommand.Parameters("Street").Value = Street
        Else
            SqlCommand.Parameters("Street").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Zip", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("Zip").Size = 20
        If Zip <> "" Then
            SqlCommand.Parameters("Zip").Value = Zip
        Else
            SqlCommand.Parameters("Zip").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("City", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("City").Size = 100
        If City <> "" Then
            SqlCommand.Parameters("City").Value = City
        Else
            SqlCommand.Parameters("City").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("State", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("State").Size = 50
        If State <> "" Then
            SqlCommand.Parameters("State").Value = State
        Else
            SqlCommand.Parameters("State").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Country", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("Country").Size = 75
        If Country <> "" Then
            SqlCommand.Parameters("Country").Value = Country
        Else
            SqlCommand.Parameters("Country").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("MobilePhone", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("MobilePhone").Size = 50
        If MobilePhone <> "" Then
            SqlCommand.Parameters("MobilePhone").Value = MobilePhone
        Else
            SqlCommand.Parameters("MobilePhone").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("PhoneWork", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("PhoneWork").Size = 50
        If PhoneWork <> "" Then
            SqlCommand.Parameters("PhoneWork").Value = PhoneWork
        Else
            SqlCommand.Parameters("PhoneWork").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("PhoneHome", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("PhoneHome").Size = 50
        If PhoneHome <> "" Then
            SqlCommand.Parameters("PhoneHome").Value = PhoneHome
        Else
            SqlCommand.Parameters("PhoneHome").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Fax", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("Fax").Size = 50
        If Fax <> "" Then
            SqlCommand.Parameters("Fax").Value = Fax
        Else
            SqlCommand.Parameters("Fax").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Free1", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("Free1").Size = 50
        If Free1 <> "" Then
            SqlCommand.Parameters("Free1").Value = Free1
        Else
            SqlCommand.Parameters("Free1").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Free2", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("Free2").Size = 50
        If Free2 <> "" Then
            SqlCommand.Parameters("Free2").Value = Free2
        Else
            SqlCommand.Parameters("Free2").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Free3", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("Free3").Size = 50
        If Free3 <> "" Then
            SqlCommand.Parameters("Free3").Value = Free3
        Else
            SqlCommand.Parameters("Free3").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Free4", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("Free4").Size = 50
        If Free4 <> "" Then
            SqlCommand.Parameters("Free4").Value = Free4
        Else
            SqlCommand.Parameters("Free4").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Free5", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("Free5").Size = 50
        If Free5 <> "" Then
            SqlCommand.Parameters("Free5").Value = Free5
        Else
            SqlCommand.Parameters("Free5").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("WebsiteProf", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("WebsiteProf").Size = 50
        If WebsiteProf <> "" Then
            SqlCommand.Parameters("WebsiteProf").Value = WebsiteProf
        Else
            SqlCommand.Parameters("WebsiteProf").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("WebsiteHome", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("WebsiteHome").Size = 50
        If WebsiteHome <> "" Then
            SqlCommand.Parameters("WebsiteHome").Value = WebsiteHome
        Else
            SqlCommand.Parameters("WebsiteHome").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("CompanyName", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("CompanyName").Size = 50
        If CompanyName <> "" Then
            SqlCommand.Parameters("CompanyName").Value = CompanyName
        Else
            SqlCommand.Parameters("CompanyName").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("JobTitle", OleDb.OleDbType.VarWChar))
        SqlCommand.Parameters("JobTitle").Size = 50
        If JobTitle <> "" Then
            SqlCommand.Parameters("JobTitle").Value = JobTitle
        Else
            SqlCommand.Parameters("JobTitle").Value = System.DBNull.Value
        End If

        SqlCommand.Parameters.Add(New OleDb.OleDbParameter("DefaultValue", OleDb.OleDbType.Boolean))
        SqlCommand.Parameters("DefaultValue").Value = DefaultValue

        ' Only the execution is guarded; errors raised while building the command are thrown to
        ' the caller.
        Try
            SqlCommand.ExecuteNonQuery()
            AddNew = True
        Catch SqlException As OleDb.OleDbException
            ' The message is kept in a local and again in ErrorMessage, which is what callers
            ' read.
            Dim dumm As String
            dumm = SqlException.Message()
            AddNew = False
            ErrorMessage = SqlException.Message()

        End Try

        ' Reached after both the success path and a caught OleDbException.
        Closeconnection()

    End Function
#End Region

#Region "Fetch"
    ''' <summary>
    ''' Loads the row with the given key into the properties; returns True only when exactly one row
    ''' matches.
    ''' </summary>
    Public Function Fetch(ByVal UserID As Guid) As Boolean

        Try

            ' Clearing first means that any column that is DBNull in the database leaves its
            ' property at the Clear value, "" for strings, False or Guid.Empty.
            Clear()
            OpenConnection()

            Dim SqlCommand As New OleDb.OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            ' The requested key is kept even when no row is found, so after a False result UserID
            ' still holds the value that was asked for while every other property is cleared.
            _UserID = UserID

            Dim SqlSelect As String

            If ClsGlobal.IsSqlServer() = False Then
                SqlSelect = "Select * " & _
                            "From Users " & _
                            "where " & _
                            vbTab & vbTab & "UserID = @UserID"
            Else  ' SQLSTRING
                SqlSelect = "Select * " & _
                            "From Users " & _
                            "where " & _
                            vbTab & vbTab & "UserID = ?"
            End If

            ' The command built above is replaced here; only this one is executed.
            SqlCommand = New OleDb.OleDbCommand(SqlSelect, SqlConnection)

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("UserID", OleDb.OleDbType.Guid, 8, "UserID"))
            SqlCommand.Parameters("UserID").Value = UserID

            Dim SqlAdapter As New OleDb.OleDbDataAdapter(SqlCommand)
            Dim SqlDataSet As New DataSet
            Dim SqlDataView As DataView

            SqlAdapter.Fill(SqlDataSet)

            If SqlDataSet.Tables.Count > 0 Then

                SqlDataView = SqlDataSet.Tables(0).DefaultView

                ' Zero rows, or more than one row with the same key, both give False, with the
                ' properties left as Clear set them.
                If SqlDataView.Count = 1 Then

                    With SqlDataView
                        ' The key is rebuilt from the string form produced by GuidConverter, and
                        ' the same is done for UserGroupID below.
                        If Not IsDBNull(.Item(0).Item("UserID")) Then
                            Dim gconv As New System.ComponentModel.GuidConverter
                            Me.UserID = New Guid(gconv.ConvertToString(.Item(0).Item("UserID")))
                        End If
                        ' Each column is copied only when not DBNull; otherwise the property keeps
                        ' its cleared value.
                        If Not IsDBNull(.Item(0).Item("Logon")) Then
                            Me.Logon = .Item(0).Item("Logon")
                        End If
                        If Not IsDBNull(.Item(0).Item("Name")) Then
                            Me.Name = .Item(0).Item("Name")
                        End If
                        If Not IsDBNull(.Item(0).Item("FirstName")) Then
                            Me.FirstName = .Item(0).Item("FirstName")
                        End If
                        If Not IsDBNull(.Item(0).Item("PassWord")) Then
                            Me.PassWord = .Item(0).Item("PassWord")
                        End If
                        If Not IsDBNull(.Item(0).Item("UserGroupID")) Then
                            Dim gconv As New System.ComponentModel.GuidConverter
                            Me.UserGroupID = New Guid(gconv.ConvertToString(.Item(0).Item("UserGroupID")))
                        End If
                        If Not IsDBNull(.Item(0).Item("Fixed")) Then
                            Me.Fixed = .Item(0).Item("Fixed")
                        End If
                        If Not IsDBNull(.Item(0).Item("Email")) Then
                            Me.Email = .Item(0).Item("Email")
                        End If
                        If Not IsDBNull(.Item(0).Item("SecondEmail")) Then
                            Me.SecondEmail = .Item(0).Item("SecondEmail")
                        End If
                        If Not IsDBNull(.Item(0).Item("Street")) Then
                            Me.Street = .Item(0).Item("Street")
                        End If
                        If Not IsDBNull(.Item(0).Item("Zip")) Then
                            Me.Zip = .Item(0).Item("Zip")
                        End If
                        If Not IsDBNull(.Item(0).Item("City")) Then
                            Me.City = .Item(0).Item("City")
                        End If
                        If Not IsDBNull(.Item(0).Item("State")) Then
                            Me.State = .Item(0).Item("State")
                        End If
                        If Not IsDBNull(.Item(0).Item("Country")) Then
                            Me.Country = .Item(0).Item("Country")
                        End If
                        If Not IsDBNull(.Item(0).Item("MobilePhone")) Then
                            Me.MobilePhone = .Item(0).Item("MobilePhone")
                        End If
                        If Not IsDBNull(.Item(0).Item("PhoneWork")) Then
                            Me.PhoneWork = .Item(0).Item("PhoneWork")
                        End If
                        If Not IsDBNull(.Item(0).Item("PhoneHome")) Then
                            Me.PhoneHome = .Item(0).Item("PhoneHome")
                        End If
                        If Not IsDBNull(.Item(0).Item("Fax")) Then
                            Me.Fax = .Item(0).Item("Fax")
                        End If
                        If Not IsDBNull(.Item(0).Item("Free1")) Then
                            Me.Free1 = .Item(0).Item("Free1")
                        End If
                        If Not IsDBNull(.Item(0).Item("Free2")) Then
                            Me.Free2 = .Item(0).Item("Free2")
                        End If
                        If Not IsDBNull(.Item(0).Item("Free3")) Then
                            Me.Free3 = .Item(0).Item("Free3")
                        End If
                        If Not IsDBNull(.Item(0).Item("Free4")) Then
                            Me.Free4 = .Item(0).Item("Free4")
                        End If
                        If Not IsDBNull(.Item(0).Item("Free5")) Then
                            Me.Free5 = .Item(0).Item("Free5")
                        End If
                        If Not IsDBNull(.Item(0).Item("WebsiteProf")) Then
                            Me.WebsiteProf = .Item(0).Item("WebsiteProf")
                        End If
                        If Not IsDBNull(.Item(0).Item("WebsiteHome")) Then
                            Me.WebsiteHome = .Item(0).Item("WebsiteHome")
                        End If
                        If Not IsDBNull(.Item(0).Item("CompanyName")) Then
                            Me.CompanyName = .Item(0).Item("CompanyName")
                        End If
                        If Not IsDBNull(.Item(0).Item("JobTitle")) Then
                            Me.JobTitle = .Item(0).Item("JobTitle")
                        End If
                        If Not IsDBNull(.Item(0).Item("DefaultValue")) Then
                            Me.DefaultValue = .Item(0).Item("DefaultValue")
                        End If

                        ' Decrypts what AddNew and Update encrypted; an empty password is not
                        ' passed to DecryptString.
                        Dim Crypto As New CommonLib.CryptoCore
                        If PassWord <> "" Then
                            PassWord = Crypto.DecryptString(PassWord)
                        End If

                    End With  'sqldataview


                    Fetch = True

                Else
                    ' With no result table at all, Fetch is never assigned and returns the Boolean
                    ' default, False.
                    Fetch = False
                End If
            End If

        Catch SqlException As OleDb.OleDbException
            ' Only OleDbException is handled; other exceptions, such as a decryption failure,
            ' propagate, and Closeconnection below is then skipped.
            ErrorMessage = SqlException.Message()
            Fetch = False
        End Try

        Closeconnection()

    End Function
#End Region

    ''' <summary>
    ''' Keeps at most one default user: when this object is flagged as default, DefaultValue is
    ''' cleared on every row before the object is saved.
    ''' </summary>
    Public Sub DefaultRestore()
        If DefaultValue Then
            ' The statement goes through ClsGlobal.QueryNoView with this object's connection
            ' string, not through SqlConnection.
            ClsGlobal.QueryNoView("Update Users set DefaultValue = 0 ", ConnectionStringDatabase)
        End If
    End Sub

    ''' <summary>
    ''' Checks each string property against its column length in a fixed order and stops at the
    ''' first field that is too long, putting its message into ErrorMessage; a 21-character Logon,
    ''' for example, returns False with the Logon message.
    ''' </summary>
    Public Function CheckData() As Boolean
        ' The property getters turn Nothing into "", so .Length here never meets a null string.
        If Logon.Length > 20 Then
            ErrorMessage = "Logon can have maximum 20 characters"
            Return False
        End If
        If Name.Length > 100 Then
            ErrorMessage = "Name can have maximum 100 characters"
            Return False
        End If
        If FirstName.Length > 50 Then
            ErrorMessage = "FirstName can have maximum 50 characters"
            Return False
        End If
        If PassWord.Length > 50 Then
            ErrorMessage = "PassWord can have maximum 50 characters"
            Return False
        End If
        If Email.Length > 150 Then
            ErrorMessage = "Email can have maximum 150 characters"
            Return False
        End If
        If SecondEmail.Length > 50 Then
            ErrorMessage = "SecondEmail can have maximum 50 characters"
            Return False
        End If
        If Street.Length > 50 Then
            ErrorMessage = "Street can have maximum 50 characters"
            Return False
        End If
        If Zip.Length > 20 Then
            ErrorMessage = "Zip can have maximum 20 characters"
            Return False
        End If
        If City.Length > 100 Then
            ErrorMessage = "City can have maximum 100 characters"
            Return False
        End If
        If State.Length > 50 Then
            ErrorMessage = "State can have maximum 50 characters"
            Return False
        End If
        If Country.Length > 75 Then
            ErrorMessage = "Country can have maximum 75 characters"
            Return False
        End If
        If MobilePhone.Length > 50 Then
            ErrorMessage = "MobilePhone can have maximum 50 characters"
            Return False
        End If
        If PhoneWork.Length > 50 Then
            ErrorMessage = "PhoneWork can have maximum 50 characters"
            Return False
        End If
        If PhoneHome.Length > 50 Then
            ErrorMessage = "PhoneHome can have maximum 50 characters"
            Return False
        End If
        If Fax.Length > 50 Then
            ErrorMessage = "Fax can have maximum 50 characters"
            Return False
        End If
        If Free1.Length > 50 Then
            ErrorMessage = "Free1 can have maximum 50 characters"
            Return False
        End If
        If Free2.Length > 50 Then
            ErrorMessage = "Free2 can have maximum 50 characters"
            Return False
        End If
        If Free3.Length > 50 Then
            ErrorMessage = "Free3 can have maximum 50 characters"
            Return False
        End If
        If Free4.Length > 50 Then
            ErrorMessage = "Free4 can have maximum 50 characters"
            Return False
        End If
        If Free5.Length > 50 Then
            ErrorMessage = "Free5 can have maximum 50 characters"
            Return False
        End If
        If WebsiteProf.Length > 50 Then
            ErrorMessage = "WebsiteProf can have maximum 50 characters"
            Return False
        End If
        If WebsiteHome.Length > 50 Then
            ErrorMessage = "WebsiteHome can have maximum 50 characters"
            Return False
        End If
        If CompanyName.Length > 50 Then
            ErrorMessage = "CompanyName can have maximum 50 characters"
            Return False
        End If
        If JobTitle.Length > 50 Then
            ErrorMessage = "JobTitle can have maximum 50 characters"
            Return False
        End If

        ' Guid and Boolean properties have no checks; only string lengths are validated.
        Return True
    End Function

#Region "Properties"
    ''' <summary>
    ''' UserID and UserGroupID default to Guid.Empty, which Clear also assigns.
    ''' </summary>
    Public Property UserID() As Guid
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Guid)
            _UserID = Value
        End Set
    End Property

    ''' <summary>
    ''' Every string property follows this pattern: the getter turns a stored Nothing into "" before
    ''' returning, so callers and CheckData always see a string.
    ''' </summary>
    Public Property Logon() As String
        Get
            ' In Visual Basic comparing a string with Nothing is true for both Nothing and "", so
            ' this branch also runs for an empty string and simply stores "" again.
            If _Logon = Nothing Then
                _Logon = ""
            End If
            Return _Logon
        End Get
        Set(ByVal Value As String)
            _Logon = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            If _Name = Nothing Then
                _Name = ""
            End If
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property FirstName() As String
        Get
            If _FirstName = Nothing Then
                _FirstName = ""
            End If
            Return _FirstName
        End Get
        Set(ByVal Value As String)
            _FirstName = Value
        End Set
    End Property

    Public Property PassWord() As String
        Get
            If _PassWord = Nothing Then
                _PassWord = ""
            End If
            Return _PassWord
        End Get
        Set(ByVal Value As String)
            _PassWord = Value
        End Set
    End Property

    ''' <summary>
    ''' Written as given by AddNew and Update, including Guid.Empty when no group is set.
    ''' </summary>
    Public Property UserGroupID() As Guid
        Get
            Return _UserGroupID
        End Get
        Set(ByVal Value As Guid)
            _UserGroupID = Value
        End Set
    End Property

    ''' <summary>
    ''' Written to the Fixed column by AddNew and Update; nothing else in this code reads it.
    ''' </summary>
    Public Property Fixed() As Boolean
        Get
            Return _Fixed
        End Get
        Set(ByVal Value As Boolean)
            _Fixed = Value
        End Set
    End Property

    Public Property Email() As String
        Get
            If _Email = Nothing Then
                _Email = ""
            End If
            Return _Email
        End Get
        Set(ByVal Value As String)
            _Email = Value
        End Set
    End Property

    Public Property SecondEmail() As String
        Get
            If _SecondEmail = Nothing Then
                _SecondEmail = ""
            End If
            Return _SecondEmail
        End Get
        Set(ByVal Value As String)
            _SecondEmail = Value
        End Set
    End Property

    Public Property Street() As String
        Get
            If _Street = Nothing Then
                _Street = ""
            End If
            Return _Street
        End Get
        Set(ByVal Value As String)
            _Street = Value
        End Set
    End Property

    Public Property Zip() As String
        Get
            If _Zip = Nothing Then
                _Zip = ""
            End If
            Return _Zip
        End Get
        Set(ByVal Value As String)
            _Zip = Value
        End Set
    End Property

    Public Property City() As String
        Get
            If _City = Nothing Then
                _City = ""
            End If
            Return _City
        End Get
        Set(ByVal Value As String)
            _City = Value
        End Set
    End Property

    Public Property State() As String
        Get
            If _State = Nothing Then
                _State = ""
            End If
            Return _State
        End Get
        Set(ByVal Value As String)
            _State = Value
        End Set
    End Property

    Public Property Country() As String
        Get
            If _Country = Nothing Then
                _Country = ""
            End If
            Return _Country
        End Get
        Set(ByVal Value As String)
            _Country = Value
        End Set
    End Property

    Public Property MobilePhone() As String
        Get
            If _MobilePhone = Nothing Then
                _MobilePhone = ""
            End If
            Return _MobilePhone
        End Get
        Set(ByVal Value As String)
            _MobilePhone = Value
        End Set
    End Property

    Public Property PhoneWork() As String
        Get
            If _PhoneWork = Nothing Then
                _PhoneWork = ""
            End If
            Return _PhoneWork
        End Get
        Set(ByVal Value As String)
            _PhoneWork = Value
        End Set
    End Property

    Public Property PhoneHome() As String
        Get
            If _PhoneHome = Nothing Then
                _PhoneHome = ""
            End If
            Return _PhoneHome
        End Get
        Set(ByVal Value As String)
            _PhoneHome = Value
        End Set
    End Property

    Public Property Fax() As String
        Get
            If _Fax = Nothing Then
                _Fax = ""
            End If
            Return _Fax
        End Get
        Set(ByVal Value As String)
            _Fax = Value
        End Set
    End Property

    Public Property Free1() As String
        Get
            If _Free1 = Nothing Then
                _Free1 = ""
            End If
            Return _Free1
        End Get
        Set(ByVal Value As String)
            _Free1 = Value
        End Set
    End Property

    Public Property Free2() As String
        Get
            If _Free2 = Nothing Then
                _Free2 = ""
            End If
            Return _Free2
        End Get
        Set(ByVal Value As String)
            _Free2 = Value
        End Set
    End Property

    Public Property Free3() As String
        Get
            If _Free3 = Nothing Then
                _Free3 = ""
            End If
            Return _Free3
        End Get
        Set(ByVal Value As String)
            _Free3 = Value
        End Set
    End Property

    Public Property Free4() As String
        Get
            If _Free4 = Nothing Then
                _Free4 = ""
            End If
            Return _Free4
        End Get
        Set(ByVal Value As String)
            _Free4 = Value
        End Set
    End Property

    Public Property Free5() As String
        Get
            If _Free5 = Nothing Then
                _Free5 = ""
            End If
            Return _Free5
        End Get
        Set(ByVal Value As String)
            _Free5 = Value
        End Set
    End Property

    Public Property WebsiteProf() As String
        Get
            If _WebsiteProf = Nothing Then
                _WebsiteProf = ""
            End If
            Return _WebsiteProf
        End Get
        Set(ByVal Value As String)
            _WebsiteProf = Value
        End Set
    End Property

    Public Property WebsiteHome() As String
        Get
            If _WebsiteHome = Nothing Then
                _WebsiteHome = ""
            End If
            Return _WebsiteHome
        End Get
        Set(ByVal Value As String)
            _WebsiteHome = Value
        End Set
    End Property

    Public Property CompanyName() As String
        Get
            If _CompanyName = Nothing Then
                _CompanyName = ""
            End If
            Return _CompanyName
        End Get
        Set(ByVal Value As String)
            _CompanyName = Value
        End Set
    End Property

    Public Property JobTitle() As String
        Get
            If _JobTitle = Nothing Then
                _JobTitle = ""
            End If
            Return _JobTitle
        End Get
        Set(ByVal Value As String)
            _JobTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' When True at save time, DefaultRestore first clears the flag on every row, so the saved user
    ''' becomes the only default.
    ''' </summary>
    Public Property DefaultValue() As Boolean
        Get
            Return _DefaultValue
        End Get
        Set(ByVal Value As Boolean)
            _DefaultValue = Value
        End Set
    End Property

#End Region

#Region "BeforeUpdate"
    ''' <summary>
    ''' Gives True without any checks.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean
        BeforeUpdate = True
    End Function
#End Region

#Region "DeleteAll"
    ''' <summary>
    ''' Removes every row of Users, since the statement has no Where clause; returns False with
    ''' ErrorMessage set on an OleDbException.
    ''' </summary>
    Public Function DeleteAll() As Boolean

        Try

            OpenConnection()
            Dim SqlDelete As String
            Dim SqlCommand As OleDb.OleDbCommand

            ' The cached GlDataView is not refreshed here; call ResetList to see the empty table.
            SqlDelete = "Delete From Users "

            SqlCommand = New OleDb.OleDbCommand(SqlDelete, SqlConnection)
            SqlCommand.ExecuteNonQuery()

            DeleteAll = True

        Catch SqlException As OleDb.OleDbException
            DeleteAll = False
            ErrorMessage = SqlException.Message()
        End Try

        Closeconnection()

    End Function
#End Region

#Region "Delete"
    ''' <summary>
    ''' Deletes the row whose key equals the UserID property, not a value passed in; deleting a key
    ''' that is not present still returns True.
    ''' </summary>
    Public Function Delete() As Boolean

        Try

            OpenConnection()
            Dim SqlDelete As String
            Dim SqlCommand As OleDb.OleDbCommand

            SqlDelete = "Delete From Users Where "

            If ClsGlobal.IsSqlServer() = False Then
                SqlDelete = SqlDelete & " UserID = @UserID"
            Else
                SqlDelete = SqlDelete & " UserID = ?"
            End If

            SqlCommand = New OleDb.OleDbCommand(SqlDelete, SqlConnection)

            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("UserID", OleDb.OleDbType.Guid, 8, "UserID"))
            ' The key is the only parameter, so positional binding matches either placeholder
            ' style.
            SqlCommand.Parameters("UserID").Value = UserID

            SqlCommand.ExecuteNonQuery()

            Delete = True

        Catch SqlException As OleDb.OleDbException
            Delete = False
            ErrorMessage = SqlException.Message()
        End Try

        Closeconnection()

    End Function
#End Region

#Region "New ID"
    ''' <summary>
    ''' Reads the largest UserID and converts it to Int32; any exception is swallowed and the result
    ''' is then the Long default, 0.
    ''' </summary>
    Private Function GetNewId() As Long

        Try

            OpenConnection()

            Dim SqlCommand As New OleDb.OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            Dim SqlSelect As String = "Select Max(UserID) as MaxID From Users"

            SqlCommand = New OleDb.OleDbCommand(SqlSelect, SqlConnection)

            Dim SqlAdapter As New OleDb.OleDbDataAdapter(SqlCommand)
            Dim SqlDataSet As New DataSet
            Dim SqlDataView As DataView

            SqlAdapter.Fill(SqlDataSet)

            If SqlDataSet.Tables.Count > 0 Then

                SqlDataView = SqlDataSet.Tables(0).DefaultView

                If SqlDataView.Count = 1 Then
                    ' Max always gives one row, so this branch runs whenever the query succeeds.
                    GetNewId = System.Convert.ToInt32(SqlDataView(0).Item("MaxID"))
                Else
                    ' With no result table the function is not assigned and returns 0 as well.
                    GetNewId = 0
                End If
            End If

        Catch

        End Try

        Closeconnection()

    End Function
#End Region

    ''' <summary>
    ''' Loads the first user from the cached list, or when the table is empty inserts a new row from
    ''' the current property values and returns the insert result.
    ''' </summary>
    Public Function FetchFirst() As Boolean

        ' Reading DvwUsers runs GetListUsers on first use, so this opens a connection when no list
        ' is cached yet.
        If DvwUsers.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' The key is rebuilt from the text of the first row's UserID column, so the order of
            ' the first row follows the list query, which has no Order By.
            FetchFirst = Me.Fetch(New Guid(DvwUsers(0)("UserID").ToString))
        End If

    End Function

#Region "GetDefaul"
    ''' <summary>
    ''' Hook for field defaults; it is called at the end of Clear and before the insert in
    ''' FetchFirst, and is empty here.
    ''' </summary>
    Public Sub GetDefaulValues()
        'valori di default dei campi

    End Sub
#End Region

#Region "Clear"
    ''' <summary>
    ''' Resets every property to its empty value, then lets GetDefaulValues apply defaults, so any
    ''' default set there wins over the reset.
    ''' </summary>
    Public Sub Clear()

        ' Assigning the key here also makes UserID Guid.Empty until Fetch sets it again.
        UserID = Guid.Empty
        Logon = ""
        Name = ""
        FirstName = ""
        PassWord = ""
        UserGroupID = Guid.Empty
        Fixed = False
        Email = ""
        SecondEmail = ""
        Street = ""
        Zip = ""
        City = ""
        State = ""
        Country = ""
        MobilePhone = ""
        PhoneWork = ""
        PhoneHome = ""
        Fax = ""
        Free1 = ""
        Free2 = ""
        Free3 = ""
        Free4 = ""
        Free5 = ""
        WebsiteProf = ""
        WebsiteHome = ""
        CompanyName = ""
        JobTitle = ""
        DefaultValue = False

        GetDefaulValues()

    End Sub
#End Region

#Region "Save"
    ''' <summary>
    ''' Does nothing; saving goes through Update or AddNew.
    ''' </summary>
    Public Sub SaveAll()
    End Sub
#End Region

#Region "ResetList"
    ''' <summary>
    ''' Reloads the list and replaces the cache, so later DvwUsers reads reflect changes made since
    ''' the last load.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListUsers()
    End Sub
#End Region

#Region "DefaultView"
    ''' <summary>
    ''' Returns the cached user list, loading it through GetListUsers on first read or after the
    ''' cache was set to Nothing.
    ''' </summary>
    Public Property DvwUsers() As DataView
        Get
            ' If GetListUsers returns Nothing, the cache stays empty and the next read queries
            ' again.
            If GlDataView Is Nothing Then
                GlDataView = GetListUsers()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            ' The assigned view is discarded; the setter only shows a message box and the cache
            ' stays as it was.
            MsgBox("Unexpected")
        End Set

    End Property
#End Region

    ''' <summary>
    ''' Sets DefaultValue to False on every row, the same effect as DefaultRestore but through
    ''' SqlConnection and with errors reported in the result.
    ''' </summary>
    Public Function PutDefaultOff() As Boolean

        Try

            OpenConnection()
            Dim SqlUpdate As String
            Dim SqlCommand As OleDb.OleDbCommand

            SqlUpdate = "Update Users  Set"

            SqlUpdate = SqlUpdate & "[DefaultValue] = False"

            ' The Boolean literal is passed through ClsGlobal.AdaptSql with this object's
            ' connection string before execution.
            SqlUpdate = ClsGlobal.AdaptSql(SqlUpdate, ConnectionStringDatabase)
            SqlCommand = New OleDb.OleDbCommand(SqlUpdate, SqlConnection)
            SqlCommand.ExecuteNonQuery()

            PutDefaultOff = True

        Catch SqlException As OleDb.OleDbException
            PutDefaultOff = False
            ErrorMessage = SqlException.Message()
        End Try

        Closeconnection()

    End Function

    ''' <summary>
    ''' Returns the UserID of a row flagged as default, or Guid.Empty when there is none; when
    ''' several rows are flagged, the first one returned by the query wins.
    ''' </summary>
    Public Function GetDefaultID() As Guid

        Try

            OpenConnection()

            Dim SqlCommand As New OleDb.OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            ' The statement goes through ClsGlobal.AdaptSql before it runs, as in PutDefaultOff.
            Dim SqlSelect As String = "Select UserID From Users Where DefaultValue = true "

            SqlSelect = ClsGlobal.AdaptSql(SqlSelect, ConnectionStringDatabase)

            SqlCommand = New OleDb.OleDbCommand(SqlSelect, SqlConnection)

            Dim SqlAdapter As New OleDb.OleDbDataAdapter(SqlCommand)
            Dim SqlDataSet As New DataSet
            Dim SqlDataView As DataView

            SqlAdapter.Fill(SqlDataSet)

            If SqlDataSet.Tables.Count > 0 Then

                SqlDataView = SqlDataSet.Tables(0).DefaultView

                ' Any exception is swallowed by the Catch below, and the function then returns the
                ' Guid default, which is Guid.Empty too.
                If SqlDataView.Count > 0 Then
                    GetDefaultID = SqlDataView(0).Item("UserID")
                Else
                    GetDefaultID = Guid.Empty
                End If
            End If

        Catch

        End Try

        Closeconnection()

    End Function

    ''' <summary>
    ''' Reports whether any row has exactly this logon; a query error is swallowed and gives False,
    ''' the Boolean default.
    ''' </summary>
    Public Function ExistsLogon(ByVal Logon As String) As Boolean

        Try

            OpenConnection()

            Dim SqlCommand As New OleDb.OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            ' A single question-mark placeholder is used for every database type, since one
            ' positional parameter binds the same way in both cases.
            Dim SqlSelect As String = "Select [Logon] From Users where Logon = ?"

            SqlCommand = New OleDb.OleDbCommand(SqlSelect, SqlConnection)
            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("Logon", OleDb.OleDbType.VarWChar))
            ' A Nothing argument is searched as an empty string.
            SqlCommand.Parameters("Logon").Value = If(Logon, "")

            Dim SqlAdapter As New OleDb.OleDbDataAdapter(SqlCommand)
            Dim SqlDataSet As New DataSet
            SqlAdapter.Fill(SqlDataSet)

            ' Counting rows is enough; the returned logon values are not read.
            If SqlDataSet.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If

        Catch

        Finally
            ' Finally runs after the Return statements above, so the connection is handled on
            ' every path.
            Closeconnection()
        End Try

    End Function
    ''' <summary>
    ''' Read by AddNew: True inserts the UserID already set on the object, False makes AddNew
    ''' generate a new key.
    ''' </summary>
    Private _noNewguid As Boolean
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal value As Boolean)
            _noNewguid = value
        End Set
    End Property

End Class
