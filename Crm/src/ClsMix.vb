Imports System.Data.OleDb

''' <summary>
''' Data class for one Mix record whose fields sit in private members behind properties, plus list
''' queries that merge rows from several link tables into a single DataView tagged with a TypeLink
''' number.
''' </summary>
Public Class ClsMix     
	Public XmlFileName As String
    ''' <summary>
    ''' Cached list view: filled by GetListMix, read lazily through DvwMix and reloaded by
    ''' ResetList.
    ''' </summary>
    Dim GlDataView as Dataview
    Dim _MixID As Guid
    Dim _Name As String = ""
    Dim _Url As String = ""
    Dim _Description As String = ""
    Dim _GroupID As guid
    Dim _Sequence As Long
    ''' <summary>
    ''' The New connection here is replaced by ClsGlobal.GetConnection the first time any database
    ''' method calls OpenConnection.
    ''' </summary>
    Public SqlConnection as New OleDbConnection
    ''' <summary>
    ''' Set by CheckData and by each OleDbException handler; nothing here clears it after a success,
    ''' so read it only when a method has returned False.
    ''' </summary>
    Public ErrorMessage as String
    Public TheConnectionString As String
    Dim _SqlSpecial As string = ""
    Public ConnectionStringDatabase As String
''' <summary>
''' Holds the union statement that GetListMix last built with UnionSql.
''' </summary>
Public Property SqlSpecial() As string
        Get
            Return _SqlSpecial
        End Get
        Set
            _SqlSpecial = Value
        End Set        
    End Property

''' <summary>
''' Builds the list statement, runs it through a data adapter and returns the first table's
''' DefaultView, also caching it in GlDataView so DvwMix can reuse it.
''' </summary>
Function GetListMix(Optional ByVal Criteria As String = "") as Dataview
  OpenConnection()
  Dim DvwReturn As DataView = Nothing
  Dim SqlCommand As New OleDbCommand()
  SqlCommand.Connection=SqlConnection
  SqlCommand.CommandType=CommandType.Text
  Dim strSql As String
  ' UnionSql builds text on every call, even for an empty Criteria, so the union across the link
  ' tables is the query that runs; the plain Mix and Groups join below is used only when
  ' SqlSpecial comes back empty.
  SqlSpecial = UnionSql(Criteria)
   If SqlSpecial ="" Then
   
    strSql  = "Select  Mix.* " 
    strSql  += ", Groups.GroupName as GroupsGroupName " 
     
    strSql += " From  Mix " 
    
    strSql  += " left join  Groups on Mix.GroupID = Groups.GroupID " 
    Else
    strsql = SqlSpecial
    End If
   
    If Criteria <> "" Then
    End If
    ' The chosen text is passed through ClsGlobal.AdaptSql before it becomes the command text.
    SqlCommand.CommandText=ClsGlobal.AdaptSql(strSql)
 Dim DAdapterGrid As New OleDbDataAdapter(SqlCommand)
  Dim DSetGrid As New DataSet()
  DAdapterGrid.Fill(DSetGrid)
  ' With no result table, DvwReturn stays Nothing, and that Nothing is both cached and returned.
  If DSetGrid.Tables.Count > 0
     DvwReturn = DSetGrid.Tables(0).DefaultView()
  End If
     GlDataView = DvwReturn
  GetListMix =DvwReturn
 End Function
''' <summary>
''' Every database method calls this first, so each command runs on the connection that
''' ClsGlobal.GetConnection supplies.
''' </summary>
Private Sub OpenConnection()
 SqlConnection = ClsGlobal.GetConnection()
End Sub
''' <summary>
''' Returns False without touching the database when CheckData rejects the lengths; only
''' OleDbException is caught, so any other exception reaches the caller.
''' </summary>
Public Function Update() as boolean
Dim strsql as string
dim SqlCommand as OleDbCommand
If CheckData()= False Then
    return false
