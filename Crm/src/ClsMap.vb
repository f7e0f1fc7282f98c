' Keeps one row of the Map table in memory and moves it to and from the database through OleDb,
' together with list and group queries over the same table. Fetch clears the fields and then fills
' them from one row. CheckData validates the fields, and then Update or AddNew writes them back.
' GetListMap builds the joined list and caches it, and DvwMap, FetchFirst and GetNewSequence read
' from that cache. Each database method opens through OpenConnection and ends with
' Closeconnection; together they decide whether the instance owns its own connection or takes one
' from ClsGlobal. ClsGlobal.IsSqlServer chooses between "@Name" and "?" placeholders, but the
' parameters are always added in the same order as the placeholders appear.
Imports System.Data.OleDb
Imports CommonLib

Public Class ClsMap
	Public XmlFileName As String
	''' <summary>
	''' Cache of the last list loaded by GetListMap. DvwMap and GetNewSequence read it, and
	''' ResetList refills it.
	''' </summary>
	Private GlDataView As DataView
	Private _MapID As Guid
	Private _Name As String = ""
	Private _Map As String = ""
	Private _SpecialMapID As Long
	Private _UseSpecialMap As Boolean
	Private _Description As String = ""
	Private _GroupID As Guid
	Private _NeverClose As Boolean
	Private _PrivateItem As Boolean
	Private _UserID As Guid
	Private _Sequence As Long
	Private _WidthTab As Long
	Private _ImageBlock As String = ""
	Private _Hidden As Boolean
	''' <summary>
	''' Starts as an unopened connection. OpenConnection replaces it, either with a new owned
	''' connection or with one from ClsGlobal.GetConnection.
	''' </summary>
	Public SqlConnection As New OleDb.OleDbConnection
	Public ErrorMessage As String
	Public TheConnectionString As String
	Private _ConnectionStringDatabase As String = ""
	''' <summary>
	''' When True, this instance opens and closes its own connection. OpenConnection also sets it
	''' for any connection string containing "Server=tcp", and it never resets it.
	''' </summary>
	Private _forcenew As Boolean
	''' <summary>
	''' When not empty, it replaces the default joined SELECT in GetListMap. Criteria and the
	''' non-administrator filter are still applied to it.
	''' </summary>
	Private _SqlSpecial As String = ""

	Public Property ConnectionStringDatabase() As String
		Get
			Return _ConnectionStringDatabase
		End Get
		Set(ByVal Value As String)
			_ConnectionStringDatabase = Value
		End Set
	End Property

	''' <summary>
	''' The fore flag forces a private connection. An empty connection string makes OpenConnection
	''' fall back to ClsGlobal.GetConnectionString.
	''' </summary>
	Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
		_forcenew = fore
		_ConnectionStringDatabase = ConnectionString
	End Sub
	Sub New(ByVal ConnectionString As String)
		_ConnectionStringDatabase = ConnectionString
	End Sub
	Sub New()
	End Sub
	''' <summary>
	''' Returns True as soon as the table has at least one row. Any exception, including a failure
	''' to connect, yields False. If no table comes back, the result stays at its default of False.
	''' </summary>
	Public Function HasItems() As Boolean
		Try
			OpenConnection()
			Dim SqlComm As New OleDbCommand
			Dim SqlDat As OleDbDataAdapter
			Dim DstData As DataSet
			Dim DvwData As DataView
			SqlComm.Connection = SqlConnection
			SqlComm.CommandType = CommandType.Text
			SqlComm.CommandText = "Select Top 1 MapID from Map"
			SqlDat = New OleDb.OleDbDataAdapter(SqlComm)
			DstData = New DataSet
			SqlDat.Fill(DstData)
			If DstData.Tables.Count > 0 Then
				DvwData = DstData.Tables(0).DefaultView
				If DvwData.Count > 0 Then HasItems = True Else HasItems = False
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
	''' Returns the Map rows with the MapSpecial name and the group name added by two left joins, so
	''' maps with no match still appear. The result is also stored in GlDataView. A fill failure
	''' closes the connection and rethrows the exception.
	''' </summary>
	Public Function GetListMap(Optional ByVal Criteria As String = "") As DataView
		OpenConnection()
		Dim SqlComm As New OleDbCommand
		Dim DvwMap As DataView = Nothing
		Dim SqlDat As OleDb.OleDbDataAdapter
		Dim Sql As String
		Dim DstData As DataSet
		SqlComm.Connection = SqlConnection
		SqlComm.CommandType = CommandType.Text
		If SqlSpecial = "" Then
			Sql = "Select  Map.* "
            Sql += ", MapSpecial.NameSpecialMap as MapSpecialNameSpecialMap "
            Sql += ", Groups.GroupName as GroupsGroupName "
            Sql += " From ( Map "
            Sql += " left join  MapSpecial on Map.SpecialMapID = MapSpecial.MapSpecialID "
            Sql += ") "
			Sql += " left join  Groups on Map.GroupID = Groups.GroupID "
		Else
			Sql = SqlSpecial
		End If
		' Criteria is appended as a raw WHERE clause, so the caller supplies valid SQL text. For
		' example, "Map.Hidden = False" gives "... Where Map.Hidden = False".
		If Criteria <> "" Then
			Sql = Sql & " Where " & Criteria
		End If
		' For non-administrators, the statement is passed through ClsCriteria keyed on Map.MapID,
		' and its SqlOutput replaces the SQL.
		If Not User.Administrator Then
			Dim clscrit As New ClsCriteria(Sql)
			clscrit.AddWhere("Map", "MapID")
			Sql = clscrit.SqlOutput
		End If
		' The SQL goes through ClsGlobal.AdaptSql only when this instance targets a database other
		' than ClsGlobal.ConnectionDatabase.
		If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then SqlComm.CommandText = Sql Else SqlComm.CommandText = ClsGlobal.AdaptSql(Sql)
		SqlDat = New OleDb.OleDbDataAdapter(SqlComm)
		DstData = New DataSet
		Try
			SqlDat.Fill(DstData)
		Catch
			Closeconnection()
			Throw
		End Try
		If DstData.Tables.Count > 0 Then
			DvwMap = DstData.Tables(0).DefaultView
		End If
		GlDataView = DvwMap
		GetListMap = DvwMap
		Closeconnection()
	End Function
	''' <summary>
	''' Closes only an owned connection (_forcenew). A connection from ClsGlobal.GetConnection is
	''' left as it is.
	''' </summary>
	Public Function Closeconnection()
		If _forcenew Then If SqlConnection.State = ConnectionState.Open Then SqlConnection.Close()
	End Function
	''' <summary>
	''' Chooses the connection mode before each query. For example, a string containing
	''' "server=TCP:host" matches the upper-cased test, so _forcenew becomes True. From then on each
	''' call opens a fresh connection unless the current one is already open.
	''' </summary>
	Private Sub OpenConnection()
		Dim tmpConnection As String
		If ConnectionStringDatabase = "" Then tmpConnection = ClsGlobal.GetConnectionString() Else tmpConnection = ConnectionStringDatabase
		If InStr(1, tmpConnection.ToUpper, "Server=tcp".ToUpper) <> 0 Then _forcenew = True
		If _forcenew Then
			If SqlConnection.State <> System.Data.ConnectionState.Open Then
				SqlConnection = New OleDb.OleDbConnection()
				' Stores the global string the first time, so later calls on this instance reuse
				' the same database.
				If ConnectionStringDatabase = "" Then ConnectionStringDatabase = ClsGlobal.GetConnectionString()
				SqlConnection.ConnectionString = ConnectionStringDatabase
				SqlConnection.Open()
			End If
		Else
			If ConnectionStringDatabase <> "" Then SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase) Else SqlConnection = ClsGlobal.GetConnection()
		End If
	End Sub
	''' <summary>
	''' Validates first and returns False without touching the database when CheckData fails;
	''' ErrorMessage then holds the reason. Only OleDbException is caught and turned into False with
	''' ErrorMessage. Any other exception propagates to the caller.
	''' </summary>
	Public Function Update() As Boolean
		If Not CheckData() Then Return False
		DefaultRestore()
		Try
			Dim ClsCrpt As New CryptoCore
			OpenConnection()
			Dim Sql As String = "Update Map Set"
			If ClsGlobal.IsSqlServer = False Then
				Sql &= "[Name] = @Name,"
				Sql &= "[Map] = @Map,"
				Sql &= "[SpecialMapID] = @SpecialMapID,"
				Sql &= "[UseSpecialMap] = @UseSpecialMap,"
				Sql &= "[Description] = @Description,"
				Sql &= "[GroupID] = @GroupID,"
				Sql &= "[NeverClose] = @NeverClose,"
				Sql &= "[PrivateItem] = @PrivateItem,"
				Sql &= "[UserID] = @UserID,"
				Sql &= "[Sequence] = @Sequence,"
				Sql &= "[WidthTab] = @WidthTab,"
				Sql &= "[ImageBlock] = @ImageBlock,"
				Sql &= "[Hidden] = @Hidden"
			Else
				Sql &= "[Name] = ?,"
				Sql &= "[Map] = ?,"
				Sql &= "[SpecialMapID] = ?,"
				Sql &= "[UseSpecialMap] = ?,"
				Sql &= "[Description] = ?,"
				Sql &= "[GroupID] = ?,"
				Sql &= "[NeverClose] = ?,"
				Sql &= "[PrivateItem] = ?,"
				Sql &= "[UserID] = ?,"
				Sql &= "[Sequence] = ?,"
				Sql &= "[WidthTab] = ?,"
				Sql &= "[ImageBlock] = ?,"
				Sql &= "[Hidden] = ?"
			End If
			If ClsGlobal.IsSqlServer = False Then Sql &= " Where [MapID] = @MapID" Else Sql &= " Where [MapID] = ?"

			Dim strSql As String = Sql
			' OleDb binds parameters by position, so every Add below must follow the column order
			' of the SET list and end with MapID for the WHERE clause. Adding or reordering a
			' column means changing both lists together.
			Dim sqlComm As New OleDbCommand(strSql, SqlConnection)
			sqlComm.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
			sqlComm.Parameters("Name").Size = 50
			' Empty strings are written as DBNull, so a blank Name is stored as NULL rather than
			' "". Fetch then leaves it at the "" set by Clear.
			If Me.Name <> "" Then
				sqlComm.Parameters("Name").Value = Me.Name
			Else : sqlComm.Parameters("Name").Value = DBNull.Value
			End If
			sqlComm.Parameters.Add(New OleDb.OleDbParameter("Map", OleDb.OleDbType.VarWChar))
			sqlComm.Parameters("Map").Size = 250
			If Me.Map <> "" Then
				sqlComm.Parameters("Map").Value = Me.Map
			Else : sqlComm.Parameters("Map").Value = DBNull.Value
			End If
			sqlComm.Parameters.Add(New OleDb.OleDbParameter("SpecialMapID", OleDb.OleDbType.Integer))
			sqlComm.Parameters("SpecialMapID").Value = Me.SpecialMapID
			sqlComm.Parameters.Add(New OleDb.OleDbParameter("UseSpecialMap", OleDb.OleDbType.Boolean))
			sqlComm.Parameters("UseSpecialMap").Value = Me.UseSpecialMap
			sqlComm.Parameters.Add(New OleDb.OleDbParameter("Description", OleDb.OleDbType.VarWChar))
			sqlComm.Parameters("Description").Size = 0
			If Me.Description <> "" Then
				sqlComm.Parameters("Description").Value = Me.Description
			Else : sqlComm.Parameters("Description").Value = DBNull.Value
			End If
			sqlComm.Parameters.Add(New OleDb.OleDbParameter("GroupID", OleDb.OleDbType.Guid, 8, "GroupID"))
			sqlComm.Parameters("GroupID").Value = Me.GroupID
			sqlComm.Parameters.Add(New OleDb.OleDbParameter("NeverClose", OleDb.OleDbType.Boolean))
			sqlComm.Parameters("NeverClose").Value = Me.NeverClose
			sqlComm.Parameters.Add(New OleDb.OleDbParameter("PrivateItem", OleDb.OleDbType.Boolean))
			sqlComm.Parameters("PrivateItem").Value = Me.PrivateItem
			sqlComm.Parameters.Add(New OleDb.OleDbParameter("UserID", OleDb.OleDbType.Guid, 8, "UserID"))
			sqlComm.Parameters("UserID").Value = Me.UserID
			sqlComm.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
			sqlComm.Parameters("Sequence").Value = Me.Sequence
			sqlComm.Parameters.Add(New OleDb.OleDbParameter("WidthTab", OleDb.OleDbType.Integer))
			sqlComm.Parameters("WidthTab").Value = Me.WidthTab
			sqlComm.Parameters.Add(New OleDb.OleDbParameter("ImageBlock", OleDb.OleDbType.VarWChar))
			sqlComm.Parameters("ImageBlock").Size = 255
			If Me.ImageBlock <> "" Then
				sqlComm.Parameters("ImageBlock").Value = Me.ImageBlock
			Else : sqlComm.Parameters("ImageBlock").Value = DBNull.Value
			End If
			sqlComm.Parameters.Add(New OleDb.OleDbParameter("Hidden", OleDb.OleDbType.Boolean))
			sqlComm.Parameters("Hidden").Value = Me.Hidden
			sqlComm.Parameters.Add(New OleDb.OleDbParameter("MapID", OleDb.OleDbType.Guid, 8, "MapID"))
			sqlComm.Parameters("MapID").Value = Me.MapID
			sqlComm.ExecuteNonQuery()
			Update = True
		Catch ex As OleDb.OleDbException
			Update = False
			ErrorMessage = ex.Message
		End Try
		Closeconnection()
	End Function
	''' <summary>
	''' Inserts the current fields as a new row. MapID is generated unless NoNewGuid is set, and
	''' Sequence is always replaced by the next value. The statement runs outside the Try, so a
	''' failure while building the command propagates, while an OleDbException from the execute
	''' returns False.
	''' </summary>
	Public Function AddNew() As Boolean
		If Not CheckData() Then Return False
		DefaultRestore()
		Dim ClsCrpt As New CryptoCore
		OpenConnection()
		' GetNewSequence reloads the list through GetListMap and then calls Closeconnection. The
		' second OpenConnection is therefore needed, because an owned connection may have been
		' closed before the insert runs.
		Sequence = GetNewSequence()
		OpenConnection()
		Dim strSql As String
		Dim Sql As String = "Insert Into Map (  [MapID],  [Name],  [Map],  [SpecialMapID],  [UseSpecialMap],  [Description],  [GroupID],  [NeverClose],  [PrivateItem],  [UserID],  [Sequence],  [WidthTab],  [ImageBlock],  [Hidden])"
		If ClsGlobal.IsSqlServer = False Then Sql &= "Values ( @MapID ,  @Name ,  @Map ,  @SpecialMapID ,  @UseSpecialMap ,  @Description ,  @GroupID ,  @NeverClose ,  @PrivateItem ,  @UserID ,  @Sequence ,  @WidthTab ,  @ImageBlock ,  @Hidden )" Else Sql &= "Values ( ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?)"
		strSql = Sql
		Dim sqlComm As New OleDbCommand(strSql, SqlConnection)
		sqlComm.Parameters.Add(New OleDb.OleDbParameter("MapID", OleDb.OleDbType.Guid, 8, "MapID"))
		' During an import, NoNewGuid keeps the incoming MapID. Otherwise a new Guid is written to
		' the row and also stored in Me.MapID, so the caller can Fetch or Delete the new row
		' afterwards.
		If NoNewGuid Then
			sqlComm.Parameters("MapID").Value = Me.MapID
		Else
			Dim gdmapid As System.Guid = System.Guid.NewGuid()
			sqlComm.Parameters("MapID").Value = gdmapid
			Me.MapID = gdmapid
		End If
		sqlComm.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
		sqlComm.Parameters("Name").Size = 50
		If Me.Name <> "" Then
			sqlComm.Parameters("Name").Value = Me.Name
		Else : sqlComm.Parameters("Name").Value = DBNull.Value
		End If
		sqlComm.Parameters.Add(New OleDb.OleDbParameter("Map", OleDb.OleDbType.VarWChar))
		sqlComm.Parameters("Map").Size = 250
		If Me.Map <> "" Then
			sqlComm.Parameters("Map").Value = Me.Map
		Else : sqlComm.Parameters("Map").Value = DBNull.Value
		End If
		sqlComm.Parameters.Add(New OleDb.OleDbParameter("SpecialMapID", OleDb.OleDbType.Integer))
		sqlComm.Parameters("SpecialMapID").Value = Me.SpecialMapID
		sqlComm.Parameters.Add(New OleDb.OleDbParameter("UseSpecialMap", OleDb.OleDbType.Boolean))
		sqlComm.Parameters("UseSpecialMap").Value = Me.UseSpecialMap
		sqlComm.Parameters.Add(New OleDb.OleDbParameter("Description", OleDb.OleDbType.VarWChar))
		sqlComm.Parameters("Description").Size = 0
		If Me.Description <> "" Then
			sqlComm.Parameters("Description").Value = Me.Description
		Else : sqlComm.Parameters("Description").Value = DBNull.Value
		End If
		sqlComm.Parameters.Add(New OleDb.OleDbParameter("GroupID", OleDb.OleDbType.Guid, 8, "GroupID"))
		sqlComm.Parameters("GroupID").Value = Me.GroupID
		sqlComm.Parameters.Add(New OleDb.OleDbParameter("NeverClose", OleDb.OleDbType.Boolean))
		sqlComm.Parameters("NeverClose").Value = Me.NeverClose
		sqlComm.Parameters.Add(New OleDb.OleDbParameter("PrivateItem", OleDb.OleDbType.Boolean))
		sqlComm.Parameters("PrivateItem").Value = Me.PrivateItem
		sqlComm.Parameters.Add(New OleDb.OleDbParameter("UserID", OleDb.OleDbType.Guid, 8, "UserID"))
		sqlComm.Parameters("UserID").Value = Me.UserID
		sqlComm.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
		sqlComm.Parameters("Sequence").Value = Me.Sequence
		sqlComm.Parameters.Add(New OleDb.OleDbParameter("WidthTab", OleDb.OleDbType.Integer))
		sqlComm.Parameters("WidthTab").Value = Me.WidthTab
		sqlComm.Parameters.Add(New OleDb.OleDbParameter("ImageBlock", OleDb.OleDbType.VarWChar))
		sqlComm.Parameters("ImageBlock").Size = 255
		If Me.ImageBlock <> "" Then
			sqlComm.Parameters("ImageBlock").Value = Me.ImageBlock
		Else : sqlComm.Parameters("ImageBlock").Value = DBNull.Value
		End If
		sqlComm.Parameters.Add(New OleDb.OleDbParameter("Hidden", OleDb.OleDbType.Boolean))
		sqlComm.Parameters("Hidden").Value = Me.Hidden
		Try
			sqlComm.ExecuteNonQuery()
			AddNew = True
		Catch exSql As OleDb.OleDbException
			Dim tmp1 As String = exSql.Message()
			AddNew = False
			ErrorMessage = exSql.Message
		End Try
		Closeconnection()
	End Function
	''' <summary>
	''' Loads the row with the given MapID into the properties. It returns True only when exactly
	''' one row matches; zero rows give False. Clear runs first, so any column that is NULL keeps
	''' its cleared default instead of a value from an earlier record.
	''' </summary>
	Public Function Fetch(ByVal MapID As Guid) As Boolean
		Try
			Dim Sql As String
			Clear()
			OpenConnection()
			Dim SqlComm As New OleDbCommand
			SqlComm.Connection = SqlConnection
			SqlComm.CommandType = CommandType.Text
			' _MapID takes the requested id before the query, so the property holds it even when
			' no row is found.
			Me._MapID = MapID
			If ClsGlobal.IsSqlServer = False Then Sql = "Select * From Map where 		MapID = @MapID" Else Sql = "Select * From Map where 		MapID = ?"
			SqlComm = New OleDbCommand(Sql, SqlConnection)
			SqlComm.Parameters.Add(New OleDb.OleDbParameter("MapID", OleDb.OleDbType.Guid, 8, "MapID"))
			SqlComm.Parameters("MapID").Value = MapID
			Dim SqlDat As New OleDb.OleDbDataAdapter(SqlComm)
			Dim DstData As New DataSet
			SqlDat.Fill(DstData)
			If DstData.Tables.Count > 0 Then
				Dim DvwData As DataView = DstData.Tables(0).DefaultView
				If DvwData.Count = 1 Then
					If Not IsDBNull(DvwData(0)("MapID")) Then
						' The value goes through GuidConverter and its text form, so the same code
						' works whether the provider returns a Guid or a string for the column.
						Dim tmpGuid As ComponentModel.GuidConverter = New ComponentModel.GuidConverter()
						MapID = (New Guid(tmpGuid.ConvertToString(DvwData(0)("MapID"))))
					End If
					If Not IsDBNull(DvwData(0)("Name")) Then Me.Name = Convert.ToString(DvwData(0)("Name"))
					If Not IsDBNull(DvwData(0)("Map")) Then Me.Map = Convert.ToString(DvwData(0)("Map"))
					If Not IsDBNull(DvwData(0)("SpecialMapID")) Then Me.SpecialMapID = Convert.ToInt32(DvwData(0)("SpecialMapID"))
					If Not IsDBNull(DvwData(0)("UseSpecialMap")) Then Me.UseSpecialMap = Convert.ToBoolean(DvwData(0)("UseSpecialMap"))
					If Not IsDBNull(DvwData(0)("Description")) Then Me.Description = Convert.ToString(DvwData(0)("Description"))
					If Not IsDBNull(DvwData(0)("GroupID")) Then
						Dim tmpGuid As ComponentModel.GuidConverter = New ComponentModel.GuidConverter()
						Me.GroupID = (New Guid(tmpGuid.ConvertToString(DvwData(0)("GroupID"))))
					End If
					If Not IsDBNull(DvwData(0)("NeverClose")) Then Me.NeverClose = Convert.ToBoolean(DvwData(0)("NeverClose"))
					If Not IsDBNull(DvwData(0)("PrivateItem")) Then Me.PrivateItem = Convert.ToBoolean(DvwData(0)("PrivateItem"))
					If Not IsDBNull(DvwData(0)("UserID")) Then
						Dim tmpGuid As ComponentModel.GuidConverter = New ComponentModel.GuidConverter()
						Me.UserID = (New Guid(tmpGuid.ConvertToString(DvwData(0)("UserID"))))
					End If
					If Not IsDBNull(DvwData(0)("Sequence")) Then Me.Sequence = Convert.ToInt32(DvwData(0)("Sequence"))
					If Not IsDBNull(DvwData(0)("WidthTab")) Then Me.WidthTab = Convert.ToInt32(DvwData(0)("WidthTab"))
					If Not IsDBNull(DvwData(0)("ImageBlock")) Then Me.ImageBlock = Convert.ToString(DvwData(0)("ImageBlock"))
					If Not IsDBNull(DvwData(0)("Hidden")) Then Me.Hidden = Convert.ToBoolean(DvwData(0)("Hidden"))
					Dim ClsCrpt As New CryptoCore
					Fetch = True
				Else
					Fetch = False
				End If
			End If
		Catch ex As OleDb.OleDbException
			ErrorMessage = ex.Message
			Fetch = False
		End Try
		Closeconnection()
	End Function
	Public Sub DefaultRestore()
	End Sub
	''' <summary>
	''' The limits match the parameter sizes used in Update and AddNew: 50 for Name, 250 for Map and
	''' 255 for ImageBlock. Description is not length-checked. Only the first failing field is
	''' reported in ErrorMessage.
	''' </summary>
	Public Function CheckData() As Boolean
		If Name.Length > 50 Then
			ErrorMessage = "Name can have maximum 50 characters"
			Return False
		End If
		If Map.Length > 250 Then
			ErrorMessage = "Map can have maximum 250 characters"
			Return False
		End If
		If ImageBlock.Length > 255 Then
			ErrorMessage = "ImageBlock can have maximum 255 characters"
			Return False
		End If
		Return True
	End Function
	Public Property MapID() As Guid
		Get
			Return _MapID
		End Get
		Set(ByVal Value As Guid)
			_MapID = Value
		End Set
	End Property
	Public Property Name() As String
		Get
			' The string getters turn Nothing into "", so the <> "" tests and the .Length checks
			' in CheckData do not throw after a Nothing was assigned.
			If _Name Is Nothing Then _Name = ""
			Return _Name
		End Get
		Set(ByVal Value As String)
			_Name = Value
		End Set
	End Property
	Public Property Map() As String
		Get
			If _Map Is Nothing Then _Map = ""
			Return _Map
		End Get
		Set(ByVal Value As String)
			_Map = Value
		End Set
	End Property
	Public Property SpecialMapID() As Long
		Get
			Return _SpecialMapID
		End Get
		Set(ByVal Value As Long)
			_SpecialMapID = Value
		End Set
	End Property
	Public Property UseSpecialMap() As Boolean
		Get
			Return _UseSpecialMap
		End Get
		Set(ByVal Value As Boolean)
			_UseSpecialMap = Value
		End Set
	End Property
	Public Property Description() As String
		Get
			If _Description Is Nothing Then _Description = ""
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
	Public Property NeverClose() As Boolean
		Get
			Return _NeverClose
		End Get
		Set(ByVal Value As Boolean)
			_NeverClose = Value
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
	Public Property Sequence() As Long
		Get
			Return _Sequence
		End Get
		Set(ByVal Value As Long)
			_Sequence = Value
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
			If _ImageBlock Is Nothing Then _ImageBlock = ""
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
	Public Function BeforeUpdate() As Boolean
		Dim Res As Boolean = True
		Return Res
	End Function
	''' <summary>
	''' Removes every row of Map with no filter. It returns False, with ErrorMessage set, only on an
	''' OleDbException.
	''' </summary>
	Public Function DeleteAll() As Boolean
		Try
			Dim Sql As String
			OpenConnection()
			Sql = "Delete From Map "
			Dim SqlComm As New OleDbCommand(Sql, SqlConnection)
			SqlComm.ExecuteNonQuery()
			DeleteAll = True
		Catch ex As OleDb.OleDbException
			DeleteAll = False
			ErrorMessage = ex.Message
		End Try
		Closeconnection()
	End Function
	''' <summary>
	''' Deletes the row whose id is in the MapID property at call time, so Fetch or set MapID before
	''' calling it.
	''' </summary>
	Public Function Delete() As Boolean
		Try
			OpenConnection()
			Dim Sql As String
			Sql = "Delete From Map Where "
			If ClsGlobal.IsSqlServer = False Then Sql &= " MapID = @MapID" Else Sql &= " MapID = ?"
			Dim SqlComm As New OleDbCommand(Sql, SqlConnection)
			SqlComm.Parameters.Add(New OleDb.OleDbParameter("MapID", OleDb.OleDbType.Guid, 8, "MapID"))
			SqlComm.Parameters("MapID").Value = MapID
			SqlComm.ExecuteNonQuery()
			Delete = True
		Catch ex As OleDb.OleDbException
			Delete = False
			ErrorMessage = ex.Message
		End Try
		Closeconnection()
	End Function
	''' <summary>
	''' Reads MAX(MapID) and converts it with Convert.ToInt32. Every exception is swallowed, and the
	''' result is then left at 0.
	''' </summary>
	Private Function GetNewId() As Long
		Try
			OpenConnection()
			Dim SqlComm As New OleDbCommand
			SqlComm.Connection = SqlConnection
			SqlComm.CommandType = CommandType.Text
			Dim Sql As String = "Select Max(MapID) as MaxID From Map"
			SqlComm = New OleDbCommand(Sql, SqlConnection)
			Dim SqlDat As New OleDb.OleDbDataAdapter(SqlComm)
			Dim DstData As New DataSet
			SqlDat.Fill(DstData)
			If DstData.Tables.Count > 0 Then
				Dim DvwData As DataView = DstData.Tables(0).DefaultView
				If DvwData.Count = 1 Then
					GetNewId = Convert.ToInt32(DvwData(0)("MaxID"))
				Else
					GetNewId = 0
				End If
			End If
		Catch
		End Try
		Closeconnection()
	End Function
	''' <summary>
	''' Uses the cached list, loading it if needed. If the list is empty, it sets default values and
	''' inserts the current fields as a new row, so a record exists afterwards. Otherwise it fetches
	''' the first row of the list as it is currently sorted.
	''' </summary>
	Public Function FetchFirst() As Boolean
		If DvwMap.Count = 0 Then
			GetDefaulValues()
			FetchFirst = AddNew()
		Else
			FetchFirst = Fetch(New Guid(DvwMap(0)("MapID").ToString))
		End If
	End Function
	''' <summary>
	''' Zeroes the numeric columns. Clear calls it last, and FetchFirst calls it before inserting.
	''' </summary>
	Public Sub GetDefaulValues()
		Me.SpecialMapID = Convert.ToInt32(0)
		Me.Sequence = Convert.ToInt32(0)
		Me.WidthTab = Convert.ToInt32(0)
	End Sub
	''' <summary>
	''' Resets every property to its empty value (Guid.Empty, "", 0, False). Fetch calls it so that
	''' stale values from a previously loaded record do not survive.
	''' </summary>
	Public Sub Clear()
		Me.MapID = System.Guid.Empty
		Me.Name = ""
		Me.Map = ""
		Me.SpecialMapID = 0
		Me.UseSpecialMap = False
		Me.Description = ""
		Me.GroupID = System.Guid.Empty
		Me.NeverClose = False
		Me.PrivateItem = False
		Me.UserID = System.Guid.Empty
		Me.Sequence = 0
		Me.WidthTab = 0
		Me.ImageBlock = ""
		Me.Hidden = False
		GetDefaulValues()
	End Sub
	Public Sub SaveAll()
	End Sub
	Public Sub ResetList()
		GlDataView = GetListMap
	End Sub

	''' <summary>
	''' Loads the list on first read and returns the cached GlDataView after that. Assignments are
	''' not stored; the setter only shows a message box.
	''' </summary>
	Public Property DvwMap() As DataView
		Get
			If GlDataView Is Nothing Then GlDataView = GetListMap
			Return GlDataView
		End Get
		Set(ByVal Value As DataView)
			MsgBox("Unexpected")
		End Set
	End Property
	''' <summary>
	''' Returns one more than the highest Sequence in the freshly reloaded list, or 1 when the list
	''' is empty. For example, sequences 3, 7 and 5 sort to 3, 5, 7, so the last is 7 and the result
	''' is 8. For non-administrators, the list is the filtered one from GetListMap. Sorting changes
	''' the Sort of the cached view that DvwMap returns. Any exception is shown in a message box,
	''' and the result is left at 0.
	''' </summary>
	Private Function GetNewSequence() As Long
		Try
			ResetList()
			OpenConnection()
			If GlDataView.Count = 0 Then
				GetNewSequence = 1
				Exit Try
			End If
			GlDataView.Sort = "Sequence"
			GetNewSequence = Convert.ToInt64(GlDataView(GlDataView.Count - 1)("Sequence"))
			GetNewSequence = GetNewSequence + 1
		Catch ex As Exception
			MsgBox(ex.Message)
		End Try
		Closeconnection()
	End Function
	''' <summary>
	''' Returns True when at least one Map row has exactly this Name. A Nothing argument is searched
	''' as "". Any exception is swallowed, and the result is then False.
	''' </summary>
	Public Function ExistsName(ByVal Name As String) As Boolean
		Try
			OpenConnection()
			Dim SqlComm As New OleDbCommand
			SqlComm.Connection = SqlConnection
			SqlComm.CommandType = CommandType.Text
			Dim Sql As String
			If ClsGlobal.IsSqlServer = False Then Sql = "Select [Name] From Map where Name = @Name" Else Sql = "Select [Name] From Map where Name = ?"
			SqlComm = New OleDbCommand(Sql, SqlConnection)
			SqlComm.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
			SqlComm.Parameters("Name").Value = If(Name, "")
			Dim SqlDat As New OleDb.OleDbDataAdapter(SqlComm)
			Dim DstData As New DataSet
			SqlDat.Fill(DstData)
			If DstData.Tables(0).Rows.Count > 0 Then
				Return True
			Else
				Return False
			End If
		Catch
		End Try
		Closeconnection()
	End Function
	''' <summary>
	''' Returns the distinct names of the groups that have maps, in the order of their first map by
	''' Sequence. For example, groups A, B, A ordered by Sequence give A, B. The inner join skips
	''' maps without a matching group, and NoHidden keeps only maps with Hidden = False.
	''' </summary>
	Public Function GrGroupName(NoHidden As Boolean) As List(Of String)
		OpenConnection()
		Dim SqlComm As New OleDbCommand
		Dim DvwMap As DataView
        Dim ht As New Hashtable
        GrGroupName = New List(Of String)
		SqlComm.Connection = SqlConnection
		SqlComm.CommandType = CommandType.Text
		Dim Sql As String = " Select GroupName From   Map inner join Groups on Map.GroupID = Groups.GroupID "
		If NoHidden Then Sql += " where Hidden = False "
		Sql += " order by Sequence "
		Sql = ClsGlobal.AdaptSql(Sql)
		SqlComm = New OleDbCommand(Sql, SqlConnection)
		Dim SqlDat As New OleDb.OleDbDataAdapter(SqlComm)
		Dim DstData As New DataSet
		SqlDat.Fill(DstData)
		If DstData.Tables.Count > 0 Then
			DvwMap = DstData.Tables(0).DefaultView
			Dim i As Integer
			For i = 0 To DvwMap.Count - 1
				If Not IsDBNull(DvwMap(i)("GroupName")) AndAlso Not GrGroupName.Contains(CType(DvwMap(i)("GroupName"), String)) Then
					GrGroupName.Add(CType(DvwMap(i)("GroupName"), String))
				End If
			Next i
		End If
		Closeconnection()
		Return GrGroupName
	End Function
	''' <summary>
	''' Returns one row per group that has at least one map, ordered by GroupName. With NoHidden,
	''' Hidden is part of the grouping and HAVING keeps only the False rows, so a group appears only
	''' if it has a visible map. If no table comes back, the result is Nothing.
	''' </summary>
	Public Function GetGroupName(ByVal NoHidden As Boolean) As DataView
		OpenConnection()
		Dim SqlComm As New OleDbCommand
		Dim DvwMapRet As DataView
		Dim htGroup As New Hashtable
		SqlComm.Connection = SqlConnection
		SqlComm.CommandType = CommandType.Text
		Dim Sql As String
		If NoHidden Then
			Sql = " Select Groups.GroupID, GroupName, hidden " _
				  & " From  Groups  "
			Sql += " Inner join  Map " _
					 & " on Map.GroupID = Groups.GroupID  Group by Groups.GroupID, GroupName  , hidden having hidden = false order by GroupName"
		Else
			Sql = " Select Groups.GroupID, GroupName" _
		  & " From  Groups  "
			Sql += " Inner join  Map " _
					 & " on Map.GroupID = Groups.GroupID  Group by Groups.GroupID, GroupName order by GroupName"
		End If
		Sql = ClsGlobal.AdaptSql(Sql)
		SqlComm = New OleDbCommand(Sql, SqlConnection)
		Dim SqlDat As New OleDb.OleDbDataAdapter(SqlComm)
		Dim DstData As New DataSet
		SqlDat.Fill(DstData)
		If DstData.Tables.Count > 0 Then
			DvwMapRet = DstData.Tables(0).DefaultView
		End If
		Closeconnection()
		Return DvwMapRet
	End Function


	''' <summary>
	''' Adds each imported row whose MapID is not already in the table. Rows that already exist are
	''' left untouched, not updated. NoNewGuid is set for the whole loop so that AddNew keeps the
	''' imported ids. Because Fetch clears the fields first, values from the previous row do not
	''' carry over. Columns that are missing from Dvw, or NULL, keep their cleared defaults.
	''' </summary>
	Public Function ImportDataView(Dvw As DataView)
		NoNewGuid = True
		Dim r As Integer
		For r = 0 To Dvw.Count - 1
			' The source view must have a MapID column whose value converts to a string Guid;
			' otherwise this line throws before any lookup.
			MapID = New Guid(CStr(Dvw(r)("MapID")))
			If Not Fetch(MapID) Then
				If FieldExist("MapID", Dvw) Then If Not IsDBNull(Dvw(r)("MapID")) Then MapID = New Guid(CStr(Dvw(r)("MapID")))
				If FieldExist("Name", Dvw) Then If Not IsDBNull(Dvw(r)("Name")) Then Name = CType(Dvw(r)("Name"), String)
				If FieldExist("Map", Dvw) Then If Not IsDBNull(Dvw(r)("Map")) Then Map = CType(Dvw(r)("Map"), String)
				If FieldExist("SpecialMapID", Dvw) Then If Not IsDBNull(Dvw(r)("SpecialMapID")) Then SpecialMapID = CType(Dvw(r)("SpecialMapID"), Long)
				If FieldExist("UseSpecialMap", Dvw) Then If Not IsDBNull(Dvw(r)("UseSpecialMap")) Then UseSpecialMap = CType(Dvw(r)("UseSpecialMap"), Boolean)
				If FieldExist("Description", Dvw) Then If Not IsDBNull(Dvw(r)("Description")) Then Description = CType(Dvw(r)("Description"), String)
				If FieldExist("GroupID", Dvw) Then If Not IsDBNull(Dvw(r)("GroupID")) Then GroupID = New Guid(CStr(Dvw(r)("GroupID")))
				If FieldExist("NeverClose", Dvw) Then If Not IsDBNull(Dvw(r)("NeverClose")) Then NeverClose = CType(Dvw(r)("NeverClose"), Boolean)
				If FieldExist("PrivateItem", Dvw) Then If Not IsDBNull(Dvw(r)("PrivateItem")) Then PrivateItem = CType(Dvw(r)("PrivateItem"), Boolean)
				If FieldExist("UserID", Dvw) Then If Not IsDBNull(Dvw(r)("UserID")) Then UserID = New Guid(CStr(Dvw(r)("UserID")))
				If FieldExist("Sequence", Dvw) Then If Not IsDBNull(Dvw(r)("Sequence")) Then Sequence = CType(Dvw(r)("Sequence"), Long)
				If FieldExist("WidthTab", Dvw) Then If Not IsDBNull(Dvw(r)("WidthTab")) Then WidthTab = CType(Dvw(r)("WidthTab"), Long)
				If FieldExist("ImageBlock", Dvw) Then If Not IsDBNull(Dvw(r)("ImageBlock")) Then ImageBlock = CType(Dvw(r)("ImageBlock"), String)
				If FieldExist("Hidden", Dvw) Then If Not IsDBNull(Dvw(r)("Hidden")) Then Hidden = CType(Dvw(r)("Hidden"), Boolean)
				AddNew()
			End If
		Next
		NoNewGuid = False
	End Function
	''' <summary>
	''' Matches column names without regard to case, so "mapid" finds a column named "MapID".
	''' Returns False for a view with no columns.
	''' </summary>
	Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
		Dim i As Integer
		For i = 0 To dvw.Table.Columns.Count - 1
			If Name.ToUpper = dvw.Table.Columns(i).ColumnName.ToUpper Then Return True
		Next
		Return False
	End Function
	Private _noNewguid As Boolean
	''' <summary>
	''' Read by AddNew. When True, the insert uses the existing MapID instead of a new Guid;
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
