' Keeps one row of the Search table in private fields and moves it to and from the database
' through OleDb: Fetch loads a row by its Guid key, AddNew and Update write the fields back,
' Delete and DeleteAll remove rows, and GetListSearch fills a cached DataView that DvwSearch and
' FetchFirst read. Every database method calls OpenConnection first and Closeconnection last, and
' whether the connection really closes depends on the shared _forcenew flag. AddNew and Update run
' CheckData and DefaultRestore before writing, and pass PassWord through CryptoCore.EncryptString,
' while Fetch passes the stored value through DecryptString. Failures are reported by a False
' result plus the text in ErrorMessage. ImportDataView copies rows from another view, setting
' NoNewGuid so AddNew keeps the incoming keys.
Imports CommonLib

Public Class ClsSearch

    Public XmlFileName As String

    ''' <summary>
    ''' Cache of the last list result, written by GetListSearch on every call (with or without
    ''' Criteria), by ResetList, and lazily by DvwSearch; after GetListSearch("Checked = True") the
    ''' DvwSearch property returns that filtered view, not the whole table.
    ''' </summary>
    Private GlDataView As DataView

	'//index//
    Private _SearchID As Guid
    ''' <summary>
    ''' String fields start as "" and their property getters also turn Nothing into "", so the
    ''' .Length calls in CheckData and the &lt;&gt; "" tests in AddNew and Update never meet a null
    ''' reference.
    ''' </summary>
    Private _Name As String = ""
    Private _Url As String = ""
    Private _Google As Boolean
    Private _Description As String = ""
    Private _Logon As String = ""
    ''' <summary>
    ''' Holds the password as given by the caller or as returned by DecryptString in Fetch; only
    ''' AddNew and Update see the encrypted form, in a local variable.
    ''' </summary>
    Private _PassWord As String = ""
    Private _Hint As String = ""
    Private _LogonHTMLFiekd As String = ""
    Private _PasswordHTMLFiekd As String = ""
    Private _ShowLogonScreen As Boolean
    Private _Checked As Boolean
	
    ''' <summary>
    ''' Replaced by OpenConnection on each call in the non-force-new mode (with whatever
    ''' GetConnection returns), and in force-new mode whenever it is not already open.
    ''' </summary>
    Public SqlConnection As New OleDb.OleDbConnection
    ''' <summary>
    ''' Set only on failure (by CheckData messages or by an OleDbException message) and never reset
    ''' on success, so it is meaningful only right after a method returns False.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String

    ''' <summary>
    ''' An empty value makes OpenConnection fall back to GetConnectionString(); in force-new mode
    ''' that fallback is written back here on first open, so later calls skip it.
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

    ''' <summary>
    ''' When True, OpenConnection builds and opens its own connection and Closeconnection closes it;
    ''' when False the connection comes from GetConnection and is left as it is. Once OpenConnection
    ''' sets it from a "Server=tcp" string it stays True for the life of the object.
    ''' </summary>
    Private _forcenew As Boolean

    ''' <summary>
    ''' The second argument fixes the connection mode from the start; passing False still lets
    ''' OpenConnection switch to force-new when the string contains "Server=tcp".
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' Leaves _forcenew False, so the connection is taken from GetConnection with this string
    ''' unless the string contains "Server=tcp".
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        _ConnectionStringDatabase = ConnectionString
    End Sub

    ''' <summary>
    ''' With no connection string, OpenConnection resolves one through GetConnectionString() or
    ''' GetConnection() on first use.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Reads at most one SearchID and returns True when that read yields a row; any exception,
    ''' including a failed open, gives False, and a fill that yields no table leaves the default
    ''' False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Dim ADOCmd As New OleDb.OleDbCommand
        Dim ADOAdapt As OleDb.OleDbDataAdapter
        Dim Dvw As DataView
        Dim DS As DataSet
        Try
            OpenConnection()


            ADOCmd.Connection = SqlConnection
            ADOCmd.CommandType = CommandType.Text
            Dim tmpstring As String = "Select Top 1 SearchID from Search"
            ADOCmd.CommandText = tmpstring
            ADOAdapt = New OleDb.OleDbDataAdapter(ADOCmd)
            DS = New DataSet
            ADOAdapt.Fill(DS)
            If DS.Tables.Count > 0 Then
                Dvw = DS.Tables.Item(0).DefaultView
                If Dvw.Count > 0 Then
                    HasItems = True
                Else
                    HasItems = False
                End If
            End If
            Closeconnection()
        Catch
            HasItems = False
            Closeconnection()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' When set, replaces the whole default SELECT in GetListSearch; Criteria is still appended
    ''' after " Where ", so the special text must end where a WHERE clause can follow.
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
    ''' Criteria is raw SQL appended as text, not a parameter. Example: Criteria "Checked = True"
    ''' with no SqlSpecial builds "Select  Search.* From Search  Where Checked = True".
    ''' OpenConnection runs outside the Try, so a connection failure reaches the caller directly.
    ''' </summary>
    Public Function GetListSearch(Optional ByVal Criteria As String = "") As DataView

        OpenConnection()

        Dim ADOCmd As New OleDb.OleDbCommand
        Dim ADOAdapt As OleDb.OleDbDataAdapter
        Dim DS As DataSet

        GetListSearch = Nothing
        ADOCmd.Connection = SqlConnection
        ADOCmd.CommandType = CommandType.Text

        Dim sqlStr As String

        If SqlSpecial = "" Then
            sqlStr = "Select  Search.* "
            sqlStr = sqlStr & "From Search "
        Else
            sqlStr = SqlSpecial
        End If
        If Criteria <> "" Then
            sqlStr = sqlStr & " Where " & Criteria
        End If
        ' The SQL is sent as built only when the stored connection string equals
        ' ConnectionDatabase(); for any other string it goes through AdaptSql first.
        If ConnectionStringDatabase = ConnectionDatabase() Then
            ADOCmd.CommandText = sqlStr
        Else
            ADOCmd.CommandText = AdaptSql(sqlStr)
        End If
        ADOAdapt = New OleDb.OleDbDataAdapter(ADOCmd)
        DS = New DataSet
        ' Unlike the write methods, a failed fill is not turned into a False result: the
        ' connection is closed and the same exception is rethrown to the caller.
        Try
            ADOAdapt.Fill(DS)
        Catch
            Closeconnection()
            Throw
        End Try

        ' With no table the result stays Nothing and Nothing is cached, so the next DvwSearch read
        ' queries again.
        If DS.Tables.Count > 0 Then
            GetListSearch = DS.Tables.Item(0).DefaultView
        End If
        GlDataView = GetListSearch

        Closeconnection()

    End Function

    ''' <summary>
    ''' Closes only in force-new mode; a connection obtained through GetConnection stays in whatever
    ''' state it has, and the function returns no value that callers use.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew = True Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function

    ''' <summary>
    ''' Chooses the connection mode and opens. Example: a string such as
    ''' "Provider=SQLOLEDB;Server=tcp:host,1433;..." upper-cased contains "SERVER=TCP", so InStr
    ''' returns a non-zero position and _forcenew becomes True; the test is case-insensitive because
    ''' both sides are upper-cased.
    ''' </summary>
    Private Sub OpenConnection()
        Dim Tmp As String
        If ConnectionStringDatabase = "" Then
            Tmp = GetConnectionString()
        Else
            Tmp = ConnectionStringDatabase
        End If
        If InStr(1, Tmp.ToUpper, "Server=tcp".ToUpper) <> 0 Then _forcenew = True
        If _forcenew = True Then
            ' An already open connection is reused, so repeated OpenConnection calls before a
            ' Closeconnection do not open a second one.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDb.OleDbConnection
                If ConnectionStringDatabase = "" Then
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
    ''' Order matters: CheckData rejects over-long fields before anything runs, DefaultRestore may
    ''' then change values (which are not checked again), the password is encrypted, and only then
    ''' the connection opens. OleDbException gives False with ErrorMessage set; other exception
    ''' types are not caught here and reach the caller.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then
            Return False
        End If

        DefaultRestore()

        Try
            '//Crypt//
            Dim TmpCrypto As New CryptoCore
            Dim EncryptedPassWord As String = TmpCrypto.EncryptString(PassWord)

            OpenConnection()

            Dim sqlstring As String
            sqlstring = "Update Search Set"
            ' IsSqlServer only selects the placeholder text (@Name style when False, ? when True);
            ' OleDb binds parameters by position, not by name, so the Parameters.Add order below
            ' must follow the column order in this SET list with SearchID last.
            If IsSqlServer = False Then
                sqlstring &= "[Name] = @Name,"
                sqlstring &= "[Url] = @Url,"
                sqlstring &= "[Google] = @Google,"
                sqlstring &= "[Description] = @Description,"
                sqlstring &= "[Logon] = @Logon,"
                sqlstring &= "[PassWord] = @PassWord,"
                sqlstring &= "[Hint] = @Hint,"
                sqlstring &= "[LogonHTMLFiekd] = @LogonHTMLFiekd,"
                sqlstring &= "[PasswordHTMLFiekd] = @PasswordHTMLFiekd,"
                sqlstring &= "[ShowLogonScreen] = @ShowLogonScreen,"
                sqlstring &= "[Checked] = @Checked"
            Else
                sqlstring &= "[Name] = ?,"
                sqlstring &= "[Url] = ?,"
                sqlstring &= "[Google] = ?,"
                sqlstring &= "[Description] = ?,"
                sqlstring &= "[Logon] = ?,"
                sqlstring &= "[PassWord] = ?,"
                sqlstring &= "[Hint] = ?,"
                sqlstring &= "[LogonHTMLFiekd] = ?,"
                sqlstring &= "[PasswordHTMLFiekd] = ?,"
                sqlstring &= "[ShowLogonScreen] = ?,"
                sqlstring &= "[Checked] = ?"
            End If

            If IsSqlServer = False Then
                sqlstring &= " Where [SearchID] = @SearchID"
            Else
                sqlstring &= " Where [SearchID] = ?"
            End If

            Dim ADOCmd As New OleDb.OleDbCommand(sqlstring, SqlConnection)
            ' Empty strings are written as DBNull, so a cleared field is stored as NULL rather
            ' than "", and Fetch's IsDBNull checks bring it back as "".
            ADOCmd.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
            ADOCmd.Parameters("Name").Size = 50
            If Name <> "" Then
                ADOCmd.Parameters("Name").Value = Name
            Else
                ADOCmd.Parameters("Name").Value = DBNull.Value
            End If
            ADOCmd.Parameters.Add(New OleDb.OleDbParameter("Url", OleDb.OleDbType.VarWChar))
            ADOCmd.Parameters("Url").Size = 250
            If Url <> "" Then
                ADOCmd.Parameters("Url").Value = Url
            Else
                ADOCmd.Parameters("Url").Value = DBNull.Value
            End If
            ADOCmd.Parameters.Add(New OleDb.OleDbParameter("Google", OleDb.OleDbType.Boolean))
            ADOCmd.Parameters("Google").Value = Google
            ADOCmd.Parameters.Add(New OleDb.OleDbParameter("Description", OleDb.OleDbType.VarWChar))
            ' Size 0 sets no length for Description, matching CheckData, which has no length check
            ' for it.
            ADOCmd.Parameters("Description").Size = 0
            If Description <> "" Then
                ADOCmd.Parameters("Description").Value = Description
            Else
                ADOCmd.Parameters("Description").Value = DBNull.Value
            End If
            ADOCmd.Parameters.Add(New OleDb.OleDbParameter("Logon", OleDb.OleDbType.VarWChar))
            ADOCmd.Parameters("Logon").Size = 50
            If Logon <> "" Then
                ADOCmd.Parameters("Logon").Value = Logon
            Else
                ADOCmd.Parameters("Logon").Value = DBNull.Value
            End If
            ADOCmd.Parameters.Add(New OleDb.OleDbParameter("PassWord", OleDb.OleDbType.VarWChar))
            ADOCmd.Parameters("PassWord").Size = 50
            ' The empty test is on the encrypted result, not on PassWord itself.
            If EncryptedPassWord <> "" Then
                ADOCmd.Parameters("PassWord").Value = EncryptedPassWord
            Else
                ADOCmd.Parameters("PassWord").Value = DBNull.Value
            End If
            ADOCmd.Parameters.Add(New OleDb.OleDbParameter("Hint", OleDb.OleDbType.VarWChar))
            ADOCmd.Parameters("Hint").Size = 150
            If Hint <> "" Then
                ADOCmd.Parameters("Hint").Value = Hint
            Else
                ADOCmd.Parameters("Hint").Value = DBNull.Value
            End If
            ADOCmd.Parameters.Add(New OleDb.OleDbParameter("LogonHTMLFiekd", OleDb.OleDbType.VarWChar))
            ADOCmd.Parameters("LogonHTMLFiekd").Size = 50
            If LogonHTMLFiekd <> "" Then
                ADOCmd.Parameters("LogonHTMLFiekd").Value = LogonHTMLFiekd
            Else
                ADOCmd.Parameters("LogonHTMLFiekd").Value = DBNull.Value
            End If
            ADOCmd.Parameters.Add(New OleDb.OleDbParameter("PasswordHTMLFiekd", OleDb.OleDbType.VarWChar))
            ADOCmd.Parameters("PasswordHTMLFiekd").Size = 50
            If PasswordHTMLFiekd <> "" Then
                ADOCmd.Parameters("PasswordHTMLFiekd").Value = PasswordHTMLFiekd
            Else
                ADOCmd.Parameters("PasswordHTMLFiekd").Value = DBNull.Value
            End If
            ADOCmd.Parameters.Add(New OleDb.OleDbParameter("ShowLogonScreen", OleDb.OleDbType.Boolean))
            ADOCmd.Parameters("ShowLogonScreen").Value = ShowLogonScreen
            ADOCmd.Parameters.Add(New OleDb.OleDbParameter("Checked", OleDb.OleDbType.Boolean))
            ADOCmd.Parameters("Checked").Value = Checked
            ' Added last because its placeholder is the last one in the statement, in the WHERE
            ' clause.
            ADOCmd.Parameters.Add(New OleDb.OleDbParameter("SearchID", OleDb.OleDbType.Guid, 8, "SearchID"))
            ADOCmd.Parameters("SearchID").Value = SearchID

            ' The number of affected rows is not checked, so a SearchID that matches no row still
            ' returns True.
            ADOCmd.ExecuteNonQuery()
            Update = True
        Catch ae As OleDb.OleDbException
            Update = False
            ErrorMessage = ae.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Same steps as Update, but OpenConnection and the parameter building run outside the Try, so
    ''' only the execute step turns an OleDbException into False; earlier failures reach the caller.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then
            Return False
        End If

        DefaultRestore()

        '//Crypt//
        Dim TmpCrypto As New CryptoCore
        Dim EncryptedPassWord As String = TmpCrypto.EncryptString(PassWord)

        OpenConnection()
        Dim sqlstring As String
        ' Column order here, the Values placeholders and the Parameters.Add sequence below must
        ' all agree, since binding is positional with SearchID first.
        sqlstring = ("Insert Into Search (  [SearchID],  [Name],  [Url],  [Google],  [Description],  [Logon],  [PassWord],  [Hint],  [LogonHTMLFiekd],  [PasswordHTMLFiekd],  [ShowLogonScreen],  [Checked])")
        If IsSqlServer() = False Then
            sqlstring &= "Values ( @SearchID ,  @Name ,  @Url ,  @Google ,  @Description ,  @Logon ,  @PassWord ,  @Hint ,  @LogonHTMLFiekd ,  @PasswordHTMLFiekd ,  @ShowLogonScreen ,  @Checked )"
        Else
            sqlstring &= "Values ( ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?)"
        End If
        Dim ADOCmd As New OleDb.OleDbCommand(sqlstring, SqlConnection)
        ADOCmd.Parameters.Add(New OleDb.OleDbParameter("SearchID", OleDb.OleDbType.Guid, 8, "SearchID"))
        ' ImportDataView sets NoNewGuid so the imported key is kept; otherwise a new Guid is
        ' written both to the parameter and back to SearchID, so after a successful AddNew the
        ' object can be fetched, updated or deleted by that key.
        If NoNewGuid Then
            ADOCmd.Parameters("SearchID").Value = SearchID
        Else
            Dim Tmp As Guid
            Tmp = System.Guid.NewGuid
            ADOCmd.Parameters("SearchID").Value = Tmp
            SearchID = Tmp
        End If
        ADOCmd.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
        ADOCmd.Parameters("Name").Size = 50
        If Name <> "" Then
            ADOCmd.Parameters("Name").Value = Name
        Else
            ADOCmd.Parameters("Name").Value = DBNull.Value
        End If
        ADOCmd.Parameters.Add(New OleDb.OleDbParameter("Url", OleDb.OleDbType.VarWChar))
        ADOCmd.Parameters("Url").Size = 250
        If Url <> "" Then
            ADOCmd.Parameters("Url").Value = Url
        Else
            ADOCmd.Parameters("Url").Value = DBNull.Value
        End If
        ADOCmd.Parameters.Add(New OleDb.OleDbParameter("Google", OleDb.OleDbType.Boolean))
        ADOCmd.Parameters("Google").Value = Google
        ADOCmd.Parameters.Add(New OleDb.OleDbParameter("Description", OleDb.OleDbType.VarWChar))
        ADOCmd.Parameters("Description").Size = 0
        If Description <> "" Then
            ADOCmd.Parameters("Description").Value = Description
        Else
            ADOCmd.Parameters("Description").Value = DBNull.Value
        End If
        ADOCmd.Parameters.Add(New OleDb.OleDbParameter("Logon", OleDb.OleDbType.VarWChar))
        ADOCmd.Parameters("Logon").Size = 50
        If Logon <> "" Then
            ADOCmd.Parameters("Logon").Value = Logon
        Else
            ADOCmd.Parameters("Logon").Value = DBNull.Value
        End If
        ADOCmd.Parameters.Add(New OleDb.OleDbParameter("PassWord", OleDb.OleDbType.VarWChar))
        ADOCmd.Parameters("PassWord").Size = 50
        If EncryptedPassWord <> "" Then
            ADOCmd.Parameters("PassWord").Value = EncryptedPassWord
        Else
            ADOCmd.Parameters("PassWord").Value = DBNull.Value
        End If
        ADOCmd.Parameters.Add(New OleDb.OleDbParameter("Hint", OleDb.OleDbType.VarWChar))
        ADOCmd.Parameters("Hint").Size = 150
        If Hint <> "" Then
            ADOCmd.Parameters("Hint").Value = Hint
        Else
            ADOCmd.Parameters("Hint").Value = DBNull.Value
        End If
        ADOCmd.Parameters.Add(New OleDb.OleDbParameter("LogonHTMLFiekd", OleDb.OleDbType.VarWChar))
        ADOCmd.Parameters("LogonHTMLFiekd").Size = 50
        If LogonHTMLFiekd <> "" Then
            ADOCmd.Parameters("LogonHTMLFiekd").Value = LogonHTMLFiekd
        Else
            ADOCmd.Parameters("LogonHTMLFiekd").Value = DBNull.Value
        End If
        ADOCmd.Parameters.Add(New OleDb.OleDbParameter("PasswordHTMLFiekd", OleDb.OleDbType.VarWChar))
        ADOCmd.Parameters("PasswordHTMLFiekd").Size = 50
        If PasswordHTMLFiekd <> "" Then
            ADOCmd.Parameters("PasswordHTMLFiekd").Value = PasswordHTMLFiekd
        Else
            ADOCmd.Parameters("PasswordHTMLFiekd").Value = DBNull.Value
        End If
        ADOCmd.Parameters.Add(New OleDb.OleDbParameter("ShowLogonScreen", OleDb.OleDbType.Boolean))
        ADOCmd.Parameters("ShowLogonScreen").Value = ShowLogonScreen
        ADOCmd.Parameters.Add(New OleDb.OleDbParameter("Checked", OleDb.OleDbType.Boolean))
        ADOCmd.Parameters("Checked").Value = Checked

        Try
            ADOCmd.ExecuteNonQuery()
            AddNew = True
        Catch ae As OleDb.OleDbException
            Dim ErrorTxt As String = ae.Message
            AddNew = False
            ErrorMessage = ae.Message
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Clear runs first, so a key with no row leaves all fields at their cleared values while
    ''' SearchID holds the requested key. True only when exactly one row comes back; a fill with no
    ''' table leaves the default False.
    ''' </summary>
    Public Function Fetch(ByVal SearchID As Guid) As Boolean
        Try
            Clear()
            OpenConnection()
            Dim ADOCmd As New OleDb.OleDbCommand
            Dim ADOAdapt As OleDb.OleDbDataAdapter
            Dim Dvw As DataView
            Dim DS As DataSet
            ADOCmd.Connection = SqlConnection
            ADOCmd.CommandType = CommandType.Text
            _SearchID = SearchID
            Dim Tmpstring As String
            If IsSqlServer() = False Then
                Tmpstring = "Select * From Search where 		SearchID = @SearchID"
            Else
                Tmpstring = "Select * From Search where 		SearchID = ?"
            End If
            ADOCmd = New OleDb.OleDbCommand(Tmpstring, SqlConnection)
            ADOCmd.Parameters.Add(New OleDb.OleDbParameter("SearchID", OleDb.OleDbType.Guid, 8, "SearchID"))
            ADOCmd.Parameters("SearchID").Value = SearchID
            ADOAdapt = New OleDb.OleDbDataAdapter(ADOCmd)
            DS = New DataSet
            ADOAdapt.Fill(DS)
            If DS.Tables.Count > 0 Then
                Dvw = DS.Tables.Item(0).DefaultView
                If Dvw.Count = 1 Then
                    If Not IsDBNull(Dvw(0).Item("SearchID")) Then
                        Dim ConvTmp As New System.ComponentModel.GuidConverter
                        ' Inside Fetch the name SearchID refers to the parameter, not the
                        ' property, so this assignment changes only the parameter; the property
                        ' already received the key through _SearchID above.
                        SearchID = New System.Guid(ConvTmp.ConvertToString(Dvw(0).Item("SearchID")))
                    End If
                    If Not IsDBNull(Dvw(0).Item("Name")) Then
                        Name = Convert.ToString(Dvw(0).Item("Name"))
                    End If
                    If Not IsDBNull(Dvw(0).Item("Url")) Then
                        Url = Convert.ToString(Dvw(0).Item("Url"))
                    End If
                    If Not IsDBNull(Dvw(0).Item("Google")) Then
                        Google = Convert.ToBoolean(Dvw(0).Item("Google"))
                    End If
                    If Not IsDBNull(Dvw(0).Item("Description")) Then
                        Description = Convert.ToString(Dvw(0).Item("Description"))
                    End If
                    If Not IsDBNull(Dvw(0).Item("Logon")) Then
                        Logon = Convert.ToString(Dvw(0).Item("Logon"))
                    End If
                    If Not IsDBNull(Dvw(0).Item("PassWord")) Then
                        PassWord = Convert.ToString(Dvw(0).Item("PassWord"))
                    End If
                    If Not IsDBNull(Dvw(0).Item("Hint")) Then
                        Hint = Convert.ToString(Dvw(0).Item("Hint"))
                    End If
                    If Not IsDBNull(Dvw(0).Item("LogonHTMLFiekd")) Then
                        LogonHTMLFiekd = Convert.ToString(Dvw(0).Item("LogonHTMLFiekd"))
                    End If
                    If Not IsDBNull(Dvw(0).Item("PasswordHTMLFiekd")) Then
                        PasswordHTMLFiekd = Convert.ToString(Dvw(0).Item("PasswordHTMLFiekd"))
                    End If
                    If Not IsDBNull(Dvw(0).Item("ShowLogonScreen")) Then
                        ShowLogonScreen = Convert.ToBoolean(Dvw(0).Item("ShowLogonScreen"))
                    End If
                    If Not IsDBNull(Dvw(0).Item("Checked")) Then
                        Checked = Convert.ToBoolean(Dvw(0).Item("Checked"))
                    End If
                    ' Decryption happens after every column is read, and only for a non-empty
                    ' value, so a NULL password stays "".
                    Dim TmpCrypto As New CryptoCore
                    If PassWord <> "" Then
                        PassWord = TmpCrypto.DecryptString(PassWord)
                    End If
                    Fetch = True
                Else
                    Fetch = False
                End If
            End If
        Catch ae As OleDb.OleDbException
            ErrorMessage = ae.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Runs after CheckData in both AddNew and Update, so any value it substitutes bypasses the
    ''' length checks.
    ''' </summary>
    Sub DefaultRestore()
        'This function is called be the update & addnew with the purpose
        'to transform zerolength string to maybe another textvalue
        'this depending on the application. 
    End Sub

    ''' <summary>
    ''' Checks fields in a fixed order and stops at the first one over its limit. Example: a
    ''' 51-character Name returns False with the Name message and Url and later fields are not
    ''' examined. Limits match the parameter sizes in AddNew and Update; Description has none.
    ''' </summary>
    Function CheckData() As Boolean
        '//Check Length Name//
        If Name.Length > 50 Then
            ErrorMessage = "Name can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        '//Check Length Url//
        If Url.Length > 250 Then
            ErrorMessage = "Url can have maximum 250 characters"
            CheckData = False
            Exit Function
        End If

        '//Check Length Logon//
        If Logon.Length > 50 Then
            ErrorMessage = "Logon can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        '//Check Length PassWord//
        If PassWord.Length > 50 Then
            ErrorMessage = "PassWord can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        '//Check Length Hint//
        If Hint.Length > 150 Then
            ErrorMessage = "Hint can have maximum 150 characters"
            CheckData = False
            Exit Function
        End If

        '//Check Length LogonHTMLFiekd//
        If LogonHTMLFiekd.Length > 50 Then
            ErrorMessage = "LogonHTMLFiekd can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        '//Check Length PasswordHTMLFiekd//
        If PasswordHTMLFiekd.Length > 50 Then
            ErrorMessage = "PasswordHTMLFiekd can have maximum 50 characters"
            CheckData = False
            Exit Function
        End If

        Return True
    End Function

    Property SearchID() As Guid
        Get
            SearchID = _SearchID
        End Get
        Set(ByVal Value As Guid)
            _SearchID = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter writes "" back into the field when it finds Nothing, so reading a string property
    ''' can change the stored value from Nothing to "".
    ''' </summary>
    Property Name() As String
        Get
            If _Name = Nothing Then
                _Name = ""
            End If
            Name = _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property
    Property Url() As String
        Get
            If _Url = Nothing Then
                _Url = ""
            End If
            Url = _Url
        End Get
        Set(ByVal Value As String)
            _Url = Value
        End Set
    End Property
    Property Google() As Boolean
        Get
            Google = _Google
        End Get
        Set(ByVal Value As Boolean)
            _Google = Value
        End Set
    End Property
    Property Description() As String
        Get
            If _Description = Nothing Then
                _Description = ""
            End If
            Description = _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property
    Property Logon() As String
        Get
            If _Logon = Nothing Then
                _Logon = ""
            End If
            Logon = _Logon
        End Get
        Set(ByVal Value As String)
            _Logon = Value
        End Set
    End Property
    Property PassWord() As String
        Get
            If _PassWord = Nothing Then
                _PassWord = ""
            End If
            PassWord = _PassWord
        End Get
        Set(ByVal Value As String)
            _PassWord = Value
        End Set
    End Property
    Property Hint() As String
        Get
            If _Hint = Nothing Then
                _Hint = ""
            End If
            Hint = _Hint
        End Get
        Set(ByVal Value As String)
            _Hint = Value
        End Set
    End Property
    Property LogonHTMLFiekd() As String
        Get
            If _LogonHTMLFiekd = Nothing Then
                _LogonHTMLFiekd = ""
            End If
            LogonHTMLFiekd = _LogonHTMLFiekd
        End Get
        Set(ByVal Value As String)
            _LogonHTMLFiekd = Value
        End Set
    End Property
    Property PasswordHTMLFiekd() As String
        Get
            If _PasswordHTMLFiekd = Nothing Then
                _PasswordHTMLFiekd = ""
            End If
            PasswordHTMLFiekd = _PasswordHTMLFiekd
        End Get
        Set(ByVal Value As String)
            _PasswordHTMLFiekd = Value
        End Set
    End Property
    Property ShowLogonScreen() As Boolean
        Get
            ShowLogonScreen = _ShowLogonScreen
        End Get
        Set(ByVal Value As Boolean)
            _ShowLogonScreen = Value
        End Set
    End Property
    Property Checked() As Boolean
        Get
            Checked = _Checked
        End Get
        Set(ByVal Value As Boolean)
            _Checked = Value
        End Set
    End Property

    Function BeforeUpdate() As Boolean
        Dim Cancel As Boolean = True
        'Cancel = true prevents the update

        Return Cancel
    End Function

    ''' <summary>
    ''' Removes every row with no condition, in a form both Jet and SQL Server take.
    ''' </summary>
    Function DeleteAll() As Boolean
        ' Any OleDbException gives False with ErrorMessage set; an empty table still returns True
        ' because no row count is checked.
        Try
            OpenConnection()
            Dim Tmpstring As String
            Tmpstring = "Delete From Search "
            Dim ADOCmd As OleDb.OleDbCommand
            ADOCmd = New OleDb.OleDbCommand(Tmpstring, SqlConnection)
            ADOCmd.ExecuteNonQuery()
            DeleteAll = True
        Catch ae As OleDb.OleDbException
            DeleteAll = False
            ErrorMessage = ae.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes by the current SearchID property, so Fetch or set SearchID first; after Clear the
    ''' key is Guid.Empty and only a row with that key would match.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim Tmpstring As String
            Tmpstring = "Delete From Search Where "
            If IsSqlServer() = False Then
                Tmpstring &= " SearchID = @SearchID"
            Else
                Tmpstring &= " SearchID = ?"
            End If
            Dim ADOCmd As OleDb.OleDbCommand
            ADOCmd = New OleDb.OleDbCommand(Tmpstring, SqlConnection)
            ADOCmd.Parameters.Add(New OleDb.OleDbParameter("SearchID", OleDb.OleDbType.Guid, 8, "SearchID"))
            ADOCmd.Parameters("SearchID").Value = SearchID
            ADOCmd.ExecuteNonQuery()
            Delete = True
        Catch ae As OleDb.OleDbException
            Delete = False
            ErrorMessage = ae.Message
        End Try
        Closeconnection()
    End Function

    Private Function GetNewId() As Long
        Dim ADOCmd As New OleDb.OleDbCommand
        Dim ADOAdapt As OleDb.OleDbDataAdapter
        Dim Dvw As DataView
        Dim DS As DataSet
        Try
            OpenConnection()
            ADOCmd.Connection = SqlConnection
            ADOCmd.CommandType = CommandType.Text
            Dim Tmpstring As String
            Tmpstring = "Select Max(SearchID) as MaxID From Search"
            ADOCmd = New OleDb.OleDbCommand(Tmpstring, SqlConnection)
            ADOAdapt = New OleDb.OleDbDataAdapter(ADOCmd)
            DS = New DataSet
            ADOAdapt.Fill(DS)
            If DS.Tables.Count > 0 Then
                Dvw = DS.Tables.Item(0).DefaultView

                If Dvw.Count = 1 Then
                    GetNewId = Convert.ToInt32(Dvw(0).Item("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
            ' No Records
        End Try

        Closeconnection()
    End Function

    ''' <summary>
    ''' With an empty list, a new row is inserted from the current field values and AddNew's result
    ''' is returned. AddNew does not refresh GlDataView, so until ResetList runs a second call still
    ''' sees the cached empty view and inserts again.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwSearch.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' The key is read through ToString, so the column value must give a Guid string.
            FetchFirst = Fetch(New Guid(DvwSearch(0).Item("SearchID").ToString))
        End If
    End Function

    ''' <summary>
    ''' Called at the end of Clear and before FetchFirst's AddNew; its body is empty, so fields keep
    ''' the values Clear gave them.
    ''' </summary>
    Sub GetDefaulValues()
    End Sub

    ''' <summary>
    ''' Resets every field; assigning Nothing to the Boolean fields gives False.
    ''' </summary>
    Sub Clear()
        SearchID = System.Guid.Empty
        Name = ""
        Url = ""
        Google = Nothing
        Description = ""
        Logon = ""
        PassWord = ""
        Hint = ""
        LogonHTMLFiekd = ""
        PasswordHTMLFiekd = ""
        ShowLogonScreen = Nothing
        Checked = Nothing
        GetDefaulValues()
    End Sub

    Sub SaveAll()
    End Sub

    ''' <summary>
    ''' Re-runs GetListSearch without Criteria, but a non-empty SqlSpecial still replaces the
    ''' default SELECT.
    ''' </summary>
    Sub ResetList()
        GlDataView = GetListSearch()
    End Sub

    ''' <summary>
    ''' Loads the list once on first read and then returns the cache; the setter stores nothing.
    ''' </summary>
    Property DvwSearch() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListSearch()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            ' This Property Can only be read....
            MsgBox("Unexpected")
        End Set
    End Property

    ''' <summary>
    ''' For each row, the key is parsed first with CStr, so every source row needs a non-null
    ''' SearchID column in Guid text form. Rows whose key Fetch already finds are skipped, not
    ''' updated. Otherwise Fetch has cleared the fields, so columns missing from the source become
    ''' "" or False in the inserted row.
    ''' </summary>
    Function ImportDataView(ByVal Dvw As DataView)
        NoNewGuid = True
        For I As Integer = 0 To Dvw.Count - 1
            SearchID = New Guid(CStr(Dvw(I).Item("SearchID")))
            If Not Fetch(SearchID) Then
                ' Assigns the same key again; the check for the column comes after the key was
                ' already read above.
                If FieldExist("SearchID", Dvw) Then
                    If Not IsDBNull(Dvw(I).Item("SearchID")) Then
                        SearchID = New Guid(CStr(Dvw(I).Item("SearchID")))
                    End If
                End If

                If FieldExist("Name", Dvw) Then
                    If Not IsDBNull(Dvw(I).Item("Name")) Then
                        Name = Dvw(I).Item("Name")
                    End If
                End If
                If FieldExist("Url", Dvw) Then
                    If Not IsDBNull(Dvw(I).Item("Url")) Then
                        Url = Dvw(I).Item("Url")
                    End If
                End If
                If FieldExist("Google", Dvw) Then
                    If Not IsDBNull(Dvw(I).Item("Google")) Then
                        Google = Dvw(I).Item("Google")
                    End If
                End If
                If FieldExist("Description", Dvw) Then
                    If Not IsDBNull(Dvw(I).Item("Description")) Then
                        Description = Dvw(I).Item("Description")
                    End If
                End If
                If FieldExist("Logon", Dvw) Then
                    If Not IsDBNull(Dvw(I).Item("Logon")) Then
                        Logon = Dvw(I).Item("Logon")
                    End If
                End If
                If FieldExist("PassWord", Dvw) Then
                    If Not IsDBNull(Dvw(I).Item("PassWord")) Then
                        ' An export holds the password as stored (encrypted); AddNew encrypts it again.
                        PassWord = New CommonLib.CryptoCore().DecryptString(Dvw(I).Item("PassWord"))
                    End If
                End If
                If FieldExist("Hint", Dvw) Then
                    If Not IsDBNull(Dvw(I).Item("Hint")) Then
                        Hint = Dvw(I).Item("Hint")
                    End If
                End If
                If FieldExist("LogonHTMLFiekd", Dvw) Then
                    If Not IsDBNull(Dvw(I).Item("LogonHTMLFiekd")) Then
                        LogonHTMLFiekd = Dvw(I).Item("LogonHTMLFiekd")
                    End If
                End If
                If FieldExist("PasswordHTMLFiekd", Dvw) Then
                    If Not IsDBNull(Dvw(I).Item("PasswordHTMLFiekd")) Then
                        PasswordHTMLFiekd = Dvw(I).Item("PasswordHTMLFiekd")
                    End If
                End If
                If FieldExist("ShowLogonScreen", Dvw) Then
                    If Not IsDBNull(Dvw(I).Item("ShowLogonScreen")) Then
                        ShowLogonScreen = Dvw(I).Item("ShowLogonScreen")
                    End If
                End If
                If FieldExist("Checked", Dvw) Then
                    If Not IsDBNull(Dvw(I).Item("Checked")) Then
                        Checked = Dvw(I).Item("Checked")
                    End If
                End If
                ' The result is not checked; a failure is only visible in ErrorMessage, which a
                ' later row can overwrite.
                AddNew()
            End If
        Next
        ' Reset only after the loop finishes, so an exception in the loop leaves NoNewGuid True
        ' and later AddNew calls keep the current SearchID.
        NoNewGuid = False

    End Function

    ''' <summary>
    ''' Case-insensitive search over the underlying table's columns, so a view filter has no effect.
    ''' Example: "searchid" matches a column named "SearchID".
    ''' </summary>
    Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        Dim I As Integer
        For I = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns(I).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function

    Private _noNewguid As Boolean
    ''' <summary>
    ''' When True, AddNew inserts with the current SearchID instead of generating a new Guid;
    ''' ImportDataView sets it for the length of its loop.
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