end if
Try 
Dim ObjCrypto As New Commonlib.CryptoCore
     OpenConnection()
  
    ' OleDb binds parameters by position, not by name, so the Add calls below must follow the
    ' placeholder order here: Name, Url, Description, GroupID, Sequence and finally MixID for the
    ' Where clause.
    strSql="Update Mix Set" 
    strSql +="[Name] = @Name," 
    strSql +="[Url] = @Url," 
    strSql +="[Description] = @Description," 
    strSql +="[GroupID] = @GroupID," 
    strSql +="[Sequence] = @Sequence"
	
   strSql += " Where [MixID] = @MixID"
   
   SqlCommand= New OleDbCommand(Strsql, SqlConnection)
   
   
   SqlCommand.Parameters.Add(new OleDbParameter("Name", OleDbType.VarWChar))
   SqlCommand.Parameters("Name").Size = 70
    ' Empty text is sent as DBNull, so a blank field is stored as NULL rather than an empty
    ' string; Url and Description follow the same rule.
    If Name <> ""
     SqlCommand.Parameters("Name").Value = Name
    Else
     SqlCommand.Parameters("Name").Value = DBNull.Value
    End If

   SqlCommand.Parameters.Add(new OleDbParameter("Url", OleDbType.VarWChar))
   SqlCommand.Parameters("Url").Size = 250
    If Url <> ""
     SqlCommand.Parameters("Url").Value = Url
    Else
     SqlCommand.Parameters("Url").Value = DBNull.Value
    End If

   SqlCommand.Parameters.Add(new OleDbParameter("Description", OleDbType.VarWChar))
   SqlCommand.Parameters("Description").Size = 0
    If Description <> ""
     SqlCommand.Parameters("Description").Value = Description
    Else
     SqlCommand.Parameters("Description").Value = DBNull.Value
    End If

   ' GroupID and Sequence are always sent as their current values; an unset GroupID goes out as
   ' Guid.Empty, not NULL.
   SqlCommand.Parameters.Add(new OleDbParameter("GroupID", OleDbType.Guid,8,"GroupID"))
   SqlCommand.Parameters("GroupID").Value = GroupID
   SqlCommand.Parameters.Add(new OleDbParameter("Sequence", OleDbType.Integer))   
   SqlCommand.Parameters("Sequence").Value = Sequence
    
   ' Added last because its placeholder is the last one in the statement; the row updated is the
   ' one whose key equals the MixID property.
   SqlCommand.Parameters.Add(new OleDbParameter("MixID", OleDbType.Guid, 8, "MixID"))

   SqlCommand.Parameters("MixID").Value = MixID
   
   
   SqlCommand.ExecuteNonQuery()
  Update=TRUE

  Catch SqlException As OleDbException
	     Update=FALSE
         ErrorMessage = SqlException.Message
  End Try
End Function
''' <summary>
''' Inserts the current property values as a new Mix row and returns True when the insert runs;
''' CheckData failures return False with ErrorMessage set.
''' </summary>
Public Function AddNew() As boolean
 Dim strsql As String
 
  If CheckData()= False then
    return false
  end if
   
  Dim ObjCrypto As New Commonlib.CryptoCore

  OpenConnection()
  	   
   ' Columns and Values placeholders are listed in the same order as the Add calls below, since
   ' OleDb matches parameters by position.
   strSql  = "Insert Into Mix (" & _
