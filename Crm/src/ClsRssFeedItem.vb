' Maps one row of the RssFeedItem table onto private fields and properties, and reads, inserts,
' updates and deletes that row through OleDb. The database methods get a connection from
' OpenConnection and call Closeconnection afterwards, which closes it only when _forcenew is set;
' otherwise the connection comes from ClsGlobal and stays open. Fetch first resets the properties
' with Clear and then fills them from one row. AddNew and Update run CheckData and then send the
' properties as positional parameters, storing empty strings as NULL. GetListRssFeedItem loads
' rows into a DataView that is cached in GlDataView and returned by DvwRssFeedItem, and
' GetNewSequence, FetchFirst and LastIsFirst use that cached list and the Sequence column to order
' items.
Option Strict Off
Option Explicit On 

Imports System.Data.OleDb
Imports CommonLib
Imports Microsoft.VisualBasic
Imports System.ComponentModel


Public Class ClsRssFeedItem

    Public XmlFileName As String

    ''' <summary>
    ''' Cache of the last list loaded by GetListRssFeedItem, whatever criteria that load used.
    ''' DvwRssFeedItem, FetchFirst and GetNewSequence read it, and GetNewSequence and LastIsFirst
    ''' leave a sort on it.
    ''' </summary>
    Private GlDataView As DataView

    
    ''' <summary>
    ''' Backing fields, one per RssFeedItem column. String fields start as "", and the getters turn
    ''' Nothing back into "", so Update and AddNew only ever see "" for an unset string and send it
    ''' as NULL.
    ''' </summary>
    Private _RssFeedItemID As Long
	Private _RssFeedRootID As Long
	Private _Read As Boolean
	Private _title As String = ""
	Private _link As String = ""
	Private _description As String = ""
	Private _author As String = ""
	Private _category As String = ""
	Private _comments As String = ""
	Private _enclosure As String = ""
	Private _guid As String = ""
	Private _pubDate As String = ""
	Private _source As String = ""
	Private _exists As Boolean
	Private _Keep As Boolean
	''' <summary>
	''' Date fields default to Date.MinValue, the value of Nothing. Update writes that value as
	''' NULL, while AddNew writes it as DateTime.MinValue.
	''' </summary>
	Private _CvDate As Date
	Private _CVTime As Date
	Private _Speak As Boolean
	Private _Sequence As Long
	''' <summary>
	''' Guid.Empty until it is set or fetched; it is sent as is, with no NULL mapping.
	''' </summary>
	Private _RssFeedID As System.Guid
	Private _FontColor As String = ""
	Private _FontSizeText As Long
	Private _ItemVisible As Boolean
	Private _ItemBorder As Long
	Private _ItemBorderColor As String = ""
	Private _ItemBorderBackground As String = ""
	Private _ItemImage As String = ""
	Private _TargetLink As String = ""
	Private _ImageSource As String = ""
	Private _FillUniform As Boolean
	
	
	''' <summary>
	''' The OleDb commands in this class run on this connection. OpenConnection may replace the
	''' instance with a new one or with the one ClsGlobal.GetConnection returns, so a reference
	''' taken before a call may not be the one used after it.
	''' </summary>
	Public SqlConnection As New OleDbConnection
	''' <summary>
	''' Assigned only on failure, by CheckData or by the OleDbException handlers, and never cleared.
	''' A message here is meaningful only after a method has returned False.
	''' </summary>
	Public ErrorMessage As String
    Public TheConnectionString As String
    ''' <summary>
    ''' An empty value makes OpenConnection use ClsGlobal.GetConnectionString. When OpenConnection
    ''' builds its own connection it copies that global string into this property.
    ''' </summary>
    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, this object creates its own connection and Closeconnection closes it after each
    ''' operation. When False, the connection comes from ClsGlobal.GetConnection and is left open.
    ''' OpenConnection also sets it for any connection string containing Server=tcp, and nothing
    ''' here resets it.
    ''' </summary>
    Private _forcenew As Boolean
    Public Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
        End Set
    End Property
    ''' <summary>
    ''' fore sets _forcenew directly, so a caller can request a private connection even when the
    ''' string contains no Server=tcp.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
        _forcenew = fore
        _ConnectionStringDatabase = ConnectionString
    End Sub
    ''' <summary>
    ''' Leaves _forcenew False, so the connection comes from ClsGlobal unless the string contains
    ''' Server=tcp.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        _ConnectionStringDatabase = ConnectionString

    End Sub

    ''' <summary>
    ''' With no connection string, OpenConnection falls back to ClsGlobal.GetConnectionString and
    ''' ClsGlobal.GetConnection().
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub
    ''' <summary>
    ''' Reports whether the table has at least one row by reading a single id with Select Top 1. If
    ''' Fill returns no table, the result stays at its default of False, and any exception also
    ''' returns False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
        
            Dim Sqlcmd As New OleDbCommand
            Sqlcmd.Connection = SqlConnection
            Sqlcmd.CommandType = CommandType.Text
            ' This SQL is sent as written, without the ClsGlobal.AdaptSql step that
            ' GetListRssFeedItem applies to other connection strings.
            Sqlcmd.CommandText = "Select Top 1 RssFeedItemID from RssFeedItem"
            Dim sda As New OleDbDataAdapter(Sqlcmd)
            Dim dsFav As New DataSet()
            sda.Fill(dsFav)
            If dsFav.Tables.Count > 0 Then

                Dim Dvw As DataView = dsFav.Tables(0).DefaultView

                If Dvw.Count > 0 Then
                    HasItems = True
                Else
                    HasItems = False
                End If
            End If

            Closeconnection()
        Catch
            Return False
        End Try

    End Function
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' When not empty, this replaces the whole default Select in GetListRssFeedItem. Any Criteria
    ''' is still appended after it with " Where ", so the text must be able to take a trailing Where
    ''' clause.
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
    ''' Loads rows into a DataView and also stores it in GlDataView, so a call with narrow criteria
    ''' changes what DvwRssFeedItem returns until ResetList runs. Criteria is raw SQL placed after
    ''' Where; for example "RssfeedRootID = 3" appends " Where RssfeedRootID = 3" to the base
    ''' Select. Returns Nothing if Fill produces no table.
    ''' </summary>
    Public Function GetListRssFeedItem(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim Sqlcmd As New OleDbCommand
        Dim Dvw As DataView = Nothing
        With Sqlcmd
            .Connection = SqlConnection
            .CommandType = CommandType.Text

            Dim sSqlcmd As String
            If SqlSpecial = "" Then
                sSqlcmd = "Select  RssFeedItem.* "
                sSqlcmd &= "From RssFeedItem "

            Else
                sSqlcmd = SqlSpecial
            End If


            If Criteria <> "" Then
                sSqlcmd &= " Where " & Criteria
            End If

            ' Only SQL for a connection string equal to ClsGlobal.ConnectionDatabase is sent
            ' unchanged; every other string goes through ClsGlobal.AdaptSql first.
            If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
                .CommandText = sSqlcmd
            Else
                .CommandText = ClsGlobal.AdaptSql(sSqlcmd)
            End If

            Dim sda As New OleDbDataAdapter(Sqlcmd)
            Dim dsFav As New DataSet()
            sda.Fill(dsFav)
            If dsFav.Tables.Count > 0 Then
                Dvw = dsFav.Tables(0).DefaultView
            End If
            ' The cache is replaced on every call, even when the call passes criteria.
            GlDataView = Dvw

        End With
        Closeconnection()
        Return Dvw
    End Function
    ''' <summary>
    ''' Closes only a connection this object owns (_forcenew True). A connection obtained from
    ''' ClsGlobal is left open.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If

    End Function
    ''' <summary>
    ''' Chooses the connection string, which is the property or ClsGlobal.GetConnectionString when
    ''' the property is empty, and then prepares SqlConnection.
    ''' </summary>
    Private Sub OpenConnection()
        Dim _ConnectionString As String
        If ConnectionStringDatabase = "" Then
            _ConnectionString = ClsGlobal.GetConnectionString
        Else
            _ConnectionString = ConnectionStringDatabase
        End If
        ' The check ignores case because both sides are upper-cased. InStr returns a position, and
        ' any nonzero position counts as True under Option Strict Off. Once set here, _forcenew
        ' stays True for the life of the object.
        If InStr(1, _ConnectionString.ToUpper, "Server=tcp".ToUpper) Then
            _forcenew = True
        End If
        ' Owned connection: an open one is reused, and otherwise a new one is built and opened.
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then

            Else
                SqlConnection = New OleDbConnection
                ' Copies the global string into the property, so later calls reuse it and
                ' GetListRssFeedItem compares this copied value with ClsGlobal.ConnectionDatabase.
                If ConnectionStringDatabase = "" Then

                    ConnectionStringDatabase = ClsGlobal.GetConnectionString

                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()


            End If

        Else

            ' Shared connection: the instance comes from ClsGlobal, and Closeconnection will not
            ' close it.
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If

        End If


    End Sub
    ''' <summary>
    ''' Writes every property back to the row whose id is RssFeedItemID. CheckData runs first, so an
    ''' over-long field returns False with ErrorMessage set and nothing is sent. Returns True once
    ''' ExecuteNonQuery completes, even when no row has that id, because the affected-row count is
    ''' not read. Only OleDbException is caught, and Closeconnection runs after the Try in both
    ''' outcomes.
    ''' </summary>
    Public Function Update() As Boolean
        Dim fields As String

        If CheckData() = False Then Return False
        DefaultRestore()
        Try
            Dim Cripto As New CryptoCore
            OpenConnection()
            fields = "Update RssFeedItem Set"
            ' OleDb binds parameters by position and ignores names in the command text, so both
            ' placeholder forms depend on the Parameters.Add calls below following this exact
            ' column order, with RssFeedItemID added last for the Where clause.
            If ClsGlobal.IsSqlServer() = False Then
                fields = fields & "[RssFeedRootID] = @RssFeedRootID,"
                fields = fields & "[Read] = @Read,"
                fields = fields & "[title] = @title,"
                fields = fields & "[link] = @link,"
                fields = fields & "[description] = @description,"
                fields = fields & "[author] = @author,"
                fields = fields & "[category] = @category,"
                fields = fields & "[comments] = @comments,"
                fields = fields & "[enclosure] = @enclosure,"
                fields = fields & "[guid] = @guid,"
                fields = fields & "[pubDate] = @pubDate,"
                fields = fields & "[source] = @source,"
                fields = fields & "[exists] = @exists,"
                fields = fields & "[Keep] = @Keep,"
                fields = fields & "[CvDate] = @CvDate,"
                fields = fields & "[CVTime] = @CVTime,"
                fields = fields & "[Speak] = @Speak,"
                fields = fields & "[Sequence] = @Sequence,"
                fields = fields & "[RssFeedID] = @RssFeedID,"
                fields = fields & "[FontColor] = @FontColor,"
                fields = fields & "[FontSizeText] = @FontSizeText,"
                fields = fields & "[ItemVisible] = @ItemVisible,"
                fields = fields & "[ItemBorder] = @ItemBorder,"
                fields = fields & "[ItemBorderColor] = @ItemBorderColor,"
                fields = fields & "[ItemBorderBackground] = @ItemBorderBackground,"
                fields = fields & "[ItemImage] = @ItemImage,"
                fields = fields & "[TargetLink] = @TargetLink,"
                fields = fields & "[ImageSource] = @ImageSource,"
                fields = fields & "[FillUniform] = @FillUniform"
            Else
                fields = fields & "[RssFeedRootID] = ?,"
                fields = fields & "[Read] = ?,"
                fields = fields & "[title] = ?,"
                fields = fields & "[link] = ?,"
                fields = fields & "[description] = ?,"
                fields = fields & "[author] = ?,"
                fields = fields & "[category] = ?,"
                fields = fields & "[comments] = ?,"
                fields = fields & "[enclosure] = ?,"
                fields = fields & "[guid] = ?,"
                fields = fields & "[pubDate] = ?,"
                fields = fields & "[source] = ?,"
                fields = fields & "[exists] = ?,"
                fields = fields & "[Keep] = ?,"
                fields = fields & "[CvDate] = ?,"
                fields = fields & "[CVTime] = ?,"
                fields = fields & "[Speak] = ?,"
                fields = fields & "[Sequence] = ?,"
                fields = fields & "[RssFeedID] = ?,"
                fields = fields & "[FontColor] = ?,"
                fields = fields & "[FontSizeText] = ?,"
                fields = fields & "[ItemVisible] = ?,"
                fields = fields & "[ItemBorder] = ?,"
                fields = fields & "[ItemBorderColor] = ?,"
                fields = fields & "[ItemBorderBackground] = ?,"
                fields = fields & "[ItemImage] = ?,"
                fields = fields & "[TargetLink] = ?,"
                fields = fields & "[ImageSource] = ?,"
                fields = fields & "[FillUniform] = ?"
            End If
            If ClsGlobal.IsSqlServer() = False Then
                fields = fields & " Where [RssFeedItemID] = @RssFeedItemID"
            Else
                fields = fields & " Where [RssFeedItemID] = ?"
            End If
            Dim strsql As String = fields
            Dim sqlcmd As New OleDbCommand(strsql, SqlConnection)

            ' From here on the parameter order mirrors the Set list. Adding, removing or moving a
            ' column means changing both the SQL text and this sequence.
            sqlcmd.Parameters.Add(New OleDbParameter("RssFeedRootID", OleDbType.Integer))
            sqlcmd.Parameters("RssFeedRootID").Value = RssFeedRootID

            sqlcmd.Parameters.Add(New OleDbParameter("Read", OleDbType.Boolean))
            sqlcmd.Parameters("Read").Value = Read

            sqlcmd.Parameters.Add(New OleDbParameter("title", OleDbType.VarWChar))
            sqlcmd.Parameters("title").Size = 250
            ' Empty strings are stored as NULL. Fetch skips NULL columns, so after a reload the
            ' property reads "" again.
            If Not title = "" Then
                sqlcmd.Parameters("title").Value = title
            Else
                sqlcmd.Parameters("title").Value = DBNull.Value
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("link", OleDbType.VarWChar))
            sqlcmd.Parameters("link").Size = 250
            If Not link = "" Then
                sqlcmd.Parameters("link").Value = link
            Else
                sqlcmd.Parameters("link").Value = DBNull.Value
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("description", OleDbType.VarWChar))
            ' Size 0 sets no length here, and CheckData has no limit for description or for
            ' comments.
            sqlcmd.Parameters("description").Size = 0
            If Not description = "" Then
                sqlcmd.Parameters("description").Value = description
            Else
                sqlcmd.Parameters("description").Value = DBNull.Value
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("author", OleDbType.VarWChar))
            sqlcmd.Parameters("author").Size = 250
            If Not author = "" Then
                sqlcmd.Parameters("author").Value = author
            Else
                sqlcmd.Parameters("author").Value = DBNull.Value
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("category", OleDbType.VarWChar))
            sqlcmd.Parameters("category").Size = 250
            If Not category = "" Then
                sqlcmd.Parameters("category").Value = category
            Else
                sqlcmd.Parameters("category").Value = DBNull.Value
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("comments", OleDbType.VarWChar))
            sqlcmd.Parameters("comments").Size = 0
            If Not comments = "" Then
                sqlcmd.Parameters("comments").Value = comments
            Else
                sqlcmd.Parameters("comments").Value = DBNull.Value
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("enclosure", OleDbType.VarWChar))
            sqlcmd.Parameters("enclosure").Size = 250
            If Not enclosure = "" Then
                sqlcmd.Parameters("enclosure").Value = enclosure
            Else
                sqlcmd.Parameters("enclosure").Value = DBNull.Value
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("guid", OleDbType.VarWChar))
            sqlcmd.Parameters("guid").Size = 250
            If Not guid = "" Then
                sqlcmd.Parameters("guid").Value = guid
            Else
                sqlcmd.Parameters("guid").Value = DBNull.Value
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("pubDate", OleDbType.VarWChar))
            sqlcmd.Parameters("pubDate").Size = 250
            If Not pubDate = "" Then
                sqlcmd.Parameters("pubDate").Value = pubDate
            Else
                sqlcmd.Parameters("pubDate").Value = DBNull.Value
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("source", OleDbType.VarWChar))
            sqlcmd.Parameters("source").Size = 250
            If Not source = "" Then
                sqlcmd.Parameters("source").Value = source
            Else
                sqlcmd.Parameters("source").Value = DBNull.Value
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("exists", OleDbType.Boolean))
            sqlcmd.Parameters("exists").Value = exists

            sqlcmd.Parameters.Add(New OleDbParameter("Keep", OleDbType.Boolean))
            sqlcmd.Parameters("Keep").Value = Keep

            sqlcmd.Parameters.Add(New OleDbParameter("CvDate", OleDbType.Date, 8, "CvDate"))
            ' A Date equal to Nothing is Date.MinValue, so an unset or cleared date is written as
            ' NULL on update.
            If CvDate = Nothing Then
                sqlcmd.Parameters("CvDate").Value = System.DBNull.Value
            Else
                sqlcmd.Parameters("CvDate").Value = CvDate
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("CVTime", OleDbType.Date, 8, "CVTime"))
            If CVTime = Nothing Then
                sqlcmd.Parameters("CVTime").Value = System.DBNull.Value
            Else
                sqlcmd.Parameters("CVTime").Value = CVTime
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("Speak", OleDbType.Boolean))
            sqlcmd.Parameters("Speak").Value = Speak

            sqlcmd.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
            sqlcmd.Parameters("Sequence").Value = Sequence

            sqlcmd.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
            sqlcmd.Parameters("RssFeedID").Value = RssFeedID

            sqlcmd.Parameters.Add(New OleDbParameter("FontColor", OleDbType.VarWChar))
            sqlcmd.Parameters("FontColor").Size = 50
            If Not FontColor = "" Then
                sqlcmd.Parameters("FontColor").Value = FontColor
            Else
                sqlcmd.Parameters("FontColor").Value = DBNull.Value
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("FontSizeText", OleDbType.Integer))
            sqlcmd.Parameters("FontSizeText").Value = FontSizeText

            sqlcmd.Parameters.Add(New OleDbParameter("ItemVisible", OleDbType.Boolean))
            sqlcmd.Parameters("ItemVisible").Value = ItemVisible

            sqlcmd.Parameters.Add(New OleDbParameter("ItemBorder", OleDbType.Integer))
            sqlcmd.Parameters("ItemBorder").Value = ItemBorder

            sqlcmd.Parameters.Add(New OleDbParameter("ItemBorderColor", OleDbType.VarWChar))
            sqlcmd.Parameters("ItemBorderColor").Size = 50
            If Not ItemBorderColor = "" Then
                sqlcmd.Parameters("ItemBorderColor").Value = ItemBorderColor
            Else
                sqlcmd.Parameters("ItemBorderColor").Value = DBNull.Value
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("ItemBorderBackground", OleDbType.VarWChar))
            sqlcmd.Parameters("ItemBorderBackground").Size = 50
            If Not ItemBorderBackground = "" Then
                sqlcmd.Parameters("ItemBorderBackground").Value = ItemBorderBackground
            Else
                sqlcmd.Parameters("ItemBorderBackground").Value = DBNull.Value
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("ItemImage", OleDbType.VarWChar))
            sqlcmd.Parameters("ItemImage").Size = 250
            If Not ItemImage = "" Then
                sqlcmd.Parameters("ItemImage").Value = ItemImage
            Else
                sqlcmd.Parameters("ItemImage").Value = DBNull.Value
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("TargetLink", OleDbType.VarWChar))
            sqlcmd.Parameters("TargetLink").Size = 50
            If Not TargetLink = "" Then
                sqlcmd.Parameters("TargetLink").Value = TargetLink
            Else
                sqlcmd.Parameters("TargetLink").Value = DBNull.Value
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("ImageSource", OleDbType.VarWChar))
            sqlcmd.Parameters("ImageSource").Size = 250
            If Not ImageSource = "" Then
                sqlcmd.Parameters("ImageSource").Value = ImageSource
            Else
                sqlcmd.Parameters("ImageSource").Value = DBNull.Value
            End If

            sqlcmd.Parameters.Add(New OleDbParameter("FillUniform", OleDbType.Boolean))
            sqlcmd.Parameters("FillUniform").Value = FillUniform

            ' Added last to match the placeholder in the trailing Where clause.
            sqlcmd.Parameters.Add(New OleDbParameter("RssFeedItemID", OleDbType.Integer))
            sqlcmd.Parameters("RssFeedItemID").Value = RssFeedItemID
            sqlcmd.ExecuteNonQuery()
            Update = True
        Catch err As System.Data.OleDb.OleDbException
            Update = False
            ErrorMessage = err.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Inserts the properties as a new row placed after the highest Sequence in the list.
    ''' GetNewSequence reloads the cache and may close an owned connection, so OpenConnection is
    ''' called again before the insert. The cache is loaded before the insert, so it lacks the new
    ''' row until ResetList runs. Parameters are built outside the Try, and only an OleDbException
    ''' from ExecuteNonQuery is caught.
    ''' </summary>
    Public Function AddNew() As Boolean
        Dim strsql As String
        If CheckData() = False Then Return False
        DefaultRestore()

        Dim Cripto As New CryptoCore
        OpenConnection()
        ' Overwrites any Sequence the caller set. With existing sequences 1, 2 and 5 the new row
        ' gets 6, and with no rows it gets 1.
        Sequence = GetNewSequence()

        OpenConnection()
        ' The column list omits RssFeedItemID because the database generates it and the id is read
        ' back after the insert.
        strsql = ("Insert Into RssFeedItem (  [RssFeedRootID],  [Read],  [title],  [link],  [description],  [author],  [category],  [comments],  [enclosure],  [guid],  [pubDate],  [source],  [exists],  [Keep],  [CvDate],  [CVTime],  [Speak],  [Sequence],  [RssFeedID],  [FontColor],  [FontSizeText],  [ItemVisible],  [ItemBorder],  [ItemBorderColor],  [ItemBorderBackground],  [ItemImage],  [TargetLink],  [ImageSource],  [FillUniform])")
        ' Values are bound by position, so the Parameters.Add order below must match this column
        ' list.
        If ClsGlobal.IsSqlServer() = False Then
            strsql = strsql & "Values ( @RssFeedRootID ,  @Read ,  @title ,  @link ,  @description ,  @author ,  @category ,  @comments ,  @enclosure ,  @guid ,  @pubDate ,  @source ,  @exists ,  @Keep ,  @CvDate ,  @CVTime ,  @Speak ,  @Sequence ,  @RssFeedID ,  @FontColor ,  @FontSizeText ,  @ItemVisible ,  @ItemBorder ,  @ItemBorderColor ,  @ItemBorderBackground ,  @ItemImage ,  @TargetLink ,  @ImageSource ,  @FillUniform )"
        Else
            strsql = strsql & "Values ( ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?)"
        End If


        Dim sqlcmd As New OleDbCommand(strsql, SqlConnection)

        sqlcmd.Parameters.Add(New OleDbParameter("RssFeedRootID", OleDbType.Integer))
        sqlcmd.Parameters("RssFeedRootID").Value = RssFeedRootID

        sqlcmd.Parameters.Add(New OleDbParameter("Read", OleDbType.Boolean))
        sqlcmd.Parameters("Read").Value = Read

        sqlcmd.Parameters.Add(New OleDbParameter("title", OleDbType.VarWChar))
        sqlcmd.Parameters("title").Size = 250
        If Not title = "" Then
            sqlcmd.Parameters("title").Value = title
        Else
            sqlcmd.Parameters("title").Value = DBNull.Value
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("link", OleDbType.VarWChar))
        sqlcmd.Parameters("link").Size = 250
        If Not link = "" Then
            sqlcmd.Parameters("link").Value = link
        Else
            sqlcmd.Parameters("link").Value = DBNull.Value
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("description", OleDbType.VarWChar))
        sqlcmd.Parameters("description").Size = 0
        If Not description = "" Then
            sqlcmd.Parameters("description").Value = description
        Else
            sqlcmd.Parameters("description").Value = DBNull.Value
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("author", OleDbType.VarWChar))
        sqlcmd.Parameters("author").Size = 250
        If Not author = "" Then
            sqlcmd.Parameters("author").Value = author
        Else
            sqlcmd.Parameters("author").Value = DBNull.Value
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("category", OleDbType.VarWChar))
        sqlcmd.Parameters("category").Size = 250
        If Not category = "" Then
            sqlcmd.Parameters("category").Value = category
        Else
            sqlcmd.Parameters("category").Value = DBNull.Value
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("comments", OleDbType.VarWChar))
        sqlcmd.Parameters("comments").Size = 0
        If Not comments = "" Then
            sqlcmd.Parameters("comments").Value = comments
        Else
            sqlcmd.Parameters("comments").Value = DBNull.Value
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("enclosure", OleDbType.VarWChar))
        sqlcmd.Parameters("enclosure").Size = 250
        If Not enclosure = "" Then
            sqlcmd.Parameters("enclosure").Value = enclosure
        Else
            sqlcmd.Parameters("enclosure").Value = DBNull.Value
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("guid", OleDbType.VarWChar))
        sqlcmd.Parameters("guid").Size = 250
        If Not guid = "" Then
            sqlcmd.Parameters("guid").Value = guid
        Else
            sqlcmd.Parameters("guid").Value = DBNull.Value
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("pubDate", OleDbType.VarWChar))
        sqlcmd.Parameters("pubDate").Size = 250
        If Not pubDate = "" Then
            sqlcmd.Parameters("pubDate").Value = pubDate
        Else
            sqlcmd.Parameters("pubDate").Value = DBNull.Value
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("source", OleDbType.VarWChar))
        sqlcmd.Parameters("source").Size = 250
        If Not source = "" Then
            sqlcmd.Parameters("source").Value = source
        Else
            sqlcmd.Parameters("source").Value = DBNull.Value
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("exists", OleDbType.Boolean))
        sqlcmd.Parameters("exists").Value = exists

        sqlcmd.Parameters.Add(New OleDbParameter("Keep", OleDbType.Boolean))
        sqlcmd.Parameters("Keep").Value = Keep

        sqlcmd.Parameters.Add(New OleDbParameter("CvDate", OleDbType.Date, 8, "CvDate"))
        ' Unlike Update, an unset date is inserted as DateTime.MinValue rather than NULL.
        If CvDate = Nothing Then
            sqlcmd.Parameters("CvDate").Value = System.DateTime.MinValue
        Else
            sqlcmd.Parameters("CvDate").Value = CvDate
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("CVTime", OleDbType.Date, 8, "CVTime"))
        If CVTime = Nothing Then
            sqlcmd.Parameters("CVTime").Value = System.DateTime.MinValue
        Else
            sqlcmd.Parameters("CVTime").Value = CVTime
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("Speak", OleDbType.Boolean))
        sqlcmd.Parameters("Speak").Value = Speak

        sqlcmd.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        sqlcmd.Parameters("Sequence").Value = Sequence

        sqlcmd.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
        sqlcmd.Parameters("RssFeedID").Value = RssFeedID

        sqlcmd.Parameters.Add(New OleDbParameter("FontColor", OleDbType.VarWChar))
        sqlcmd.Parameters("FontColor").Size = 50
        If Not FontColor = "" Then
            sqlcmd.Parameters("FontColor").Value = FontColor
        Else
            sqlcmd.Parameters("FontColor").Value = DBNull.Value
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("FontSizeText", OleDbType.Integer))
        sqlcmd.Parameters("FontSizeText").Value = FontSizeText

        sqlcmd.Parameters.Add(New OleDbParameter("ItemVisible", OleDbType.Boolean))
        sqlcmd.Parameters("ItemVisible").Value = ItemVisible

        sqlcmd.Parameters.Add(New OleDbParameter("ItemBorder", OleDbType.Integer))
        sqlcmd.Parameters("ItemBorder").Value = ItemBorder

        sqlcmd.Parameters.Add(New OleDbParameter("ItemBorderColor", OleDbType.VarWChar))
        sqlcmd.Parameters("ItemBorderColor").Size = 50
        If Not ItemBorderColor = "" Then
            sqlcmd.Parameters("ItemBorderColor").Value = ItemBorderColor
        Else
            sqlcmd.Parameters("ItemBorderColor").Value = DBNull.Value
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("ItemBorderBackground", OleDbType.VarWChar))
        sqlcmd.Parameters("ItemBorderBackground").Size = 50
        If Not ItemBorderBackground = "" Then
            sqlcmd.Parameters("ItemBorderBackground").Value = ItemBorderBackground
        Else
            sqlcmd.Parameters("ItemBorderBackground").Value = DBNull.Value
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("ItemImage", OleDbType.VarWChar))
        sqlcmd.Parameters("ItemImage").Size = 250
        If Not ItemImage = "" Then
            sqlcmd.Parameters("ItemImage").Value = ItemImage
        Else
            sqlcmd.Parameters("ItemImage").Value = DBNull.Value
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("TargetLink", OleDbType.VarWChar))
        sqlcmd.Parameters("TargetLink").Size = 50
        If Not TargetLink = "" Then
            sqlcmd.Parameters("TargetLink").Value = TargetLink
        Else
            sqlcmd.Parameters("TargetLink").Value = DBNull.Value
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("ImageSource", OleDbType.VarWChar))
        sqlcmd.Parameters("ImageSource").Size = 250
        If Not ImageSource = "" Then
            sqlcmd.Parameters("ImageSource").Value = ImageSource
        Else
            sqlcmd.Parameters("ImageSource").Value = DBNull.Value
        End If

        sqlcmd.Parameters.Add(New OleDbParameter("FillUniform", OleDbType.Boolean))
        sqlcmd.Parameters("FillUniform").Value = FillUniform
        Try
            sqlcmd.ExecuteNonQuery()
            AddNew = True
            ' The new id is the last identity value created on this connection. AddNew is already
            ' True at this point, and if the lookup fails RssFeedItemID becomes 0.
            Try
                RssFeedItemID = Convert.ToInt64(New OleDbCommand("Select @@IDENTITY", SqlConnection).ExecuteScalar())
            Catch
                RssFeedItemID = 0
            End Try
        Catch err As System.Data.OleDb.OleDbException
            Dim msg As String
            msg = err.Message
            AddNew = False
            ErrorMessage = err.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Loads one row into the properties and returns True only when exactly one row matches. Clear
    ''' runs first, so NULL columns keep Clear's values, including ItemVisible True from
    ''' GetDefaulValues. On a miss, every field is cleared except RssFeedItemID, which keeps the
    ''' requested id because it is written straight to the field after Clear.
    ''' </summary>
    Public Function Fetch(ByVal RssFeedItemID As Long) As Boolean
        Dim Dvw As DataView
        Try
            Me.Clear()
            OpenConnection()
            Dim Sqlcmd As New OleDbCommand
            Sqlcmd.Connection = SqlConnection
            Sqlcmd.CommandType = CommandType.Text
            _RssFeedItemID = RssFeedItemID
            Dim strsql As String
            If ClsGlobal.IsSqlServer() = False Then
                strsql = "Select * From RssFeedItem where " & vbTab & vbTab & "RssFeedItemID = @RssFeedItemID"
            Else
                strsql = "Select * From RssFeedItem where " & vbTab & vbTab & "RssFeedItemID = ?"
            End If


            Sqlcmd = New OleDbCommand(strsql, SqlConnection)
            ' The id is bound by position as a Double, so the parameter name does not matter to
            ' OleDb.
            Sqlcmd.Parameters.Add(New OleDbParameter("@RssFeedItemID", OleDbType.Double, 0, "RssFeedItemID"))
            Sqlcmd.Parameters("@RssFeedItemID").Value = (RssFeedItemID)

            Dim sda As New OleDbDataAdapter(Sqlcmd)
            'Data as ADO
            Dim dsFav As New DataSet()
            sda.Fill(dsFav)
            If dsFav.Tables.Count > 0 Then
                Dvw = dsFav.Tables(0).DefaultView
                ' Zero matches and several matches both return False. If Fill returns no table,
                ' the result stays at its default of False.
                If Dvw.Count = 1 Then
                    If Not IsDBNull(Dvw.Item(0)("RssFeedItemID")) Then
                        Me.RssFeedItemID = CInt(Dvw.Item(0)("RssFeedItemID"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("RssFeedRootID")) Then
                        Me.RssFeedRootID = CInt(Dvw.Item(0)("RssFeedRootID"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("Read")) Then
                        Me.Read = CBool(Dvw.Item(0)("Read"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("title")) Then
                        Me.title = CStr(Dvw.Item(0)("title"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("link")) Then
                        Me.link = CStr(Dvw.Item(0)("link"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("description")) Then
                        Me.description = CStr(Dvw.Item(0)("description"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("author")) Then
                        Me.author = CStr(Dvw.Item(0)("author"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("category")) Then
                        Me.category = CStr(Dvw.Item(0)("category"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("comments")) Then
                        Me.comments = CStr(Dvw.Item(0)("comments"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("enclosure")) Then
                        Me.enclosure = CStr(Dvw.Item(0)("enclosure"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("guid")) Then
                        Me.guid = CStr(Dvw.Item(0)("guid"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("pubDate")) Then
                        Me.pubDate = CStr(Dvw.Item(0)("pubDate"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("source")) Then
                        Me.source = CStr(Dvw.Item(0)("source"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("exists")) Then
                        Me.exists = CBool(Dvw.Item(0)("exists"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("Keep")) Then
                        Me.Keep = CBool(Dvw.Item(0)("Keep"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("CvDate")) Then
                        Me.CvDate = CDate(Dvw.Item(0)("CvDate"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("CVTime")) Then
                        Me.CVTime = CDate(Dvw.Item(0)("CVTime"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("Speak")) Then
                        Me.Speak = CBool(Dvw.Item(0)("Speak"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("Sequence")) Then
                        Me.Sequence = CInt(Dvw.Item(0)("Sequence"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("RssFeedID")) Then
                        ' GuidConverter.ConvertToString gives the value as text whether the
                        ' provider returns a Guid or a string, and New Guid parses that text back.
                        Dim _ConvertFromString As GuidConverter = New GuidConverter()
                        Me.RssFeedID = New System.Guid(_ConvertFromString.ConvertToString(Dvw.Item(0)("RssFeedID")))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("FontColor")) Then
                        Me.FontColor = CStr(Dvw.Item(0)("FontColor"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("FontSizeText")) Then
                        Me.FontSizeText = CInt(Dvw.Item(0)("FontSizeText"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("ItemVisible")) Then
                        Me.ItemVisible = CBool(Dvw.Item(0)("ItemVisible"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("ItemBorder")) Then
                        Me.ItemBorder = CInt(Dvw.Item(0)("ItemBorder"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("ItemBorderColor")) Then
                        Me.ItemBorderColor = CStr(Dvw.Item(0)("ItemBorderColor"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("ItemBorderBackground")) Then
                        Me.ItemBorderBackground = CStr(Dvw.Item(0)("ItemBorderBackground"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("ItemImage")) Then
                        Me.ItemImage = CStr(Dvw.Item(0)("ItemImage"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("TargetLink")) Then
                        Me.TargetLink = CStr(Dvw.Item(0)("TargetLink"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("ImageSource")) Then
                        Me.ImageSource = CStr(Dvw.Item(0)("ImageSource"))
                    End If
                    If Not IsDBNull(Dvw.Item(0)("FillUniform")) Then
                        Me.FillUniform = CBool(Dvw.Item(0)("FillUniform"))
                    End If
                    Dim Cripto As New CryptoCore
                    Fetch = True
                Else
                    Fetch = False
                End If
            End If
        Catch err As System.Data.OleDb.OleDbException
            ErrorMessage = err.Message
            Fetch = False

        End Try
        Closeconnection()
    End Function

    Public Sub DefaultRestore()

    End Sub
    ''' <summary>
    ''' Checks string lengths against the sizes Update and AddNew give their parameters: 250
    ''' characters for most fields and 50 for FontColor, ItemBorderColor, ItemBorderBackground and
    ''' TargetLink, with no check for description or comments. It stops at the first field that
    ''' fails; a 251-character title, for example, returns False with "title can have maximum 250
    ''' characters". Because the getters return "" instead of Nothing, each length check runs.
    ''' </summary>
    Public Function CheckData() As Boolean
        If Not title Is Nothing Then
            If Not title.Length <= 250 Then
                ErrorMessage = "title can have maximum 250 characters"
                Return False
            End If
        End If
        If Not link Is Nothing Then
            If Not link.Length <= 250 Then
                ErrorMessage = "link can have maximum 250 characters"
                Return False
            End If
        End If
        If Not author Is Nothing Then
            If Not author.Length <= 250 Then
                ErrorMessage = "author can have maximum 250 characters"
                Return False
            End If
        End If
        If Not category Is Nothing Then
            If Not category.Length <= 250 Then
                ErrorMessage = "category can have maximum 250 characters"
                Return False
            End If
        End If
        If Not enclosure Is Nothing Then
            If Not enclosure.Length <= 250 Then
                ErrorMessage = "enclosure can have maximum 250 characters"
                Return False
            End If
        End If
        If Not guid Is Nothing Then
            If Not guid.Length <= 250 Then
                ErrorMessage = "guid can have maximum 250 characters"
                Return False
            End If
        End If
        If Not pubDate Is Nothing Then
            If Not pubDate.Length <= 250 Then
                ErrorMessage = "pubDate can have maximum 250 characters"
                Return False
            End If
        End If
        If Not source Is Nothing Then
            If Not source.Length <= 250 Then
                ErrorMessage = "source can have maximum 250 characters"
                Return False
            End If
        End If
        If Not FontColor Is Nothing Then
            If Not FontColor.Length <= 50 Then
                ErrorMessage = "FontColor can have maximum 50 characters"
                Return False
            End If
        End If
        If Not ItemBorderColor Is Nothing Then
            If Not ItemBorderColor.Length <= 50 Then
                ErrorMessage = "ItemBorderColor can have maximum 50 characters"
                Return False
            End If
        End If
        If Not ItemBorderBackground Is Nothing Then
            If Not ItemBorderBackground.Length <= 50 Then
                ErrorMessage = "ItemBorderBackground can have maximum 50 characters"
                Return False
            End If
        End If
        If Not ItemImage Is Nothing Then
            If Not ItemImage.Length <= 250 Then
                ErrorMessage = "ItemImage can have maximum 250 characters"
                Return False
            End If
        End If
        If Not TargetLink Is Nothing Then
            If Not TargetLink.Length <= 50 Then
                ErrorMessage = "TargetLink can have maximum 50 characters"
                Return False
            End If
        End If
        If Not ImageSource Is Nothing Then
            If Not ImageSource.Length <= 250 Then
                ErrorMessage = "ImageSource can have maximum 250 characters"
                Return False
            End If
        End If
        Return True
    End Function

    Public Property RssFeedItemID() As Long
        Get
            Return _RssFeedItemID
        End Get
        Set(ByVal Value As Long)
            _RssFeedItemID = Value

        End Set
    End Property

    Public Property RssFeedRootID() As Long
        Get
            Return _RssFeedRootID
        End Get
        Set(ByVal Value As Long)
            _RssFeedRootID = Value

        End Set
    End Property

    Public Property Read() As Boolean
        Get
            Return _Read
        End Get
        Set(ByVal Value As Boolean)
            _Read = Value

        End Set
    End Property

    ''' <summary>
    ''' Like every string property here, the getter stores "" in place of Nothing, so a read never
    ''' returns Nothing and Length is always available.
    ''' </summary>
    Public Property title() As String
        Get
            If _title Is Nothing Then
                _title = ""
            End If
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value

        End Set
    End Property

    Public Property link() As String
        Get
            If _link Is Nothing Then
                _link = ""
            End If
            Return _link
        End Get
        Set(ByVal Value As String)
            _link = Value

        End Set
    End Property

    Public Property description() As String
        Get
            If _description Is Nothing Then
                _description = ""
            End If
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value

        End Set
    End Property

    Public Property author() As String
        Get
            If _author Is Nothing Then
                _author = ""
            End If
            Return _author
        End Get
        Set(ByVal Value As String)
            _author = Value

        End Set
    End Property

    Public Property category() As String
        Get
            If _category Is Nothing Then
                _category = ""
            End If
            Return _category
        End Get
        Set(ByVal Value As String)
            _category = Value

        End Set
    End Property

    Public Property comments() As String
        Get
            If _comments Is Nothing Then
                _comments = ""
            End If
            Return _comments
        End Get
        Set(ByVal Value As String)
            _comments = Value

        End Set
    End Property

    Public Property enclosure() As String
        Get
            If _enclosure Is Nothing Then
                _enclosure = ""
            End If
            Return _enclosure
        End Get
        Set(ByVal Value As String)
            _enclosure = Value

        End Set
    End Property

    Public Property guid() As String
        Get
            If _guid Is Nothing Then
                _guid = ""
            End If
            Return _guid
        End Get
        Set(ByVal Value As String)
            _guid = Value

        End Set
    End Property

    Public Property pubDate() As String
        Get
            If _pubDate Is Nothing Then
                _pubDate = ""
            End If
            Return _pubDate
        End Get
        Set(ByVal Value As String)
            _pubDate = Value

        End Set
    End Property

    Public Property source() As String
        Get
            If _source Is Nothing Then
                _source = ""
            End If
            Return _source
        End Get
        Set(ByVal Value As String)
            _source = Value

        End Set
    End Property

    Public Property exists() As Boolean
        Get
            Return _exists
        End Get
        Set(ByVal Value As Boolean)
            _exists = Value

        End Set
    End Property

    Public Property Keep() As Boolean
        Get
            Return _Keep
        End Get
        Set(ByVal Value As Boolean)
            _Keep = Value

        End Set
    End Property

    ''' <summary>
    ''' Nothing (Date.MinValue) means unset. Update writes it as NULL, and AddNew writes it as
    ''' DateTime.MinValue.
    ''' </summary>
    Public Property CvDate() As Date
        Get
            Return _CvDate
        End Get
        Set(ByVal Value As Date)
            _CvDate = Value

        End Set
    End Property

    Public Property CVTime() As Date
        Get
            Return _CVTime
        End Get
        Set(ByVal Value As Date)
            _CVTime = Value

        End Set
    End Property

    Public Property Speak() As Boolean
        Get
            Return _Speak
        End Get
        Set(ByVal Value As Boolean)
            _Speak = Value

        End Set
    End Property

    ''' <summary>
    ''' The ordering position. AddNew replaces it with one past the current maximum, and LastIsFirst
    ''' sets it to 1.
    ''' </summary>
    Public Property Sequence() As Long
        Get
            Return _Sequence
        End Get
        Set(ByVal Value As Long)
            _Sequence = Value

        End Set
    End Property

    Public Property RssFeedID() As System.Guid
        Get
            Return _RssFeedID
        End Get
        Set(ByVal Value As System.Guid)
            _RssFeedID = Value

        End Set
    End Property

    Public Property FontColor() As String
        Get
            If _FontColor Is Nothing Then
                _FontColor = ""
            End If
            Return _FontColor
        End Get
        Set(ByVal Value As String)
            _FontColor = Value

        End Set
    End Property

    Public Property FontSizeText() As Long
        Get
            Return _FontSizeText
        End Get
        Set(ByVal Value As Long)
            _FontSizeText = Value

        End Set
    End Property

    Public Property ItemVisible() As Boolean
        Get
            Return _ItemVisible
        End Get
        Set(ByVal Value As Boolean)
            _ItemVisible = Value

        End Set
    End Property

    Public Property ItemBorder() As Long
        Get
            Return _ItemBorder
        End Get
        Set(ByVal Value As Long)
            _ItemBorder = Value

        End Set
    End Property

    Public Property ItemBorderColor() As String
        Get
            If _ItemBorderColor Is Nothing Then
                _ItemBorderColor = ""
            End If
            Return _ItemBorderColor
        End Get
        Set(ByVal Value As String)
            _ItemBorderColor = Value

        End Set
    End Property

    Public Property ItemBorderBackground() As String
        Get
            If _ItemBorderBackground Is Nothing Then
                _ItemBorderBackground = ""
            End If
            Return _ItemBorderBackground
        End Get
        Set(ByVal Value As String)
            _ItemBorderBackground = Value

        End Set
    End Property

    Public Property ItemImage() As String
        Get
            If _ItemImage Is Nothing Then
                _ItemImage = ""
            End If
            Return _ItemImage
        End Get
        Set(ByVal Value As String)
            _ItemImage = Value

        End Set
    End Property

    Public Property TargetLink() As String
        Get
            If _TargetLink Is Nothing Then
                _TargetLink = ""
            End If
            Return _TargetLink
        End Get
        Set(ByVal Value As String)
            _TargetLink = Value

        End Set
    End Property

    Public Property ImageSource() As String
        Get
            If _ImageSource Is Nothing Then
                _ImageSource = ""
            End If
            Return _ImageSource
        End Get
        Set(ByVal Value As String)
            _ImageSource = Value

        End Set
    End Property

    Public Property FillUniform() As Boolean
        Get
            Return _FillUniform
        End Get
        Set(ByVal Value As Boolean)
            _FillUniform = Value

        End Set
    End Property



    ''' <summary>
    ''' Always returns True.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean
        BeforeUpdate = True
    End Function
    ''' <summary>
    ''' Deletes every row in RssFeedItem with no condition and returns True once the command runs.
    ''' The cached GlDataView is not reloaded.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Dim strsql As String
        Try
            OpenConnection()
            strsql = "Delete From RssFeedItem "
            Dim sqlcmd As New OleDbCommand(strsql, SqlConnection)
            sqlcmd.ExecuteNonQuery()
            DeleteAll = True
        Catch err As System.Data.OleDb.OleDbException
            DeleteAll = False
            ErrorMessage = err.Message
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Deletes the row matching the current RssFeedItemID, bound by position as a Double. Returns
    ''' True whenever the command runs, including when no row matched, for example after Clear has
    ''' left the id at 0. The cached list still shows the row until ResetList runs.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim strsql As String
        Try
            OpenConnection()

            strsql = "Delete From RssFeedItem Where "
            If ClsGlobal.IsSqlServer() = False Then
                strsql = strsql & " RssFeedItemID = @RssFeedItemID"
            Else
                strsql = strsql & " RssFeedItemID = ?"
            End If

            Dim sqlcmd As New OleDbCommand(strsql, SqlConnection)
            sqlcmd.Parameters.Add(New OleDbParameter("RssFeedItemID", OleDbType.Double, 0, "RssFeedItemID"))
            sqlcmd.Parameters("RssFeedItemID").Value = (RssFeedItemID)

            sqlcmd.ExecuteNonQuery()
            Delete = True
        Catch err As System.Data.OleDb.OleDbException
            Delete = False
            ErrorMessage = err.Message

        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Returns the current maximum RssFeedItemID, not one past it. On an empty table Max yields
    ''' NULL, so CInt throws, the empty Catch swallows the error and the result is 0; any other
    ''' error also returns 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim Dvw As DataView
            Dim Sqlcmd As New OleDbCommand
            Sqlcmd.Connection = SqlConnection
            Sqlcmd.CommandType = CommandType.Text
            Dim strsql As String
            strsql = "Select Max(RssFeedItemID) as MaxID From RssFeedItem"

            Sqlcmd = New OleDbCommand(strsql, SqlConnection)

            Dim sda As New OleDbDataAdapter(Sqlcmd)
            Dim dsFav As New DataSet()
            sda.Fill(dsFav)
            If dsFav.Tables.Count > 0 Then
                Dvw = dsFav.Tables(0).DefaultView
                If Dvw.Count = 1 Then
                    GetNewId = CInt(Dvw.Item(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch

        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Loads the first row of the cached list, or, when the list is empty, inserts a row with
    ''' default values and reloads the cache. The first row follows the view's current order:
    ''' GetNewSequence leaves it sorted by Sequence, LastIsFirst leaves it holding one root's rows
    ''' sorted descending, and otherwise the provider's order applies.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwRssFeedItem.Count = 0 Then
            GetDefaulValues()
            ' Only GetDefaulValues runs before AddNew, not Clear, so the other properties keep
            ' whatever values they held.
            FetchFirst = AddNew()
            ' AddNew does not add its row to the cache, so the list is reloaded here.
            ResetList()
        Else
            FetchFirst = Fetch(CInt(DvwRssFeedItem(0)("RssFeedItemID")))
        End If
    End Function

    ''' <summary>
    ''' The defaults applied by Clear and FetchFirst: Sequence, FontSizeText and ItemBorder are 0,
    ''' and ItemVisible is True.
    ''' </summary>
    Public Sub GetDefaulValues()
        'Defaul values
        
        Sequence = CInt(0)
        
        FontSizeText = CInt(0)
        
        ItemVisible = CBool(True)
        
        ItemBorder = CInt(0)
        
    End Sub
    ''' <summary>
    ''' Resets every property to an empty value (0, False, "", Date.MinValue or Guid.Empty) and then
    ''' applies GetDefaulValues, so after Clear ItemVisible is True, not False.
    ''' </summary>
    Public Sub Clear()
        RssFeedItemID = 0
        RssFeedRootID = 0
        Read = False
        title = ""
        link = ""
        description = ""
        author = ""
        category = ""
        comments = ""
        enclosure = ""
        guid = ""
        pubDate = ""
        source = ""
        exists = False
        Keep = False
        CvDate = Nothing
        CVTime = Nothing
        Speak = False
        Sequence = 0
        RssFeedID = Nothing
        FontColor = ""
        FontSizeText = 0
        ItemVisible = False
        ItemBorder = 0
        ItemBorderColor = ""
        ItemBorderBackground = ""
        ItemImage = ""
        TargetLink = ""
        ImageSource = ""
        FillUniform = False
        GetDefaulValues()

    End Sub
    Public Sub SaveAll()

    End Sub
    ''' <summary>
    ''' Reloads the list with no criteria, though SqlSpecial still shapes the query if set.
    ''' GetListRssFeedItem already assigns the cache, so this assignment stores the same view.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListRssFeedItem("")

    End Sub
    ''' <summary>
    ''' Loads the full list on first read and then returns the cached view with whatever criteria
    ''' and sort the last load or caller left on it. Assigning to this property shows a message box
    ''' and changes nothing.
    ''' </summary>
    Public Property DvwRssFeedItem() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListRssFeedItem("")
            End If
            Return GlDataView
        End Get
        Set(ByVal Dvw As DataView)
            MsgBox("Unexpected")

        End Set
    End Property

    ''' <summary>
    ''' Returns one past the highest Sequence across the whole list, not per RssFeedRootID.
    ''' ResetList must run first so that rows added since the last load are counted; a stale cache
    ''' could return a Sequence already in use. The Sort stays on the cached view. On any exception
    ''' a message box is shown and the result is 0 if MaxLevel was never assigned.
    ''' </summary>
    Private Function GetNewSequence() As Long
        Dim MaxLevel As Long
        Try
            ResetList()   'MUST BE DONE
            OpenConnection()

            ' An empty list starts numbering at 1.
            If GlDataView.Count = 0 Then
                MaxLevel = 1
            Else
                GlDataView.Sort = "Sequence"
                ' After the ascending sort the last row holds the maximum; for example, sequences
                ' 3, 7 and 4 sort to 3, 4, 7, giving 8.
                MaxLevel = CLng(GlDataView.Item(GlDataView.Count - 1)("Sequence"))
                MaxLevel += 1
            End If

        Catch errs As Exception
            MsgBox(errs.Message)
        End Try
        Closeconnection()
        Return MaxLevel

    End Function
    Private _noNewguid As Boolean
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal value As Boolean)
            _noNewguid = value
        End Set

    End Property

    ''' <summary>
    ''' Moves the item with the highest Sequence under RootId to the front. One SQL update shifts
    ''' every item of that root up by one, then the former last item is fetched and given Sequence
    ''' 1; for example, A=1, B=2, C=3 becomes A=2, B=3, C=1. LastId is read before the shift, and
    ''' Fetch runs after it, so the following Update writes back the shifted row with only Sequence
    ''' changed. When the root has no items, nothing happens.
    ''' </summary>
    Public Sub LastIsFirst(ByVal RootId As Long)
        Dim dvw As DataView
        ' This call replaces the cached GlDataView with this root's rows only, and the descending
        ' sort below is set on that same cached view, so DvwRssFeedItem reflects both until
        ' ResetList runs.
        dvw = Me.GetListRssFeedItem(" RssfeedRootID = " & RootId.ToString)
        ' The descending sort puts the highest Sequence at index 0.
        dvw.Sort = "Sequence  DESC"
        If dvw.Count > 0 Then
            Dim LastId As Long = CLng(dvw(0)("RssFeedItemID"))
            ' Runs through ClsGlobal.QueryNoView with the connection string rather than through
            ' SqlConnection, and its result is not read.
            ClsGlobal.QueryNoView(" Update RssFeedItem set sequence = sequence + 1 where RssfeedRootID =" & RootId.ToString, ConnectionStringDatabase)
            Fetch(LastId)
            Sequence = 1
            ' Update's return value is not read here; if it returns False, the reason is left in
            ' ErrorMessage.
            Update()
        End If


    End Sub


End Class
