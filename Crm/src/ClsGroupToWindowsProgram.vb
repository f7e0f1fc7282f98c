' Maps one row of the GroupToWindowsProgram table, a WindowsProgramToGroupID key plus the
' UserGroupID and WindowProgramID Guid columns, onto three properties and reads and writes it
' through OleDb. Each database method first calls OpenConnection, which picks a connection string
' and either opens its own connection or takes one from ClsGlobal, and later calls
' Closeconnection, which closes only in forced-new mode. Fetch loads the properties by key, while
' AddNew, Update and Delete write them back, with the placeholder style chosen by
' ClsGlobal.IsSqlServer. GetListGroupToWindowsProgram fills a DataView that is cached in
' GlDataView and read by DvwGroupToWindowsProgram, which FetchFirst uses to load the first row or
' insert one when the list is empty.
Imports System.Data.OleDb

Public Class ClsGroupToWindowsProgram
Public XmlFileName As String
''' <summary>
''' Cache of the last list loaded by GetListGroupToWindowsProgram, also set by ResetList and filled
''' lazily by DvwGroupToWindowsProgram.
''' </summary>
Private GlDataView As DataView
#Region " Fields Declaration "
Private _WindowsProgramToGroupID As System.Guid
Private _UserGroupID As System.Guid
Private _WindowProgramID As System.Guid
''' <summary>
''' Replaced by OpenConnection on each call, either with a new OleDbConnection or with the one
''' ClsGlobal.GetConnection returns.
''' </summary>
Public SqlConnection As New OleDbConnection
''' <summary>
''' Holds the message of the last OleDbException caught by Update, AddNew, Fetch, Delete or
''' DeleteAll, and is not cleared when a later call succeeds.
''' </summary>
Public ErrorMessage As String
Public TheConnectionString As String
Private _ConnectionStringDatabase As String = ""
''' <summary>
''' When True, OpenConnection builds and opens its own connection and Closeconnection closes it.
''' Once set, by the constructor or by a "Server=tcp" connection string, nothing in the class sets
''' it back to False.
''' </summary>
Private _forcenew As Boolean
Private _SqlSpecial As String = ""
''' <summary>
''' Backs NoNewGuid. When True, AddNew inserts the key already in WindowsProgramToGroupID instead of
''' generating one.
''' </summary>
Private _noNewguid As Boolean

Public Property ConnectionStringDatabase() As String
	Get
		Return _ConnectionStringDatabase
	End Get
	Set(ByVal Value As String)
		_ConnectionStringDatabase = Value
	End Set
End Property
''' <summary>
''' The fore argument switches on forced-new connection mode from the start.
''' </summary>
Public Sub New(ByVal ConnectionString As String, ByVal fore As Boolean)
	MyBase.new()
	_forcenew = fore
	_ConnectionStringDatabase = ConnectionString
End Sub
Public Sub New(ByVal ConnectionString As String)
	MyBase.new()
	_ConnectionStringDatabase = ConnectionString
End Sub
''' <summary>
''' Leaves ConnectionStringDatabase empty, so OpenConnection falls back to
''' ClsGlobal.GetConnectionString.
''' </summary>
Public Sub New()
	MyBase.new()