"  [MixID]," & _
"  [Name]," & _
"  [Url]," & _
"  [Description]," & _
"  [GroupID]," & _
"  [Sequence])"
   strsql += "Values (" & _
	" @MixID , " & _
	" @Name , " & _
	" @Url , " & _
	" @Description , " & _
	" @GroupID , " & _
	" @Sequence" & _
    " )"

   Dim SqlCommand As New OleDbCommand(Strsql, SqlConnection)
   
 
   SqlCommand.Parameters.Add(new OleDbParameter("MixID", OleDbType.Guid,8,"MixID"))
   ' With NoNewGuid set, the caller's MixID becomes the key; otherwise a fresh Guid is generated
   ' and written back to MixID so that a later Update or Delete targets the new row.
   If NoNewGuid Then
    SqlCommand.Parameters("MixID").Value = MixID
   Else
    Dim oGuidMixID As Guid
	   oGuidMixID = System.Guid.NewGuid()
      SqlCommand.Parameters("MixID").Value = oGuidMixID
       MixID = oGuidMixID
	
  End If

   SqlCommand.Parameters.Add(new OleDbParameter("Name", OleDbType.VarWChar))
   SqlCommand.Parameters("Name").Size = 70
    If Name <> ""
     SqlCommand.Parameters("Name").Value = Name
    Else
     SqlCommand.Parameters("Name").Value = DBNull.Value
    End If

   SqlCommand.Parameters.Add(new OleDbParameter("Url", OleDbType.VarWChar))
   SqlCommand.Parameters("Url").Size = 250
    If Url <> ""
     SqlCommand.Parameters("Url").Value = Url
    Else
     SqlCommand.Parameters("Url").Value = DBNull.Value
    End If

   SqlCommand.Parameters.Add(new OleDbParameter("Description", OleDbType.VarWChar))
   SqlCommand.Parameters("Description").Size = 0
    If Description <> ""
     SqlCommand.Parameters("Description").Value = Description
    Else
     SqlCommand.Parameters("Description").Value = DBNull.Value
    End If

   SqlCommand.Parameters.Add(new OleDbParameter("GroupID", OleDbType.Guid,8,"GroupID"))
   SqlCommand.Parameters("GroupID").Value = GroupID
   SqlCommand.Parameters.Add(new OleDbParameter("Sequence", OleDbType.Integer))   
   SqlCommand.Parameters("Sequence").Value = Sequence
      
   ' Only the execution is guarded: a failure inside OpenConnection or while the parameters are
   ' built is not caught here.
   Try
       SqlCommand.ExecuteNonQuery()
       AddNew = True
    Catch SqlException As OleDbException
		Dim StrMessage as string
		StrMessage = SqlException.Message
         AddNew=FALSE
         ErrorMessage = SqlException.Message
    End Try
 
End Function

''' <summary>
''' Resets all fields and stores the key, then lets fetchMix fill Name and Description; GroupID and
''' Sequence keep their Clear defaults.
''' </summary>
Public Function Fetch(MixID As Guid) as boolean
	Try
        Clear()
        Me.MixID = MixID
	    ' fetchMix leaves the fields blank when no table holds the key, and this method still
	    ' returns True in that case.
	    fetchMix(MixID)
        Return True
	Catch SqlException As OleDbException
        ErrorMessage = SqlException.Message
        Return False	     
	End Try

End Function
''' <summary>
''' The limits of 70 and 250 match the parameter sizes given to Name and Url in AddNew and Update;
''' Description has no length check.
''' </summary>
Function CheckData() as boolean
  If Name.length > 70
    ErrorMessage="Name can have maximum 70 characters"
    CheckData= False
    Exit Function 
  End If
  If Url.length > 250
    ErrorMessage="Url can have maximum 250 characters"
    CheckData= False
    Exit Function 
  End If
  CheckData= True
End Function
Public Property MixID As Guid
    Get      
      Return _MixID
    End Get
    Set 
      _MixID = value
    End Set
End property
Public Property Name As String
    Get
     ' Turns a Nothing value into an empty string, so the Length checks in CheckData and the
     ' empty-text tests in AddNew and Update never meet a null; Url and Description do the same.
     If _Name = Nothing Then
        _Name =""
     End If
      Return _Name
    End Get
    Set 
      _Name = value
    End Set
End property
Public Property Url As String
    Get
     If _Url = Nothing Then
        _Url =""
     End If
      Return _Url
    End Get
    Set 
      _Url = value
    End Set
End property
Public Property Description As String
    Get
     If _Description = Nothing Then
        _Description =""
     End If
      Return _Description
    End Get
    Set 
      _Description = value
    End Set
