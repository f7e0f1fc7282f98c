' Keeps one TypeLink row in memory as an id and a name, and moves it to and from the TypeLink
' table over OLE DB; it also lists, deletes and checks for rows. Every database method calls
' OpenConnection first and Closeconnection last. The connection is either a new one owned by this
' instance (when _forcenew is set, or when the connection string contains "Server=tcp") or one
' obtained from ClsGlobal.GetConnection, and only an owned connection is closed. Fetch fills
' TypeLinkId and TypeLinkName, which Update, AddNew and Delete then write back. DvwTypeLink caches
' the list in GlDataView until ResetList or another GetListTypeLink call replaces it.
Option Strict Off
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports CommonLib
Public Class ClsTypeLink
	
#Region " Class Member Declarations "
    Public XmlFileName As String
    ''' <summary>
    ''' Cache of the last GetListTypeLink result. It is filled on the first read of DvwTypeLink and
    ''' replaced by every later GetListTypeLink call.
    ''' </summary>
    Dim GlDataView As DataView
	Dim _TypeLinkId As Long
	Dim _TypeLinkName As String = ""
	''' <summary>
	''' OpenConnection replaces this object on each database call, so callers should not hold on to
	''' it across calls.
	''' </summary>
	Public SqlConnection As New OleDbConnection()
    ''' <summary>
    ''' Set by CheckData and by the OleDbException handlers. A successful call never clears it, so
    ''' it can still hold an earlier message.
    ''' </summary>
    Public ErrorMessage As String
    
    Public TheConnectionString As String
    
    ''' <summary>
    ''' When this is empty, OpenConnection falls back to ClsGlobal.GetConnectionString(). On the
    ''' owned-connection path that fallback is also stored back here.
    ''' </summary>
    Private _ConnectionStringDatabase As String = ""
    Property ConnectionStringDatabase() As String
        Get
            Return _ConnectionStringDatabase
        End Get
        Set(ByVal Value As String)
            _ConnectionStringDatabase = Value
            
        End Set
    End Property
    
    ''' <summary>
    ''' When True, OpenConnection opens a private connection and Closeconnection closes it.
    ''' OpenConnection also sets this to True once it sees "Server=tcp", and no code here sets it
    ''' back to False.
    ''' </summary>
    Dim _forcenew As Boolean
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
    ''' Reads at most one id and returns True when any row exists. Any exception gives False. If
    ''' Fill returns no table, the result stays at the default False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            OpenConnection()
            
            Dim SqlCmd As New OleDbCommand()
            SqlCmd.Connection = Me.SqlConnection
            SqlCmd.CommandType = CommandType.Text
            
            SqlCmd.CommandText = "Select Top 1 TypeLinkId from TypeLink"
            
            Dim ad As New OleDbDataAdapter(SqlCmd)
            Dim ds As New DataSet
            ad.Fill(ds)
            If ds.Tables.Count > 0 Then
                Dim dvw As DataView = ds.Tables(0).DefaultView
                
                If dvw.Count > 0 Then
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
    ''' Appends Criteria unchanged after " Where ". For example, Criteria "TypeLinkId &gt; 3" gives
    ''' "Select  TypeLink.* From TypeLink  Where TypeLinkId &gt; 3". When SqlSpecial is set, it
    ''' replaces the base SELECT.
    ''' </summary>
    Public Function GetListTypeLink(Optional ByVal Criteria As String = "") As DataView
        
        OpenConnection()
        Dim SqlCmd As New OleDbCommand()
        Dim RetDataView As DataView = Nothing
        SqlCmd.Connection = Me.SqlConnection
        SqlCmd.CommandType = CommandType.Text
        Dim SqlString As String
        
        If SqlSpecial = "" Then
            SqlString = "Select  TypeLink.* "
            SqlString &= "From TypeLink "
        Else
            SqlString = SqlSpecial
        End If
        
        If Criteria <> "" Then
            SqlString &= " Where " & Criteria
            
        End If
        ' The SQL is sent as written only when this instance's connection string equals
        ' ClsGlobal.ConnectionDatabase(). Otherwise it is passed through ClsGlobal.AdaptSql first.
        If ConnectionStringDatabase = ClsGlobal.ConnectionDatabase() Then
            SqlCmd.CommandText = SqlString
        Else
            SqlCmd.CommandText = ClsGlobal.AdaptSql(SqlString)
            
        End If
        Dim ad As New OleDbDataAdapter(SqlCmd)
        Dim ds As New DataSet
        ' A failed fill closes an owned connection and then rethrows to the caller. This method
        ' does not report failures through ErrorMessage.
        Try
            ad.Fill(ds)
        Catch
            Closeconnection()
            Throw
        End Try
        If ds.Tables.Count > 0 Then
            RetDataView = ds.Tables(0).DefaultView
        End If
        
        ' Even a call with Criteria replaces the cache, so a filtered call narrows what
        ' DvwTypeLink and FetchFirst see afterwards.
        GlDataView = RetDataView
        GetListTypeLink = RetDataView
        Closeconnection()
    End Function
    ''' <summary>
    ''' Closes the connection only when this instance owns it and it is open. Connections from
    ''' ClsGlobal.GetConnection are left as they are.
    ''' </summary>
    Public Function Closeconnection()
        If _forcenew Then
            If Me.SqlConnection.State = ConnectionState.Open Then
                Me.SqlConnection.Close()
            End If
        End If
    End Function
    Private Sub OpenConnection()
        
        
        Dim _ConnectionString As String
        
        If Me.ConnectionStringDatabase = "" Then
            _ConnectionString = ClsGlobal.GetConnectionString()
        Else
            _ConnectionString = Me.ConnectionStringDatabase
        End If
        
        ' Both sides are upper-cased, so the match ignores case. For example, "server=TCP:host"
        ' also switches this instance to owned connections.
        If InStr(1, _ConnectionString.ToUpper, "Server=tcp".ToUpper) Then
            _forcenew = True
        End If
        If _forcenew Then
            
            ' An already open owned connection is reused; any other state gets a fresh connection.
            If Me.SqlConnection.State <> ConnectionState.Open Then
                Me.SqlConnection = New OleDbConnection()
                If Me.ConnectionStringDatabase = "" Then
                    ' Storing the global string here means later calls, and the ConnectionDatabase
                    ' comparison in GetListTypeLink, see the global value instead of an empty one.
                    Me.ConnectionStringDatabase = ClsGlobal.GetConnectionString()
                End If
                
                Me.SqlConnection.ConnectionString = Me.ConnectionStringDatabase
                
                ' Call Open on the Connection object since you used
                ' the Constructor to initialize the Connection object
                Me.SqlConnection.Open()
                
            End If
        Else
            
            If Me.ConnectionStringDatabase <> "" Then
                Me.SqlConnection = ClsGlobal.GetConnection(Me.ConnectionStringDatabase)
            Else
                Me.SqlConnection = ClsGlobal.GetConnection()
            End If
        End If
    End Sub
    ' ------------------------------------------------------------
    ' Procedure   : Update
    ' Description : Update Procedure
    ' ------------------------------------------------------------
    Public Function Update() As Boolean
        ' When the name is too long, CheckData sets ErrorMessage and nothing reaches the database.
        If Not CheckData() Then
            Return False
        End If
        DefaultRestore()
        Try
            
            Dim Crypto As New CryptoCore()
            OpenConnection()
            
            Dim strSQL As String = "Update TypeLink Set"
            ' Uses @-named markers when ClsGlobal.IsSqlServer() is False and ? markers otherwise.
            ' OLE DB text commands bind parameters by position, so they must be added in marker
            ' order: name, then id.
            If ClsGlobal.IsSqlServer() = False Then
                strSQL = strSQL & "[TypeLinkName] = @TypeLinkName"
            Else
                strSQL = strSQL & "[TypeLinkName] = ?"
            End If
            If ClsGlobal.IsSqlServer() = False Then
                strSQL = strSQL & " Where [TypeLinkId] = @TypeLinkId"
            Else
                strSQL = strSQL & " Where [TypeLinkId] = ?"
            End If
            
            Dim cmd As New OleDbCommand(strSQL, Me.SqlConnection)
            
            cmd.Parameters.Add(New OleDbParameter("TypeLinkName", OleDbType.VarWChar))
            cmd.Parameters("TypeLinkName").Size = 50
            ' An empty name is saved as NULL. A NULL read back by Fetch leaves the name as ""
            ' after Clear, so the two states round-trip.
            If TypeLinkName <> "" Then
                cmd.Parameters("TypeLinkName").Value = TypeLinkName
            Else
                cmd.Parameters("TypeLinkName").Value = System.DBNull.Value
            End If
            
            cmd.Parameters.Add(New OleDbParameter("TypeLinkId", OleDbType.Integer))
            cmd.Parameters("TypeLinkId").Value = TypeLinkId
            
            cmd.ExecuteNonQuery()
            Update = True
        Catch ex As System.Data.OleDb.OleDbException
            Update = False
            ErrorMessage = ex.Message
        End Try
        ' Runs after success or a caught OleDbException. Other exception types leave the method
        ' before this line.
        Closeconnection()
    End Function
    
    ''' <summary>
    ''' Inserts whatever TypeLinkId currently holds; after GetDefaulValues that is 0. The connection
    ''' and command setup sit outside the Try, so only failures of ExecuteNonQuery are caught.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then
            Return False
        End If
        DefaultRestore()
        Dim Crypto As New CryptoCore()
        OpenConnection()
        Dim strSQL As String
        
        strSQL = "Insert Into TypeLink (  [TypeLinkId],  [TypeLinkName])"
        
        If ClsGlobal.IsSqlServer() = False Then
            strSQL = strSQL & "Values ( @TypeLinkId " & ", " & " @TypeLinkName )"
        Else
            strSQL = strSQL & "Values ( ?" & ", " & " ?)"
        End If
        
        Dim cmd As New OleDbCommand(strSQL, Me.SqlConnection)
        
        cmd.Parameters.Add(New OleDbParameter("TypeLinkId", OleDbType.Integer))
        cmd.Parameters("TypeLinkId").Value = TypeLinkId
        cmd.Parameters.Add(New OleDbParameter("TypeLinkName", OleDbType.VarWChar))
        cmd.Parameters("TypeLinkName").Size = 50
        If TypeLinkName <> "" Then
            cmd.Parameters("TypeLinkName").Value = TypeLinkName
        Else
            cmd.Parameters("TypeLinkName").Value = System.DBNull.Value
        End If
        Try
            cmd.ExecuteNonQuery()
            AddNew = True
        Catch ex As System.Data.OleDb.OleDbException
            Dim TheExMsg As String = ex.Message
            AddNew = False
            ErrorMessage = ex.Message
            
        End Try
        Closeconnection()
    End Function
    