End Sub
''' <summary>
''' Reads at most one key with Top 1 and returns True when a row comes back. Any exception gives
''' False.
''' </summary>
Public Function HasItems() As Boolean
	Try

		OpenConnection()
		Dim GroupToWindowsProgramCmd As New OleDbCommand
		GroupToWindowsProgramCmd.Connection = SqlConnection
		GroupToWindowsProgramCmd.CommandType = CommandType.Text
		Dim sSQL As String
		sSQL = "Select Top 1 WindowsProgramToGroupID from GroupToWindowsProgram"
		GroupToWindowsProgramCmd.CommandText = sSQL
		Dim GroupToWindowsProgramDataAdapter As New OleDbDataAdapter(GroupToWindowsProgramCmd)
		Dim GroupToWindowsProgramDataSet As New DataSet
		GroupToWindowsProgramDataAdapter.Fill(GroupToWindowsProgramDataSet)
		Dim GroupToWindowsProgramDataView As DataView
		Closeconnection()
		If GroupToWindowsProgramDataSet.Tables.Count > 0 Then
			GroupToWindowsProgramDataView = GroupToWindowsProgramDataSet.Tables(0).DefaultView
			If GroupToWindowsProgramDataView.Count > 0 Then
				Return True
			Else
				Return False
			End If
		End If
		Closeconnection()
	Catch
		Return False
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
''' Criteria is appended as raw SQL text after " Where ", not as a parameter. For example, an empty
''' SqlSpecial with Criteria "X = 1" gives "Select  GroupToWindowsProgram.* From
''' GroupToWindowsProgram  Where X = 1". A non-empty SqlSpecial replaces the whole select, so any
''' criteria must fit after it.
''' </summary>
Public Function GetListGroupToWindowsProgram(Optional ByVal Criteria As String = "") As DataView
	OpenConnection()
	Dim GroupToWindowsProgramCmd As New OleDbCommand
	Dim GroupToWindowsProgramDataView As DataView = Nothing
	GroupToWindowsProgramCmd.Connection = SqlConnection
	GroupToWindowsProgramCmd.CommandType = CommandType.Text
	Dim sSQL As String
	If SqlSpecial = "" Then
		sSQL = "Select  GroupToWindowsProgram.* "
		sSQL = sSQL & "From GroupToWindowsProgram "
	Else
		sSQL = SqlSpecial
	End If
	If Criteria <> "" Then
		sSQL = sSQL & " Where " & Criteria
	End If
	' The SQL is passed through ClsGlobal.AdaptSql only when this instance's connection string
	' differs from ClsGlobal.ConnectionDatabase.
	If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase Then
		GroupToWindowsProgramCmd.CommandText = sSQL
	Else
		GroupToWindowsProgramCmd.CommandText = ClsGlobal.AdaptSql(sSQL)
	End If
	Dim GroupToWindowsProgramDataAdapter As New OleDbDataAdapter(GroupToWindowsProgramCmd)
	Dim GroupToWindowsProgramDataSet As New DataSet
	GroupToWindowsProgramDataAdapter.Fill(GroupToWindowsProgramDataSet)
	If GroupToWindowsProgramDataSet.Tables.Count > 0 Then
		GroupToWindowsProgramDataView = GroupToWindowsProgramDataSet.Tables(0).DefaultView
	End If
	' The result replaces the cache even when Criteria filtered it, so DvwGroupToWindowsProgram
	' and FetchFirst then see the filtered list.
	GlDataView = GroupToWindowsProgramDataView
	Closeconnection()
	Return GroupToWindowsProgramDataView
End Function
''' <summary>
''' Closes only in forced-new mode. A connection obtained from ClsGlobal.GetConnection is left as it
''' is.
''' </summary>
Public Function Closeconnection()
	If _forcenew Then
		If SqlConnection.State = ConnectionState.Open Then
			SqlConnection.Close()
		End If
	End If
End Function
Private Sub OpenConnection()
	Dim ConnectionString As String
	If ConnectionStringDatabase = "" Then
		ConnectionString = ClsGlobal.GetConnectionString
	Else
		ConnectionString = ConnectionStringDatabase
	End If
	' Both sides are upper-cased, so the test ignores case, and any match switches this instance
	' to forced-new mode for all later calls.
	If InStr(1, ConnectionString.ToUpper, ("Server=tcp").ToUpper) Then _forcenew = True
	If _forcenew Then
		' An already open connection is reused, so calls made in forced mode share one connection
		' until Closeconnection runs.
		If SqlConnection.State <> ConnectionState.Open Then
			SqlConnection = New OleDbConnection
			' Writes the global string back into the property, so later calls skip the fallback
			' and the ClsGlobal.ConnectionDatabase comparison in GetListGroupToWindowsProgram uses
			' it.
			If ConnectionStringDatabase = "" Then
				ConnectionStringDatabase = ClsGlobal.GetConnectionString
			End If
			SqlConnection.ConnectionString = ConnectionStringDatabase
			SqlConnection.Open()
		End If
	Else
		If ConnectionStringDatabase <> "" Then
			SqlConnection = ClsGlobal.GetConnection(ConnectionStringDatabase)
		Else
			SqlConnection = ClsGlobal.GetConnection()
		End If
	End If
End Sub
''' <summary>
''' Runs CheckData and DefaultRestore first, then writes both non-key columns to the row whose key
''' equals WindowsProgramToGroupID. It returns False and sets ErrorMessage on an OleDbException,
''' while other exceptions propagate.
''' </summary>
Public Function Update() As Boolean
	If Not CheckData() Then
		Return False
	End If
	DefaultRestore()
	Try
		Dim crypto As New CommonLib.CryptoCore
		OpenConnection()
		Dim UpdateStr As String
		UpdateStr = "Update GroupToWindowsProgram Set"
		' Named @ parameters are used when IsSqlServer is False and positional ? otherwise.
		' Positional ? markers bind in the order parameters are added: UserGroupID, then
		' WindowProgramID, then the key.
		If ClsGlobal.IsSqlServer = False Then
			UpdateStr = UpdateStr & "[UserGroupID] = @UserGroupID,"
			UpdateStr = UpdateStr & "[WindowProgramID] = @WindowProgramID"
		Else
			UpdateStr = UpdateStr & "[UserGroupID] = ?,"
			UpdateStr = UpdateStr & "[WindowProgramID] = ?"
		End If
		If ClsGlobal.IsSqlServer = False Then
			UpdateStr = UpdateStr & " Where [WindowsProgramToGroupID] = @WindowsProgramToGroupID"
		Else
			UpdateStr = UpdateStr & " Where [WindowsProgramToGroupID] = ?"
		End If
		Dim cmd As New OleDbCommand(UpdateStr, SqlConnection)
		cmd.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
		cmd.Parameters("UserGroupID").Value = UserGroupID
		cmd.Parameters.Add(New OleDbParameter("WindowProgramID", OleDbType.Guid, 8, "WindowProgramID"))
		cmd.Parameters("WindowProgramID").Value = WindowProgramID

		' The key is added last because its marker comes last, in the Where clause.
		cmd.Parameters.Add(New OleDbParameter("WindowsProgramToGroupID", OleDbType.Guid, 8, "WindowsProgramToGroupID"))
		cmd.Parameters("WindowsProgramToGroupID").Value = WindowsProgramToGroupID
		cmd.ExecuteNonQuery()
		Update = True
	Catch ex As OleDbException
		Update = False
		ErrorMessage = ex.Message
	End Try
	Closeconnection()