End property
Public Property GroupID As guid
    Get      
      Return _GroupID
    End Get
    Set 
      _GroupID = value
    End Set
End property
Public Property Sequence As Long
    Get      
      Return _Sequence
    End Get
    Set 
      _Sequence = value
    End Set
End property
Public Function BeforeUpdate() As boolean

return true
End Function
''' <summary>
''' Runs a Delete on Mix with no Where clause, so every row in the table is removed.
''' </summary>
Function DeleteAll() as Boolean
    try
	OpenConnection()
	Dim strsql as string 
	strsql ="Delete From Mix " 
	
	Dim SqlCommand As New OleDbCommand(strsql, SqlConnection)
    SqlCommand.ExecuteNonQuery()
    DeleteAll = true
    Catch SqlException As OleDbException
	  	DeleteAll = false
		ErrorMessage = SqlException.Message
    End Try

End Function

''' <summary>
''' Removes only the Mix row whose key equals the current MixID property.
''' </summary>
Public Function Delete() As Boolean
        try
		OpenConnection()
		Dim strsql as string 
		strsql ="Delete From Mix Where " 
			strsql += " MixID = @MixID" 
		
		Dim SqlCommand As New OleDbCommand(strsql, SqlConnection)
      	SqlCommand.Parameters.Add(new OleDbParameter("MixID", OleDbType.Guid,8,"MixID"))
      	SqlCommand.Parameters("MixID").Value = MixID
      	SqlCommand.ExecuteNonQuery()
      	Delete = true
        Catch SqlException As OleDbException
		Delete = false
		ErrorMessage = SqlException.Message
        End Try
End Function
''' <summary>
''' The empty Catch swallows any exception, and the function then returns its default of 0; a result
''' that is not exactly one row also gives 0.
''' </summary>
private function GetNewId() as long
    Try
	OpenConnection()
  Dim DvwReturn As DataView
  Dim SqlCommand As New OleDbCommand()
  SqlCommand.Connection=SqlConnection
  SqlCommand.CommandType=CommandType.Text
  Dim strSql As String
  strsql ="Select Max(MixID) as MaxID From Mix" 
  SqlCommand = New OleDbCommand(Strsql, SqlConnection)
  Dim DAdapterGrid As New OleDbDataAdapter(SqlCommand)
  Dim DSetGrid As New DataSet()
  DAdapterGrid.Fill(DSetGrid)
  If DSetGrid.Tables.Count>0
     DvwReturn = DSetGrid.Tables(0).DefaultView
	 If DvwReturn.Count = 1 Then
		GetNewId = Convert.ToInt32(DvwReturn.Item(0)("MaxID"))
	 Else
	    GetNewId = 0
	 End if
  End If


Catch
End Try

End function
''' <summary>
''' When the cached list is empty, default values are set and a new record is inserted, with a
''' generated key unless NoNewGuid is set; otherwise the record of the view's first row is loaded.
''' </summary>
Function FetchFirst() As boolean
If DvwMix.Count = 0 Then
	GetDefaulValues()
	FetchFirst = AddNew()
Else
	' The row's MixID is read as text and rebuilt as a Guid before the call to Fetch.
	FetchFirst = Fetch(New Guid(DvwMix.Item(0).Item("MixID").ToString))
End If
End Function
Sub GetDefaulValues()
	Sequence = Convert.ToInt32( 0)
End Sub
''' <summary>
''' GetDefaulValues runs last so that its defaults override the blanks set just above.
''' </summary>
Sub Clear()
	MixID = System.guid.empty
	Name = ""
	Url = ""
	Description = ""
	GroupID = System.guid.empty
	Sequence = 0
	GetDefaulValues()
End Sub
Sub SaveAll()
End Sub
''' <summary>
''' Passing an empty Criteria reloads the full list into the cache and drops the earlier view.
''' </summary>
Sub ResetList()
	GlDataView = GetListMix("")
