#Region "Imports"

Imports System
Imports System.Collections.Generic
Imports CommonLib
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Sql
Imports System.Data.OleDb
#End Region
''' <summary>
''' Holds one MultipleLink row in its properties and moves it to and from the database through
''' OleDb. Fetch fills the properties from a row, AddNew and Update write them back, and Delete
''' removes the row with the current MutipleLinkID. GetListMultipleLink loads the table into a
''' cached DataView. Most data methods call OpenConnection before their query and Closeconnection
''' after it. AddNew and Update run CheckData and DefaultRestore before writing.
''' </summary>
Public Class ClsMultipleLink
    Public XmlFileName As String
    ''' <summary>
    ''' Cached list filled by GetListMultipleLink and returned by DvwMultipleLink. GetNewSequence
    ''' sorts this view by Sequence, and the sort stays in place, which changes the row order that
    ''' DvwMultipleLink and FetchFirst see afterwards.
    ''' </summary>
    Private GlDataView As DataView

#Region "Instance Variables"

    Private _MutipleLinkID As System.Guid
    Private _Name As String = ""
    Private _Description As String = ""
    Private _GroupID As System.Guid
    Private _PrivateItem As Boolean
    Private _UserID As System.Guid
    Private _DefaultValue As Boolean
    Private _Sequence As Int64
    Private _RemoveTabs As Boolean
    Private _OneTabView As Boolean
    Private _OneTabItems As Int64
    Private _FitOnePage As Boolean
    Private _LinksSameTab As Boolean
    Private _ImageBlock As String = ""
    ''' <summary>
    ''' OpenConnection replaces this. When _forcenew is set and the connection is not open, it
    ''' becomes a new OleDbConnection. Otherwise it becomes whatever ClsGlobal.GetConnection
    ''' returns.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' CheckData sets this with a length message. The catch blocks of Update, AddNew, Fetch,
    ''' Delete, DeleteAll and PutDefaultOff set it with the OleDbException text. None of the shown
    ''' methods clears it, so it can still hold an older message after a later success.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    ''' <summary>
    ''' When this is empty, OpenConnection falls back to ClsGlobal. When _forcenew is in effect,
    ''' OpenConnection writes the global string back here.
    ''' </summary>
    Private _ConnectionStringDatabase As String = ""
    ''' <summary>
    ''' When True, this instance opens its own connection and Closeconnection closes it. When False,
    ''' the connection comes from ClsGlobal.GetConnection and Closeconnection leaves it open. Once
    ''' the connection string contains Server=tcp, OpenConnection switches this on for the rest of
    ''' the instance's life.
    ''' </summary>
    Private _forcenew As Boolean
#End Region
#Region "Properties"
    Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
        End Set
    End Property