End Function
''' <summary>
''' OpenConnection and command building sit outside the Try, so connection errors propagate. Only
''' failures of ExecuteNonQuery are caught and turned into False.
''' </summary>
Public Function AddNew() As Boolean
	If Not CheckData() Then
		Return False
	End If
	DefaultRestore()
	Dim crypto As New CommonLib.CryptoCore
	OpenConnection()
	Dim Sqlstr As String
	Dim InsertStr As String
	InsertStr = "Insert Into GroupToWindowsProgram ("
	InsertStr = InsertStr & "  [WindowsProgramToGroupID]"
		InsertStr = InsertStr & ",  [UserGroupID]"
		InsertStr = InsertStr & ",  [WindowProgramID]"
	InsertStr = InsertStr & ")"
	' The placeholders follow the same IsSqlServer choice as Update, and parameters are added in
	' column order: key, UserGroupID, WindowProgramID.
	If ClsGlobal.IsSqlServer = False Then
		InsertStr = InsertStr & "Values ( @WindowsProgramToGroupID "
		InsertStr = InsertStr & ", " & " @UserGroupID "
		InsertStr = InsertStr & ", " & " @WindowProgramID "
		InsertStr = InsertStr & ")"
	Else
		InsertStr = InsertStr & "Values ( ?"
		InsertStr = InsertStr & ", " & " ?"
		InsertStr = InsertStr & ", " & " ?"
		InsertStr = InsertStr & ")"
	End If
	Sqlstr = InsertStr
	Dim cmd As New OleDbCommand(Sqlstr, SqlConnection)

	cmd.Parameters.Add(New OleDbParameter("WindowsProgramToGroupID", OleDbType.Guid, 8, "WindowsProgramToGroupID"))
	' Unless NoNewGuid is set, a fresh Guid is generated and also stored in
	' WindowsProgramToGroupID, so the caller can Update or Delete the new row afterwards.
	If NoNewGuid Then
		cmd.Parameters("WindowsProgramToGroupID").Value = WindowsProgramToGroupID
	Else
		Dim newguid As Guid = Guid.NewGuid
		cmd.Parameters("WindowsProgramToGroupID").Value = newguid
		WindowsProgramToGroupID = newguid
	End If

	cmd.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
	cmd.Parameters("UserGroupID").Value = UserGroupID

	cmd.Parameters.Add(New OleDbParameter("WindowProgramID", OleDbType.Guid, 8, "WindowProgramID"))
	cmd.Parameters("WindowProgramID").Value = WindowProgramID

	Try
		cmd.ExecuteNonQuery()
		AddNew = True
	Catch ex As OleDbException
		Dim ErrorString As String
		ErrorString = ex.Message
		AddNew = False
		ErrorMessage = ex.Message
	End Try
	Closeconnection()