End Sub
''' <summary>
''' The getter loads the list only when nothing is cached yet; the setter shows a message box and
''' discards the value, so the view can change only through GetListMix or ResetList.
''' </summary>
Public Property DvwMix  as dataview
  Get
   If GlDataView Is Nothing Then
     GlDataView=GetListMix
   End If
   return GlDataView
    
  End Get
  Set(value as DataView)
    MSgbox("Unexpected")
  End Set

End Property
''' <summary>
''' Returns the groups that are used by at least one row in the link tables, ordered by name, as a
''' DataView; it is Nothing when no table comes back.
''' </summary>
Function GetGroupName() As Dataview
  OpenConnection()
  Dim DvwReturn As DataView
  Dim SqlCommand As New OleDbCommand()
  Dim _HashTable As New HashTable
  SqlCommand.Connection=SqlConnection
  SqlCommand.CommandType=CommandType.Text
  Dim strSql As String
  strSql =" Select Groups.GroupID, GroupName From  Groups  "
    strSql +=" Inner join  Mix  on Mix.GroupID = Groups.GroupID " 
    strSql +=" Group by Groups.GroupID, GroupName order by GroupName"
	' This assignment replaces the Mix join text built above, so the query that runs is the group
	' union from UnionSqlGroup.
	strsql = UnionSqlGroup()

  SqlCommand = New OleDbCommand(Strsql, SqlConnection)
  Dim DAdapterGrid As New OleDbDataAdapter(SqlCommand)
  Dim DSetGrid As New DataSet()
  DAdapterGrid.Fill(DSetGrid)
  If DSetGrid.Tables.Count>0
     DvwReturn = DSetGrid.Tables(0).DefaultView()
  End If
  GetGroupName =DvwReturn
End Function
Dim _noNewguid As boolean
Public Property NoNewGuid() As boolean
  Get
    Return _noNewguid
  End Get
  Set
    _noNewguid=value 
  End Set
End Property
''' <summary>
''' Looks the key up in each link table through one union and copies Description and Name from the
''' first row found; a NULL column leaves the matching field as Clear set it.
''' </summary>
Function fetchMix(Unique As Guid) as Integer
  dim dvw as dataview
  dim strsql as string
  strSql += "  SELECT 1 as TypeLink , Favorites.Description, Name  "
  strSql += " FROM  Favorites " 
 ' The Guid text is placed straight into the SQL between quotes, so the key column of every table
 ' is compared with its string form.
 strSql += " Where  FavoriteID = " & "'" & Unique.ToString & "'"
  strSql += " Union "
  strSql += "  SELECT 2 as TypeLink , Clouds.Description, Name  "
  strSql += " FROM  Clouds " 
 strSql += " Where  CloudID = " & "'" & Unique.ToString & "'"
  strSql += " Union "
  strSql += "  SELECT 3 as TypeLink , Map.Description, Name  "
  strSql += " FROM  Map " 
 strSql += " Where  MapID = " & "'" & Unique.ToString & "'"
  strSql += " Union "
  strSql += "  SELECT 4 as TypeLink , MultipleLink.Description, Name  "
  strSql += " FROM  MultipleLink " 
 strSql += " Where  MutipleLinkID = " & "'" & Unique.ToString & "'"
  strSql += " Union "
  strSql += "  SELECT 5 as TypeLink , MultipleSearch.Description, Name  "
  strSql += " FROM  MultipleSearch " 
 strSql += " Where  MultipeSearchID = " & "'" & Unique.ToString & "'"
  strSql += " Union "
  strSql += "  SELECT 7 as TypeLink , SearchRobots.Description, Name  "
  strSql += " FROM  SearchRobots " 
 strSql += " Where  SearchRobotsID = " & "'" & Unique.ToString & "'"
  strSql += " Union "
  strSql += "  SELECT 8 as TypeLink , WindowsProgram.Description, Name  "
  strSql += " FROM  WindowsProgram " 
 strSql += " Where  WindowProgramID = " & "'" & Unique.ToString & "'"
  strSql += " Union "
  strSql += "  SELECT 9 as TypeLink , PageSpecial.Description, Name  "
  strSql += " FROM  PageSpecial " 
 strSql += " Where  PageSpecialID = " & "'" & Unique.ToString & "'"
