' Keeps one row of the Clouds table in memory as a set of properties and moves it to and from the
' database through OLE DB. Fetch fills the properties from a row, Update and AddNew write them
' back after CheckData validates string lengths, and Delete and DeleteAll remove rows; the
' password column is decrypted on read and encrypted on write with CommonLib.CryptoCore.
' GetListClouds, GrGroupName and GetGroupName return lists, and GetListClouds caches its view in
' GlDataView for DvwClouds, FetchFirst and GetNewSequence. Every database method calls
' OpenConnection first and Closeconnection last, and whether that pair really opens and closes a
' private connection depends on _forcenew. ImportDataView uses Fetch, the properties and AddNew
' together to copy rows from another view without overwriting ids that already exist.
Option Explicit On 
Imports System.ComponentModel
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
''' <summary>
''' One instance holds one cloud record at a time; the private fields below back the public
''' properties, and Fetch, Clear and ImportDataView overwrite all of them, so calling any of these
''' discards whatever the previous record held.
''' </summary>
Public Class ClsClouds

    Public XmlFileName As String
    ''' <summary>
    ''' Cache of the last list built by GetListClouds; DvwClouds fills it on first use, ResetList
    ''' and GetNewSequence refresh it, and GetNewSequence also sets its Sort to Sequence, which
    ''' stays in place for later readers.
    ''' </summary>
    Private GlDataView As DataView
    Private _CloudID As Guid
    Private _Name As String = ""
    Private _Url As String = ""
    Private _Description As String = ""
    Private _GroupID As Guid
    Private _Logon As String = ""
    Private _PassWord As String = ""
    Private _Hint As String = ""
    Private _LogonHTMLFiekd As String = ""
    Private _PasswordHTMLFiekd As String = ""
    Private _PopupBlocker As Boolean
    Private _PopupInNewTab As Boolean
    Private _NeverClose As Boolean
    Private _ConfirmationBeforeClose As Boolean
    Private _NavigationHide As Boolean
    Private _PrivateItem As Boolean
    Private _UserID As Guid
    Private _Sequence As Long
    Private _ShowLogonScreen As Boolean
    Private _SecuredConnection As Boolean
    Private _DefaultBrowser As Boolean
    Private _WidthTab As Long
    Private _ImageBlock As String = ""
    Private _Hidden As Boolean
    Private _NewWindowSametab As Boolean
    ''' <summary>
    ''' Replaced by OpenConnection on each call, either with a new connection owned by this instance
    ''' or with the one ClsGlobal.GetConnection hands back, so a reference kept by a caller may
    ''' point at an older connection object.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Set by CheckData on a validation failure and by the write, read and delete methods when an
    ''' OleDbException is caught; no method here clears it on success, so it can still hold text
    ''' from an earlier call.
    ''' </summary>
    Public ErrorMessage As String

    Public TheConnectionString As String

    ''' <summary>
    ''' Empty means OpenConnection falls back to ClsGlobal.GetConnectionString(); when an owned
    ''' connection is opened for an empty value, that global string is written back here, which also
    ''' changes the comparison GetListClouds makes against ClsGlobal.ConnectionDatabase.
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
    ''' When True, OpenConnection opens a connection owned by this instance and Closeconnection
    ''' closes it; when False the connection comes from ClsGlobal and Closeconnection leaves it
    ''' open. OpenConnection sets it to True for any connection string containing Server=tcp, and no
    ''' code here sets it back to False.
    ''' </summary>
    Private _forcenew As Boolean
    ''' <summary>
    ''' The flag decides connection ownership for the life of the object; see _forcenew for what
    ''' each value does.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        MyBase.New()
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub
    ''' <summary>
    ''' Uses the given connection string with the shared ClsGlobal connection unless that string
    ''' names a tcp server, in which case OpenConnection switches to an owned connection.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        MyBase.New()
        _ConnectionStringDatabase = ConnectionString
    End Sub
    ''' <summary>
    ''' Leaves the connection string empty, so every call resolves it through
    ''' ClsGlobal.GetConnectionString() or ClsGlobal.GetConnection.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Returns True when the Clouds table has at least one row; the query asks for at most one id,
    ''' so the cost does not grow with the table. Any exception, including a failed connection, is
    ''' caught and reported as False, and a fill that yields no table also leaves the result False.
    ''' </summary>
    Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim SqlString As String = "Select Top 1 CloudID from Clouds"
            Dim command As New OleDbCommand
            command.Connection = SqlConnection
            command.CommandType = CommandType.Text
            command.CommandText = SqlString
            Dim adapter As New OleDbDataAdapter(command)
            Dim dst As New DataSet
            Dim dw As DataView
            adapter.Fill(dst)
            If dst.Tables.Count > 0 Then
                dw = dst.Tables(0).DefaultView
                If dw.Count > 0 Then
                    HasItems = True
                Else
                    HasItems = False
                End If
            End If
            ' Closeconnection runs on both the success and the exception path so an owned
            ' connection is not left open by this probe.
            Closeconnection()
        Catch
            HasItems = False
            Closeconnection()
        End Try
    End Function
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' When non-empty, GetListClouds uses this text as the whole select instead of its built-in
    ''' Clouds-with-Groups query; Criteria, the ClsCriteria rewrite and AdaptSql are still applied
    ''' on top of it.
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
    ''' Builds the list query in stages: the base select (built-in or SqlSpecial), then Criteria
    ''' appended after a literal Where, then for non-administrators the text passed through
    ''' ClsCriteria.AddWhere for the Clouds table and CloudID column, and finally AdaptSql unless
    ''' the connection string equals ClsGlobal.ConnectionDatabase. Criteria is raw SQL text pasted
    ''' into the statement, so it must already be valid for the target database. Example: Criteria
    ''' "Clouds.Hidden = False" yields "... left join Groups on Clouds.GroupID = Groups.GroupID
    ''' Where Clouds.Hidden = False" before any rewrite.
    ''' </summary>
    Function GetListClouds(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim SqlString As String

        Dim command As New OleDbCommand
        Dim dst As DataSet
        Dim adapter As OleDbDataAdapter
        Dim dw As DataView = Nothing
        command.Connection = SqlConnection
        command.CommandType = CommandType.Text

        If SqlSpecial = "" Then
            SqlString = "Select  Clouds.* "
            SqlString += ", Groups.GroupName as GroupsGroupName "

            SqlString += " From  Clouds "

            ' The left join keeps clouds whose GroupID matches no group, giving them a NULL
            ' GroupsGroupName instead of dropping them from the list.
            SqlString += " left join  Groups on Clouds.GroupID = Groups.GroupID "
        Else
            SqlString = SqlSpecial
        End If
        If Criteria <> "" Then
            SqlString &= " Where " & Criteria
        End If
        ' Only administrators get the unrestricted list; for everyone else the statement is handed
        ' to ClsCriteria, and its SqlOutput replaces the text entirely.
        If Not user.Administrator Then
            Dim clscriter As New ClsCriteria(SqlString)
            clscriter.AddWhere("Clouds", "CloudID")
            SqlString = clscriter.SqlOutput
        End If
        ' The statement goes through AdaptSql only when this instance targets a database other
        ' than ClsGlobal.ConnectionDatabase; on that database the text is sent as written.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            command.CommandText = SqlString
        Else
            command.CommandText = ClsGlobal.AdaptSql(SqlString)
        End If

        adapter = New OleDbDataAdapter(command)
        dst = New DataSet
        ' A failed fill closes an owned connection and rethrows, so callers see the provider's
        ' exception rather than a Nothing result.
        Try
            adapter.Fill(dst)
        Catch
            Closeconnection()
            Throw
        End Try
        ' With no result table the view stays Nothing, and that Nothing is also cached in
        ' GlDataView, so DvwClouds will run the query again on its next read.
        If dst.Tables.Count > 0 Then
            dw = dst.Tables(0).DefaultView
        End If
        ' Stored in the cache on every call, including calls with Criteria, so DvwClouds then
        ' returns the filtered list until ResetList runs the unfiltered query again.
        GlDataView = dw
        Closeconnection()
        Return dw
    End Function

    ''' <summary>
    ''' Closes the connection only when this instance owns it (_forcenew); a shared connection from
    ''' ClsGlobal is left open for its other users. It is declared as a Function with no return type
    ''' or value, so it returns Nothing and callers use it as a statement.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If

    End Function
    ''' <summary>
    ''' Picks the connection string (the instance's own, or the global one when empty), then either
    ''' reuses an owned connection that is still open, opens a new owned one, or takes the shared
    ''' connection from ClsGlobal.GetConnection.
    ''' </summary>
    Private Sub OpenConnection()
        Dim conex As String
        If ConnectionStringDatabase = "" Then
            conex = ClsGlobal.GetConnectionString()
        Else
            conex = ConnectionStringDatabase
        End If
        ' The match is case-insensitive because both sides are upper-cased, so a string containing
        ' server=TCP also forces an owned connection; InStr returns 0 only when the text is
        ' absent.
        If InStr(1, conex.ToUpper(), "Server=tcp".ToUpper()) <> 0 Then
            _forcenew = True
        End If
        If _forcenew Then
            ' An owned connection that is still open is reused as is, so back-to-back calls
            ' without Closeconnection between them do not open a second connection; otherwise a
            ' fresh OleDbConnection replaces the old object rather than reopening it.
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection
                If ConnectionStringDatabase = "" Then
                    ' An empty connection string is filled from ClsGlobal here, so the owned
                    ' connection and every later call on this instance use that same string.
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString()
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            ' Shared mode: ClsGlobal.GetConnection is asked for a connection for this string, or
            ' for its default one when the string is empty.
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes every property back to the Clouds row whose CloudID equals the CloudID property;
    ''' returns False with ErrorMessage set when CheckData rejects a length or the command raises an
    ''' OleDbException. A missing row is not an error: the update then changes nothing and still
    ''' returns True.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then
            Return False
        End If

        Call DefaultRestore()

        Try
            ' Only the encrypted form of PassWord reaches the command; the plain text held by this
            ' object is left unchanged.
            Dim cr As New CommonLib.CryptoCore()
            Dim EncryptedPassWord As String = cr.EncryptString(PassWord)
            Dim SqlString As String
            OpenConnection()
            ' The column list is identical in both branches; only the placeholder style differs.
            ' OleDbCommand binds text parameters by position, not by name, so the Parameters.Add
            ' calls below must stay in exactly the order of the placeholders, with CloudID last
            ' for the Where clause.
            SqlString = "Update Clouds Set"
            ' IsSqlServer() returning False selects @Name-style placeholders and True selects ?
            ' markers; either way the values come from the same positional parameter list.
            If IsSqlServer() = False Then
                SqlString &= "[Name] = @Name,"
                SqlString &= "[Url] = @Url,"
                SqlString &= "[Description] = @Description,"
                SqlString &= "[GroupID] = @GroupID,"
                SqlString &= "[Logon] = @Logon,"
                SqlString &= "[PassWord] = @PassWord,"
                SqlString &= "[Hint] = @Hint,"
                SqlString &= "[LogonHTMLFiekd] = @LogonHTMLFiekd,"
                SqlString &= "[PasswordHTMLFiekd] = @PasswordHTMLFiekd,"
                SqlString &= "[PopupBlocker] = @PopupBlocker,"
                SqlString &= "[PopupInNewTab] = @PopupInNewTab,"
                SqlString &= "[NeverClose] = @NeverClose,"
                SqlString &= "[ConfirmationBeforeClose] = @ConfirmationBeforeClose,"
                SqlString &= "[NavigationHide] = @NavigationHide,"
                SqlString &= "[PrivateItem] = @PrivateItem,"
                SqlString &= "[UserID] = @UserID,"
                SqlString &= "[Sequence] = @Sequence,"
                SqlString &= "[ShowLogonScreen] = @ShowLogonScreen,"
                SqlString &= "[SecuredConnection] = @SecuredConnection,"
                SqlString &= "[DefaultBrowser] = @DefaultBrowser,"
                SqlString &= "[WidthTab] = @WidthTab,"
                SqlString &= "[ImageBlock] = @ImageBlock,"
                SqlString &= "[Hidden] = @Hidden,"
                SqlString &= "[NewWindowSametab] = @NewWindowSametab"
            Else
                SqlString &= "[Name] = ?,"
                SqlString &= "[Url] = ?,"
                SqlString &= "[Description] = ?,"
                SqlString &= "[GroupID] = ?,"
                SqlString &= "[Logon] = ?,"
                SqlString &= "[PassWord] = ?,"
                SqlString &= "[Hint] = ?,"
                SqlString &= "[LogonHTMLFiekd] = ?,"
                SqlString &= "[PasswordHTMLFiekd] = ?,"
                SqlString &= "[PopupBlocker] = ?,"
                SqlString &= "[PopupInNewTab] = ?,"
                SqlString &= "[NeverClose] = ?,"
                SqlString &= "[ConfirmationBeforeClose] = ?,"
                SqlString &= "[NavigationHide] = ?,"
                SqlString &= "[PrivateItem] = ?,"
                SqlString &= "[UserID] = ?,"
                SqlString &= "[Sequence] = ?,"
                SqlString &= "[ShowLogonScreen] = ?,"
                SqlString &= "[SecuredConnection] = ?,"
                SqlString &= "[DefaultBrowser] = ?,"
                SqlString &= "[WidthTab] = ?,"
                SqlString &= "[ImageBlock] = ?,"
                SqlString &= "[Hidden] = ?,"
                SqlString &= "[NewWindowSametab] = ?"
            End If

            If IsSqlServer() = False Then
                SqlString &= " Where [CloudID] = @CloudID"
            Else
                SqlString &= " Where [CloudID] = ?"
            End If

            Dim command As New OleDbCommand(SqlString, SqlConnection)

            ' Each text value is bound as VarWChar with the size CheckData enforces; an empty
            ' string is stored as NULL, and Fetch then skips the NULL column so the getter returns
            ' "" again.
            command.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            command.Parameters("Name").Size = 70
            If Name <> "" Then
                command.Parameters("Name").Value = Name
            Else
                command.Parameters("Name").Value = DBNull.Value
            End If

            command.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))
            command.Parameters("Url").Size = 250
            If Url <> "" Then
                command.Parameters("Url").Value = Url
            Else
                command.Parameters("Url").Value = DBNull.Value
            End If

            command.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
            ' Size 0 gives Description no fixed length, in line with CheckData, which places no
            ' limit on it.
            command.Parameters("Description").Size = 0
            If Description <> "" Then
                command.Parameters("Description").Value = Description
            Else
                command.Parameters("Description").Value = DBNull.Value
            End If

            ' GroupID is written even when it is Guid.Empty, which Clear sets; unlike the string
            ' columns, Guid values are never turned into NULL here.
            command.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
            command.Parameters("GroupID").Value = GroupID

            command.Parameters.Add(New OleDbParameter("Logon", OleDbType.VarWChar))
            command.Parameters("Logon").Size = 50
            If Logon <> "" Then
                command.Parameters("Logon").Value = Logon
            Else
                command.Parameters("Logon").Value = DBNull.Value
            End If

            command.Parameters.Add(New OleDbParameter("PassWord", OleDbType.VarWChar))
            command.Parameters("PassWord").Size = 50
            ' An empty encrypted value is stored as NULL, and Fetch does not call DecryptString
            ' for a NULL or empty column.
            If EncryptedPassWord <> "" Then
                command.Parameters("PassWord").Value = EncryptedPassWord
            Else
                command.Parameters("PassWord").Value = DBNull.Value
            End If

            command.Parameters.Add(New OleDbParameter("Hint", OleDbType.VarWChar))
            command.Parameters("Hint").Size = 150
            If Hint <> "" Then
                command.Parameters("Hint").Value = Hint
            Else
                command.Parameters("Hint").Value = DBNull.Value
            End If

            command.Parameters.Add(New OleDbParameter("LogonHTMLFiekd", OleDbType.VarWChar))
            command.Parameters("LogonHTMLFiekd").Size = 50
            If LogonHTMLFiekd <> "" Then
                command.Parameters("LogonHTMLFiekd").Value = LogonHTMLFiekd
            Else
                command.Parameters("LogonHTMLFiekd").Value = DBNull.Value
            End If

            command.Parameters.Add(New OleDbParameter("PasswordHTMLFiekd", OleDbType.VarWChar))
            command.Parameters("PasswordHTMLFiekd").Size = 50
            If PasswordHTMLFiekd <> "" Then
                command.Parameters("PasswordHTMLFiekd").Value = PasswordHTMLFiekd
            Else
                command.Parameters("PasswordHTMLFiekd").Value = DBNull.Value
            End If

            command.Parameters.Add(New OleDbParameter("PopupBlocker", OleDbType.Boolean))
            command.Parameters("PopupBlocker").Value = PopupBlocker

            command.Parameters.Add(New OleDbParameter("PopupInNewTab", OleDbType.Boolean))
            command.Parameters("PopupInNewTab").Value = PopupInNewTab

            command.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.Boolean))
            command.Parameters("NeverClose").Value = NeverClose

            command.Parameters.Add(New OleDbParameter("ConfirmationBeforeClose", OleDbType.Boolean))
            command.Parameters("ConfirmationBeforeClose").Value = ConfirmationBeforeClose

            command.Parameters.Add(New OleDbParameter("NavigationHide", OleDbType.Boolean))
            command.Parameters("NavigationHide").Value = NavigationHide

            command.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
            command.Parameters("PrivateItem").Value = PrivateItem

            command.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
            command.Parameters("UserID").Value = UserID

            ' The column takes a 32-bit integer, so the Long Sequence must stay within the Int32
            ' range; WidthTab below is bound the same way.
            command.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
            command.Parameters("Sequence").Value = Sequence

            command.Parameters.Add(New OleDbParameter("ShowLogonScreen", OleDbType.Boolean))
            command.Parameters("ShowLogonScreen").Value = ShowLogonScreen

            command.Parameters.Add(New OleDbParameter("SecuredConnection", OleDbType.Boolean))
            command.Parameters("SecuredConnection").Value = SecuredConnection

            command.Parameters.Add(New OleDbParameter("DefaultBrowser", OleDbType.Boolean))
            command.Parameters("DefaultBrowser").Value = DefaultBrowser

            command.Parameters.Add(New OleDbParameter("WidthTab", OleDbType.Integer))
            command.Parameters("WidthTab").Value = WidthTab

            command.Parameters.Add(New OleDbParameter("ImageBlock", OleDbType.VarWChar))
            command.Parameters("ImageBlock").Size = 255
            If ImageBlock <> "" Then
                command.Parameters("ImageBlock").Value = ImageBlock
            Else
                command.Parameters("ImageBlock").Value = DBNull.Value
            End If

            command.Parameters.Add(New OleDbParameter("Hidden", OleDbType.Boolean))
            command.Parameters("Hidden").Value = Hidden

            command.Parameters.Add(New OleDbParameter("NewWindowSametab", OleDbType.Boolean))
            command.Parameters("NewWindowSametab").Value = NewWindowSametab

            ' CloudID is added last because it fills the Where placeholder, which comes after all
            ' the SET placeholders.
            command.Parameters.Add(New OleDbParameter("CloudID", OleDbType.Guid, 8, "CloudID"))
            command.Parameters("CloudID").Value = CloudID

            ' The affected row count returned by ExecuteNonQuery is ignored, so zero matched rows
            ' still counts as success.
            command.ExecuteNonQuery()

            Update = True
        Catch Excep As OleDb.OleDbException
            Update = False
            ErrorMessage = Excep.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Same rules as Update: CheckData first, then the password is encrypted for the row, and the
    ''' result is False with ErrorMessage when an OleDbException is raised by the insert.
    ''' </summary>
    Public Function AddNew() As Boolean
        ' A validation failure returns False before any id or sequence is assigned, so CloudID and
        ' Sequence keep their earlier values.
        If Not CheckData() Then
            Return False
        End If
        Call DefaultRestore()
        Dim cr As New CommonLib.CryptoCore()
        Dim EncryptedPassWord As String = cr.EncryptString(PassWord)


        OpenConnection()
        ' Sequence is replaced by one more than the highest Sequence in the list GetListClouds
        ' returns, so a value set by the caller, or copied by ImportDataView, is not kept.
        ' Example: existing sequences 1, 2 and 5 give 6; an empty list gives 1.
        Sequence = GetNewSequence()

        ' Opened again because GetNewSequence ends with Closeconnection, which closes an owned
        ' connection; without this the insert would run on a closed connection in owned mode.
        OpenConnection()

        Dim SqlString As String
        ' The insert lists CloudID first, unlike Update where it comes last; the parameters below
        ' follow this column order one for one because binding is positional.
        SqlString = "Insert Into Clouds (  [CloudID],  [Name],  [Url],  [Description],  [GroupID],  [Logon],  [PassWord],  [Hint],  [LogonHTMLFiekd],  [PasswordHTMLFiekd],  [PopupBlocker],  [PopupInNewTab],  [NeverClose],  [ConfirmationBeforeClose],  [NavigationHide],  [PrivateItem],  [UserID],  [Sequence],  [ShowLogonScreen],  [SecuredConnection],  [DefaultBrowser],  [WidthTab],  [ImageBlock],  [Hidden],  [NewWindowSametab])"
        If IsSqlServer() = False Then
            SqlString &= "Values ( @CloudID ,  @Name ,  @Url ,  @Description ,  @GroupID ,  @Logon ,  @PassWord ,  @Hint ,  @LogonHTMLFiekd ,  @PasswordHTMLFiekd ,  @PopupBlocker ,  @PopupInNewTab ,  @NeverClose ,  @ConfirmationBeforeClose ,  @NavigationHide ,  @PrivateItem ,  @UserID ,  @Sequence ,  @ShowLogonScreen ,  @SecuredConnection ,  @DefaultBrowser ,  @WidthTab ,  @ImageBlock ,  @Hidden ,  @NewWindowSametab )"
        Else
            SqlString &= "Values ( ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?)"
        End If

        Dim command As New OleDbCommand(SqlString, SqlConnection)
        command.Parameters.Add(New OleDbParameter("CloudID", OleDbType.Guid, 8, "CloudID"))
        ' With NoNewGuid set, the caller's CloudID is inserted as given, which ImportDataView
        ' relies on; otherwise a fresh Guid is generated and written back to CloudID so the caller
        ' can Fetch, Update or Delete the new row afterwards. CloudID is changed here even if the
        ' insert then fails.
        If NoNewGuid Then
            command.Parameters("CloudID").Value = CloudID
        Else
            Dim MyNewGuid As Guid = Guid.NewGuid
            command.Parameters("CloudID").Value = MyNewGuid
            CloudID = MyNewGuid
        End If

        command.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        command.Parameters("Name").Size = 70
        If Name <> "" Then
            command.Parameters("Name").Value = Name
        Else
            command.Parameters("Name").Value = DBNull.Value
        End If

        command.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))
        command.Parameters("Url").Size = 250
        If Url <> "" Then
            command.Parameters("Url").Value = Url
        Else
            command.Parameters("Url").Value = DBNull.Value
        End If

        command.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        command.Parameters("Description").Size = 0
        If Description <> "" Then
            command.Parameters("Description").Value = Description
        Else
            command.Parameters("Description").Value = DBNull.Value
        End If

        command.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
        command.Parameters("GroupID").Value = GroupID

        command.Parameters.Add(New OleDbParameter("Logon", OleDbType.VarWChar))
        command.Parameters("Logon").Size = 50
        If Logon <> "" Then
            command.Parameters("Logon").Value = Logon
        Else
            command.Parameters("Logon").Value = DBNull.Value
        End If

        command.Parameters.Add(New OleDbParameter("PassWord", OleDbType.VarWChar))
        command.Parameters("PassWord").Size = 50
        If EncryptedPassWord <> "" Then
            command.Parameters("PassWord").Value = EncryptedPassWord
        Else
            command.Parameters("PassWord").Value = DBNull.Value
        End If

        command.Parameters.Add(New OleDbParameter("Hint", OleDbType.VarWChar))
        command.Parameters("Hint").Size = 150
        If Hint <> "" Then
            command.Parameters("Hint").Value = Hint
        Else
            command.Parameters("Hint").Value = DBNull.Value
        End If

        command.Parameters.Add(New OleDbParameter("LogonHTMLFiekd", OleDbType.VarWChar))
        command.Parameters("LogonHTMLFiekd").Size = 50
        If LogonHTMLFiekd <> "" Then
            command.Parameters("LogonHTMLFiekd").Value = LogonHTMLFiekd
        Else
            command.Parameters("LogonHTMLFiekd").Value = DBNull.Value
        End If

        command.Parameters.Add(New OleDbParameter("PasswordHTMLFiekd", OleDbType.VarWChar))
        command.Parameters("PasswordHTMLFiekd").Size = 50
        If PasswordHTMLFiekd <> "" Then
            command.Parameters("PasswordHTMLFiekd").Value = PasswordHTMLFiekd
        Else
            command.Parameters("PasswordHTMLFiekd").Value = DBNull.Value
        End If

        command.Parameters.Add(New OleDbParameter("PopupBlocker", OleDbType.Boolean))
        command.Parameters("PopupBlocker").Value = PopupBlocker

        command.Parameters.Add(New OleDbParameter("PopupInNewTab", OleDbType.Boolean))
        command.Parameters("PopupInNewTab").Value = PopupInNewTab

        command.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.Boolean))
        command.Parameters("NeverClose").Value = NeverClose

        command.Parameters.Add(New OleDbParameter("ConfirmationBeforeClose", OleDbType.Boolean))
        command.Parameters("ConfirmationBeforeClose").Value = ConfirmationBeforeClose

        command.Parameters.Add(New OleDbParameter("NavigationHide", OleDbType.Boolean))
        command.Parameters("NavigationHide").Value = NavigationHide

        command.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
        command.Parameters("PrivateItem").Value = PrivateItem

        command.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
        command.Parameters("UserID").Value = UserID

        command.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        command.Parameters("Sequence").Value = Sequence

        command.Parameters.Add(New OleDbParameter("ShowLogonScreen", OleDbType.Boolean))
        command.Parameters("ShowLogonScreen").Value = ShowLogonScreen

        command.Parameters.Add(New OleDbParameter("SecuredConnection", OleDbType.Boolean))
        command.Parameters("SecuredConnection").Value = SecuredConnection

        command.Parameters.Add(New OleDbParameter("DefaultBrowser", OleDbType.Boolean))
        command.Parameters("DefaultBrowser").Value = DefaultBrowser

        command.Parameters.Add(New OleDbParameter("WidthTab", OleDbType.Integer))
        command.Parameters("WidthTab").Value = WidthTab

        command.Parameters.Add(New OleDbParameter("ImageBlock", OleDbType.VarWChar))
        command.Parameters("ImageBlock").Size = 255
        If ImageBlock <> "" Then
            command.Parameters("ImageBlock").Value = ImageBlock
        Else
            command.Parameters("ImageBlock").Value = DBNull.Value
        End If

        command.Parameters.Add(New OleDbParameter("Hidden", OleDbType.Boolean))
        command.Parameters("Hidden").Value = Hidden

        command.Parameters.Add(New OleDbParameter("NewWindowSametab", OleDbType.Boolean))
        command.Parameters("NewWindowSametab").Value = NewWindowSametab

        ' Only ExecuteNonQuery is guarded; exceptions while opening the connection or building
        ' parameters are not converted to False.
        Try
            command.ExecuteNonQuery()
            AddNew = True
        Catch Excep As OleDb.OleDbException
            Dim er As String

            er = Excep.Message
            AddNew = False
            ErrorMessage = Excep.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Loads the row with the given CloudID into the properties and returns True only when exactly
    ''' one row matches. Clear runs first, so on False (no row, no table, or an OleDbException) the
    ''' object holds the cleared values plus GetDefaulValues rather than the previous record.
    ''' </summary>
    Public Function Fetch(ByVal CloudID As Guid) As Boolean

        Try
            Dim dst As DataSet
            Dim command As OleDb.OleDbCommand
            Dim SqlString As String

            Clear()
            OpenConnection()
            command = New OleDb.OleDbCommand
            command.Connection = SqlConnection
            command.CommandType = CommandType.Text


            ' The id is stored before the query so the instance keeps the requested id even when
            ' no row is found. Inside Fetch the name CloudID means the parameter, so the
            ' assignment in the row-copying block below changes only the local argument and the
            ' property keeps the value set here.
            _CloudID = CloudID
            If IsSqlServer() = False Then
                SqlString = "Select * From Clouds where " & _
                    vbTab & vbTab & "CloudID = @CloudID"
            Else
                SqlString = "Select * From Clouds where " & _
                    vbTab & vbTab & "CloudID = ?"
            End If


            command = New OleDb.OleDbCommand(SqlString, SqlConnection)

            ' With a single placeholder, positional binding matches whichever placeholder style
            ' was chosen above.
            command.Parameters.Add(New OleDbParameter("CloudID", OleDbType.Guid, 8, "CloudID"))
            command.Parameters("CloudID").Value = CloudID

            Dim adapter As New OleDbDataAdapter(command)
            dst = New DataSet
            adapter.Fill(dst)

            Dim dwr As DataView
            If dst.Tables.Count > 0 Then
                dwr = dst.Tables(0).DefaultView

                ' Zero rows and more than one row are both treated as not found.
                If dwr.Count = 1 Then

                    'CloudID
                    If Not IsDBNull(dwr(0)("CloudID")) Then
                        ' The column value is turned into text and parsed back into a Guid; the
                        ' same pattern is used for GroupID and UserID below.
                        Dim gd As New GuidConverter
                        CloudID = New Guid(gd.ConvertToString(dwr(0)("CloudID")))
                    End If

                    'Name
                    If Not IsDBNull(dwr(0)("Name")) Then
                        Name = Convert.ToString(dwr(0)("Name"))
                    End If

                    'Url
                    If Not IsDBNull(dwr(0)("Url")) Then
                        Url = Convert.ToString(dwr(0)("Url"))
                    End If

                    'Description
                    If Not IsDBNull(dwr(0)("Description")) Then
                        Description = Convert.ToString(dwr(0)("Description"))
                    End If

                    'GroupID
                    If Not IsDBNull(dwr(0)("GroupID")) Then
                        Dim gd As New GuidConverter
                        GroupID = New Guid(gd.ConvertToString(dwr(0)("GroupID")))
                    End If

                    'Logon
                    If Not IsDBNull(dwr(0)("Logon")) Then
                        Logon = Convert.ToString(dwr(0)("Logon"))
                    End If

                    'PassWord
                    If Not IsDBNull(dwr(0)("PassWord")) Then
                        PassWord = Convert.ToString(dwr(0)("PassWord"))
                    End If

                    'Hint
                    If Not IsDBNull(dwr(0)("Hint")) Then
                        Hint = Convert.ToString(dwr(0)("Hint"))
                    End If

                    'LogonHTMLFiekd
                    If Not IsDBNull(dwr(0)("LogonHTMLFiekd")) Then
                        LogonHTMLFiekd = Convert.ToString(dwr(0)("LogonHTMLFiekd"))
                    End If

                    'PasswordHTMLFiekd
                    If Not IsDBNull(dwr(0)("PasswordHTMLFiekd")) Then
                        PasswordHTMLFiekd = Convert.ToString(dwr(0)("PasswordHTMLFiekd"))
                    End If

                    'PopupBlocker
                    If Not IsDBNull(dwr(0)("PopupBlocker")) Then
                        PopupBlocker = Convert.ToBoolean(dwr(0)("PopupBlocker"))
                    End If

                    'PopupInNewTab
                    If Not IsDBNull(dwr(0)("PopupInNewTab")) Then
                        PopupInNewTab = Convert.ToBoolean(dwr(0)("PopupInNewTab"))
                    End If

                    'NeverClose
                    If Not IsDBNull(dwr(0)("NeverClose")) Then
                        NeverClose = Convert.ToBoolean(dwr(0)("NeverClose"))
                    End If

                    'ConfirmationBeforeClose
                    If Not IsDBNull(dwr(0)("ConfirmationBeforeClose")) Then
                        ConfirmationBeforeClose = Convert.ToBoolean(dwr(0)("ConfirmationBeforeClose"))
                    End If

                    'NavigationHide
                    If Not IsDBNull(dwr(0)("NavigationHide")) Then
                        NavigationHide = Convert.ToBoolean(dwr(0)("NavigationHide"))
                    End If

                    'PrivateItem
                    If Not IsDBNull(dwr(0)("PrivateItem")) Then
                        PrivateItem = Convert.ToBoolean(dwr(0)("PrivateItem"))
                    End If

                    'UserID
                    If Not IsDBNull(dwr(0)("UserID")) Then
                        Dim gd As New GuidConverter
                        UserID = New Guid(gd.ConvertToString(dwr(0)("UserID")))
                    End If

                    'Sequence
                    If Not IsDBNull(dwr(0)("Sequence")) Then
                        ' Sequence and WidthTab go through Convert.ToInt32 before being widened
                        ' into their Long properties, so a stored value outside the Int32 range
                        ' would raise an exception here.
                        Sequence = Convert.ToInt32(dwr(0)("Sequence"))
                    End If

                    'ShowLogonScreen
                    If Not IsDBNull(dwr(0)("ShowLogonScreen")) Then
                        ShowLogonScreen = Convert.ToBoolean(dwr(0)("ShowLogonScreen"))
                    End If

                    'SecuredConnection
                    If Not IsDBNull(dwr(0)("SecuredConnection")) Then
                        SecuredConnection = Convert.ToBoolean(dwr(0)("SecuredConnection"))
                    End If

                    'DefaultBrowser
                    If Not IsDBNull(dwr(0)("DefaultBrowser")) Then
                        DefaultBrowser = Convert.ToBoolean(dwr(0)("DefaultBrowser"))
                    End If

                    'WidthTab
                    If Not IsDBNull(dwr(0)("WidthTab")) Then
                        WidthTab = Convert.ToInt32(dwr(0)("WidthTab"))
                    End If

                    'ImageBlock
                    If Not IsDBNull(dwr(0)("ImageBlock")) Then
                        ImageBlock = Convert.ToString(dwr(0)("ImageBlock"))
                    End If

                    'Hidden
                    If Not IsDBNull(dwr(0)("Hidden")) Then
                        Hidden = Convert.ToBoolean(dwr(0)("Hidden"))
                    End If

                    'NewWindowSametab
                    If Not IsDBNull(dwr(0)("NewWindowSametab")) Then
                        NewWindowSametab = Convert.ToBoolean(dwr(0)("NewWindowSametab"))
                    End If



                    ' The row holds the encrypted password; it is decrypted only after all columns
                    ' are copied and only when non-empty, so a NULL or empty column leaves
                    ' PassWord as "" without calling DecryptString.
                    Dim cr As New CommonLib.CryptoCore()
                    If PassWord <> "" Then
                        PassWord = cr.DecryptString(PassWord)
                    End If

                    Fetch = True
                Else
                    '*** Record not found ***
                    Fetch = False
                End If
            End If
        Catch Excep As OleDb.OleDbException
            ' Only OleDbException is turned into False; conversion errors from the column reads
            ' above leave the method to the caller.
            ErrorMessage = Excep.Message
            Fetch = False
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Has no body; Update and AddNew call it after CheckData and before building their commands.
    ''' </summary>
    Public Sub DefaultRestore()
    End Sub

    ''' <summary>
    ''' Checks the string properties against the sizes the write commands give their parameters and
    ''' stops at the first one that is too long, putting its message in ErrorMessage. Example: a
    ''' 71-character Name fails with the Name message even if Url is also too long. Description has
    ''' no limit here, and the getters turn Nothing into "", so Length never runs on Nothing.
    ''' </summary>
    Public Function CheckData() As Boolean
        If Name.Length > 70 Then
            ErrorMessage = "Name can have maximum 70 characters"
            Return False
        End If
        If Url.Length > 250 Then
            ErrorMessage = "Url can have maximum 250 characters"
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
        If Hint.Length > 150 Then
            ErrorMessage = "Hint can have maximum 150 characters"
            Return False
        End If
        If LogonHTMLFiekd.Length > 50 Then
            ErrorMessage = "LogonHTMLFiekd can have maximum 50 characters"
            Return False
        End If
        If PasswordHTMLFiekd.Length > 50 Then
            ErrorMessage = "PasswordHTMLFiekd can have maximum 50 characters"
            Return False
        End If
        If ImageBlock.Length > 255 Then
            ErrorMessage = "ImageBlock can have maximum 255 characters"
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Key used by Update and Delete; AddNew replaces it with a new Guid unless NoNewGuid is True,
    ''' and Clear sets it to Guid.Empty.
    ''' </summary>
    Public Property CloudID() As Guid
        Get
            Return _CloudID
        End Get
        Set(ByVal Value As Guid)
            _CloudID = Value
        End Set
    End Property

    ''' <summary>
    ''' The string getters store "" in place of Nothing, so CheckData's Length calls and the
    ''' &lt;&gt; "" tests in Update and AddNew work even after a caller assigns Nothing; the other
    ''' string properties below follow the same rule.
    ''' </summary>
    Public Property Name() As String
        Get
            If _Name = Nothing Then _Name = ""
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property Url() As String
        Get
            If _Url = Nothing Then _Url = ""
            Return _Url
        End Get
        Set(ByVal Value As String)
            _Url = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            If _Description = Nothing Then _Description = ""
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public Property GroupID() As Guid
        Get
            Return _GroupID
        End Get
        Set(ByVal Value As Guid)
            _GroupID = Value
        End Set
    End Property

    Public Property Logon() As String
        Get
            If _Logon = Nothing Then _Logon = ""
            Return _Logon
        End Get
        Set(ByVal Value As String)
            _Logon = Value
        End Set
    End Property

    Public Property PassWord() As String
        Get
            If _PassWord = Nothing Then _PassWord = ""
            Return _PassWord
        End Get
        Set(ByVal Value As String)
            _PassWord = Value
        End Set
    End Property

    Public Property Hint() As String
        Get
            If _Hint = Nothing Then _Hint = ""
            Return _Hint
        End Get
        Set(ByVal Value As String)
            _Hint = Value
        End Set
    End Property

    Public Property LogonHTMLFiekd() As String
        Get
            If _LogonHTMLFiekd = Nothing Then _LogonHTMLFiekd = ""
            Return _LogonHTMLFiekd
        End Get
        Set(ByVal Value As String)
            _LogonHTMLFiekd = Value
        End Set
    End Property

    Public Property PasswordHTMLFiekd() As String
        Get
            If _PasswordHTMLFiekd = Nothing Then _PasswordHTMLFiekd = ""
            Return _PasswordHTMLFiekd
        End Get
        Set(ByVal Value As String)
            _PasswordHTMLFiekd = Value
        End Set
    End Property

    Public Property PopupBlocker() As Boolean
        Get
            Return _PopupBlocker
        End Get
        Set(ByVal Value As Boolean)
            _PopupBlocker = Value
        End Set
    End Property

    Public Property PopupInNewTab() As Boolean
        Get
            Return _PopupInNewTab
        End Get
        Set(ByVal Value As Boolean)
            _PopupInNewTab = Value
        End Set
    End Property

    Public Property NeverClose() As Boolean
        Get
            Return _NeverClose
        End Get
        Set(ByVal Value As Boolean)
            _NeverClose = Value
        End Set
    End Property

    Public Property ConfirmationBeforeClose() As Boolean
        Get
            Return _ConfirmationBeforeClose
        End Get
        Set(ByVal Value As Boolean)
            _ConfirmationBeforeClose = Value
        End Set
    End Property

    Public Property NavigationHide() As Boolean
        Get
            Return _NavigationHide
        End Get
        Set(ByVal Value As Boolean)
            _NavigationHide = Value
        End Set
    End Property

    Public Property PrivateItem() As Boolean
        Get
            Return _PrivateItem
        End Get
        Set(ByVal Value As Boolean)
            _PrivateItem = Value
        End Set
    End Property

    Public Property UserID() As Guid
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Guid)
            _UserID = Value
        End Set
    End Property

    ''' <summary>
    ''' Position used to order lists, as GrGroupName and GetNewSequence sort on it; AddNew
    ''' overwrites it from GetNewSequence.
    ''' </summary>
    Public Property Sequence() As Long
        Get
            Return _Sequence
        End Get
        Set(ByVal Value As Long)
            _Sequence = Value
        End Set
    End Property

    Public Property ShowLogonScreen() As Boolean
        Get
            Return _ShowLogonScreen
        End Get
        Set(ByVal Value As Boolean)
            _ShowLogonScreen = Value
        End Set
    End Property

    Public Property SecuredConnection() As Boolean
        Get
            Return _SecuredConnection
        End Get
        Set(ByVal Value As Boolean)
            _SecuredConnection = Value
        End Set
    End Property

    Public Property DefaultBrowser() As Boolean
        Get
            Return _DefaultBrowser
        End Get
        Set(ByVal Value As Boolean)
            _DefaultBrowser = Value
        End Set
    End Property

    Public Property WidthTab() As Long
        Get
            Return _WidthTab
        End Get
        Set(ByVal Value As Long)
            _WidthTab = Value
        End Set
    End Property

    Public Property ImageBlock() As String
        Get
            If _ImageBlock = Nothing Then _ImageBlock = ""
            Return _ImageBlock
        End Get
        Set(ByVal Value As String)
            _ImageBlock = Value
        End Set
    End Property

    Public Property Hidden() As Boolean
        Get
            Return _Hidden
        End Get
        Set(ByVal Value As Boolean)
            _Hidden = Value
        End Set
    End Property

    Public Property NewWindowSametab() As Boolean
        Get
            Return _NewWindowSametab
        End Get
        Set(ByVal Value As Boolean)
            _NewWindowSametab = Value
        End Set
    End Property

    Public Function BeforeUpdate() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Removes every row of Clouds with no filter, including rows a non-administrator would not see
    ''' in GetListClouds; the cached GlDataView is not refreshed.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim SqlString As String = "Delete From Clouds "

            Dim command As OleDbCommand
            command = New OleDbCommand(SqlString, SqlConnection)

            command.ExecuteNonQuery()

            DeleteAll = True
        Catch Excep As OleDb.OleDbException
            DeleteAll = False
            ErrorMessage = Excep.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Deletes the row matching the current CloudID property; a missing row is not an error, so the
    ''' result is True whenever the statement runs without an OleDbException. GlDataView still lists
    ''' the row until ResetList runs.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim SqlString As String = "Delete From Clouds Where "
            ' Same placeholder choice as Update and Fetch; the single CloudID parameter fills it
            ' by position.
            If IsSqlServer() = False Then
                SqlString &= " CloudID = @CloudID"
            Else
                SqlString &= " CloudID = ?"
            End If

            Dim command As OleDbCommand
            command = New OleDbCommand(SqlString, SqlConnection)

            command.Parameters.Add(New OleDbParameter("CloudID", OleDbType.Guid, 8, "CloudID"))
            command.Parameters("CloudID").Value = CloudID

            command.ExecuteNonQuery()

            Delete = True
        Catch Excep As OleDb.OleDbException
            Delete = False
            ErrorMessage = Excep.Message
        End Try
        Closeconnection()
    End Function

    Private Function GetNewId() As Long
        'to make this work on access as well as Sqlserver
        Try
            OpenConnection()
            Dim dst As DataSet
            Dim command As OleDb.OleDbCommand
            Dim dw As DataView
            Dim SqlString As String

            command = New OleDb.OleDbCommand
            command.Connection = SqlConnection
            command.CommandType = CommandType.Text

            SqlString = "Select Max(CloudID) as MaxID From Clouds"

            command = New OleDb.OleDbCommand(SqlString, SqlConnection)


            Dim adapter As New OleDbDataAdapter(command)
            dst = New DataSet
            adapter.Fill(dst)
            If dst.Tables.Count > 0 Then
                dw = dst.Tables(0).DefaultView

                If dw.Count = 1 Then
                    GetNewId = Convert.ToInt32(dw(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If

        Catch
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Loads the first row of DvwClouds in the list's current order, which is by Sequence once
    ''' GetNewSequence has sorted the cache. When the list is empty it sets the defaults and inserts
    ''' a new row, returning AddNew's result; Clear is not called on that path, so the other
    ''' properties keep whatever values the object already had.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwClouds.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' The id goes through ToString so the Guid constructor receives text whatever type the
            ' column holds.
            FetchFirst = Fetch(New Guid(DvwClouds.Item(0)("CloudID").ToString))
        End If

    End Function
    ''' <summary>
    ''' Defaults for a new cloud: popups in a new tab and secured connection on, sequence and tab
    ''' width zero. Clear finishes by calling this, so these four values are what a cleared object
    ''' holds.
    ''' </summary>
    Public Sub GetDefaulValues()
        PopupInNewTab = True
        Sequence = Convert.ToInt32(0)
        SecuredConnection = True
        WidthTab = Convert.ToInt32(0)
    End Sub

    ''' <summary>
    ''' Assigning Nothing to a Boolean or Long property gives False or 0, and Guid properties become
    ''' Guid.Empty; because GetDefaulValues runs last, PopupInNewTab and SecuredConnection end up
    ''' True rather than False.
    ''' </summary>
    Public Sub Clear()
        CloudID = System.Guid.Empty
        Name = ""
        Url = ""
        Description = ""
        GroupID = System.Guid.Empty
        Logon = ""
        PassWord = ""
        Hint = ""
        LogonHTMLFiekd = ""
        PasswordHTMLFiekd = ""
        PopupBlocker = Nothing
        PopupInNewTab = Nothing
        NeverClose = Nothing
        ConfirmationBeforeClose = Nothing
        NavigationHide = Nothing
        PrivateItem = Nothing
        UserID = System.Guid.Empty
        Sequence = Nothing
        ShowLogonScreen = Nothing
        SecuredConnection = Nothing
        DefaultBrowser = Nothing
        WidthTab = Nothing
        ImageBlock = ""
        Hidden = Nothing
        NewWindowSametab = Nothing
        GetDefaulValues()
    End Sub

    Public Sub SaveAll()
    End Sub

    ''' <summary>
    ''' Re-runs GetListClouds without Criteria, so rows a previous call filtered out come back and
    ''' any Sort set by GetNewSequence is gone; SqlSpecial and the ClsCriteria rewrite still apply.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListClouds()
    End Sub


    ''' <summary>
    ''' Lazy view of the cloud list: the first read runs GetListClouds, and later reads return the
    ''' cached view until ResetList, GetNewSequence or another GetListClouds call replaces it.
    ''' </summary>
    Overloads Property DvwClouds() As DataView
        Get
            If GlDataView Is Nothing Then

                GlDataView = GetListClouds()
            End If

            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            ' Can not change the result of the function
            MsgBox("Unexpected")
        End Set
    End Property

    ''' <summary>
    ''' Refreshes the cached list, sorts it ascending on Sequence and returns the last row's value
    ''' plus one, or 1 for an empty list. Any exception is shown in a message box and the function
    ''' then returns 0. The Sort stays on GlDataView afterwards, and the row about to be inserted is
    ''' not yet in that list.
    ''' </summary>
    Private Function GetNewSequence() As Long
        Try
            ResetList()
            OpenConnection()
            If GlDataView.Count = 0 Then
                GetNewSequence = 1
            Else
                GlDataView.Sort = "Sequence"

                ' Example: sequences 3, 1 and 4 sort to 1, 3, 4, so the last row gives 4 and the
                ' function returns 5.
                GetNewSequence = Convert.ToInt64(GlDataView.Item(GlDataView.Count - 1).Item("Sequence"))

                GetNewSequence += 1
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Returns True when at least one cloud has exactly this name. The parameter Name hides the
    ''' Name property, so the argument, not the loaded record's name, is searched, and Nothing is
    ''' sent as "". Any exception is caught and gives False.
    ''' </summary>
    Function ExistsName(ByVal Name As String) As Boolean

        Try
            OpenConnection()
            Dim dst As DataSet
            Dim command As OleDb.OleDbCommand
            Dim SqlString As String

            command = New OleDb.OleDbCommand
            command.Connection = SqlConnection
            command.CommandType = CommandType.Text

            If IsSqlServer() = False Then
                SqlString = "Select [Name] From Clouds where Name = @Name"
            Else
                SqlString = "Select [Name] From Clouds where Name = ?"
            End If

            command = New OleDb.OleDbCommand(SqlString, SqlConnection)
            command.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            command.Parameters("Name").Value = If(Name Is Nothing, "", Name)


            Dim adapter As New OleDbDataAdapter(command)
            dst = New DataSet
            adapter.Fill(dst)
            If dst.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Lists the names of groups that have at least one cloud, in the order of the clouds'
    ''' Sequence, each name once at the position of its first cloud. The inner join leaves out
    ''' clouds with no matching group, and NULL names are skipped. Example: clouds with sequences 1,
    ''' 2 and 3 in groups A, B and A give A, B. With NoHidden only clouds whose Hidden is False
    ''' count.
    ''' </summary>
    Function GrGroupName(ByVal NoHidden As Boolean) As List(Of String)
        OpenConnection()
        Dim command As New OleDbCommand
        Dim list As New Hashtable
        Dim Lst As New List(Of String)
        command.Connection = SqlConnection
        command.CommandType = CommandType.Text
        Dim SqlString As String
        SqlString = " Select GroupName From " & _
                            "  Clouds inner join Groups on Clouds.GroupID = Groups.GroupID "
        If NoHidden Then
            SqlString &= " where Hidden = False "
        End If
        SqlString &= " order by Sequence "
        ' Unlike GetListClouds, AdaptSql runs on every call here and no ClsCriteria restriction is
        ' applied; the literal False in the Hidden filter is part of the text AdaptSql receives.
        SqlString = AdaptSql(SqlString)
        command = New OleDbCommand(SqlString, SqlConnection)


        Dim adapter As New OleDbDataAdapter(command)
        Dim dst As New DataSet
        adapter.Fill(dst)
        If dst.Tables.Count > 0 Then
            Dim dw As DataView
            dw = dst.Tables(0).DefaultView

            For i As Integer = 0 To dw.Count - 1
                If Not IsDBNull(dw(i)("GroupName")) AndAlso _
                    Not Lst.Contains(CStr(dw(i)("GroupName"))) Then
                    Lst.Add(CType(dw(i)("GroupName"), String))
                End If
            Next
        End If

        Closeconnection()
        Return Lst
    End Function
    ''' <summary>
    ''' Returns one row per group that has at least one cloud, ordered by GroupName, or Nothing when
    ''' the fill yields no table. With NoHidden the grouping also includes the clouds' hidden flag
    ''' and keeps only the false group, so a group appears when at least one of its clouds is not
    ''' hidden, and the view gains a hidden column.
    ''' </summary>
    Function GetGroupName(ByVal NoHidden As Boolean) As DataView
        OpenConnection()
        Dim command As New OleDbCommand
        Dim list As New Hashtable
        command.Connection = SqlConnection
        command.CommandType = CommandType.Text
        Dim SqlString As String
        If NoHidden Then
            SqlString = " Select Groups.GroupID, GroupName, hidden  From " & _
                                " Groups  "
            SqlString &= " Inner join  Clouds  on Clouds.GroupID = Groups.GroupID " & _
                 " Group by Groups.GroupID, GroupName  , hidden having hidden = false order by GroupName"
        Else
            SqlString = " Select Groups.GroupID, GroupName From " & _
                                " Groups  "
            SqlString &= " Inner join  Clouds  on Clouds.GroupID = Groups.GroupID " & _
            " Group by Groups.GroupID, GroupName order by GroupName"
        End If
        SqlString = AdaptSql(SqlString)
        command = New OleDbCommand(SqlString, SqlConnection)
        Dim adapter As New OleDbDataAdapter(command)
        Dim dst As New DataSet
        Dim dw As DataView = Nothing
        adapter.Fill(dst)
        If dst.Tables.Count > 0 Then
            dw = dst.Tables(0).DefaultView
        End If
        Closeconnection()
        Return dw
    End Function

    ''' <summary>
    ''' Copies rows from another view into Clouds, keyed on their CloudID. A row whose id Fetch
    ''' already finds is left untouched; for the rest, Fetch has just cleared the object, so each
    ''' column present in the source (matched by case-insensitive name) and not NULL is copied over
    ''' the defaults, and the result is inserted with AddNew. AddNew's result is not checked, so a
    ''' failed insert shows only in ErrorMessage.
    ''' </summary>
    Function ImportDataView(ByVal Dvw As DataView)
        ' Set for the whole loop so each AddNew inserts the id read from the source row instead of
        ' generating one; it is reset after the loop, but an exception escaping the loop leaves it
        ' True.
        NoNewGuid = True
        For i As Integer = 0 To Dvw.Count - 1
            ' The id is read before FieldExist is checked, so the source must have a CloudID
            ' column whose value converts to a Guid string.
            CloudID = New Guid(CStr(Dvw(i)("CloudID")))
            ' Fetch returning False also covers an OleDbException during the lookup, in which case
            ' the row is imported as new.
            If Not Fetch(CloudID) Then
                If FieldExist("CloudID", Dvw) Then
                    If Not IsDBNull(Dvw(i)("CloudID")) Then
                        CloudID = New Guid(CStr(Dvw(i)("CloudID")))
                    End If
                End If
                If FieldExist("Name", Dvw) Then
                    If Not IsDBNull(Dvw(i)("Name")) Then
                        Name = CType(Dvw(i)("Name"), String)
                    End If
                End If
                If FieldExist("Url", Dvw) Then
                    If Not IsDBNull(Dvw(i)("Url")) Then
                        Url = CType(Dvw(i)("Url"), String)
                    End If
                End If
                If FieldExist("Description", Dvw) Then
                    If Not IsDBNull(Dvw(i)("Description")) Then
                        Description = CType(Dvw(i)("Description"), String)
                    End If
                End If
                If FieldExist("GroupID", Dvw) Then
                    If Not IsDBNull(Dvw(i)("GroupID")) Then
                        GroupID = New Guid(CStr(Dvw(i)("GroupID")))
                    End If
                End If
                If FieldExist("Logon", Dvw) Then
                    If Not IsDBNull(Dvw(i)("Logon")) Then
                        Logon = CType(Dvw(i)("Logon"), String)
                    End If
                End If
                If FieldExist("PassWord", Dvw) Then
                    If Not IsDBNull(Dvw(i)("PassWord")) Then
                        ' An export holds the password as stored (encrypted); AddNew encrypts it again.
                        PassWord = New CommonLib.CryptoCore().DecryptString(CType(Dvw(i)("PassWord"), String))
                    End If
                End If
                If FieldExist("Hint", Dvw) Then
                    If Not IsDBNull(Dvw(i)("Hint")) Then
                        Hint = CType(Dvw(i)("Hint"), String)
                    End If
                End If
                If FieldExist("LogonHTMLFiekd", Dvw) Then
                    If Not IsDBNull(Dvw(i)("LogonHTMLFiekd")) Then
                        LogonHTMLFiekd = CType(Dvw(i)("LogonHTMLFiekd"), String)
                    End If
                End If
                If FieldExist("PasswordHTMLFiekd", Dvw) Then
                    If Not IsDBNull(Dvw(i)("PasswordHTMLFiekd")) Then
                        PasswordHTMLFiekd = CType(Dvw(i)("PasswordHTMLFiekd"), String)
                    End If
                End If
                If FieldExist("PopupBlocker", Dvw) Then
                    If Not IsDBNull(Dvw(i)("PopupBlocker")) Then
                        PopupBlocker = CType(Dvw(i)("PopupBlocker"), Boolean)
                    End If
                End If
                If FieldExist("PopupInNewTab", Dvw) Then
                    If Not IsDBNull(Dvw(i)("PopupInNewTab")) Then
                        PopupInNewTab = CType(Dvw(i)("PopupInNewTab"), Boolean)
                    End If
                End If
                If FieldExist("NeverClose", Dvw) Then
                    If Not IsDBNull(Dvw(i)("NeverClose")) Then
                        NeverClose = CType(Dvw(i)("NeverClose"), Boolean)
                    End If
                End If
                If FieldExist("ConfirmationBeforeClose", Dvw) Then
                    If Not IsDBNull(Dvw(i)("ConfirmationBeforeClose")) Then
                        ConfirmationBeforeClose = CType(Dvw(i)("ConfirmationBeforeClose"), Boolean)
                    End If
                End If
                If FieldExist("NavigationHide", Dvw) Then
                    If Not IsDBNull(Dvw(i)("NavigationHide")) Then
                        NavigationHide = CType(Dvw(i)("NavigationHide"), Boolean)
                    End If
                End If
                If FieldExist("PrivateItem", Dvw) Then
                    If Not IsDBNull(Dvw(i)("PrivateItem")) Then
                        PrivateItem = CType(Dvw(i)("PrivateItem"), Boolean)
                    End If
                End If
                If FieldExist("UserID", Dvw) Then
                    If Not IsDBNull(Dvw(i)("UserID")) Then
                        UserID = New Guid(CStr(Dvw(i)("UserID")))
                    End If
                End If
                ' The copied Sequence does not survive: AddNew replaces it with the next value
                ' from GetNewSequence, so imported rows are placed after existing ones in source
                ' order.
                If FieldExist("Sequence", Dvw) Then
                    If Not IsDBNull(Dvw(i)("Sequence")) Then
                        Sequence = CType(Dvw(i)("Sequence"), Long)
                    End If
                End If
                If FieldExist("ShowLogonScreen", Dvw) Then
                    If Not IsDBNull(Dvw(i)("ShowLogonScreen")) Then
                        ShowLogonScreen = CType(Dvw(i)("ShowLogonScreen"), Boolean)
                    End If
                End If
                If FieldExist("SecuredConnection", Dvw) Then
                    If Not IsDBNull(Dvw(i)("SecuredConnection")) Then
                        SecuredConnection = CType(Dvw(i)("SecuredConnection"), Boolean)
                    End If
                End If
                If FieldExist("DefaultBrowser", Dvw) Then
                    If Not IsDBNull(Dvw(i)("DefaultBrowser")) Then
                        DefaultBrowser = CType(Dvw(i)("DefaultBrowser"), Boolean)
                    End If
                End If
                If FieldExist("WidthTab", Dvw) Then
                    If Not IsDBNull(Dvw(i)("WidthTab")) Then
                        WidthTab = CType(Dvw(i)("WidthTab"), Long)
                    End If
                End If
                If FieldExist("ImageBlock", Dvw) Then
                    If Not IsDBNull(Dvw(i)("ImageBlock")) Then
                        ImageBlock = CType(Dvw(i)("ImageBlock"), String)
                    End If
                End If
                If FieldExist("Hidden", Dvw) Then
                    If Not IsDBNull(Dvw(i)("Hidden")) Then
                        Hidden = CType(Dvw(i)("Hidden"), Boolean)
                    End If
                End If
                If FieldExist("NewWindowSametab", Dvw) Then
                    If Not IsDBNull(Dvw(i)("NewWindowSametab")) Then
                        NewWindowSametab = CType(Dvw(i)("NewWindowSametab"), Boolean)
                    End If
                End If
                AddNew()
            End If
        Next
        NoNewGuid = False
    End Function
    ''' <summary>
    ''' Matches column names case-insensitively by upper-casing both sides, so "cloudid" finds a
    ''' column named CloudID; a table with no columns returns False.
    ''' </summary>
    Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        For i As Integer = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns(i).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' When True, AddNew inserts the current CloudID instead of a new Guid; ImportDataView turns it
    ''' on for its loop and off afterwards.
    ''' </summary>
    Private _noNewguid As Boolean
    Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal value As Boolean)
            _noNewguid = value
        End Set
    End Property



End Class