#End Region
    
#Region " Class functions and Procedure "

    
	' ------------------------------------------------------------
	' Procedure   : Fetch
	' Description : Fetch Procedure
	' ------------------------------------------------------------
	Public Function Fetch(ByVal TypeLinkId As Long) As Boolean
		Try
			' Clear class
			Clear()
			' Open connection
			
			OpenConnection()
            
			' Execute query
			Dim SqlCmd As New OleDbCommand()
			SqlCmd.Connection = Me.SqlConnection
			SqlCmd.CommandType = CommandType.Text
			' The requested id is kept even when no row matches. Clear has already run, so in that
			' case the instance holds this id with an empty name.
			_TypeLinkId = TypeLinkId
            
			Dim SqlString As String
            
			If ClsGlobal.IsSqlServer() = False Then
				SqlString = "Select * From TypeLink where " & vbTab & vbTab & "TypeLinkId = @TypeLinkId"
                
			Else
				SqlString = "Select * From TypeLink where " & vbTab & vbTab & "TypeLinkId = ?"
                
			End If
			SqlCmd = New OleDbCommand(SqlString, Me.SqlConnection)
            
			' The id is bound as Double. It is the only marker, so it binds to the first position.
			SqlCmd.Parameters.Add(New OleDbParameter("@TypeLinkId", OleDbType.Double, 0, "TypeLinkId"))
			SqlCmd.Parameters("@TypeLinkId").Value = TypeLinkId
            
			Dim ad As New OleDbDataAdapter(SqlCmd)
			Dim ds As New DataSet
			ad.Fill(ds)
			If ds.Tables.Count > 0 Then
				Dim dvw As DataView = ds.Tables(0).DefaultView
                
				' Only exactly one row counts as found; zero or several rows give False. If Fill
				' returns no table, the result stays at the default False.
				If dvw.Count = 1 Then
                    If Not IsDBNull(dvw(0)("TypeLinkId")) Then
                        ' A value outside the Int32 range raises OverflowException, which the
                        ' OleDbException handler does not catch.
                        Me.TypeLinkId = Convert.ToInt32(dvw(0)("TypeLinkId"))
                    End If
                    If Not IsDBNull(dvw(0)("TypeLinkName")) Then
                        Me.TypeLinkName = Convert.ToString(dvw(0)("TypeLinkName"))
                    End If
                    
					Dim Crypto As New CryptoCore()

			
					Fetch = True
				Else
					Fetch = False
				End If
			End If
		Catch ex As System.Data.OleDb.OleDbException
			ErrorMessage = ex.Message
			Fetch = False
		End Try
		Closeconnection()
	End Function
	' ------------------------------------------------------------
	' Procedure   : DefaultRestore
	' Description : DefaultRestore Procedure
	' ------------------------------------------------------------
    Public Sub DefaultRestore()
        
    End Sub
	' ------------------------------------------------------------
	' Procedure   : Check
	' Description : This Check the class properties
	' ------------------------------------------------------------
	Public Function CheckData() As Boolean
		' This 50-character limit matches the parameter Size used by Update and AddNew: 50
		' characters pass and 51 fail. The TypeLinkName getter turns Nothing into "", so Length
		' always has a string to work on.
		If TypeLinkName.Length > 50 Then
			ErrorMessage = "TypeLinkName can have maximum 50 characters"
			Return False
		End If
		Return True
	End Function

	