dvw = ClsGlobal.query(strSql)
' The union has no ORDER BY, so if the key occurs in more than one table, which row comes first is
' not fixed.
if dvw.Count > 0
  if not isdbnull(dvw(0)("Description")) Then
    Description = dvw(0)("Description")
  end if
  if not isdbnull(dvw(0)("Name")) Then
    Name = dvw(0)("Name")
  end if
end if
End Function
''' <summary>
''' Returns the TypeLink number of the table holding the key: Favorites 1, Clouds 2, Map 3,
''' MultipleLink 4, MultipleSearch 5, RssFeed 6, SearchRobots 7, WindowsProgram 8 and PageSpecial 9.
''' </summary>
Function GetMixType(Unique As Guid) as Integer
  dim dvw as dataview
  dim strsql as string
  strSql += "  SELECT 1 as TypeLink  "
  strSql += " FROM  Favorites " 
 strSql += " Where  FavoriteID = " & "'" & Unique.ToString & "'"
  strSql += " Union "
  strSql += "  SELECT 2 as TypeLink  "
  strSql += " FROM  Clouds " 
 strSql += " Where  CloudID = " & "'" & Unique.ToString & "'"
  strSql += " Union "
  strSql += "  SELECT 3 as TypeLink  "
  strSql += " FROM  Map " 
 strSql += " Where  MapID = " & "'" & Unique.ToString & "'"
  strSql += " Union "
  strSql += "  SELECT 4 as TypeLink  "
  strSql += " FROM  MultipleLink " 
 strSql += " Where  MutipleLinkID = " & "'" & Unique.ToString & "'"
  strSql += " Union "
  strSql += "  SELECT 5 as TypeLink  "
  strSql += " FROM  MultipleSearch " 
 strSql += " Where  MultipeSearchID = " & "'" & Unique.ToString & "'"
  strSql += " Union "
  strSql += "  SELECT 6 as TypeLink  "
  strSql += " FROM  RssFeed " 
 strSql += " Where  RssFeedID = " & "'" & Unique.ToString & "'"
  strSql += " Union "
  strSql += "  SELECT 7 as TypeLink  "
  strSql += " FROM  SearchRobots " 
 strSql += " Where  SearchRobotsID = " & "'" & Unique.ToString & "'"
  strSql += " Union "
  strSql += "  SELECT 8 as TypeLink  "
  strSql += " FROM  WindowsProgram " 
 strSql += " Where  WindowProgramID = " & "'" & Unique.ToString & "'"
  strSql += " Union "
  strSql += "  SELECT 9 as TypeLink  "
  strSql += " FROM  PageSpecial " 
 strSql += " Where  PageSpecialID = " & "'" & Unique.ToString & "'"
dvw = ClsGlobal.query(strSql)
' When no table holds the key, nothing is returned explicitly and the Integer result is its
' default of 0.
if dvw.Count > 0
  
    return dvw(0)("TypeLink")
  
end if

End Function
	
''' <summary>
''' Builds one select per link table, each aliasing its own key as MixID, tagging it with its
''' TypeLink number and joining Groups for GroupsGroupName, then joins the selects with Union.
''' </summary>
function UnionSql(Criteria as string) as string
Dim StrReturn As String

Dim CriteriaWhere As String = "" 

' The same Criteria text goes after Where in every branch, so it may only use columns that each of
' them has; for example, Criteria "Name like 'a%'" produces "Where Name like 'a%'" in all seven
' selects.
if Criteria <> "" then
	CriteriaWhere  = " Where "
end if

