' Maps one row of the Account table onto an object and reads and writes it through OleDb. Each
' data method first takes a connection from ClsGlobal.GetConnection through OpenConnection, then
' builds SQL text and binds the property values as parameters. Fetch copies a row into the
' properties, while Update, AddNew and Delete write them back using AccountId as the key. AddNew
' and Update call CheckData first, so over-long text stops the write before any SQL runs.
' GetListAccount returns a list view and caches it in GlDataView, which DvwAccount, ResetList and
' FetchFirst share. On an OleDb failure the methods return False and leave the text in
' ErrorMessage.
Imports System.Data.OleDb

Public Class ClsAccount

    Public XmlFileName As String

    ''' <summary>
    ''' Cache of the last list built by GetListAccount. DvwAccount fills it on first read and
    ''' ResetList refills it, so it can hold a filtered list if GetListAccount was last called with
    ''' a criteria.
    ''' </summary>
    Dim GlDataView As DataView


    ''' <summary>
    ''' Has no initializer, so a new object starts with Guid.Empty until Fetch or AddNew sets it.
    ''' </summary>
    Private _AccountId As System.Guid
    Private _AccountName As String = ""
    Private _Description As String = ""
    Private _Logon As String = ""
    Private _PassWord As String = ""
    Private _Url As String = ""
    Private _Hint As String = ""

    ''' <summary>
    ''' Replaced by OpenConnection at the start of every data method, so a connection assigned here
    ''' from outside is not the one the next command uses.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Set by CheckData and the Catch blocks but never reset on success, so after a later
    ''' successful call it can still hold an older message.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String

    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' When not empty, GetListAccount uses this text as the whole query instead of selecting every
    ''' column from Account. Any Criteria is still appended after it.
    ''' </summary>
    Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property


    '===================================================================
    'Purpose: Get List Account
    'Created Date:1/3/2004 9:54:30 PM
    Function GetListAccount(Optional ByVal Criteria As String = "") As DataView
        ' A DataView over all Account rows, or over the rows matching Criteria. The view is also
        ' stored in GlDataView, so the next DvwAccount read returns this same list.
        Dim TheOleDbCommand As New OleDbCommand
        Dim TheDataTable As DataTable
        Dim DataToReturn As DataView = Nothing
        Dim TheSqlstring As String

        Dim TheDataSet As DataSet
        Dim TheDataAdapter As OleDbDataAdapter


        ' OpenConnection must run before the command takes SqlConnection, because it replaces that
        ' field.
        OpenConnection()
        '******************************************************
        TheOleDbCommand.Connection = SqlConnection
        TheOleDbCommand.CommandType = CommandType.Text
        If SqlSpecial = "" Then
            TheSqlstring = "Select  Account.* "
            TheSqlstring += "From Account "
        Else
            TheSqlstring = SqlSpecial

        End If
        ' Criteria must be a bare condition with no Where keyword. For example, "Logon = 'a'"
        ' gives "Select  Account.* From Account  Where Logon = 'a'". If SqlSpecial already has a
        ' Where clause, this adds a second one.
        If Criteria <> "" Then
            TheSqlstring += " Where " + Criteria
        End If

        TheOleDbCommand.CommandText = TheSqlstring

        '**************************************************************
        TheDataAdapter = New OleDbDataAdapter(TheOleDbCommand)
        TheDataSet = New DataSet
        TheDataAdapter.Fill(TheDataSet)
        '************************************************************
        '***********************************************************
        If TheDataSet.Tables.Count > 0 Then
            TheDataTable = TheDataSet.Tables(0)
            DataToReturn = TheDataTable.DefaultView

        End If
        GlDataView = DataToReturn
        Return DataToReturn

    End Function

    '================================================================
    'Purpose: to Open Connection
    Private Sub OpenConnection()

        ' Every data method calls this first, so each call works on whatever connection
        ' ClsGlobal.GetConnection hands back at that moment.
        SqlConnection = ClsGlobal.GetConnection()


    End Sub
    '========================================================================
    'Purpose: To update record
    'Created date:1/3/2004 9:54:30 PM
    Function Update() As Boolean
        ' Writes the current property values over the row whose key equals AccountId. It returns
        ' False without touching the database when CheckData rejects the data, and returns False
        ' with ErrorMessage set when OleDb throws. Exceptions other than OleDbException are not
        ' caught.
        Dim sqlstring As String
        Dim TheSqlstring As String
        Dim TheOleDbCommand As OleDbCommand

        '*************************************************************************************

        'If we check data in all cases , data will be corret but slowe
        'If we check data here we will have few case youhave correct data

        '********************************************************************
        If CheckData() = True Then
            Try
                '*****************************************
                OpenConnection()
                '*****************************************
                sqlstring = "Update Account Set"

                ' Every empty string is written as DBNull, so on save an empty field and a
                ' null field end up the same in the table. Fetch clears the fields first, so
                ' such a field reads back as "".
                sqlstring += "[AccountName] = @AccountName,"
                sqlstring += "[Description] = @Description,"
                sqlstring += "[Logon] = @Logon,"
                sqlstring += "[PassWord] = @PassWord,"
                sqlstring += "[Url] = @Url,"
                sqlstring += "[Hint] = @Hint"

                ' AccountId is the only key, so a Guid.Empty or unknown AccountId makes the
                ' statement match no row. The function still returns True because the affected row
                ' count is not checked.
                sqlstring += " Where [AccountId] = @AccountId"

                TheSqlstring = sqlstring
                TheOleDbCommand = New OleDbCommand(TheSqlstring, SqlConnection)

                '*******************************************************************************************
                TheOleDbCommand.Parameters.Add(New OleDbParameter("AccountName", OleDbType.VarWChar))
                TheOleDbCommand.Parameters("AccountName").Size = 50
                If AccountName <> "" Then
                    TheOleDbCommand.Parameters("AccountName").Value = AccountName
                Else
                    TheOleDbCommand.Parameters("AccountName").Value = System.DBNull.Value

                End If
                '*******************************************************************************************
                TheOleDbCommand.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
                ' Size 0 leaves the length to the value itself. CheckData has no limit for
                ' Description, so its length is bounded only by the table.
                TheOleDbCommand.Parameters("Description").Size = 0
                If Description <> "" Then
                    TheOleDbCommand.Parameters("Description").Value = Description
                Else
                    TheOleDbCommand.Parameters("Description").Value = System.DBNull.Value

                End If
                '*******************************************************************************************
                TheOleDbCommand.Parameters.Add(New OleDbParameter("Logon", OleDbType.VarWChar))
                TheOleDbCommand.Parameters("Logon").Size = 50
                If Logon <> "" Then
                    TheOleDbCommand.Parameters("Logon").Value = Logon
                Else
                    TheOleDbCommand.Parameters("Logon").Value = System.DBNull.Value

                End If
                '*******************************************************************************************
                TheOleDbCommand.Parameters.Add(New OleDbParameter("PassWord", OleDbType.VarWChar))
                TheOleDbCommand.Parameters("PassWord").Size = 50
                If PassWord <> "" Then
                    TheOleDbCommand.Parameters("PassWord").Value = PassWord
                Else
                    TheOleDbCommand.Parameters("PassWord").Value = System.DBNull.Value

                End If
                '*******************************************************************************************
                TheOleDbCommand.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))
                TheOleDbCommand.Parameters("Url").Size = 50
                If Url <> "" Then
                    TheOleDbCommand.Parameters("Url").Value = Url
                Else
                    TheOleDbCommand.Parameters("Url").Value = System.DBNull.Value

                End If
                '*******************************************************************************************
                TheOleDbCommand.Parameters.Add(New OleDbParameter("Hint", OleDbType.VarWChar))
                ' The sizes 50 and 150 match the limits CheckData enforces, so text that passes
                ' CheckData fits these parameters.
                TheOleDbCommand.Parameters("Hint").Size = 150
                If Hint <> "" Then
                    TheOleDbCommand.Parameters("Hint").Value = Hint
                Else
                    TheOleDbCommand.Parameters("Hint").Value = System.DBNull.Value

                End If
                '********************************************************************
                TheOleDbCommand.Parameters.Add(New OleDbParameter("AccountId", OleDbType.Guid, 8, "AccountId"))
                TheOleDbCommand.Parameters("AccountId").Value = AccountId
                '*************************************************************************************
                ''***********************************************
                TheOleDbCommand.ExecuteNonQuery()
                '**************************************************************************************
                Return True
            Catch Ex As OleDbException
                ErrorMessage = Ex.Message
                Return False
            End Try
        Else
            Return False
        End If
    End Function
    '========================================================================
    'Purpose:to add new 
    Function AddNew() As Boolean
        ' Inserts the current property values as a new row under a fresh Guid. Unlike Update, the
        ' connection and the command are built outside the Try, so only the execute step turns an
        ' OleDbException into a False return.
        Dim sqlstring As String
        Dim TheSqlstring As String
        Dim TheOleDbCommand As OleDbCommand
        'To check data, we have 2 options, check data here or under update
        'code here and update

        '*************************************************************************************

        'If we check data in all cases , data will be corret but slowe
        'If we check data here we will have few case youhave correct data

        '********************************************************************
        If CheckData() = False Then
            Return False
        End If
        '*****************************************
        OpenConnection()
        '*****************************************

        sqlstring = "Insert Into Account ("

        sqlstring += "  [AccountId],"

        sqlstring += "  [AccountName],"

        sqlstring += "  [Description],"

        sqlstring += "  [Logon],"

        sqlstring += "  [PassWord],"

        sqlstring += "  [Url],"

        sqlstring += "  [Hint])"

        sqlstring += "Values ( @AccountId ,"

        sqlstring += "  @AccountName ,"

        sqlstring += "  @Description ,"

        sqlstring += "  @Logon ,"

        sqlstring += "  @PassWord ,"

        sqlstring += "  @Url ,"

        sqlstring += "  @Hint )"

        TheSqlstring = sqlstring

        TheOleDbCommand = New OleDbCommand(TheSqlstring, SqlConnection)


        '*******************************************************************************************
        ' The new key is written back to AccountId, so Update and Delete find the inserted row.
        AccountId = Guid.NewGuid
        ' Here AccountId is the first placeholder in the Values list, so unlike Update its
        ' parameter is added first to keep the positional binding in line.
        TheOleDbCommand.Parameters.Add(New OleDbParameter("AccountId", OleDbType.Guid, 8, "AccountId"))
        TheOleDbCommand.Parameters("AccountId").Value = AccountId
        '*******************************************************************************************
        TheOleDbCommand.Parameters.Add(New OleDbParameter("AccountName", OleDbType.VarWChar))
        TheOleDbCommand.Parameters("AccountName").Size = 50
        If AccountName <> "" Then
            TheOleDbCommand.Parameters("AccountName").Value = AccountName
        Else
            TheOleDbCommand.Parameters("AccountName").Value = System.DBNull.Value
        End If
        '*******************************************************************************************
        TheOleDbCommand.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        TheOleDbCommand.Parameters("Description").Size = 0
        If Description <> "" Then
            TheOleDbCommand.Parameters("Description").Value = Description
        Else
            TheOleDbCommand.Parameters("Description").Value = System.DBNull.Value
        End If
        '*******************************************************************************************
        TheOleDbCommand.Parameters.Add(New OleDbParameter("Logon", OleDbType.VarWChar))
        TheOleDbCommand.Parameters("Logon").Size = 50
        If Logon <> "" Then
            TheOleDbCommand.Parameters("Logon").Value = Logon
        Else
            TheOleDbCommand.Parameters("Logon").Value = System.DBNull.Value
        End If
        '*******************************************************************************************
        TheOleDbCommand.Parameters.Add(New OleDbParameter("PassWord", OleDbType.VarWChar))
        TheOleDbCommand.Parameters("PassWord").Size = 50
        If PassWord <> "" Then
            TheOleDbCommand.Parameters("PassWord").Value = PassWord
        Else
            TheOleDbCommand.Parameters("PassWord").Value = System.DBNull.Value
        End If
        '*******************************************************************************************
        TheOleDbCommand.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))
        TheOleDbCommand.Parameters("Url").Size = 50
        If Url <> "" Then
            TheOleDbCommand.Parameters("Url").Value = Url
        Else
            TheOleDbCommand.Parameters("Url").Value = System.DBNull.Value
        End If
        '*******************************************************************************************
        TheOleDbCommand.Parameters.Add(New OleDbParameter("Hint", OleDbType.VarWChar))
        TheOleDbCommand.Parameters("Hint").Size = 150
        If Hint <> "" Then
            TheOleDbCommand.Parameters("Hint").Value = Hint
        Else
            TheOleDbCommand.Parameters("Hint").Value = System.DBNull.Value
        End If
        '*************************************************************************************
        Try
            ' The new Guid was already stored in AccountId before this call, so if the insert
            ' fails the object still carries a key that no row has.
            TheOleDbCommand.ExecuteNonQuery()
            Return True
        Catch Ex As OleDbException
            Dim TheMessage As String = Ex.Message
            ErrorMessage = Ex.Message
            Return False
        End Try
    End Function
    '=========================================================================================
    'Purpose: to fetch record
    '
    Function Fetch(ByVal AccountId As System.Guid) As Boolean
        ' Loads the row whose key is AccountId into the properties. It returns True only when
        ' exactly one row matches. With zero rows it returns False and leaves the properties as
        ' they were, except that the key field already holds the requested id.
        Try
            Dim TheOleDbCommand As New OleDbCommand
            Dim TheDataTable As DataTable
            Dim TheDataView As DataView

            Dim TheSqlstring As String
            Dim TheDataSet As DataSet
            Dim TheDataAdapter As OleDbDataAdapter
            '******************************************************
            OpenConnection()
            '******************************************************
            TheOleDbCommand.Connection = SqlConnection
            TheOleDbCommand.CommandType = CommandType.Text
            ' The key is stored before the query runs, so AccountId reports the requested id even
            ' when no row is found.
            _AccountId = AccountId
            TheSqlstring = "Select * From Account where 	AccountId = @AccountId"
            TheOleDbCommand = New OleDbCommand(TheSqlstring, SqlConnection)
            TheOleDbCommand.Parameters.Add(New OleDbParameter("AccountId", OleDbType.Guid, 8, "AccountId"))
            TheOleDbCommand.Parameters("AccountId").Value = AccountId

            '************************************************************************************

            '**************************************************************
            TheDataAdapter = New OleDbDataAdapter(TheOleDbCommand)
            TheDataSet = New DataSet
            TheDataAdapter.Fill(TheDataSet)
            '************************************************************
            '***********************************************************
            If TheDataSet.Tables.Count > 0 Then
                TheDataTable = TheDataSet.Tables(0)
                TheDataView = TheDataTable.DefaultView
            Else
                Return False
            End If
            '**************************************************************
            If TheDataView.Count = 1 Then
                ' Clear resets every property to "" and the key to Guid.Empty, so the next line
                ' puts the requested id back before the columns are read.
                Clear()
                _AccountId = AccountId
                ' A null column leaves the matching property at the value Clear gave it.
                If IsDBNull(TheDataView(0).Item("AccountId")) = False Then


                    Dim converter As New System.ComponentModel.GuidConverter
                    ' The column value is turned into its string form by GuidConverter and parsed
                    ' back, which gives a Guid whatever object type the provider returned for the
                    ' column.
                    AccountId = New System.Guid(converter.ConvertToString(TheDataView(0).Item("AccountId")))
                End If
                If IsDBNull(TheDataView(0).Item("AccountName")) = False Then
                    ' The Object from the row is converted to String on assignment. A non-null
                    ' column overwrites the cleared value; a null one keeps "".
                    AccountName = (TheDataView(0).Item("AccountName"))
                End If
                If IsDBNull(TheDataView(0).Item("Description")) = False Then
                    Description = (TheDataView(0).Item("Description"))
                End If
                If IsDBNull(TheDataView(0).Item("Logon")) = False Then
                    Logon = (TheDataView(0).Item("Logon"))
                End If
                If IsDBNull(TheDataView(0).Item("PassWord")) = False Then
                    PassWord = (TheDataView(0).Item("PassWord"))
                End If
                If IsDBNull(TheDataView(0).Item("Url")) = False Then
                    Url = (TheDataView(0).Item("Url"))
                End If
                If IsDBNull(TheDataView(0).Item("Hint")) = False Then
                    Hint = (TheDataView(0).Item("Hint"))
                End If
                Return True
            Else
                Return False
            End If
        Catch Ex As OleDbException
            ErrorMessage = Ex.Message
            Return False
        End Try
    End Function
    '=======================================================================
    'Purpose: To check data before updating it
    Function CheckData() As Boolean
        ' Checks the limits in a fixed order and stops at the first failure, so only one message
        ' is reported. For example, a 51-character Logon with a valid AccountName returns False
        ' with "Logon can have maximum 50 characters", and PassWord, Url and Hint are not checked.
        If AccountName.Length > 50 Then
            ErrorMessage = "AccountName can have maximum 50 characters"
            Return False
        End If
        If Logon.Length > 50 Then
            ErrorMessage = "Logon can have maximum 50 characters"
            Return False
        End If
        If PassWord.Length > 50 Then
            ErrorMessage = "PassWord can have maximum 50 characters"
            Return False
        End If
        If Url.Length > 50 Then
            ErrorMessage = "Url can have maximum 50 characters"
            Return False
        End If
        If Hint.Length > 150 Then
            ErrorMessage = "Hint can have maximum 150 characters"
            Return False
        End If
        ' Description has no limit here, matching its size-0 parameter in Update and AddNew.
        Return True
    End Function
    '=======================================================================
    Public Property AccountId() As System.Guid
        Get
            Return _AccountId
        End Get
        Set(ByVal Value As System.Guid)
            _AccountId = Value
        End Set
    End Property
    '------------------------------------------------------------------
    Public Property AccountName() As String
        Get
            ' In Visual Basic a string compared with Nothing is equal when it is Nothing or "", so
            ' this getter never returns Nothing. That lets CheckData read .Length even after the
            ' property was set to Nothing. The other text properties follow the same pattern.
            If _AccountName = Nothing Then
                _AccountName = ""
            End If
            Return _AccountName
        End Get
        Set(ByVal Value As String)
            _AccountName = Value
        End Set
    End Property
    '------------------------------------------------------------------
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
    '------------------------------------------------------------------
    Public Property Logon() As String
        Get
            If _Logon = Nothing Then
                _Logon = ""
            End If
            Return _Logon
        End Get
        Set(ByVal Value As String)
            _Logon = Value
        End Set
    End Property
    '------------------------------------------------------------------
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
    '------------------------------------------------------------------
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
    '------------------------------------------------------------------
    Public Property Hint() As String
        Get
            If _Hint = Nothing Then
                _Hint = ""
            End If
            Return _Hint
        End Get
        Set(ByVal Value As String)
            _Hint = Value
        End Set
    End Property

    '=========================================================================================
    'Purpose: To insert data before update, do not put any line in it.
    'All line will destroy original code
    Function BeforeUpdate() As Boolean
        Return True
    End Function
    '=========================================================================================
    'Purpose: To Delete all records

    Function DeleteAll() As Boolean
        ' Removes every row of the Account table with no condition. The properties and the cached
        ' list in GlDataView are left unchanged, so DvwAccount still shows the old rows until
        ' ResetList runs.
        Dim sqlstring As String
        Dim TheSqlstring As String
        Dim TheOleDbCommand As OleDbCommand

        Try
            '*****************************************
            OpenConnection()
            '*****************************************
            sqlstring = "Delete From Account "

            TheSqlstring = sqlstring
            TheOleDbCommand = New OleDbCommand(TheSqlstring, SqlConnection)
            '**************************************************************************************
            TheOleDbCommand.ExecuteNonQuery()
            '**************************************************************************************
            Return True
        Catch Ex As OleDbException
            ErrorMessage = Ex.Message
            Return False
        End Try

    End Function
    '=========================================================================================
    'Purpose: To Delete  record

    Function Delete() As Boolean
        ' Removes the row whose key equals the current AccountId. It returns True even when no row
        ' matched, such as after Clear left the key at Guid.Empty. The properties and GlDataView
        ' are not updated.
        Dim sqlstring As String
        Dim TheSqlstring As String
        Dim TheOleDbCommand As OleDbCommand

        Try
            '*****************************************
            OpenConnection()
            '*****************************************
            sqlstring = "Delete From Account Where "

            sqlstring += " AccountId = @AccountId"
            TheSqlstring = sqlstring
            TheOleDbCommand = New OleDbCommand(TheSqlstring, SqlConnection)

            TheOleDbCommand.Parameters.Add(New OleDbParameter("AccountId", OleDbType.Guid, 8, "AccountId"))
            TheOleDbCommand.Parameters("AccountId").Value = AccountId
            ''***********************************************
            TheOleDbCommand.ExecuteNonQuery()
            '**************************************************************************************
            Return True
        Catch Ex As OleDbException
            ErrorMessage = Ex.Message
            Return False
        End Try

    End Function
    '=========================================================================================
    'Purpose: To get new keyid
    Private Function GetNewId() As Long


        ' Runs a Max query over AccountId and converts the single result to an integer. It returns
        ' 0 when Fill gives no table or not exactly one row. Any exception is caught with no
        ' handler, so the function then ends with the Long default of 0.
        Try
            Dim TheOleDbCommand As New OleDbCommand
            Dim TheDataTable As DataTable
            Dim TheDataView As DataView

            Dim TheSqlstring As String
            Dim TheDataSet As DataSet
            Dim TheDataAdapter As OleDbDataAdapter
            '******************************************************
            OpenConnection()
            '******************************************************
            TheOleDbCommand.Connection = SqlConnection
            TheOleDbCommand.CommandType = CommandType.Text
            TheSqlstring = "Select Max(AccountId) as MaxID From Account"
            TheOleDbCommand = New OleDbCommand(TheSqlstring, SqlConnection)
            '************************************************************************************

            '**************************************************************
            TheDataAdapter = New OleDbDataAdapter(TheOleDbCommand)
            TheDataSet = New DataSet
            TheDataAdapter.Fill(TheDataSet)
            '************************************************************
            '***********************************************************
            If TheDataSet.Tables.Count > 0 Then
                TheDataTable = TheDataSet.Tables(0)
                TheDataView = TheDataTable.DefaultView
            Else
                Return 0
            End If
            '**************************************************************
            If TheDataView.Count = 1 Then
                Return CInt(TheDataView(0).Item("MaxID"))
            Else
                Return 0
            End If
        Catch
        End Try
        '*****************************************************
    End Function
    '=========================================================================================
    Public Function FetchFirst() As Boolean
        ' With an empty list, a row is created from the current property values after
        ' GetDefaulValues runs. Clear is not called first, so values left from earlier use are
        ' inserted. Because AddNew does not refresh GlDataView, DvwAccount stays empty until
        ' ResetList is called.
        If DvwAccount.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' Loads the first row of the cached list. If GetListAccount last ran with a criteria,
            ' this is the first matching row, not the first row of the table. The key's string
            ' form is parsed back into a Guid for Fetch.
            FetchFirst = Fetch(New System.Guid(DvwAccount(0).Item("AccountId").ToString))
        End If
    End Function
    '=========================================================================================
    Public Sub GetDefaulValues()
        '******************************************************
        '******************************************************
    End Sub
    '==================clear===========================================
    Sub Clear()
        ' Resets every property, with the key set to Guid.Empty so a following Update or Delete
        ' matches no row. GetDefaulValues runs last so it can set values over the empty ones.
        AccountId = Guid.Empty
        AccountName = ""
        Description = ""
        Logon = ""
        PassWord = ""
        Url = ""
        Hint = ""
        GetDefaulValues()
    End Sub
    Sub SaveAll()
    End Sub
    Sub ResetList()
        ' Rebuilds the cache with no criteria. A non-empty SqlSpecial still replaces the base
        ' query.
        GlDataView = GetListAccount()
    End Sub
    Public Property DvwAccount() As DataView
        Get
            ' Fills the cache on first read. Later reads return the stored view without querying
            ' again, so rows added or deleted since then appear only after ResetList or
            ' GetListAccount.
            If GlDataView Is Nothing Then
                GlDataView = GetListAccount()
            End If

            Return GlDataView
        End Get

        Set(ByVal Value As DataView)
            ' Assigning to this property stores nothing. It only shows a message box, and
            ' GlDataView keeps its previous view.
            MsgBox("Unexpected")
        End Set
    End Property


End Class