End Function
''' <summary>
''' Returns True only when exactly one row matches. Zero rows give False, and because Clear ran
''' first, the two non-key Guids are then Empty.
''' </summary>
Public Function Fetch(ByVal WindowsProgramToGroupID As System.Guid) As Boolean
	Try
		Clear()
		OpenConnection()
		Dim GroupToWindowsProgramCmd As New OleDbCommand
		GroupToWindowsProgramCmd.Connection = SqlConnection
		GroupToWindowsProgramCmd.CommandType = CommandType.Text
		' The key field takes the requested value before the query, so it holds that key even when
		' no row is found.
		_WindowsProgramToGroupID = WindowsProgramToGroupID
		Dim sSQL As String
		If ClsGlobal.IsSqlServer = False Then
			sSQL = "Select * From GroupToWindowsProgram where " & _
				   "		WindowsProgramToGroupID = @WindowsProgramToGroupID"
		Else
			sSQL = "Select * From GroupToWindowsProgram where " & _
				   "		WindowsProgramToGroupID = ?"
		End If
		GroupToWindowsProgramCmd = New OleDbCommand(sSQL, SqlConnection)
		GroupToWindowsProgramCmd.Parameters.Add(New OleDbParameter("WindowsProgramToGroupID", OleDbType.Guid, 8, "WindowsProgramToGroupID"))
		GroupToWindowsProgramCmd.Parameters("WindowsProgramToGroupID").Value = WindowsProgramToGroupID
		Dim GroupToWindowsProgramDataAdapter As New OleDbDataAdapter(GroupToWindowsProgramCmd)
		Dim GroupToWindowsProgramDataSet As New DataSet
		GroupToWindowsProgramDataAdapter.Fill(GroupToWindowsProgramDataSet)
		Dim GroupToWindowsProgramDataView As DataView
		Closeconnection()
		If GroupToWindowsProgramDataSet.Tables.Count > 0 Then
			GroupToWindowsProgramDataView = GroupToWindowsProgramDataSet.Tables(0).DefaultView
			If GroupToWindowsProgramDataView.Count = 1 Then
				' Each column is copied only when not DBNull, so a null column keeps the
				' Guid.Empty set by Clear. GuidConverter turns the value into a string that the
				' Guid constructor parses back.
				If Not IsDBNull(GroupToWindowsProgramDataView.Item(0).Item("WindowsProgramToGroupID")) Then
					Dim myGuidConverter As New System.ComponentModel.GuidConverter
					WindowsProgramToGroupID = New Guid(myGuidConverter.ConvertToString(GroupToWindowsProgramDataView.Item(0).Item("WindowsProgramToGroupID")))
				End If
				If Not IsDBNull(GroupToWindowsProgramDataView.Item(0).Item("UserGroupID")) Then
					Dim myGuidConverter As New System.ComponentModel.GuidConverter
					UserGroupID = New Guid(myGuidConverter.ConvertToString(GroupToWindowsProgramDataView.Item(0).Item("UserGroupID")))
				End If
				If Not IsDBNull(GroupToWindowsProgramDataView.Item(0).Item("WindowProgramID")) Then
					Dim myGuidConverter As New System.ComponentModel.GuidConverter
					WindowProgramID = New Guid(myGuidConverter.ConvertToString(GroupToWindowsProgramDataView.Item(0).Item("WindowProgramID")))
				End If
				Dim crypto As New CommonLib.CryptoCore
				Return True
			Else
				Return False
			End If
		End If
	Catch ex As OleDbException
		ErrorMessage = ex.Message
		Return False
	End Try
	Closeconnection()