Dim strSql As String

	strSql += "  SELECT 1 as TypeLink , " 
	strSql += " FavoriteID as MixID, "
	strSql += "  Name , Favorites.Description "
	strSql +=",Groups.GroupName as GroupsGroupName"
    strSql +=" FROM Favorites "
    ' The inner join drops any row whose GroupID has no match in Groups, so such rows never appear
    ' in the list.
    strSql += " Inner Join Groups on Favorites.GroupID = Groups.GroupiD "
	strSql += " " & CriteriaWhere & Criteria
    ' For a user who is not an administrator, the branch is passed to ClsCriteria with its table
    ' and key column, and its SqlOutput replaces the branch text.
    if not user.Administrator
  	  Dim oCriteria As New Crm.ClsCriteria(Strsql)
  	  oCriteria .AddWhere("Favorites","FavoriteID")
  	  	  strSql = oCriteria .SqlOutput
    End If
	' Each branch except the last is followed by Union, which also removes duplicate rows from the
	' combined result.
	StrReturn  = StrSql & " Union "

	strSql = ""
	strSql += "  SELECT 2 as TypeLink , " 
	strSql += " CloudID as MixID, "
	strSql += "  Name , Clouds.Description "
	strSql +=", Groups.GroupName as GroupsGroupName"
    strSql +=" FROM Clouds "
    strSql += " Inner Join Groups on Clouds.GroupID = Groups.GroupiD "
	strSql += " " & CriteriaWhere & Criteria
    if not user.Administrator
  	  Dim oCriteria As New Crm.ClsCriteria(Strsql)
  	  oCriteria .AddWhere("Clouds","CloudID")
  	  	  strSql = oCriteria .SqlOutput
    End If
	StrReturn  += StrSql & " Union "

	strSql = ""
	strSql += "  SELECT 3 as TypeLink , " 
	strSql += " MapID as MixID, "
	strSql += "  Name , Map.Description "
	strSql +=",Groups.GroupName as GroupsGroupName"
    strSql +=" FROM Map "
    strSql += " Inner Join Groups on Map.GroupID = Groups.GroupiD "
	strSql += " " & CriteriaWhere & Criteria
    if not user.Administrator
  	  Dim oCriteria As New Crm.ClsCriteria(Strsql)
  	  oCriteria .AddWhere("Map","MapID")
  	  	  strSql = oCriteria .SqlOutput
    End If
	StrReturn  += StrSql & " Union "

	strSql = ""
	strSql += "  SELECT 4 as TypeLink , " 
	strSql += " MutipleLinkID as MixID, "
	strSql += "  Name , MultipleLink.Description "
	strSql +=",Groups.GroupName as GroupsGroupName "
    strSql +=" FROM MultipleLink "
    strSql += " Inner Join Groups on MultipleLink.GroupID = Groups.GroupiD "
	strSql += " " & CriteriaWhere & Criteria
    if not user.Administrator
  	  Dim oCriteria As New Crm.ClsCriteria(Strsql)
  	  oCriteria .AddWhere("MultipleLink","MutipleLinkID")
  	  	  strSql = oCriteria .SqlOutput
    End If
	StrReturn  += StrSql & " Union "

	strSql = ""
	strSql += "  SELECT 5 as TypeLink , " 
	strSql += " MultipeSearchID as MixID, "
	strSql += "  Name , MultipleSearch.Description"
	strSql +=", Groups.GroupName as GroupsGroupName"
    strSql +=" FROM MultipleSearch "
    strSql += " Inner Join Groups on MultipleSearch.GroupID = Groups.GroupiD "
	strSql += " " & CriteriaWhere & Criteria
    if not user.Administrator
  	  Dim oCriteria As New Crm.ClsCriteria(Strsql)
  	  oCriteria .AddWhere("MultipleSearch","MultipeSearchID")
  	  	  strSql = oCriteria .SqlOutput
    End If
	StrReturn  += StrSql & " Union "

	strSql = ""
	strSql += "  SELECT 7 as TypeLink , " 
	strSql += " SearchRobotsID as MixID, "
	strSql += "  Name , SearchRobots.Description"
	strSql +=", Groups.GroupName as GroupsGroupName "
    strSql +=" FROM SearchRobots "
    strSql += " Inner Join Groups on SearchRobots.GroupID = Groups.GroupiD "
	strSql += " " & CriteriaWhere & Criteria
    if not user.Administrator
  	  Dim oCriteria As New Crm.ClsCriteria(Strsql)
  	  oCriteria .AddWhere("SearchRobots","SearchRobotsID")
  	  	  strSql = oCriteria .SqlOutput
    End If
	StrReturn  += StrSql & " Union "

	strSql = ""
	strSql += "  SELECT 8 as TypeLink , " 
	strSql += " WindowProgramID as MixID, "
	strSql += "  Name , WindowsProgram.Description"
	strSql +=", Groups.GroupName as GroupsGroupName "
    strSql +=" FROM WindowsProgram "
    strSql += " Inner Join Groups on WindowsProgram.GroupID = Groups.GroupiD "
	strSql += " " & CriteriaWhere & Criteria
    if not user.Administrator
  	  Dim oCriteria As New Crm.ClsCriteria(Strsql)
  	  oCriteria .AddWhere("WindowsProgram","WindowProgramID")
  	  	  strSql = oCriteria .SqlOutput
    End If
	' The last branch gets no trailing Union, so the text ends with a complete select.
	StrReturn  += StrSql 

	
	UnionSql = StrReturn 
