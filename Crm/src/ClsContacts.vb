''' <summary>
''' Maps one row of the Contacts table onto properties and moves it to and from the database through
''' OleDb commands. Fetch loads a row by ContactID into the backing fields, AddNew and Update write
''' those fields back after CheckData passes, and Delete removes the row named by the current
''' ContactID. GetListContacts builds a joined list view that is cached in GlDataView and exposed
''' through DvwContacts; GetNewSequence and FetchFirst read that cache. Every data method calls
''' OpenConnection first and Closeconnection before it returns. Update, AddNew, Fetch, Delete and
''' DeleteAll turn OleDb errors into a False result with ErrorMessage set, while GetListContacts
''' closes the connection and rethrows.
''' </summary>
Public Class ClsContacts
	Public XmlFileName As String
	''' <summary>
	''' Cached list of contacts. GetListContacts stores each result here, DvwContacts fills it
	''' lazily, and ResetList and GetNewSequence reload it.
	''' </summary>
	Dim GlDataView As DataView
	''' <summary>
	''' Set by CheckData and by the OleDb error handlers. It is never cleared on success, so read it
	''' only after a method has returned False.
	''' </summary>
	Public ErrorMessage As String

	Dim _ContactID As Guid
	Dim _Name As String = ""
	Dim _Description As String = ""
	Dim _CloudWebSite As String = ""
	''' <summary>
	''' Held as Long, but Update and AddNew bind it as OleDbType.Integer and Fetch reads it with
	''' Convert.ToInt32, so values must fit in 32 bits.
	''' </summary>
	Dim _ViewWebCloud As Long
	Dim _Startpage As String = ""
	Dim _GroupId As Guid
	Dim _GuidSender As Guid
	Dim _GuidReceiver As Guid
	Dim _Sequence As Long
	Dim _ExcludeCloudWebsite As Boolean
	Dim _ImageBlock As String = ""

	''' <summary>
	''' Replaced on most OpenConnection calls: it is either a connection opened here when _forcenew
	''' is set, or the connection that GetConnection returns.
	''' </summary>
	Public SqlConnection As New OleDb.OleDbConnection
	Public TheConnectionString As String
	''' <summary>
	''' When this is empty, OpenConnection falls back to GetConnectionString.
	''' </summary>
	Dim _ConnectionStringDatabase As String = ""
	Public Property ConnectionStringDatabase() As String
		Get
			Return _ConnectionStringDatabase
		End Get
		Set(ByVal Value As String)
			_ConnectionStringDatabase = Value
		End Set
	End Property


#Region " Generic Methods and Properties "
	''' <summary>
	''' With fore True, each OpenConnection opens a private connection and each Closeconnection
	''' closes it.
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
	''' <summary>
	''' Selects at most one ContactID and returns True when a row comes back. If Fill returns no
	''' table, the result keeps its default of False, and any exception also gives False.
	''' </summary>
	Public Function HasItems() As Boolean
		Try
			Me.OpenConnection()
			Dim Command As New OleDb.OleDbCommand
			Command.Connection = Me.SqlConnection
			Command.CommandType = CommandType.Text
			Command.CommandText = "Select Top 1 ContactID from Contacts"
			Dim adapter As New OleDb.OleDbDataAdapter(Command)
			Dim MySet As New DataSet
			adapter.Fill(MySet)
			Dim MyView As DataView
			If MySet.Tables.Count > 0 Then
				MyView = MySet.Tables(0).DefaultView
				If MyView.Count > 0 Then
					HasItems = True
				Else
					HasItems = False
				End If
			End If
			Me.Closeconnection()

		Catch ex As Exception
			HasItems = False
			Me.Closeconnection()
		End Try
	End Function
	''' <summary>
	''' When False, Closeconnection leaves the connection open. OpenConnection also sets it to True
	''' for connection strings that contain Server=tcp, and it then stays True for later calls.
	''' </summary>
	Dim _forcenew As Boolean
	Dim _SqlSpecial As String = ""
	''' <summary>
	''' When set, this replaces the whole default SELECT in GetListContacts, but Criteria is still
	''' appended after " Where ", so the text must not already contain a Where clause.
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
	''' Criteria is raw SQL appended after Where. For example, "Sequence &gt; 3" produces "... left
	''' join Groups on ... Where Sequence &gt; 3". The joined columns come back as
	''' ContactViewTitleView and GroupsGroupName so they do not collide with Contacts columns. The
	''' view is both returned and cached in GlDataView.
	''' </summary>
	Public Function GetListContacts(Optional ByVal Criteria As String = "") As DataView

		Me.OpenConnection()
		Dim Command As New OleDb.OleDbCommand
		Dim MyView As DataView = Nothing
		Command.Connection = Me.SqlConnection
		Command.CommandType = CommandType.Text

		Dim Sql As String
		If SqlSpecial = "" Then
			Sql = "Select  Contacts.* "
			Sql &= ", ContactView.TitleView as ContactViewTitleView "
			Sql &= ", Groups.GroupName as GroupsGroupName "

			' Jet/Access SQL needs the first join wrapped in parentheses before a second join can
			' be chained onto it.
			Sql &= " From ( Contacts "
			Sql &= " left join  ContactView on Contacts.ViewWebCloud = ContactView.Number "
			Sql &= ") "

			Sql &= " left join  Groups on Contacts.GroupId = Groups.GroupID "

		Else
			Sql = SqlSpecial
		End If


		If Criteria <> "" Then
			Sql = Sql & " Where " & Criteria
		End If
		' The text is sent unchanged only for the connection string that equals
		' ClsGlobal.ConnectionDatabase(); for any other string it goes through ClsGlobal.AdaptSql
		' first.
		If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase() Then
			Command.CommandText = Sql
		Else
			Command.CommandText = ClsGlobal.AdaptSql(Sql)
		End If
		Dim Adapter As New OleDb.OleDbDataAdapter(Command)
		Dim MySet As New DataSet
		' Unlike the write methods, a failed query closes the connection and rethrows instead of
		' returning a value.
		Try
			Adapter.Fill(MySet)
		Catch
			Me.Closeconnection()
			Throw
		End Try
		' If no table comes back, the method returns Nothing and the cache is set to Nothing.
		If MySet.Tables.Count > 0 Then MyView = MySet.Tables(0).DefaultView
		GlDataView = MyView
		Me.Closeconnection()
		Return MyView

	End Function

	''' <summary>
	''' Closes only when _forcenew is set; a connection obtained from GetConnection is left open.
	''' Callers ignore the return value.
	''' </summary>
	Function Closeconnection()
		If _forcenew Then If Me.SqlConnection.State = ConnectionState.Open Then SqlConnection.Close()
	End Function

	''' <summary>
	''' Chooses the connection string, checks whether it names a Server=tcp server, and then either
	''' opens a private connection or takes a connection from GetConnection.
	''' </summary>
	Private Sub OpenConnection()
		Dim mycon As String

		If ConnectionStringDatabase = "" Then
			mycon = GetConnectionString()
		Else
			mycon = ConnectionStringDatabase
		End If
		' InStr returns a 1-based position, or 0 when the text is absent. The search is
		' case-insensitive because both sides are upper-cased, so "...;server=TCP:host" also
		' switches on _forcenew.
		If InStr(1, mycon.ToUpper, "Server=tcp".ToUpper) <> 0 Then _forcenew = True


		If _forcenew Then
			' An already open connection is reused. Otherwise a fresh one is built, and the
			' fallback string is written into ConnectionStringDatabase so later calls skip
			' GetConnectionString.
			If SqlConnection.State <> ConnectionState.Open Then
				SqlConnection = New OleDb.OleDbConnection
				If ConnectionStringDatabase = "" Then ConnectionStringDatabase = GetConnectionString()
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
	''' Writes all eleven data columns to the row whose ContactID matches the current property. The
	''' affected-row count is ignored, so the method returns True even when no row matched. Only
	''' OleDbException is caught; any other exception leaves the method.
	''' </summary>
	Public Function Update() As Boolean
		Dim Sql As String
		Dim command As OleDb.OleDbCommand

		If CheckData() = False Then Return False
		DefaultRestore()
		Try

			Dim Crypto As New CommonLib.CryptoCore
			Me.OpenConnection()
			Sql = "Update Contacts Set"
			' OleDb binds parameters by position, so the parameters below are added in exactly the
			' order of the markers. Their names only serve to look them up in the collection.
			If IsSqlServer() = False Then
				Sql &= "[Name] = @Name,"
				Sql &= "[Description] = @Description,"
				Sql &= "[CloudWebSite] = @CloudWebSite,"
				Sql &= "[ViewWebCloud] = @ViewWebCloud,"
				Sql &= "[Startpage] = @Startpage,"
				Sql &= "[GroupId] = @GroupId,"
				Sql &= "[GuidSender] = @GuidSender,"
				Sql &= "[GuidReceiver] = @GuidReceiver,"
				Sql &= "[Sequence] = @Sequence,"
				Sql &= "[ExcludeCloudWebsite] = @ExcludeCloudWebsite,"
				Sql &= "[ImageBlock] = @ImageBlock"
			Else
				Sql &= "[Name] = ?,"
				Sql &= "[Description] = ?,"
				Sql &= "[CloudWebSite] = ?,"
				Sql &= "[ViewWebCloud] = ?,"
				Sql &= "[Startpage] = ?,"
				Sql &= "[GroupId] = ?,"
				Sql &= "[GuidSender] = ?,"
				Sql &= "[GuidReceiver] = ?,"
				Sql &= "[Sequence] = ?,"
				Sql &= "[ExcludeCloudWebsite] = ?,"
				Sql &= "[ImageBlock] = ?"
			End If
			If IsSqlServer() = False Then
				Sql &= " Where [ContactID] = @ContactID"
			Else
				Sql &= " Where [ContactID] = ?"
			End If
			command = New OleDb.OleDbCommand(Sql, Me.SqlConnection)

			' An empty string is stored as DBNull, so a value cleared to "" becomes NULL in the
			' database, and a later Fetch leaves that property at "" after Clear.
			command.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
			command.Parameters("Name").Size = 100
			If Name <> "" Then
				command.Parameters("Name").Value = Name
			Else
				command.Parameters("Name").Value = System.DBNull.Value
			End If
			command.Parameters.Add(New OleDb.OleDbParameter("Description", OleDb.OleDbType.VarWChar))
			' A size of 0 leaves the length to the value itself; CheckData sets no length limit
			' for Description either.
			command.Parameters("Description").Size = 0
			If Description <> "" Then
				command.Parameters("Description").Value = Description
			Else
				command.Parameters("Description").Value = System.DBNull.Value
			End If
			command.Parameters.Add(New OleDb.OleDbParameter("CloudWebSite", OleDb.OleDbType.VarWChar))
			command.Parameters("CloudWebSite").Size = 250
			If CloudWebSite <> "" Then
				command.Parameters("CloudWebSite").Value = CloudWebSite
			Else
				command.Parameters("CloudWebSite").Value = System.DBNull.Value
			End If
			command.Parameters.Add(New OleDb.OleDbParameter("ViewWebCloud", OleDb.OleDbType.Integer))
			command.Parameters("ViewWebCloud").Value = ViewWebCloud
			command.Parameters.Add(New OleDb.OleDbParameter("Startpage", OleDb.OleDbType.VarWChar))
			command.Parameters("Startpage").Size = 250
			If Startpage <> "" Then
				command.Parameters("Startpage").Value = Startpage
			Else
				command.Parameters("Startpage").Value = System.DBNull.Value
			End If
			' Guid.Empty is sent as an actual value, not as DBNull, so an id that was never set is
			' stored as the empty GUID.
			command.Parameters.Add(New OleDb.OleDbParameter("GroupId", OleDb.OleDbType.Guid, 8, "GroupId"))
			command.Parameters("GroupId").Value = GroupId
			command.Parameters.Add(New OleDb.OleDbParameter("GuidSender", OleDb.OleDbType.Guid, 8, "GuidSender"))
			command.Parameters("GuidSender").Value = GuidSender
			command.Parameters.Add(New OleDb.OleDbParameter("GuidReceiver", OleDb.OleDbType.Guid, 8, "GuidReceiver"))
			command.Parameters("GuidReceiver").Value = GuidReceiver
			command.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
			command.Parameters("Sequence").Value = Sequence
			command.Parameters.Add(New OleDb.OleDbParameter("ExcludeCloudWebsite", OleDb.OleDbType.Boolean))
			command.Parameters("ExcludeCloudWebsite").Value = ExcludeCloudWebsite
			command.Parameters.Add(New OleDb.OleDbParameter("ImageBlock", OleDb.OleDbType.VarWChar))
			command.Parameters("ImageBlock").Size = 255
			If ImageBlock <> "" Then
				command.Parameters("ImageBlock").Value = ImageBlock
			Else
				command.Parameters("ImageBlock").Value = System.DBNull.Value
			End If
			' ContactID is added last because its marker sits in the Where clause, after the whole
			' Set list.
			command.Parameters.Add(New OleDb.OleDbParameter("ContactID", OleDb.OleDbType.Guid, 8, "ContactID"))
			command.Parameters("ContactID").Value = ContactID

			command.ExecuteNonQuery()
			Me.Closeconnection()
			Return True
		Catch e As OleDb.OleDbException
			Me.Closeconnection()
			Me.ErrorMessage = e.Message
			Return False
		End Try
	End Function
	''' <summary>
	''' Validates the fields, assigns the next Sequence and inserts a new row. Any Sequence value
	''' the caller set is overwritten. ContactID is freshly generated unless NoNewGuid is set.
	''' </summary>
	Public Function AddNew() As Boolean
		Dim Sql As String
		Dim command As OleDb.OleDbCommand

		If CheckData() = False Then Return False
		DefaultRestore()
		Dim Crypto As New CommonLib.CryptoCore
		Me.OpenConnection()
		' GetNewSequence reloads the cached list and may close the connection, which is why
		' OpenConnection is called again right after it.
		Sequence = Me.GetNewSequence
		Me.OpenConnection()
		Sql = "Insert Into Contacts (  [ContactID],  [Name],  [Description],  [CloudWebSite],  [ViewWebCloud],  [Startpage],  [GroupId],  [GuidSender],  [GuidReceiver],  [Sequence],  [ExcludeCloudWebsite],  [ImageBlock])"
		If IsSqlServer() = False Then
			Sql &= "Values ( @ContactID ,  @Name ,  @Description ,  @CloudWebSite ,  @ViewWebCloud ,  @Startpage ,  @GroupId ,  @GuidSender ,  @GuidReceiver ,  @Sequence ,  @ExcludeCloudWebsite ,  @ImageBlock )"
		Else
			Sql &= "Values ( ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?,  ?)"
		End If

		command = New OleDb.OleDbCommand(Sql, Me.SqlConnection)
		command.Parameters.Add(New OleDb.OleDbParameter("ContactID", OleDb.OleDbType.Guid, 8, "ContactID"))

		' With NoNewGuid set, the caller's ContactID is inserted as is. Otherwise a new Guid is
		' generated and stored back into ContactID, so Fetch, Update and Delete can address the
		' new row afterwards.
		If NoNewGuid Then
			command.Parameters("ContactID").Value = ContactID
		Else
			Dim id As Guid
			id = Guid.NewGuid
			command.Parameters("ContactID").Value = id
			ContactID = id
		End If


		command.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
		command.Parameters("Name").Size = 100
		If Name <> "" Then
			command.Parameters("Name").Value = Name
		Else
			command.Parameters("Name").Value = System.DBNull.Value
		End If
		command.Parameters.Add(New OleDb.OleDbParameter("Description", OleDb.OleDbType.VarWChar))
		command.Parameters("Description").Size = 0
		If Description <> "" Then
			command.Parameters("Description").Value = Description
		Else
			command.Parameters("Description").Value = System.DBNull.Value
		End If
		command.Parameters.Add(New OleDb.OleDbParameter("CloudWebSite", OleDb.OleDbType.VarWChar))
		command.Parameters("CloudWebSite").Size = 250
		If CloudWebSite <> "" Then
			command.Parameters("CloudWebSite").Value = CloudWebSite
		Else
			command.Parameters("CloudWebSite").Value = System.DBNull.Value
		End If
		command.Parameters.Add(New OleDb.OleDbParameter("ViewWebCloud", OleDb.OleDbType.Integer))
		command.Parameters("ViewWebCloud").Value = ViewWebCloud
		command.Parameters.Add(New OleDb.OleDbParameter("Startpage", OleDb.OleDbType.VarWChar))
		command.Parameters("Startpage").Size = 250
		If Startpage <> "" Then
			command.Parameters("Startpage").Value = Startpage
		Else
			command.Parameters("Startpage").Value = System.DBNull.Value
		End If
		command.Parameters.Add(New OleDb.OleDbParameter("GroupId", OleDb.OleDbType.Guid, 8, "GroupId"))
		command.Parameters("GroupId").Value = GroupId
		command.Parameters.Add(New OleDb.OleDbParameter("GuidSender", OleDb.OleDbType.Guid, 8, "GuidSender"))
		command.Parameters("GuidSender").Value = GuidSender
		command.Parameters.Add(New OleDb.OleDbParameter("GuidReceiver", OleDb.OleDbType.Guid, 8, "GuidReceiver"))
		command.Parameters("GuidReceiver").Value = GuidReceiver
		command.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
		command.Parameters("Sequence").Value = Sequence
		command.Parameters.Add(New OleDb.OleDbParameter("ExcludeCloudWebsite", OleDb.OleDbType.Boolean))
		command.Parameters("ExcludeCloudWebsite").Value = ExcludeCloudWebsite
		command.Parameters.Add(New OleDb.OleDbParameter("ImageBlock", OleDb.OleDbType.VarWChar))
		command.Parameters("ImageBlock").Size = 255
		If ImageBlock <> "" Then
			command.Parameters("ImageBlock").Value = ImageBlock
		Else
			command.Parameters("ImageBlock").Value = System.DBNull.Value
		End If

		' Only the execute step is guarded here; an exception thrown by OpenConnection earlier is
		' not caught.
		Try
			command.ExecuteNonQuery()
			Me.Closeconnection()
			Return True
		Catch e As OleDb.OleDbException
			Dim messaggio As String
			messaggio = e.Message
			Me.Closeconnection()
			Me.ErrorMessage = e.Message
			Return False
		End Try
	End Function
	''' <summary>
	''' Returns True only when exactly one row matches. Clear runs first and _ContactID is set to
	''' the requested id, so when no row matches the properties sit at their defaults while
	''' ContactID still holds the requested id.
	''' </summary>
	Public Function Fetch(ByVal ContactID As Guid) As Boolean
		Try
			Clear()
			Me.OpenConnection()
			Dim ObjCommand As New OleDb.OleDbCommand
			ObjCommand.Connection = Me.SqlConnection
			ObjCommand.CommandType = CommandType.Text

			_ContactID = ContactID
			Dim Sql As String
			If IsSqlServer() = False Then
				Sql = "Select * From Contacts where " & _
				"		ContactID = @ContactID"
			Else
				Sql = "Select * From Contacts where " & _
				"		ContactID = ?"
			End If
			ObjCommand = New OleDb.OleDbCommand(Sql, Me.SqlConnection)
			ObjCommand.Parameters.Add(New OleDb.OleDbParameter("ContactID", OleDb.OleDbType.Guid, 8, "ContactID"))
			ObjCommand.Parameters("ContactID").Value = ContactID
			Dim Adapter As New OleDb.OleDbDataAdapter(ObjCommand)
			Dim Myset As New DataSet
			Adapter.Fill(Myset)
			If Myset.Tables.Count Then
				Dim MyView As DataView = Myset.Tables(0).DefaultView
				If MyView.Count = 1 Then
					' Column values are turned into a Guid by going through their string form.
					If IsDBNull(MyView(0).Item("ContactID")) = False Then
						Dim converter1 As New System.ComponentModel.GuidConverter
						ContactID = New System.Guid(converter1.ConvertToString(MyView(0).Item("ContactID")))
					End If
					If IsDBNull(MyView(0).Item("Name")) = False Then
						Me.Name = Convert.ToString(MyView(0).Item("Name"))
					End If
					If IsDBNull(MyView(0).Item("Description")) = False Then
						Me.Description = Convert.ToString(MyView(0).Item("Description"))
					End If
					If IsDBNull(MyView(0).Item("CloudWebSite")) = False Then
						Me.CloudWebSite = Convert.ToString(MyView(0).Item("CloudWebSite"))
					End If
					If IsDBNull(MyView(0).Item("ViewWebCloud")) = False Then
						' Convert.ToInt32 raises OverflowException for values beyond Int32. That
						' exception is not an OleDbException, so it leaves the method.
						Me.ViewWebCloud = Convert.ToInt32(MyView(0).Item("ViewWebCloud"))
					End If
					If IsDBNull(MyView(0).Item("Startpage")) = False Then
						Me.Startpage = Convert.ToString(MyView(0).Item("Startpage"))
					End If
					If IsDBNull(MyView(0).Item("GroupId")) = False Then
						Dim converter2 As New System.ComponentModel.GuidConverter
						Me.GroupId = New System.Guid(converter2.ConvertToString(MyView(0).Item("GroupId")))
					End If
					If IsDBNull(MyView(0).Item("GuidSender")) = False Then
						Dim converter3 As New System.ComponentModel.GuidConverter
						Me.GuidSender = New System.Guid(converter3.ConvertToString(MyView(0).Item("GuidSender")))
					End If
					If IsDBNull(MyView(0).Item("GuidReceiver")) = False Then
						Dim converter4 As New System.ComponentModel.GuidConverter
						Me.GuidReceiver = New System.Guid(converter4.ConvertToString(MyView(0).Item("GuidReceiver")))
					End If
					If IsDBNull(MyView(0).Item("Sequence")) = False Then
						Me.Sequence = Convert.ToInt32(MyView(0).Item("Sequence"))
					End If
					If IsDBNull(MyView(0).Item("ExcludeCloudWebsite")) = False Then
						Me.ExcludeCloudWebsite = Convert.ToBoolean(MyView(0).Item("ExcludeCloudWebsite"))
					End If
					If IsDBNull(MyView(0).Item("ImageBlock")) = False Then
						Me.ImageBlock = Convert.ToString(MyView(0).Item("ImageBlock"))
					End If
					Dim Crypto As New CommonLib.CryptoCore
					Me.Closeconnection()
					Return True
				Else
					Me.Closeconnection()
					Return False
				End If
			End If
		Catch eq As OleDb.OleDbException
			' Errore
			Me.ErrorMessage = eq.Message
			Me.Closeconnection()
			Return False
		End Try
		' This line is reached only when Fill returns no table, and the function then returns its
		' default of False.
		Me.Closeconnection()
	End Function
	''' <summary>
	''' Has no body. Update and AddNew call it after CheckData and before building their commands.
	''' </summary>
	Public Sub DefaultRestore()

	End Sub
	''' <summary>
	''' These limits match the parameter sizes: 100 for Name, 250 for CloudWebSite and Startpage,
	''' 255 for ImageBlock. The first failing check wins, so a 120-character Name combined with a
	''' 300-character Startpage reports only the Name error. Description is not checked.
	''' </summary>
	Public Function CheckData() As Boolean
		If Name.Length > 100 Then
			Me.ErrorMessage = "Name can have maximum 100 characters"
			Return False
		End If
		If CloudWebSite.Length > 250 Then
			Me.ErrorMessage = "CloudWebSite can have maximum 250 characters"
			Return False
		End If
		If Startpage.Length > 250 Then
			Me.ErrorMessage = "Startpage can have maximum 250 characters"
			Return False
		End If
		If ImageBlock.Length > 255 Then
			Me.ErrorMessage = "ImageBlock can have maximum 255 characters"
			Return False
		End If
		Return True
	End Function

#End Region

#Region " Table -> Contacts "
	Public Property ContactID() As Guid
		Get
			Return _ContactID
		End Get
		Set(ByVal Value As Guid)
			_ContactID = Value
		End Set
	End Property
	Public Property Name() As String
		Get
			' In VB, comparing a string with Nothing is also True for "", so this only turns
			' Nothing into "". That keeps CheckData's .Length calls and the "" tests in the
			' writers from ever seeing Nothing.
			If _Name = Nothing Then _Name = ""
			Return _Name
		End Get
		Set(ByVal Value As String)
			_Name = Value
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
	Public Property CloudWebSite() As String
		Get
			If _CloudWebSite = Nothing Then _CloudWebSite = ""
			Return _CloudWebSite
		End Get
		Set(ByVal Value As String)
			_CloudWebSite = Value
		End Set
	End Property
	Public Property ViewWebCloud() As Long
		Get
			Return _ViewWebCloud
		End Get
		Set(ByVal Value As Long)
			_ViewWebCloud = Value
		End Set
	End Property
	Public Property Startpage() As String
		Get
			If _Startpage = Nothing Then _Startpage = ""
			Return _Startpage
		End Get
		Set(ByVal Value As String)
			_Startpage = Value
		End Set
	End Property
	Public Property GroupId() As Guid
		Get
			Return _GroupId
		End Get
		Set(ByVal Value As Guid)
			_GroupId = Value
		End Set
	End Property
	Public Property GuidSender() As Guid
		Get
			Return _GuidSender
		End Get
		Set(ByVal Value As Guid)
			_GuidSender = Value
		End Set
	End Property
	Public Property GuidReceiver() As Guid
		Get
			Return _GuidReceiver
		End Get
		Set(ByVal Value As Guid)
			_GuidReceiver = Value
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
	Public Property ExcludeCloudWebsite() As Boolean
		Get
			Return _ExcludeCloudWebsite
		End Get
		Set(ByVal Value As Boolean)
			_ExcludeCloudWebsite = Value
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
	''' <summary>
	''' Returns True unconditionally.
	''' </summary>
	Function BeforeUpdate() As Boolean
		Dim myOK As Boolean = True

		Return myOK
	End Function
	''' <summary>
	''' Deletes every row of Contacts, with no filter.
	''' </summary>
	Public Function DeleteAll() As Boolean
		Try
			Me.OpenConnection()
			Dim Sql As String = "Delete From Contacts "
			Dim command As OleDb.OleDbCommand
			command = New OleDb.OleDbCommand(Sql, Me.SqlConnection)
			command.ExecuteNonQuery()
			Me.Closeconnection()
			Return True
		Catch e As OleDb.OleDbException
			Me.Closeconnection()
			Me.ErrorMessage = e.Message
			Return False
		End Try
	End Function
	''' <summary>
	''' Deletes the row matching the current ContactID property. The method returns True even when
	''' no row matched.
	''' </summary>
	Public Function Delete() As Boolean
		Try
			Me.OpenConnection()
			Dim Sql As String = "Delete From Contacts Where "
			If IsSqlServer() = False Then
				Sql &= " ContactID = @ContactID"
			Else
				Sql &= " ContactID = ?"
			End If
			Dim command As OleDb.OleDbCommand
			command = New OleDb.OleDbCommand(Sql, Me.SqlConnection)
			command.Parameters.Add(New OleDb.OleDbParameter("ContactID", OleDb.OleDbType.Guid, 8, "ContactID"))
			command.Parameters("ContactID").Value = ContactID
			command.ExecuteNonQuery()
			Me.Closeconnection()
			Return True
		Catch e As OleDb.OleDbException
			Me.Closeconnection()
			Me.ErrorMessage = e.Message
			Return False
		End Try
	End Function
	''' <summary>
	''' Any exception here is swallowed and leaves the default result of 0, and so does an empty
	''' result set.
	''' </summary>
	Private Function GetNewId() As Long
		Try
			Me.OpenConnection()
			Dim com As New OleDb.OleDbCommand
			com.Connection = Me.SqlConnection
			com.CommandType = CommandType.Text
			Dim Sql As String = "Select Max(ContactID) as MaxID From Contacts"
			com = New OleDb.OleDbCommand(Sql, Me.SqlConnection)
			Dim Adapter As New OleDb.OleDbDataAdapter(com)
			Dim Myset As New DataSet
			Adapter.Fill(Myset)

			If Myset.Tables.Count > 0 Then
				Dim MyView As DataView = Myset.Tables(0).DefaultView
				If MyView.Count = 1 Then
					GetNewId = Convert.ToInt32(MyView(0).Item("MaxID"))
				Else
					GetNewId = 0
				End If
			End If
		Catch
		End Try
		Me.Closeconnection()
	End Function
	Public Function FetchFirst() As Boolean
		' With no contacts, a default row is inserted and AddNew's result is returned, with
		' ContactID then holding the new id. Otherwise the first row of the cached view is loaded,
		' in the view's current order, which is Sequence order once GetNewSequence has sorted it.
		If DvwContacts.Count = 0 Then
			GetDefaulValues()
			FetchFirst = AddNew()
		Else
			FetchFirst = Fetch(New Guid(DvwContacts(0).Item("ContactID").ToString))
		End If
	End Function
	''' <summary>
	''' Clear calls this last, and AddNew later replaces Sequence with the value from
	''' GetNewSequence.
	''' </summary>
	Public Sub GetDefaulValues()

		ViewWebCloud = Convert.ToInt32(0)
		Sequence = Convert.ToInt32(0)
	End Sub
	''' <summary>
	''' Resets every property to its empty value (empty strings, Guid.Empty, 0 and False) so that
	''' Fetch starts from a known state.
	''' </summary>
	Public Sub Clear()
		ContactID = System.Guid.Empty
		Name = ""
		Description = ""
		CloudWebSite = ""
		ViewWebCloud = 0
		Startpage = ""
		GroupId = System.Guid.Empty
		GuidSender = System.Guid.Empty
		GuidReceiver = System.Guid.Empty
		Sequence = 0
		ExcludeCloudWebsite = False
		ImageBlock = ""


		GetDefaulValues()
	End Sub
	Public Sub SaveAll()


	End Sub
	''' <summary>
	''' Re-queries with no criteria, but SqlSpecial is still used if it is set.
	''' </summary>
	Public Sub ResetList()
		GlDataView = Me.GetListContacts("")
	End Sub

	''' <summary>
	''' Loads the list on first read only, so the view can be stale until ResetList runs. The setter
	''' ignores the value and shows a message box.
	''' </summary>
	Public Property DvwContacts() As DataView
		Get
			If GlDataView Is Nothing Then GlDataView = GetListContacts("")
			Return GlDataView
		End Get
		Set(ByVal Value As DataView)
			MsgBox("Unexpected")
		End Set
	End Property
	''' <summary>
	''' Returns 1 for an empty list; otherwise it returns the largest Sequence plus one. For
	''' example, sequences 1, 4 and 2 sort to 1, 2, 4, giving 5. The Sort stays on the cached view.
	''' On error the message is shown in a message box and the result stays 0.
	''' </summary>
	Private Function GetNewSequence() As Long
		Try
			ResetList()
			Me.OpenConnection()
			If GlDataView.Count = 0 Then
				GetNewSequence = 1
			Else
				GlDataView.Sort = "Sequence"
				Dim Lastval As Long = Convert.ToInt64(GlDataView(GlDataView.Count - 1)("Sequence"))
				Lastval += 1
				GetNewSequence = Lastval
			End If
		Catch ex As Exception
			MsgBox(ex.Message)
		End Try
		Me.Closeconnection()
	End Function
	''' <summary>
	''' Returns the group names of contacts in Sequence order, keeping only the first occurrence of
	''' each name. For example, contacts with sequence 1 in group B, 2 in A and 3 in B give [B, A].
	''' Unlike GetListContacts, the text always goes through AdaptSql.
	''' </summary>
	Public Function GrGroupName(ByVal NoHidden As Boolean) As List(Of String)
		Me.OpenConnection()
		Dim com As New OleDb.OleDbCommand
		Dim hsh As New Hashtable
		Dim List As New List(Of String)
		com.Connection = Me.SqlConnection
		com.CommandType = CommandType.Text
		Dim MySet As DataSet
		Dim Sql As String

		Sql = " Select GroupName From " & _
		"  Contacts inner join Groups on Contacts.GroupID = Groups.GroupID "
		' NoHidden adds a Where clause that keeps only groups whose Hidden flag is False.
		If NoHidden Then Sql &= " where Hidden = False "
		Sql &= " order by Sequence "
		Sql = AdaptSql(Sql)
		com = New OleDb.OleDbCommand(Sql, Me.SqlConnection)
		Dim Adapter As New OleDb.OleDbDataAdapter(com)
		MySet = New DataSet
		Adapter.Fill(MySet)
		If MySet.Tables.Count Then
			Dim MyView As DataView = MySet.Tables(0).DefaultView
			Dim i As Integer
			For i = 0 To MyView.Count - 1
				If IsDBNull(MyView(i).Item("GroupName")) = False Then
					If List.Contains(MyView(i).Item("GroupName")) = False Then List.Add(MyView(i).Item("GroupName"))
				End If
			Next
		End If
		Me.Closeconnection()
		Return List

	End Function
	''' <summary>
	''' Returns one row per group that has at least one contact, sorted by GroupName. With NoHidden,
	''' the hidden column is included and rows are filtered through HAVING. If no table comes back,
	''' the result is Nothing.
	''' </summary>
	Public Function GetGroupName(ByVal NoHidden As Boolean) As DataView
		Me.OpenConnection()
		Dim com As New OleDb.OleDbCommand
		Dim MyView As DataView
		Dim MySet As DataSet
		Dim hsh As New Hashtable
		com.Connection = Me.SqlConnection
		com.CommandType = CommandType.Text
		Dim Sql As String
		If NoHidden Then
			Sql = " Select Groups.GroupID, GroupName, hidden  From " & _
			" Groups  "
			Sql &= " Inner join " & _
			" Contacts  on Contacts.GroupID = Groups.GroupID " & _
			" Group by Groups.GroupID, GroupName  , hidden having hidden = false order by GroupName"

		Else
			Sql = " Select Groups.GroupID, GroupName From " & _
			" Groups  "
			Sql &= " Inner join " & _
			" Contacts  on Contacts.GroupID = Groups.GroupID " & _
			" Group by Groups.GroupID, GroupName order by GroupName"
		End If
		Sql = AdaptSql(Sql)
		com = New OleDb.OleDbCommand(Sql, Me.SqlConnection)
		Dim Adapter As New OleDb.OleDbDataAdapter(com)
		MySet = New DataSet
		Adapter.Fill(MySet)
		If MySet.Tables.Count Then
			MyView = MySet.Tables(0).DefaultView
		End If
		Me.Closeconnection()
		Return MyView
	End Function
	''' <summary>
	''' Read only by AddNew, where it decides whether the caller's ContactID is kept.
	''' </summary>
	Dim _noNewguid As Boolean
	Public Property NoNewGuid As Boolean
		Get
			Return _noNewguid
		End Get
		Set(value As Boolean)
			_noNewguid = value
		End Set
	End Property
#End Region
End Class