End Function
Public Sub DefaultRestore()

End Sub
''' <summary>
''' Always returns True, so AddNew and Update never stop here.
''' </summary>
Public Function CheckData() As Boolean
	Dim ItsOk As Boolean = True
	Return ItsOk
End Function
Public Property WindowsProgramToGroupID() As System.Guid
	Get
		Return _WindowsProgramToGroupID
	End Get
	Set(ByVal Value As System.Guid)
		_WindowsProgramToGroupID = Value
	End Set
End Property
Public Property UserGroupID() As System.Guid
	Get
		Return _UserGroupID
	End Get
	Set(ByVal Value As System.Guid)
		_UserGroupID = Value
	End Set
End Property
Public Property WindowProgramID() As System.Guid
	Get
		Return _WindowProgramID
	End Get
	Set(ByVal Value As System.Guid)
		_WindowProgramID = Value
	End Set
End Property
Public Function BeforeUpdate() As Boolean
	Dim ItsOk As Boolean = True
	Return ItsOk
End Function
''' <summary>
''' Has no Where clause, so every row of GroupToWindowsProgram is removed.
''' </summary>
Public Function DeleteAll() As Boolean
	Try
		OpenConnection()
		Dim DelStr As String
		DelStr = "Delete From GroupToWindowsProgram "
		Dim DelStr1 As String
		DelStr1 = DelStr
		Dim cmd As New OleDbCommand(DelStr1, SqlConnection)
		cmd.ExecuteNonQuery()
		DeleteAll = True
	Catch ex As OleDbException
		DeleteAll = False
		ErrorMessage = ex.Message
	End Try
	Closeconnection()
End Function
''' <summary>
''' Removes the row whose key equals WindowsProgramToGroupID. The affected-row count is not checked,
''' so a key with no row still returns True.
''' </summary>
Public Function Delete() As Boolean
	Try
		OpenConnection()
		Dim DelStr As String
		DelStr = "Delete From GroupToWindowsProgram Where "
		If ClsGlobal.IsSqlServer = False Then
			DelStr = DelStr & " WindowsProgramToGroupID = @WindowsProgramToGroupID"
		Else
			DelStr = DelStr & " WindowsProgramToGroupID = ?"
		End If
		Dim DelStr1 As String
		DelStr1 = DelStr
		Dim cmd As New OleDbCommand(DelStr1, SqlConnection)
		cmd.Parameters.Add(New OleDbParameter("WindowsProgramToGroupID", OleDbType.Guid, 8, "WindowsProgramToGroupID"))
		cmd.Parameters("WindowsProgramToGroupID").Value = WindowsProgramToGroupID
		cmd.ExecuteNonQuery()
		Delete = True
	Catch ex As OleDbException
		Delete = False
		ErrorMessage = ex.Message
	End Try
	Closeconnection()