End Function
	
''' <summary>
''' Lists each group used by any of the eight link tables; the Union removes groups that occur in
''' several tables.
''' </summary>
function UnionSqlGroup() as string
Dim strSql As String

	strSql += " Select Groups.GroupID, GroupName From  Groups    "
    strSql +=" Inner join  Favorites  on Favorites.GroupID = Groups.GroupID " 
    strSql +=" Group by Groups.GroupID, GroupName  "
	strSql += " Union "
	strSql += " Select Groups.GroupID, GroupName From  Groups    "
    strSql +=" Inner join  Clouds  on Clouds.GroupID = Groups.GroupID " 
    strSql +=" Group by Groups.GroupID, GroupName  "
	strSql += " Union "
	strSql += " Select Groups.GroupID, GroupName From  Groups    "
    strSql +=" Inner join  Map  on Map.GroupID = Groups.GroupID " 
    strSql +=" Group by Groups.GroupID, GroupName  "
	strSql += " Union "
	strSql += " Select Groups.GroupID, GroupName From  Groups    "
    strSql +=" Inner join  MultipleLink  on MultipleLink.GroupID = Groups.GroupID " 
    strSql +=" Group by Groups.GroupID, GroupName  "
	strSql += " Union "
	strSql += " Select Groups.GroupID, GroupName From  Groups    "
    strSql +=" Inner join  MultipleSearch  on MultipleSearch.GroupID = Groups.GroupID " 
    strSql +=" Group by Groups.GroupID, GroupName  "
	strSql += " Union "
	strSql += " Select Groups.GroupID, GroupName From  Groups    "
    strSql +=" Inner join  RssFeed  on RssFeed.GroupID = Groups.GroupID " 
    strSql +=" Group by Groups.GroupID, GroupName  "
	strSql += " Union "
	strSql += " Select Groups.GroupID, GroupName From  Groups    "
    strSql +=" Inner join  SearchRobots  on SearchRobots.GroupID = Groups.GroupID " 
    strSql +=" Group by Groups.GroupID, GroupName  "
	strSql += " Union "
	strSql += " Select Groups.GroupID, GroupName From  Groups    "
    strSql +=" Inner join  WindowsProgram  on WindowsProgram.GroupID = Groups.GroupID " 
    strSql +=" Group by Groups.GroupID, GroupName  "
    ' This ORDER BY comes after the last branch, so it sorts the whole union by GroupName.
    strSql +=" order by GroupName  "

	UnionSqlGroup = strSql 
End Function
End Class
