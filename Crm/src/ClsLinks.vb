Imports System
Imports System.Data.OleDb
Imports System.Data.OleDb.OleDbConnection
Imports System.Data
''' <summary>
''' Holds one row of the Links table in its properties and moves it to and from the database. Fetch
''' fills the properties from a row, AddNew and Update write them back, and DvwLinks caches the list
''' that FetchFirst reads.
''' </summary>
Public Class ClsLinks
    Public XmlFileName As String
    ''' <summary>
    ''' Cached list view shared by GetListLinks, ResetList and DvwLinks; it stays Nothing until the
    ''' list is first read.
    ''' </summary>
    Private GlDataView As DataView
    '       <table:Links>
    '       Column:LinkID

	Private _LinkID As Long
	'       Column:Name

	Private _Name As String = ""
	'       Column:TypeLinkID

	Private _TypeLinkId As Long
	'       Column:ReferenceID

	Private _ReferenceID As Long

	''' <summary>
	''' Replaced by whatever ClsGlobal.GetConnection returns each time a database method calls
	''' OpenConnection.
	''' </summary>
	Public SqlConnection As OleDbConnection = New OleDbConnection()
	''' <summary>
	''' Set from the exception text or the validation message whenever a method returns False; a
	''' success does not clear it, so an earlier message can remain.
	''' </summary>
	Public ErrorMessage As String
	Public TheConnectionString As String

	Private _SqlSpecial As String = ""
    ''' <summary>
    ''' When non-empty, GetListLinks uses this text in place of its default select, still appending
    ''' any Where criteria.
    ''' </summary>
    Public Property SqlSpecial() As String
		Get
			Return _SqlSpecial
		End Get
		Set(ByVal sqlsp As String)
			_SqlSpecial = sqlsp
		End Set
	End Property

	' Returns a DataView
    Public Function GetListLinks(Optional ByVal Criteria As String = "") As DataView
		OpenConnection()

        Dim comm As OleDbCommand = New OleDbCommand()
		Dim SqlCmd As String
        Dim dView As DataView = Nothing

		comm.Connection = SqlConnection
		comm.CommandType = CommandType.Text

		If SqlSpecial = "" Then
			SqlCmd = "Select  Links.* "
            ' The left join keeps links whose TypeLinkId has no matching TypeLink row, with
            ' TypeLinkTypeLinkName then coming back as DBNull.
            SqlCmd = SqlCmd & ", TypeLink.TypeLinkName as TypeLinkTypeLinkName "
			SqlCmd = SqlCmd & " From  Links "
            SqlCmd = SqlCmd & " left join  TypeLink on Links.TypeLinkId = TypeLink.TypeLinkId "
        Else
			SqlCmd = SqlSpecial
		End If

		' Criteria is SQL text appended as is, e.g. "LinkID = 5" gives "... Where LinkID = 5";
		' when SqlSpecial is used, that text must not already end in its own Where clause.
		If Criteria <> "" Then
			SqlCmd = SqlCmd & " Where " & Criteria
		End If

		comm.CommandText = SqlCmd

		Dim da As OleDbDataAdapter = New OleDbDataAdapter(comm)
		Dim ds As DataSet = New DataSet

        ' Fill opens a closed connection itself and restores its state afterwards.
        da.Fill(ds)

		If ds.Tables.Count > 0 Then
			dView = ds.Tables(0).DefaultView
		End If

        GlDataView = dView
        Return dView

	End Function

	'Opens the connection
	Private Sub OpenConnection()
        SqlConnection = ClsGlobal.GetConnection()
	End Sub

	''' <summary>
	''' Writes Name, TypeLinkId and ReferenceID to the row whose key equals the LinkID property;
	''' returns False with ErrorMessage set when CheckData fails or an OleDbException is thrown, and
	''' True even when no row matched.
	''' </summary>
	Public Function Update() As Boolean
		If Not CheckData() Then Return False
		'Opens the connection
        'Update only individual fields, prevent concurrency problems
		Try

			OpenConnection()

			Dim sqlComm As String
			sqlComm = "Update Links Set"
			sqlComm = sqlComm & "[Name] = @Name,"
			sqlComm = sqlComm & "[TypeLinkId] = @TypeLinkId,"
			sqlComm = sqlComm & "[ReferenceID] = @ReferenceID"

            sqlComm = sqlComm & " Where [LinkID] = @LinkID"

			Dim comm As OleDbCommand = New OleDbCommand(sqlComm, SqlConnection)
			' Parameters must be added in the same order as the placeholders in the text, because
			' OleDb binds them by position rather than by name.
			comm.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
			comm.Parameters("Name").Size = 30
			' An empty Name is stored as DBNull rather than "", and Fetch skips DBNull, so it
			' reads back as "".
			If Name <> "" Then
				comm.Parameters("Name").Value = Name
			Else
				comm.Parameters("Name").Value = System.DBNull.Value

			End If
			comm.Parameters.Add(New OleDbParameter("TypeLinkId", OleDbType.Integer))
			comm.Parameters("TypeLinkId").Value = TypeLinkId
			comm.Parameters.Add(New OleDbParameter("ReferenceID", OleDbType.Integer))
			comm.Parameters("ReferenceID").Value = ReferenceID

			comm.Parameters.Add(New OleDbParameter("LinkID", OleDbType.Integer))
			comm.Parameters("LinkID").Value = LinkID

			' Only OleDbException is caught here, so any other exception reaches the caller.
			comm.ExecuteNonQuery()
			Return True

		Catch Ex As OleDbException

			ErrorMessage = Ex.Message
			Return False

		End Try

	End Function

	''' <summary>
	''' Inserts the current properties as a new row, leaving the key to the database, then reads the
	''' generated key back into LinkID; a CheckData failure returns False before any database work.
	''' </summary>
	Public Function AddNew() As Boolean


		If Not CheckData() Then Return False

		OpenConnection()

		Dim SqlCommand As String
        SqlCommand = "Insert Into Links (  [Name],  [TypeLinkId],  [ReferenceID])"
        SqlCommand = SqlCommand & "Values ( @Name ,  @TypeLinkId ,  @ReferenceID )"

        Dim comm As OleDbCommand = New OleDbCommand(SqlCommand, SqlConnection)

        
        comm.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        comm.Parameters("Name").Size = 30

		If Name <> "" Then
			comm.Parameters("Name").Value = Name
		Else
			comm.Parameters("Name").Value = System.DBNull.Value

        End If
        comm.Parameters.Add(New OleDbParameter("TypeLinkId", OleDbType.Integer))
        comm.Parameters("TypeLinkId").Value = TypeLinkId
        comm.Parameters.Add(New OleDbParameter("ReferenceID", OleDbType.Integer))
        comm.Parameters("ReferenceID").Value = ReferenceID

		Try 'Rules to Insert
			comm.ExecuteNonQuery()
			AddNew = True
            ' Clearing the parameters lets the same command run the identity query on the same
            ' connection, which @@IDENTITY needs to report the key of this insert.
            comm.Parameters.Clear()
            comm.CommandText = "Select @@IDENTITY"
            ' If this query throws, the handler resets AddNew to False although the row was
            ' already inserted, and LinkID keeps its previous value.
            LinkID = Convert.ToInt64(comm.ExecuteScalar())

		Catch Ex As OleDbException

			AddNew = False
			ErrorMessage = Ex.Message

		End Try

	End Function

	'Fetchs the row from the database
    Public Function Fetch(ByVal LinkID As Long) As Boolean

		Try

			OpenConnection()

            Dim comm As OleDbCommand = New OleDbCommand()
			comm.Connection = SqlConnection
			comm.CommandType = CommandType.Text

			'Do Fetch 
			_LinkID = LinkID

            Dim SqlComm As String
            SqlComm = "Select * From Links" _
            & " where " & vbTab & "LinkID = @LinkID"

			comm = New OleDbCommand(SqlComm, SqlConnection)

            
            ' The key is bound as Double, so a key of 42 is sent as 42.0 and compared numerically.
            comm.Parameters.Add(New OleDbParameter("@LinkID", OleDbType.Double, 0, "LinkID"))
            comm.Parameters("@LinkID").Value = LinkID

			Dim da As OleDbDataAdapter = New OleDbDataAdapter(comm)

            Dim ds As DataSet = New DataSet

			da.Fill(ds)

            Dim dView As DataView


            If ds.Tables.Count > 0 Then

                dView = ds.Tables(0).DefaultView

                If dView.Count = 1 Then
                    ' Clear runs first so a DBNull column leaves its property at the reset value
                    ' (0 or "") instead of the previous row's value.
                    Clear()
                    _LinkID = LinkID
                    If Not IsDBNull(dView(0)("LinkID")) Then
                        ' Convert.ToInt32 throws OverflowException for values outside the Int32
                        ' range, although the properties are Long.
                        LinkID = Convert.ToInt32(dView(0)("LinkID"))
                    End If
                    If Not IsDBNull(dView(0)("Name")) Then
                        Name = Convert.ToString(dView(0)("Name"))
                    End If
                    If Not IsDBNull(dView(0)("TypeLinkId")) Then
                        TypeLinkId = Convert.ToInt32(dView(0)("TypeLinkId"))
                    End If
                    If Not IsDBNull(dView(0)("ReferenceID")) Then
                        ReferenceID = Convert.ToInt32(dView(0)("ReferenceID"))
                    End If

                    Return True

                Else
                    Return False

                End If

            End If

        Catch Ex As OleDbException

            ErrorMessage = Ex.Message
			Return False

		End Try

	End Function

	Public Function CheckData() As Boolean

		' The 30-character limit matches the parameter size used in Update and AddNew; a
		' 31-character name returns False with this message.
		If Name.Length > 30 Then

            ErrorMessage = "Name can have maximum 30 characters"

			Return False

		End If

        Return True

	End Function

	Public Property LinkID() As Long

		Get
			Return _LinkID
		End Get

		Set(ByVal value As Long)

			_LinkID = Value

		End Set

	End Property

	Public Property Name() As String

		Get

			' Comparing a String to Nothing with = is also true for "", so a Nothing value becomes
			' "" and Name.Length in CheckData never sees Nothing.
			If _Name = Nothing Then
				_Name = ""
			End If

			Return _Name

		End Get

		Set(ByVal value As String)

			_Name = Value

		End Set

	End Property

	Public Property TypeLinkId() As Long

		Get
			Return _TypeLinkId
		End Get

		Set(ByVal value As Long)

			_TypeLinkId = Value

		End Set

	End Property

	Public Property ReferenceID() As Long

		Get
			Return _ReferenceID
		End Get

		Set(ByVal value As Long)

			_ReferenceID = Value

		End Set

	End Property

	Public Function BeforeUpdate() As Boolean

		Dim res As Boolean = True

		' Always True; no checks are made.
		Return res
	End Function

	''' <summary>
	''' Removes every row of Links; the cached view is not refreshed until ResetList runs.
	''' </summary>
	Public Function DeleteAll() As Boolean

		Try

			OpenConnection()

			Dim SqlComm As String = "Delete From Links "

			Dim comm As OleDbCommand = New OleDbCommand(SqlComm, SqlConnection)

			comm.ExecuteNonQuery()

			Return True

		Catch Ex As OleDbException

			ErrorMessage = Ex.Message

			Return False

		End Try

	End Function

	''' <summary>
	''' Deletes the row keyed by the current LinkID property, so Fetch or AddNew must have set it;
	''' returns True even if no row matched.
	''' </summary>
	Public Function Delete() As Boolean

		Try

			OpenConnection()

            Dim Sqlcomm As String = "Delete From Links Where "

			Sqlcomm = Sqlcomm & " LinkID = @LinkID" 

			Dim comm As OleDbCommand = New OleDbCommand(Sqlcomm, SqlConnection)
			'	    LinkID Parameter 
			comm.Parameters.Add(New OleDbParameter("LinkID", OleDbType.Double, 0, "LinkID"))
			comm.Parameters("LinkID").Value = LinkID

			comm.ExecuteNonQuery()

			Return True

		Catch Ex As OleDbException

			ErrorMessage = Ex.Message

			Return False

		End Try

	End Function

    ''' <summary>
    ''' On an empty table Max returns DBNull, Convert.ToInt32 throws, the empty Catch swallows it
    ''' and the function returns the default 0; any other failure also returns 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()

            Dim comm As OleDbCommand = New OleDbCommand()
            comm.Connection = SqlConnection
            comm.CommandType = CommandType.Text

            Dim SqlComm As String
            SqlComm = "Select Max(LinkID) as MaxID From Links"

            comm = New OleDbCommand(SqlComm, SqlConnection)

            Dim da As OleDbDataAdapter = New OleDbDataAdapter(comm)
            Dim ds As DataSet = New DataSet

            da.Fill(ds)

            Dim dView As DataView


            If ds.Tables.Count > 0 Then

                dView = ds.Tables(0).DefaultView

                If dView.Count = 1 Then
                    Return Convert.ToInt32(dView(0)("MaxID"))
                Else
                    Return 0
                End If
            End If

        Catch

        End Try

    End Function

    ''' <summary>
    ''' With an empty list, inserts a new row from default values and the current Name; otherwise
    ''' fetches the first row in list order.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwLinks.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' CInt narrows the key to Int32 before Fetch widens it back to Long.
            FetchFirst = Fetch(CInt(DvwLinks(0)("LinkID")))
        End If
    End Function

    Public Sub GetDefaulValues()
        TypeLinkId = Convert.ToInt32(0)
        ReferenceID = Convert.ToInt32(0)
    End Sub

    Public Sub Clear()
        ' Assigning Nothing to a Long sets it to 0.
        LinkID = Nothing
        Name = ""
        TypeLinkId = Nothing
        ReferenceID = Nothing

        ' Reapplies the defaults after the reset, so anything GetDefaulValues sets wins.
        GetDefaulValues()
    End Sub

    Public Sub SaveAll()

    End Sub

    Public Sub ResetList()
        ' Rereads the list with the current SqlSpecial and no criteria, replacing the cached view.
        GlDataView = GetListLinks()
    End Sub

    ''' <summary>
    ''' Loads the full list on first read and returns the same cached view afterwards, so later
    ''' inserts and deletes appear only after ResetList; the setter ignores the value and only shows
    ''' a message box.
    ''' </summary>
    Public Property DvwLinks() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListLinks()
            End If
            Return GlDataView
        End Get
        Set(ByVal Vw As DataView)
            MsgBox("Unexpected")
        End Set
    End Property

 

End Class