#End Region
	
#Region " Class Property Declarations "
    
    Public Property TypeLinkId() As Long
        Get
            Return _TypeLinkId
        End Get
        Set(ByVal Value As Long)
            _TypeLinkId = Value
        End Set
    End Property
    
    
    
    Public Property TypeLinkName() As String
        Get
            ' In Visual Basic, "" = Nothing is True, so both an unset name and an empty name come
            ' back as "".
            If _TypeLinkName = Nothing Then
                _TypeLinkName = ""
            End If
            Return _TypeLinkName
        End Get
        Set(ByVal Value As String)
            _TypeLinkName = Value
        End Set
    End Property
    
    Public Function BeforeUpdate() As Boolean
        BeforeUpdate = True
    End Function
    ''' <summary>
    ''' Removes every row without a condition. The cached GlDataView is not refreshed; ResetList
    ''' reloads it.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim SqlString As String
            SqlString = "Delete From TypeLink "
            Dim cmd As New OleDbCommand(SqlString, Me.SqlConnection)
            cmd.ExecuteNonQuery()
            DeleteAll = True
        Catch ex As System.Data.OleDb.OleDbException
            DeleteAll = False
            ErrorMessage = ex.Message
        End Try
        
        Closeconnection()
    End Function
    
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim SqlString As String
            
            SqlString = "Delete From TypeLink Where "
            If ClsGlobal.IsSqlServer() = False Then
                SqlString = SqlString & " TypeLinkId = @TypeLinkId"
            Else
                SqlString = SqlString & " TypeLinkId = ?"
            End If
            Dim cmd As New OleDbCommand(SqlString, Me.SqlConnection)
            
            ' Deletes by the current TypeLinkId, which after Fetch is the loaded row. True only
            ' means the statement ran, even when no row matched.
            cmd.Parameters.Add(New OleDbParameter("TypeLinkId", OleDbType.Double, 0, "TypeLinkId"))
            cmd.Parameters("TypeLinkId").Value = TypeLinkId
            cmd.ExecuteNonQuery()
            Delete = True
        Catch ex As System.Data.OleDb.OleDbException
            Delete = False
            ErrorMessage = ex.Message
        End Try
        
        Closeconnection()
    End Function
    
    ''' <summary>
    ''' Returns the largest existing id. On an empty table Max gives NULL, Convert.ToInt32 of DBNull
    ''' throws InvalidCastException, and the empty Catch turns that into 0. Any other error also
    ''' yields 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim SqlCmd As New OleDbCommand()
            SqlCmd.Connection = Me.SqlConnection
            SqlCmd.CommandType = CommandType.Text
            
            Dim SqlString As String
            SqlString = "Select Max(TypeLinkId) as MaxID From TypeLink"
            SqlCmd = New OleDbCommand(SqlString, Me.SqlConnection)
            
            Dim ad As New OleDbDataAdapter(SqlCmd)
            Dim ds As New DataSet
            ad.Fill(ds)
            If ds.Tables.Count > 0 Then
                Dim dvw As DataView = ds.Tables(0).DefaultView
                
                If dvw.Count = 1 Then
                    GetNewId = Convert.ToInt32(dvw(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
                
            End If
        Catch
            
        End Try
        Closeconnection()
    End Function
    ''' <summary>
    ''' Uses the cached view, so "first" means the first row of whatever GetListTypeLink last
    ''' loaded. When that view is empty, a row with id 0 and the current name is inserted through
    ''' AddNew.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwTypeLink.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            FetchFirst = Fetch(CInt(DvwTypeLink(0)("TypeLinkId")))
            
        End If
    End Function
    Public Sub GetDefaulValues()
        ' Only the id is reset here; the name keeps its current value.
        Me.TypeLinkId = Convert.ToInt32(0)
        
    End Sub
    ''' <summary>
    ''' Resets both fields, then calls GetDefaulValues so that any defaults it applies come last.
    ''' </summary>
    Public Sub Clear()
        Me.TypeLinkId = 0
        Me.TypeLinkName = ""
        GetDefaulValues()
    End Sub
	
    
#End Region
    
#Region " Function for preparing the parameters "


#End Region
	
#Region " Main Class Population Functions "


	
#End Region
    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Reloads the cache with no criteria, which undoes any earlier filtered GetListTypeLink call.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListTypeLink()
    End Sub
    ''' <summary>
    ''' Loads the list on the first read. The setter does not store the value it is given; it only
    ''' shows a message box.
    ''' </summary>
    Property DvwTypeLink() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListTypeLink()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property
    
    Private _noNewguid As Boolean
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property
    
End Class