#End Region
#Region "Constructor"
    ''' <summary>
    ''' The fore argument presets _forcenew. OpenConnection can still turn it on later.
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
    ''' With no connection string, OpenConnection takes one from ClsGlobal.GetConnectionString.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region
#Region "HasItems"
    ''' <summary>
    ''' Reads at most one key to learn whether the table holds any row. A failing query is caught
    ''' and reported as False rather than raised. If the fill yields no table, the result stays at
    ''' the Boolean default False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            Dim Dvw As DataView
            Dim Ds As DataSet
            Dim SqlCommand As New OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            ' Top 1 limits the read to a single key; only whether a row comes back matters.
            SqlCommand.CommandText = "Select Top 1 MutipleLinkID from MultipleLink"
            Dim Oda As New OleDbDataAdapter(SqlCommand)
            Ds = New DataSet
            Oda.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                Dvw = Ds.Tables(0).DefaultView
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
        End Try
    End Function
#End Region
    ''' <summary>
    ''' When this is not empty, GetListMultipleLink runs this text in place of its own select. It
    ''' still appends any Criteria as a Where clause and still applies the non-administrator step.
    ''' </summary>
    Private _SqlSpecial As String = ""
    Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property
#Region "GetListMultipleLink"
    ''' <summary>
    ''' Builds the list query, appends Criteria, and for users who are not administrators rewrites
    ''' the SQL through ClsCriteria.AddWhere on MultipleLink.MutipleLinkID. The resulting view is
    ''' both returned and cached in GlDataView. It is Nothing when the fill gives no table. A
    ''' failing fill closes the connection and rethrows, unlike most other methods, which catch the
    ''' error.
    ''' </summary>
    Public Function GetListMultipleLink(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim Sql As String
        Dim Dvw As DataView
        Dim Ds As DataSet
        Dim SqlCommand As New OleDbCommand
        Dim Oda As OleDbDataAdapter
        Dvw = Nothing
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        If SqlSpecial = "" Then

            ' The left join keeps links whose GroupID matches no group; for those rows
            ' GroupsGroupName is DBNull.
            Sql = "Select  MultipleLink.* "
            Sql &= ", Groups.GroupName as GroupsGroupName "
            Sql &= " From  MultipleLink "
            Sql &= " left join  Groups on MultipleLink.GroupID = Groups.GroupID "
        Else
            Sql = SqlSpecial
        End If
        ' Criteria is inserted as SQL text after a leading Where. For example, Criteria
        ' PrivateItem = 0 produces the select, then the left join, then Where PrivateItem = 0.
        If Criteria <> "" Then
            Sql &= " Where " & Criteria
        End If
        ' The user.Administrator check decides whether the statement goes through ClsCriteria.
        ' That step runs after Criteria has been appended, so ClsCriteria receives the full Where
        ' text.
        If Not user.Administrator Then
            Dim CritUser As New ClsCriteria(Sql)
            CritUser.AddWhere("MultipleLink", "MutipleLinkID")
            Sql = CritUser.SqlOutput
        End If
        ' SQL is passed to ClsGlobal.AdaptSql only when this instance targets a database other
        ' than ClsGlobal.ConnectionDatabase.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
            SqlCommand.CommandText = Sql
        Else
            SqlCommand.CommandText = ClsGlobal.AdaptSql(Sql)
        End If

        Oda = New OleDbDataAdapter(SqlCommand)

        Ds = New DataSet
        Try
            Oda.Fill(Ds)
        Catch
            Closeconnection()
            Throw
        End Try
        If Ds.Tables.Count > 0 Then
            Dvw = Ds.Tables(0).DefaultView
        End If
        ' Because the result is cached here, a later DvwMultipleLink read returns this filtered
        ' result, not the full table, until the list is reloaded.
        GlDataView = Dvw
        GetListMultipleLink = Dvw
        Closeconnection()
    End Function
#End Region
#Region "Closeconnection"
    ''' <summary>
    ''' Closes only a connection this instance opened itself, that is, when _forcenew is set. A
    ''' connection obtained from ClsGlobal.GetConnection is left as it is. Calling it on a
    ''' connection that is already closed does nothing.
    ''' </summary>
    Function Closeconnection()
        If _forcenew Then
            If SqlConnection.State = ConnectionState.Open Then
                SqlConnection.Close()
            End If
        End If
    End Function
#End Region

#Region "OpenConnection"
    ''' <summary>
    ''' Decides how SqlConnection is obtained. The connection string is the instance's own or, when
    ''' that is empty, ClsGlobal.GetConnectionString. With _forcenew, a new OleDbConnection is
    ''' created and opened only if the current one is not already open. A repeated call while it is
    ''' open therefore keeps the existing connection.
    ''' </summary>
    Private Sub OpenConnection()
        Dim TmpCon As String
        If ConnectionStringDatabase = "" Then
            TmpCon = ClsGlobal.GetConnectionString
        Else
            TmpCon = ConnectionStringDatabase
        End If
        ' InStr returns 0 when the text is absent. Both sides are upper-cased, so a string such as
        ' Provider=X;server=TCP:host also switches _forcenew on.
        If InStr(1, TmpCon.ToUpper, "Server=tcp".ToUpper) <> 0 Then
            _forcenew = True
        End If
        If _forcenew Then
            If SqlConnection.State <> ConnectionState.Open Then
                SqlConnection = New OleDbConnection()
                ' Stores the global string in ConnectionStringDatabase, so later calls use it as
                ' the instance's own string.
                If ConnectionStringDatabase = "" Then
                    ConnectionStringDatabase = ClsGlobal.GetConnectionString
                End If
                SqlConnection.ConnectionString = ConnectionStringDatabase
                SqlConnection.Open()
            End If
        Else
            ' Without _forcenew, the connection comes from ClsGlobal.GetConnection, with or
            ' without the instance's string, and Closeconnection does not close it.
            If ConnectionStringDatabase <> "" Then
                SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
            Else
                SqlConnection = ClsGlobal.GetConnection()
            End If
        End If

    End Sub
#End Region

#Region "Update"
    ''' <summary>
    ''' Writes every property to the row whose key equals the current MutipleLinkID. CheckData runs
    ''' first and returns False, with ErrorMessage set, when a length limit is exceeded.
    ''' DefaultRestore then clears DefaultValue on all rows if this item is the default, and the
    ''' update sets it back on this row. After a successful update, this row is therefore the only
    ''' default. An OleDbException returns False with its message; other exception types propagate.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then
            Return False
        End If
        DefaultRestore()
        Try
            Dim Criptografa As New CryptoCore
            OpenConnection()
            Dim Updatec As String = "Update MultipleLink Set"

            ' Named @ markers are written when ClsGlobal.IsSqlServer is False, and ? markers
            ' otherwise. In both cases OleDbCommand binds parameters by position. The
            ' Parameters.Add calls below must therefore stay in the same order as the columns in
            ' this text, with MutipleLinkID last.
            If ClsGlobal.IsSqlServer = False Then
                Updatec &= "[Name] = @Name,"
                Updatec &= "[Description] = @Description,"
                Updatec &= "[GroupID] = @GroupID,"
                Updatec &= "[PrivateItem] = @PrivateItem,"
                Updatec &= "[UserID] = @UserID,"
                Updatec &= "[DefaultValue] = @DefaultValue,"
                Updatec &= "[Sequence] = @Sequence,"
                Updatec &= "[RemoveTabs] = @RemoveTabs,"
                Updatec &= "[OneTabView] = @OneTabView,"
                Updatec &= "[OneTabItems] = @OneTabItems,"
                Updatec &= "[FitOnePage] = @FitOnePage,"
                Updatec &= "[LinksSameTab] = @LinksSameTab,"
                Updatec &= "[ImageBlock] = @ImageBlock"
            Else
                Updatec &= "[Name] = ?,"
                Updatec &= "[Description] = ?,"
                Updatec &= "[GroupID] = ?,"
                Updatec &= "[PrivateItem] = ?,"
                Updatec &= "[UserID] = ?,"
                Updatec &= "[DefaultValue] = ?,"
                Updatec &= "[Sequence] = ?,"
                Updatec &= "[RemoveTabs] = ?,"
                Updatec &= "[OneTabView] = ?,"
                Updatec &= "[OneTabItems] = ?,"
                Updatec &= "[FitOnePage] = ?,"
                Updatec &= "[LinksSameTab] = ?,"
                Updatec &= "[ImageBlock] = ?"
            End If
            If ClsGlobal.IsSqlServer = False Then
                Updatec &= " Where [MutipleLinkID] = @MutipleLinkID"
            Else
                Updatec &= " Where [MutipleLinkID] = ?"
            End If
            Dim SqlCommand As New OleDbCommand(Updatec, SqlConnection)
            ' Name is limited to 50 characters, matching CheckData. An empty Name is stored as
            ' NULL, not as an empty string.
            SqlCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            SqlCommand.Parameters("Name").Size = 50
            If Name <> "" Then
                SqlCommand.Parameters("Name").Value = Name
            Else
                SqlCommand.Parameters("Name").Value = DBNull.Value
            End If
            ' Description has no length check. An empty Description is stored as NULL.
            SqlCommand.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
            SqlCommand.Parameters("Description").Size = 0
            If Description <> "" Then
                SqlCommand.Parameters("Description").Value = Description
            Else
                SqlCommand.Parameters("Description").Value = DBNull.Value
            End If
            SqlCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
            SqlCommand.Parameters("GroupID").Value = GroupID
            SqlCommand.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
            SqlCommand.Parameters("PrivateItem").Value = PrivateItem
            SqlCommand.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
            SqlCommand.Parameters("UserID").Value = UserID
            SqlCommand.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
            SqlCommand.Parameters("DefaultValue").Value = DefaultValue
            SqlCommand.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
            SqlCommand.Parameters("Sequence").Value = Sequence
            SqlCommand.Parameters.Add(New OleDbParameter("RemoveTabs", OleDbType.Boolean))
            SqlCommand.Parameters("RemoveTabs").Value = RemoveTabs
            SqlCommand.Parameters.Add(New OleDbParameter("OneTabView", OleDbType.Boolean))
            SqlCommand.Parameters("OneTabView").Value = OneTabView
            SqlCommand.Parameters.Add(New OleDbParameter("OneTabItems", OleDbType.Integer))
            SqlCommand.Parameters("OneTabItems").Value = OneTabItems
            SqlCommand.Parameters.Add(New OleDbParameter("FitOnePage", OleDbType.Boolean))
            SqlCommand.Parameters("FitOnePage").Value = FitOnePage
            SqlCommand.Parameters.Add(New OleDbParameter("LinksSameTab", OleDbType.Boolean))
            SqlCommand.Parameters("LinksSameTab").Value = LinksSameTab
            ' The size of 255 matches the CheckData limit. An empty ImageBlock is stored as NULL.
            SqlCommand.Parameters.Add(New OleDbParameter("ImageBlock", OleDbType.VarWChar))
            SqlCommand.Parameters("ImageBlock").Size = 255
            If ImageBlock <> "" Then
                SqlCommand.Parameters("ImageBlock").Value = ImageBlock
            Else
                SqlCommand.Parameters("ImageBlock").Value = DBNull.Value
            End If
            ' The key parameter is added last to match the Where clause at the end of the
            ' statement.
            SqlCommand.Parameters.Add(New OleDbParameter("MutipleLinkID", OleDbType.Guid, 8, "MutipleLinkID"))
            SqlCommand.Parameters("MutipleLinkID").Value = MutipleLinkID
            SqlCommand.ExecuteNonQuery()
            Update = True
        Catch ex As OleDbException
            Update = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function
#End Region
#Region "AddNew"

    ''' <summary>
    ''' Inserts the current properties as a new row. Like Update, it checks lengths and clears other
    ''' defaults first. Sequence is always replaced by GetNewSequence, one more than the highest
    ''' Sequence in the list, so a value set by the caller is not kept. The key is a new GUID,
    ''' written back to MutipleLinkID, unless NoNewGuid is True. An OleDbException returns False
    ''' with ErrorMessage set.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then
            Return False
        End If
        DefaultRestore()
        Dim Criptografa As New CryptoCore

        OpenConnection()
        ' GetNewSequence reloads the list and calls Closeconnection, which closes a connection
        ' this instance owns. OpenConnection is therefore called again before the insert.
        Sequence = Me.GetNewSequence
        OpenConnection()

        Dim msg As String
        Dim InsertCmd As String = "Insert Into MultipleLink (" & _
            "  [MutipleLinkID]," & _
            "  [Name]," & _
            "  [Description]," & _
            "  [GroupID]," & _
            "  [PrivateItem]," & _
            "  [UserID]," & _
            "  [DefaultValue]," & _
            "  [Sequence]," & _
            "  [RemoveTabs]," & _
            "  [OneTabView]," & _
            "  [OneTabItems]," & _
            "  [FitOnePage]," & _
            "  [LinksSameTab]," & _
            "  [ImageBlock])"
        ' The marker style follows the same IsSqlServer rule as Update. The Parameters.Add order
        ' below must match the column list, starting with MutipleLinkID.
        If ClsGlobal.IsSqlServer = False Then
            InsertCmd &= "Values ( @MutipleLinkID , " & _
                 " @Name , " & _
                 " @Description , " & _
                 " @GroupID , " & _
                 " @PrivateItem , " & _
                 " @UserID , " & _
                 " @DefaultValue , " & _
                 " @Sequence , " & _
                 " @RemoveTabs , " & _
                 " @OneTabView , " & _
                 " @OneTabItems , " & _
                 " @FitOnePage , " & _
                 " @LinksSameTab , " & _
                 " @ImageBlock )"
        Else
            InsertCmd &= "Values ( ?, " & _
                 " ?, " & _
                 " ?, " & _
                 " ?, " & _
                 " ?, " & _
                 " ?, " & _
                 " ?, " & _
                 " ?, " & _
                 " ?, " & _
                 " ?, " & _
                 " ?, " & _
                 " ?, " & _
                 " ?, " & _
                 " ?)"
        End If
        Dim SqlCommand As New OleDbCommand(InsertCmd, SqlConnection)
        SqlCommand.Parameters.Add(New OleDbParameter("MutipleLinkID", OleDbType.Guid, 8, "MutipleLinkID"))
        ' With NoNewGuid, the caller's MutipleLinkID is inserted; ImportDataView relies on this to
        ' keep imported keys. Otherwise the generated GUID is stored back, so a later Update or
        ' Delete targets the new row.
        If Me.NoNewGuid Then
            SqlCommand.Parameters("MutipleLinkID").Value = MutipleLinkID
        Else
            Dim NewGuid As Guid = Guid.NewGuid
            SqlCommand.Parameters("MutipleLinkID").Value = NewGuid
            MutipleLinkID = NewGuid
        End If
        SqlCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        SqlCommand.Parameters("Name").Size = 50
        If Name <> "" Then
            SqlCommand.Parameters("Name").Value = Name
        Else
            SqlCommand.Parameters("Name").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        SqlCommand.Parameters("Description").Size = 0
        If Description <> "" Then
            SqlCommand.Parameters("Description").Value = Description
        Else
            SqlCommand.Parameters("Description").Value = DBNull.Value
        End If
        SqlCommand.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
        SqlCommand.Parameters("GroupID").Value = GroupID
        SqlCommand.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
        SqlCommand.Parameters("PrivateItem").Value = PrivateItem
        SqlCommand.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
        SqlCommand.Parameters("UserID").Value = UserID
        SqlCommand.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
        SqlCommand.Parameters("DefaultValue").Value = DefaultValue
        SqlCommand.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        SqlCommand.Parameters("Sequence").Value = Sequence
        SqlCommand.Parameters.Add(New OleDbParameter("RemoveTabs", OleDbType.Boolean))
        SqlCommand.Parameters("RemoveTabs").Value = RemoveTabs
        SqlCommand.Parameters.Add(New OleDbParameter("OneTabView", OleDbType.Boolean))
        SqlCommand.Parameters("OneTabView").Value = OneTabView
        SqlCommand.Parameters.Add(New OleDbParameter("OneTabItems", OleDbType.Integer))
        SqlCommand.Parameters("OneTabItems").Value = OneTabItems
        SqlCommand.Parameters.Add(New OleDbParameter("FitOnePage", OleDbType.Boolean))
        SqlCommand.Parameters("FitOnePage").Value = FitOnePage
        SqlCommand.Parameters.Add(New OleDbParameter("LinksSameTab", OleDbType.Boolean))
        SqlCommand.Parameters("LinksSameTab").Value = LinksSameTab
        SqlCommand.Parameters.Add(New OleDbParameter("ImageBlock", OleDbType.VarWChar))
        SqlCommand.Parameters("ImageBlock").Size = 255
        If ImageBlock <> "" Then
            SqlCommand.Parameters("ImageBlock").Value = ImageBlock
        Else
            SqlCommand.Parameters("ImageBlock").Value = DBNull.Value
        End If
        Try
            SqlCommand.ExecuteNonQuery()
            AddNew = True
        Catch OleEx As OleDbException
            msg = OleEx.Message
            AddNew = False
            ErrorMessage = OleEx.Message
        End Try
        Closeconnection()
    End Function

#End Region
#Region "Fetch"

    ''' <summary>
    ''' Loads the row with the given key into the properties. Clear runs first, so any column that
    ''' is NULL keeps its cleared value, and OneTabView keeps the True set by GetDefaulValues. The
    ''' result is True only when exactly one row matches. With no match, the properties stay cleared
    ''' except MutipleLinkID, which keeps the requested key. An OleDbException returns False with
    ''' ErrorMessage set.
    ''' </summary>
    Public Function Fetch(ByVal MutipleLinkID As System.Guid) As Boolean
        Try
            Me.Clear()
            OpenConnection()
            Dim SqlCommand As New OleDbCommand
            Dim SqlString As String
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            _MutipleLinkID = MutipleLinkID
            If ClsGlobal.IsSqlServer = False Then
                SqlString = "Select * From MultipleLink where " & _
                    vbTab & vbTab & "MutipleLinkID = @MutipleLinkID"
            Else
                SqlString = "Select * From MultipleLink where " & _
                    vbTab & vbTab & "MutipleLinkID = ?"
            End If
            SqlCommand = New OleDbCommand(SqlString, SqlConnection)
            SqlCommand.Parameters.Add(New OleDbParameter("MutipleLinkID", OleDbType.Guid, 8, "MutipleLinkID"))
            SqlCommand.Parameters("MutipleLinkID").Value = MutipleLinkID
            Dim SqlDataAdapter As New OleDbDataAdapter(SqlCommand)
            Dim Ds As New DataSet
            SqlDataAdapter.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                Dim Dvw As DataView = Ds.Tables(0).DefaultView
                If Dvw.Count = 1 Then
                    If Not IsDBNull(Dvw(0)("MutipleLinkID")) Then
                        Dim converter As New System.ComponentModel.GuidConverter
                        MutipleLinkID = New Guid(converter.ConvertToString(Dvw(0)("MutipleLinkID")))
                    End If
                    If Not IsDBNull(Dvw(0)("Name")) Then
                        Name = Convert.ToString(Dvw(0)("Name"))
                    End If
                    If Not IsDBNull(Dvw(0)("Description")) Then
                        Description = Convert.ToString(Dvw(0)("Description"))
                    End If
                    If Not IsDBNull(Dvw(0)("GroupID")) Then
                        Dim converter As New System.ComponentModel.GuidConverter
                        GroupID = New Guid(converter.ConvertToString(Dvw(0)("GroupID")))
                    End If
                    If Not IsDBNull(Dvw(0)("PrivateItem")) Then
                        PrivateItem = Convert.ToBoolean(Dvw(0)("PrivateItem"))
                    End If
                    If Not IsDBNull(Dvw(0)("UserID")) Then
                        Dim converter As New System.ComponentModel.GuidConverter
                        UserID = New Guid(converter.ConvertToString(Dvw(0)("UserID")))
                    End If
                    If Not IsDBNull(Dvw(0)("DefaultValue")) Then
                        DefaultValue = Convert.ToBoolean(Dvw(0)("DefaultValue"))
                    End If
                    If Not IsDBNull(Dvw(0)("Sequence")) Then
                        ' Sequence and OneTabItems are read through Convert.ToInt32 and widened
                        ' into Int64 properties. A stored value outside the Int32 range raises
                        ' OverflowException, which the OleDbException handler does not catch.
                        Sequence = Convert.ToInt32(Dvw(0)("Sequence"))
                    End If
                    If Not IsDBNull(Dvw(0)("RemoveTabs")) Then
                        RemoveTabs = Convert.ToBoolean(Dvw(0)("RemoveTabs"))
                    End If
                    If Not IsDBNull(Dvw(0)("OneTabView")) Then
                        OneTabView = Convert.ToBoolean(Dvw(0)("OneTabView"))
                    End If
                    If Not IsDBNull(Dvw(0)("OneTabItems")) Then
                        OneTabItems = Convert.ToInt32(Dvw(0)("OneTabItems"))
                    End If
                    If Not IsDBNull(Dvw(0)("FitOnePage")) Then
                        FitOnePage = Convert.ToBoolean(Dvw(0)("FitOnePage"))
                    End If
                    If Not IsDBNull(Dvw(0)("LinksSameTab")) Then
                        LinksSameTab = Convert.ToBoolean(Dvw(0)("LinksSameTab"))
                    End If
                    If Not IsDBNull(Dvw(0)("ImageBlock")) Then
                        ImageBlock = Convert.ToString(Dvw(0)("ImageBlock"))
                    End If
                    Dim Criptografa As New CryptoCore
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

#End Region

#Region "DefaultRestore"
    ''' <summary>
    ''' Serves the single-default rule. When this item is marked default, DefaultValue is set to 0
    ''' on every row, this one included, before Update or AddNew writes this item's True back.
    ''' </summary>
    Public Sub DefaultRestore()
        If DefaultValue Then
            ClsGlobal.QueryNoView("Update MultipleLink set DefaultValue = 0 ", Me.ConnectionStringDatabase)
        End If
    End Sub
#End Region
#Region "CheckData"

    ''' <summary>
    ''' Checks only Name against 50 characters and ImageBlock against 255, the sizes given to their
    ''' parameters. The first failure sets ErrorMessage and returns False; for example, a
    ''' 51-character Name fails before ImageBlock is examined. The getters turn Nothing into an
    ''' empty string, so Length always has a string to measure.
    ''' </summary>
    Public Function CheckData() As Boolean
        If Name.Length > 50 Then
            Me.ErrorMessage = "Name can have maximum 50 characters"
            Return False
        End If
        If ImageBlock.Length > 255 Then
            Me.ErrorMessage = "ImageBlock can have maximum 255 characters"
            Return False
        End If
        Return True
    End Function

#End Region


    Public Property MutipleLinkID() As System.Guid
        Get
            Return _MutipleLinkID
        End Get
        Set(ByVal Value As System.Guid)
            _MutipleLinkID = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            ' In VB, comparing a String with Nothing is also true for an empty string. This check
            ' replaces a null field with an empty string, so the getter never returns Nothing.
            If _Name = Nothing Then
                _Name = ""
            End If
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            ' Same rule as Name: a null field reads back as an empty string.
            If _Description = Nothing Then
                _Description = ""
            End If
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public Property GroupID() As System.Guid
        Get
            Return _GroupID
        End Get
        Set(ByVal Value As System.Guid)
            _GroupID = Value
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

    Public Property UserID() As System.Guid
        Get
            Return _UserID
        End Get
        Set(ByVal Value As System.Guid)
            _UserID = Value
        End Set
    End Property

    ''' <summary>
    ''' Drives DefaultRestore: setting this True before Update or AddNew clears the flag on every
    ''' other row.
    ''' </summary>
    Public Property DefaultValue() As Boolean
        Get
            Return _DefaultValue
        End Get
        Set(ByVal Value As Boolean)
            _DefaultValue = Value
        End Set
    End Property

    ''' <summary>
    ''' AddNew overwrites this with GetNewSequence, so only Update writes a value the caller set.
    ''' </summary>
    Public Property Sequence() As Int64
        Get
            Return _Sequence
        End Get
        Set(ByVal Value As Int64)
            _Sequence = Value
        End Set
    End Property

    Public Property RemoveTabs() As Boolean
        Get
            Return _RemoveTabs
        End Get
        Set(ByVal Value As Boolean)
            _RemoveTabs = Value
        End Set
    End Property

    Public Property OneTabView() As Boolean
        Get
            Return _OneTabView
        End Get
        Set(ByVal Value As Boolean)
            _OneTabView = Value
        End Set
    End Property

    Public Property OneTabItems() As Int64
        Get
            Return _OneTabItems
        End Get
        Set(ByVal Value As Int64)
            _OneTabItems = Value
        End Set
    End Property

    Public Property FitOnePage() As Boolean
        Get
            Return _FitOnePage
        End Get
        Set(ByVal Value As Boolean)
            _FitOnePage = Value
        End Set
    End Property

    Public Property LinksSameTab() As Boolean
        Get
            Return _LinksSameTab
        End Get
        Set(ByVal Value As Boolean)
            _LinksSameTab = Value
        End Set
    End Property

    Public Property ImageBlock() As String
        Get
            ' Same rule as Name: a null field reads back as an empty string.
            If _ImageBlock = Nothing Then
                _ImageBlock = ""
            End If
            Return _ImageBlock
        End Get
        Set(ByVal Value As String)
            _ImageBlock = Value
        End Set
    End Property

#Region "BeforeUpdate"
    ''' <summary>
    ''' Returns True unconditionally.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean
        Dim blnRtn As Boolean
        blnRtn = True
        BeforeUpdate = blnRtn
    End Function
#End Region

#Region "DeleteAll"
    ''' <summary>
    ''' Deletes every row of MultipleLink with no filter. An OleDbException returns False with
    ''' ErrorMessage set.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim DeleteCommand As String = "Delete From MultipleLink "
            Dim SqlCommand As New OleDbCommand(DeleteCommand, SqlConnection)
            ' Execute Sql
            SqlCommand.ExecuteNonQuery()
            DeleteAll = True
        Catch OleEx As OleDbException
            DeleteAll = False
            ErrorMessage = OleEx.Message
        End Try
        Closeconnection()
    End Function
#End Region
#Region "Delete"
    ''' <summary>
    ''' Deletes the row whose key equals the current MutipleLinkID, normally set by Fetch or AddNew.
    ''' It returns True even when no row matched, because the affected-row count is not checked.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim DeleteCommand As String = "Delete From MultipleLink Where "
            If ClsGlobal.IsSqlServer = False Then
                DeleteCommand &= " MutipleLinkID = @MutipleLinkID"
            Else
                DeleteCommand &= " MutipleLinkID = ?"
            End If
            Dim SqlCommand As New OleDbCommand(DeleteCommand, SqlConnection)
            SqlCommand.Parameters.Add(New OleDbParameter("MutipleLinkID", OleDbType.Guid, 8, "MutipleLinkID"))
            SqlCommand.Parameters("MutipleLinkID").Value = MutipleLinkID
            ' Execute Sql
            SqlCommand.ExecuteNonQuery()
            Delete = True
        Catch OleEx As OleDbException
            Delete = False
            ErrorMessage = OleEx.Message
        End Try
        Closeconnection()
    End Function
#End Region
#Region "GetNewId"
    ''' <summary>
    ''' Reads Max(MutipleLinkID) and converts it with Convert.ToInt32. It returns 0 when the result
    ''' does not have exactly one row. Any exception is swallowed, leaving the function's default of
    ''' 0.
    ''' </summary>
    Private Function GetNewId() As Int64
        Dim Ds As DataSet
        Dim Dvw As DataView
        Dim SqlCommand As New OleDbCommand
        Dim Oda As OleDbDataAdapter

        Dim SqlString As String = ""

        Try
            OpenConnection()
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            SqlString = "Select Max(MutipleLinkID) as MaxID From MultipleLink"
            SqlCommand = New OleDbCommand(SqlString, SqlConnection)
            Oda = New OleDbDataAdapter(SqlCommand)
            Ds = New DataSet
            ' Fills the Dataset 
            Oda.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                Dvw = Ds.Tables(0).DefaultView
                If Dvw.Count = 1 Then
                    GetNewId = Convert.ToInt32(Dvw(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
        Closeconnection()
    End Function
#End Region
#Region "FetchFirst"
    ''' <summary>
    ''' Ensures there is a current record. When the cached list is empty, it applies GetDefaulValues
    ''' and inserts a new row from the current properties. Otherwise it fetches the first row of
    ''' DvwMultipleLink, whose order depends on any Sort that GetNewSequence left on the view. The
    ''' list is loaded only when not already cached, so an earlier cache decides which branch runs.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwMultipleLink.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            FetchFirst = Fetch(New Guid(DvwMultipleLink(0)("MutipleLinkID").ToString))
        End If
    End Function
#End Region
#Region "GetDefaulValues"
    ''' <summary>
    ''' Sets only Sequence, OneTabView and OneTabItems; the other properties keep their values.
    ''' Clear calls this last, so a cleared item has OneTabView True.
    ''' </summary>
    Public Sub GetDefaulValues()

        Sequence = Convert.ToInt32(0)
        OneTabView = True
        OneTabItems = Convert.ToInt32(0)
    End Sub
#End Region

#Region "Clear"
    ''' <summary>
    ''' Resets every property; assigning Nothing to a Boolean gives False. Fetch calls this before
    ''' reading, so a fetch that finds no row leaves an empty item.
    ''' </summary>
    Public Sub Clear()
        MutipleLinkID = Guid.Empty
        Name = ""
        Description = ""
        GroupID = Guid.Empty
        PrivateItem = Nothing
        UserID = Guid.Empty
        DefaultValue = Nothing
        Sequence = 0
        RemoveTabs = Nothing
        OneTabView = Nothing
        OneTabItems = 0
        FitOnePage = Nothing
        LinksSameTab = Nothing
        ImageBlock = ""
        GetDefaulValues()
    End Sub
#End Region
    Public Sub SaveAll()

    End Sub


    ''' <summary>
    ''' Forces the cached list to reload, including SqlSpecial and the user step. GetNewSequence
    ''' calls this so that the maximum is read from current data.
    ''' </summary>
    Sub ResetList()
        GlDataView = GetListMultipleLink("")
    End Sub
    ''' <summary>
    ''' Loads the list on the first read and returns the cached view after that, until ResetList or
    ''' GetListMultipleLink replaces it. Assigning a value shows a message box and leaves the cache
    ''' unchanged.
    ''' </summary>
    Public Property DvwMultipleLink() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListMultipleLink("")
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected", MsgBoxStyle.OkOnly)
        End Set
    End Property
    ''' <summary>
    ''' Clears DefaultValue on every row without checking this item's flag, unlike DefaultRestore.
    ''' The statement passes through ClsGlobal.AdaptSql with this instance's connection string
    ''' before it runs.
    ''' </summary>
    Public Function PutDefaultOff() As Boolean
        Try
            OpenConnection()
            Dim UpdateCmd As String = "Update MultipleLink  Set"
            UpdateCmd &= "[DefaultValue] = False"
            UpdateCmd = ClsGlobal.AdaptSql(UpdateCmd, Me.ConnectionStringDatabase)
            Dim SqlCommand As New OleDbCommand(UpdateCmd, SqlConnection)
            SqlCommand.ExecuteNonQuery()
            PutDefaultOff = True
        Catch ex As System.Data.OleDb.OleDbException
            PutDefaultOff = False
            ErrorMessage = ex.Message
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Returns the key of the first row whose DefaultValue is true, or Guid.Empty when there is
    ''' none. Errors are swallowed and also yield Guid.Empty, the default value of a Guid result.
    ''' </summary>
    Public Function GetDefaultID() As System.Guid
        Dim Ds As DataSet
        Dim Dvw As DataView
        Dim SqlCommand As New OleDbCommand
        Dim Oda As OleDbDataAdapter
        Dim SqlString As String = ""
        Try
            OpenConnection()
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            SqlString = "Select MutipleLinkID From MultipleLink Where DefaultValue = true "
            SqlString = ClsGlobal.AdaptSql(SqlString, Me.ConnectionStringDatabase)
            SqlCommand = New OleDbCommand(SqlString, SqlConnection)
            Oda = New OleDbDataAdapter(SqlCommand)
            Ds = New DataSet
            Oda.Fill(Ds)
            If Ds.Tables.Count > 0 Then
                Dvw = Ds.Tables(0).DefaultView
                If Dvw.Count > 0 Then
                    GetDefaultID = CType(Dvw(0)("MutipleLinkID"), Guid)
                Else
                    GetDefaultID = Guid.Empty
                End If
            End If
        Catch
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Reloads the list, sorts it ascending by Sequence, and returns the last value plus one; an
    ''' empty list gives 1. For example, sequences 3, 7 and 5 sort to 3, 5, 7, so the result is 8.
    ''' On an exception, a message box shows the error and the result is 0. Because the list comes
    ''' from GetListMultipleLink, it reflects SqlSpecial and the ClsCriteria step applied there.
    ''' </summary>
    Private Function GetNewSequence() As Int64
        Try
            ResetList()
            OpenConnection()
            If GlDataView.Count = 0 Then
                GetNewSequence = 1
                ' Exit Try skips the sort but still reaches Closeconnection.
                Exit Try
            End If
            GlDataView.Sort = "Sequence"
            GetNewSequence = Convert.ToInt64(GlDataView(GlDataView.Count - 1)("Sequence"))
            GetNewSequence = GetNewSequence + 1
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
        End Try
        Closeconnection()
    End Function

    ''' <summary>
    ''' Returns True when at least one row's Name equals the argument, which shadows the Name
    ''' property. Nothing is searched as an empty string. Any exception is swallowed and the
    ''' function returns False.
    ''' </summary>
    Public Function ExistsName(ByVal Name As String) As Boolean
        Try
            OpenConnection()
            Dim SqlCommand As New OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            Dim SqlString As String = "Select [Name] From MultipleLink where Name = "
            If ClsGlobal.IsSqlServer = False Then
                SqlString &= "@Name"
            Else
                SqlString &= "?"
            End If
            Dim DS As DataSet
            SqlCommand = New OleDbCommand(SqlString, SqlConnection)
            SqlCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            SqlCommand.Parameters("Name").Value = If(Name, "")
            Dim SqlDataAdapter As New OleDbDataAdapter(SqlCommand)
            DS = New DataSet
            SqlDataAdapter.Fill(DS)
            If DS.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch
        End Try
        Closeconnection()
    End Function


    ''' <summary>
    ''' Returns each group name used by at least one link, once, in Sequence order of the first link
    ''' that names it. For example, links with Sequence 1 in group A, 2 in B and 3 in A give A, B.
    ''' The inner join leaves out links without a matching group, NULL names are skipped, and
    ''' NoHidden keeps only groups whose Hidden is False.
    ''' </summary>
    Public Function GrGroupName(ByVal NoHidden As Boolean) As List(Of String)
        Dim dvwGroup As DataView
        OpenConnection()
        Dim SqlCommand As New OleDbCommand
        Dim TmpHash As New Hashtable
        Dim TmpList As New List(Of String)
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        Dim SqlString As String = " Select GroupName " & _
        "From   MultipleLink" & _
        " inner join Groups on MultipleLink.GroupID = Groups.GroupID "
        If NoHidden Then
            SqlString &= " where Hidden = False "
        End If
        SqlString &= " order by Sequence "
        SqlString = ClsGlobal.AdaptSql(SqlString)
        SqlCommand = New OleDbCommand(SqlString, SqlConnection)
        Dim SqlDataAdapter As New OleDbDataAdapter(SqlCommand)
        Dim Ds As New DataSet
        SqlDataAdapter.Fill(Ds)
        If Ds.Tables.Count > 0 Then
            dvwGroup = Ds.Tables(0).DefaultView
            Dim I As Integer
            For I = 0 To dvwGroup.Count - 1
                If Not IsDBNull(dvwGroup(I)("GroupName")) Then
                    If Not TmpList.Contains(dvwGroup(I)("GroupName")) Then
                        TmpList.Add(dvwGroup(I)("GroupName"))
                    End If
                End If
            Next
        End If
        Closeconnection()
        Return TmpList
    End Function
    ''' <summary>
    ''' Returns one row per group that has at least one link, sorted by GroupName, with GroupID and
    ''' GroupName columns. With NoHidden, the hidden column is added and the Having clause keeps
    ''' only groups whose hidden is false. Returns Nothing when the fill gives no table.
    ''' </summary>
    Public Function GetGroupName(ByVal NoHidden As Boolean) As DataView
        OpenConnection()
        Dim dvw As DataView
        Dim SqlCommand As New OleDbCommand
        Dim TmpHash As New Hashtable
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        Dim SqlString As String
        If NoHidden Then
            SqlString = " Select Groups.GroupID, GroupName, hidden " & _
           " From  Groups "
            SqlString &= " Inner join  MultipleLink  on MultipleLink.GroupID = Groups.GroupID " & _
              " Group by Groups.GroupID, GroupName  , hidden having hidden = false order by GroupName"
        Else
            SqlString = " Select Groups.GroupID, GroupName" & _
           " From  Groups "
            SqlString &= " Inner join  MultipleLink  on MultipleLink.GroupID = Groups.GroupID " & _
              " Group by Groups.GroupID, GroupName order by GroupName"

        End If

        SqlString = ClsGlobal.AdaptSql(SqlString)
        SqlCommand = New OleDbCommand(SqlString, SqlConnection)
        Dim SqlDataAdapter As New OleDbDataAdapter(SqlCommand)
        Dim Ds As New DataSet
        SqlDataAdapter.Fill(Ds)
        If Ds.Tables.Count > 0 Then
            dvw = Ds.Tables(0).DefaultView
        End If
        Closeconnection()
        Return dvw
    End Function
    ''' <summary>
    ''' Inserts each row of Dvw whose MutipleLinkID is not already in the table, keeping its key;
    ''' rows already present are left unchanged. NoNewGuid is True during the loop so that AddNew
    ''' uses the imported key, and it is set back to False at the end. The MutipleLinkID column must
    ''' exist, because it is read before any FieldExist check.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        Dim I As Integer
        NoNewGuid = True
        For I = 0 To Dvw.Count - 1
            MutipleLinkID = New Guid(CStr(Dvw(I)("MutipleLinkID")))
            ' Fetch clears the properties but keeps the requested key even when the row is
            ' missing. Columns absent from Dvw, or NULL there, therefore take the cleared
            ' defaults, such as OneTabView True.
            If Not Fetch(MutipleLinkID) Then
                If FieldExist("MutipleLinkID", Dvw) Then
                    If Not IsDBNull(Dvw(I)("MutipleLinkID")) Then
                        MutipleLinkID = New Guid(CStr(Dvw(I)("MutipleLinkID")))
                    End If
                End If
                If FieldExist("Name", Dvw) Then
                    If Not IsDBNull(Dvw(I)("Name")) Then
                        Name = Dvw(I)("Name")
                    End If
                End If
                If FieldExist("Description", Dvw) Then
                    If Not IsDBNull(Dvw(I)("Description")) Then
                        Description = Dvw(I)("Description")
                    End If
                End If
                If FieldExist("GroupID", Dvw) Then
                    If Not IsDBNull(Dvw(I)("GroupID")) Then
                        GroupID = New Guid(CStr(Dvw(I)("GroupID")))
                    End If
                End If
                If FieldExist("PrivateItem", Dvw) Then
                    If Not IsDBNull(Dvw(I)("PrivateItem")) Then
                        PrivateItem = Dvw(I)("PrivateItem")
                    End If
                End If
                If FieldExist("UserID", Dvw) Then
                    If Not IsDBNull(Dvw(I)("UserID")) Then
                        UserID = New Guid(CStr(Dvw(I)("UserID")))
                    End If
                End If
                ' An imported row with DefaultValue True makes AddNew clear the flag on all
                ' existing rows through DefaultRestore.
                If FieldExist("DefaultValue", Dvw) Then
                    If Not IsDBNull(Dvw(I)("DefaultValue")) Then
                        DefaultValue = Dvw(I)("DefaultValue")
                    End If
                End If
                ' Sequence is copied, but AddNew replaces it with the next sequence from
                ' GetNewSequence.
                If FieldExist("Sequence", Dvw) Then
                    If Not IsDBNull(Dvw(I)("Sequence")) Then
                        Sequence = Dvw(I)("Sequence")
                    End If
                End If
                If FieldExist("RemoveTabs", Dvw) Then
                    If Not IsDBNull(Dvw(I)("RemoveTabs")) Then
                        RemoveTabs = Dvw(I)("RemoveTabs")
                    End If
                End If
                If FieldExist("OneTabView", Dvw) Then
                    If Not IsDBNull(Dvw(I)("OneTabView")) Then
                        OneTabView = Dvw(I)("OneTabView")
                    End If
                End If
                If FieldExist("OneTabItems", Dvw) Then
                    If Not IsDBNull(Dvw(I)("OneTabItems")) Then
                        OneTabItems = Dvw(I)("OneTabItems")
                    End If
                End If
                If FieldExist("FitOnePage", Dvw) Then
                    If Not IsDBNull(Dvw(I)("FitOnePage")) Then
                        FitOnePage = Dvw(I)("FitOnePage")
                    End If
                End If
                If FieldExist("LinksSameTab", Dvw) Then
                    If Not IsDBNull(Dvw(I)("LinksSameTab")) Then
                        LinksSameTab = Dvw(I)("LinksSameTab")
                    End If
                End If
                If FieldExist("ImageBlock", Dvw) Then
                    If Not IsDBNull(Dvw(I)("ImageBlock")) Then
                        ImageBlock = Dvw(I)("ImageBlock")
                    End If
                End If
                ' AddNew also runs CheckData, so a row whose Name is longer than 50 characters is
                ' not inserted. The Boolean result is not checked, and the loop continues.
                AddNew()
            End If
        Next
        NoNewGuid = False
    End Function
    ''' <summary>
    ''' Compares names case-insensitively against the underlying table's columns, so "name" matches
    ''' a column called Name.
    ''' </summary>
    Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        Dim I As Integer
        For I = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns(I).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' When True, AddNew inserts the current MutipleLinkID instead of generating one.
    ''' ImportDataView sets it for the duration of its loop.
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