End Function
Private Function GetNewId() As Long
	Try
		OpenConnection()
		Dim GroupToWindowsProgramCmd As New OleDbCommand
		GroupToWindowsProgramCmd.Connection = SqlConnection
		GroupToWindowsProgramCmd.CommandType = CommandType.Text
		Dim sSQL As String
		sSQL = "Select Max(WindowsProgramToGroupID) as MaxID From GroupToWindowsProgram"
		GroupToWindowsProgramCmd = New OleDbCommand(sSQL, SqlConnection)
		Dim GroupToWindowsProgramDataAdapter As New OleDbDataAdapter(GroupToWindowsProgramCmd)
		Dim GroupToWindowsProgramDataSet As New DataSet
		GroupToWindowsProgramDataAdapter.Fill(GroupToWindowsProgramDataSet)
		Dim GroupToWindowsProgramDataView As DataView
		If GroupToWindowsProgramDataSet.Tables.Count > 0 Then
			GroupToWindowsProgramDataView = GroupToWindowsProgramDataSet.Tables(0).DefaultView
			If GroupToWindowsProgramDataView.Count = 1 Then
				Return Convert.ToInt32(GroupToWindowsProgramDataView.Item(0).Item("MaxID"))
			Else
				Return 0
			End If
		End If
	Catch
		Return False
	End Try
	Closeconnection()
End Function
''' <summary>
''' Uses the cached list, loading it if needed. An empty list leads to GetDefaulValues and then
''' AddNew with the current property values. Otherwise the first row's key is turned into text and
''' parsed to a Guid for Fetch.
''' </summary>
Public Function FetchFirst() As Boolean
	If DvwGroupToWindowsProgram.Count = 0 Then
		GetDefaulValues()
		FetchFirst = AddNew()
	Else
		FetchFirst = Fetch(New Guid(DvwGroupToWindowsProgram.Item(0).Item("WindowsProgramToGroupID").ToString()))
	End If
End Function
Public Sub GetDefaulValues()
End Sub
''' <summary>
''' Resets all three Guids to Guid.Empty, then calls the GetDefaulValues hook, which is empty here.
''' </summary>
Public Sub Clear()
	WindowsProgramToGroupID = System.Guid.Empty
	UserGroupID = System.Guid.Empty
	WindowProgramID = System.Guid.Empty
	GetDefaulValues()
End Sub
Public Sub SaveAll()
End Sub
''' <summary>
''' Reloads the full unfiltered list into the cache, replacing any filtered list left by an earlier
''' call with Criteria.
''' </summary>
Public Sub ResetList()
	GlDataView = GetListGroupToWindowsProgram("")
End Sub
''' <summary>
''' Queries the database only on the first read. Later reads return the cache until ResetList or
''' another GetListGroupToWindowsProgram call replaces it. The setter shows a message box and
''' discards the value.
''' </summary>
Public Property DvwGroupToWindowsProgram() As DataView
	Get
		If GlDataView Is Nothing Then
			GlDataView = GetListGroupToWindowsProgram("")
		End If
		Return GlDataView
	End Get
	Set(ByVal Value As DataView)
		MsgBox("Unexpected")
	End Set
End Property
''' <summary>
''' Set to True before AddNew to insert the row under a key the caller put in
''' WindowsProgramToGroupID.
''' </summary>
Public Property NoNewGuid() As Boolean
	Get
		Return _noNewguid
	End Get
	Set(ByVal value As Boolean)
		_noNewguid = value
	End Set
End Property
#End Region

#Region " Functions and Methods Declaration "

#End Region

End Class
