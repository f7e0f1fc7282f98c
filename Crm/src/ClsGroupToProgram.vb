#Region " Imports "

Imports System.Data.OleDb

#End Region

Public Class ClsGroupToProgram
#Region " Declarations "
    ''' <summary>
    ''' Kept as a public field, but none of the methods here read or write it.
    ''' </summary>
    Public XmlFileName As String
    ''' <summary>
    ''' Caches the list view. GetListGroupToProgram fills it, DvwGroupToProgram fills it on first
    ''' read, and ResetList reloads it.
    ''' </summary>
    Private GlDataView As DataView
    ''' <summary>
    ''' Backing field for the primary key. AddNew sets it when it makes a new key, and Fetch writes
    ''' it directly because its parameter hides the property name.
    ''' </summary>
    Private _FavoriteToGroupID As System.Guid
    Private _GroupID As System.Guid
    Private _FavoriteID As System.Guid
    ''' <summary>
    ''' This object is replaced by OpenConnection before each query, so any connection assigned here
    ''' from outside is overwritten on the next call.
    ''' </summary>
    Public SqlConnection As New OleDb.OleDbConnection
    ''' <summary>
    ''' Set only when an OleDbException is caught, and never cleared on success, so it may still
    ''' hold an earlier failure's message.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' Backing field for NoNewGuid, which tells AddNew whether to keep the caller's key or make a
    ''' new one.
    ''' </summary>
    Private _noNewguid As Boolean
#End Region

#Region " Props "
    ''' <summary>
    ''' When not empty, this text replaces the whole default Select in GetListGroupToProgram, and
    ''' any criteria are added after it.
    ''' </summary>
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Builds the query text, runs it with a data adapter, and returns the first table's default
    ''' view. If the adapter fills no table, it returns Nothing. The result is also stored in
    ''' GlDataView, so a call here refreshes the cached list as well.
    ''' </summary>
    Public Function GetListGroupToProgram(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim TheCommand As New OleDb.OleDbCommand
        Dim GetListGroupToProgramDataView As DataView = Nothing
        TheCommand.Connection = SqlConnection
        TheCommand.CommandType = CommandType.Text
        Dim SqlStr As String
        If SqlSpecial = "" Then
            SqlStr = "Select  GroupToProgram.* "
            SqlStr = SqlStr & "From GroupToProgram "
        Else
            SqlStr = SqlSpecial
        End If
        ' Criteria is added as raw text after " Where ". For example, SqlSpecial "Select * From X"
        ' with Criteria "A = 1" becomes "Select * From X Where A = 1", so SqlSpecial must not
        ' already end in its own Where clause.
        If Criteria <> "" Then
            SqlStr = SqlStr & " Where " & Criteria
        End If
        TheCommand.CommandText = SqlStr
        Dim TheDataAdapter As New OleDb.OleDbDataAdapter(TheCommand)
        Dim TheDataSet As New DataSet
        TheDataAdapter.Fill(TheDataSet)
        If TheDataSet.Tables.Count > 0 Then
            GetListGroupToProgramDataView = TheDataSet.Tables(0).DefaultView
        End If
        GlDataView = GetListGroupToProgramDataView
        Return GetListGroupToProgramDataView
    End Function


    ''' <summary>
    ''' Every database method calls this first, so each one works on whatever connection
    ''' ClsGlobal.GetConnection returns at that moment.
    ''' </summary>
    Private Sub OpenConnection()
        SqlConnection = ClsGlobal.GetConnection()
    End Sub

    Public Function Update() As Boolean
        'This function tries to update the information with the Objstr already built
        'information comes from the layout. Returns true if succesfull, false if not
        'and sets the ErrorMessage property to the SQLServer error message
        If Not CheckData() Then Return False

        Try
            Dim TheCrypto As New CommonLib.CryptoCore
            OpenConnection()
            Dim SqlStr As String = ""
            SqlStr = "Update GroupToProgram Set"
            SqlStr &= "[GroupID] = @GroupID,"
            SqlStr &= "[FavoriteID] = @FavoriteID"
            SqlStr &= " Where [FavoriteToGroupID] = @FavoriteToGroupID"
            Dim TheCommand As New OleDb.OleDbCommand(SqlStr, SqlConnection)
            ' OleDb binds parameters by the order they are added, not by name, so this order must
            ' match the order of the placeholders in SqlStr.
            TheCommand.Parameters.Add(New OleDb.OleDbParameter("GroupID", OleDb.OleDbType.Guid, 8, "GroupID"))
            TheCommand.Parameters("GroupID").Value = GroupID
            TheCommand.Parameters.Add(New OleDb.OleDbParameter("FavoriteID", OleDb.OleDbType.Guid, 8, "FavoriteID"))
            TheCommand.Parameters("FavoriteID").Value = FavoriteID
            TheCommand.Parameters.Add(New OleDb.OleDbParameter("FavoriteToGroupID", OleDb.OleDbType.Guid, 8, "FavoriteToGroupID"))
            TheCommand.Parameters("FavoriteToGroupID").Value = FavoriteToGroupID
            TheCommand.ExecuteNonQuery()
            Return True
        Catch ex As OleDb.OleDbException
            ErrorMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts the current three values as a new row. When NoNewGuid is False, it makes a fresh key
    ''' and writes it back to FavoriteToGroupID, so a later Update or Delete on this object targets
    ''' the inserted row.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then Return False
        OpenConnection()

        Dim SqlStr As String
        SqlStr = "Insert Into GroupToProgram (  [FavoriteToGroupID]," &
                 "  [GroupID]," &
                 "  [FavoriteID])"
        SqlStr &= "Values ( @FavoriteToGroupID ," &
                         " @GroupID ," &
                         " @FavoriteID )"

        Dim TheCommand As New OleDb.OleDbCommand(SqlStr, SqlConnection)
        TheCommand.Parameters.Add(New OleDb.OleDbParameter("FavoriteToGroupID", OleDb.OleDbType.Guid, 8, "FavoriteToGroupID"))
        ' With NoNewGuid True, the key already set on the object is inserted as is, for example
        ' when copying a row whose key must stay the same.
        If NoNewGuid Then
            TheCommand.Parameters("FavoriteToGroupID").Value = FavoriteToGroupID
        Else
            Dim PKey As Guid = System.Guid.NewGuid
            TheCommand.Parameters("FavoriteToGroupID").Value = PKey
            FavoriteToGroupID = PKey
        End If
        TheCommand.Parameters.Add(New OleDb.OleDbParameter("GroupID", OleDb.OleDbType.Guid, 8, "GroupID"))
        TheCommand.Parameters("GroupID").Value = GroupID
        TheCommand.Parameters.Add(New OleDb.OleDbParameter("FavoriteID", OleDb.OleDbType.Guid, 8, "FavoriteID"))
        TheCommand.Parameters("FavoriteID").Value = FavoriteID
        Try
            TheCommand.ExecuteNonQuery()
            Return True
        Catch ex As OleDb.OleDbException

            Dim InsErr As String = ex.Message
            ErrorMessage = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Clears the object, loads it from the single row with this key, and returns True only if
    ''' exactly one row comes back. Zero rows, or no table at all, give False. A table-less result
    ''' falls off the end and returns the Boolean default, False.
    ''' </summary>
    Public Function Fetch(ByVal FavoriteToGroupID As Guid) As Boolean
        'Fetches a record from the database given a Primarykey, returns
        'True if the the record was located, false if it wasn't found or
        'an error condition occured. When an error occurs ErrorMessage will contain
        'the error message

        Dim DvwSourceDataView As DataView
        Dim TheCommand As OleDb.OleDbCommand
        Dim TheDataSet As DataSet
        Dim SqlStr As String
        Dim TheDataAdapter As OleDb.OleDbDataAdapter
        Try
            Clear()
            OpenConnection()

            TheCommand = New OleDb.OleDbCommand
            TheCommand.Connection = SqlConnection
            TheCommand.CommandType = CommandType.Text
            ' Inside this method the parameter hides the property of the same name, so the field
            ' is set directly. Clear, just above, had reset it to Guid.Empty.
            _FavoriteToGroupID = FavoriteToGroupID
            SqlStr = "Select * From GroupToProgram where 	FavoriteToGroupID = @FavoriteToGroupID"
            TheCommand = New OleDb.OleDbCommand(SqlStr, SqlConnection)
            TheCommand.Parameters.Add(New OleDb.OleDbParameter("FavoriteToGroupID", OleDb.OleDbType.Guid, 8, "FavoriteToGroupID"))
            TheCommand.Parameters("FavoriteToGroupID").Value = FavoriteToGroupID
            TheDataAdapter = New OleDb.OleDbDataAdapter(TheCommand)
            TheDataSet = New DataSet
            TheDataAdapter.Fill(TheDataSet)
            If TheDataSet.Tables.Count > 0 Then
                DvwSourceDataView = TheDataSet.Tables(0).DefaultView
                If DvwSourceDataView.Count = 1 Then
                    ' Each column is checked for DBNull before conversion. A null column keeps the
                    ' Guid.Empty value that Clear set.
                    If Not IsDBNull(DvwSourceDataView.Item(0).Item("FavoriteToGroupID")) Then
                        ' The column value is turned into its string form and parsed back into a
                        ' Guid.
                        Dim aGuidConverter As New ComponentModel.GuidConverter
                        FavoriteToGroupID = New Guid(aGuidConverter.ConvertToString(DvwSourceDataView.Item(0).Item("FavoriteToGroupID")))
                    End If
                    If Not IsDBNull(DvwSourceDataView.Item(0).Item("GroupID")) Then
                        Dim aGuidConverter As New ComponentModel.GuidConverter
                        GroupID = New Guid(aGuidConverter.ConvertToString(DvwSourceDataView.Item(0).Item("GroupID")))
                    End If
                    If Not IsDBNull(DvwSourceDataView.Item(0).Item("FavoriteID")) Then
                        Dim aGuidConverter As New ComponentModel.GuidConverter
                        FavoriteID = New Guid(aGuidConverter.ConvertToString(DvwSourceDataView.Item(0).Item("FavoriteID")))
                    End If

                    Dim TheCrypto As New CommonLib.CryptoCore
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As OleDb.OleDbException
            ErrorMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Update and AddNew both run this first. As written, Valid is never set to False, so it always
    ''' returns True.
    ''' </summary>
    Public Function CheckData() As Boolean
        'Set valid to false to prevent the insert or the update
        Dim Valid As Boolean = True


        Return Valid
    End Function




    Public Property FavoriteToGroupID() As Guid
        Get
            Return _FavoriteToGroupID
        End Get
        Set(ByVal Value As Guid)
            _FavoriteToGroupID = Value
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

    Public Property FavoriteID() As Guid
        Get
            Return _FavoriteID
        End Get
        Set(ByVal Value As Guid)
            _FavoriteID = Value
        End Set
    End Property


    ''' <summary>
    ''' Always returns True, and no method shown here calls it.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean
        Dim IsValid As Boolean = True

        Return IsValid
    End Function

    ''' <summary>
    ''' Runs a Delete with no Where clause, so every row in GroupToProgram is removed, not just this
    ''' object's row.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim SqlStr As String = "Delete From GroupToProgram "
            Dim TheCommand As New OleDb.OleDbCommand(SqlStr, SqlConnection)
            TheCommand.ExecuteNonQuery()
            Return True
        Catch ex As OleDb.OleDbException
            ErrorMessage = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes only the row whose key equals the current FavoriteToGroupID, which is normally set
    ''' by Fetch or AddNew.
    ''' </summary>
    Public Function Delete() As Boolean
        'This funtion Deletes a record 
        Try
            OpenConnection()
            Dim SqlStr As String = "Delete From GroupToProgram Where "
            SqlStr &= " FavoriteToGroupID = @FavoriteToGroupID"
            Dim TheCommand As New OleDb.OleDbCommand(SqlStr, SqlConnection)
            TheCommand.Parameters.Add(New OleDb.OleDbParameter("FavoriteToGroupID", OleDb.OleDbType.Guid, 8, "FavoriteToGroupID"))
            TheCommand.Parameters("FavoriteToGroupID").Value = FavoriteToGroupID
            TheCommand.ExecuteNonQuery()
            Return True
        Catch ex As OleDb.OleDbException
            ErrorMessage = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Any exception is swallowed by the empty Catch. Like a table-less result, this leaves the
    ''' function's default return value of 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()

            Dim TheCommand As New OleDb.OleDbCommand
            TheCommand.Connection = SqlConnection
            TheCommand.CommandType = CommandType.Text

            Dim SqlStr As String
            Dim TheDataSet As DataSet
            Dim TheDataAdapter As OleDb.OleDbDataAdapter
            Dim SourceDataView As DataView

            SqlStr = "Select Max(FavoriteToGroupID) as MaxID From GroupToProgram"
            TheCommand = New OleDb.OleDbCommand(SqlStr, SqlConnection)
            TheDataAdapter = New OleDb.OleDbDataAdapter(TheCommand)
            TheDataSet = New DataSet
            TheDataAdapter.Fill(TheDataSet)
            If TheDataSet.Tables.Count > 0 Then
                SourceDataView = TheDataSet.Tables(0).DefaultView
                If SourceDataView.Count = 1 Then
                    Return Convert.ToInt32(SourceDataView.Item(0).Item("MaxID"))
                Else
                    Return 0
                End If
            End If
        Catch
        End Try

    End Function

    ''' <summary>
    ''' Loads the first row of the cached list. If the list is empty, it applies the defaults and
    ''' inserts a new row instead, and returns the result of that insert.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwGroupToProgram.Count = 0 Then
            'This registry doesnt exist, create a new one filled with default values
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' The key is read from the view as text and parsed into a Guid before Fetch is called.
            FetchFirst = Fetch(New Guid(DvwGroupToProgram.Item(0).Item("FavoriteToGroupID").ToString))
        End If
    End Function


    ''' <summary>
    ''' Has no body, so Clear and FetchFirst leave the values as they were before this call.
    ''' </summary>
    Public Sub GetDefaulValues()
    End Sub


    ''' <summary>
    ''' Sets all three keys to Guid.Empty before applying defaults. Fetch relies on this, so that
    ''' columns which are null or missing read as empty.
    ''' </summary>
    Public Sub Clear()
        FavoriteToGroupID = System.Guid.Empty
        GroupID = System.Guid.Empty
        FavoriteID = System.Guid.Empty
        GetDefaulValues()
    End Sub
    Public Sub SaveAll()

    End Sub
    Public Sub ResetList()
        GlDataView = GetListGroupToProgram()
    End Sub
    ''' <summary>
    ''' Loads the list lazily on first read and then returns the cached view until ResetList or
    ''' GetListGroupToProgram replaces it.
    ''' </summary>
    Public Property DvwGroupToProgram() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListGroupToProgram()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            ' Assigning a view does not replace the cache. It only shows a message box and throws
            ' the value away.
            MsgBox("Unexpected")
        End Set
    End Property

    ''' <summary>
    ''' Read only by AddNew, when it decides whether to insert the existing key or a freshly made
    ''' one.
    ''' </summary>
    Public Property NoNewGuid As Boolean
        Get
            Return _noNewguid
        End Get
        Set(value As Boolean)
            _noNewguid = value
        End Set
    End Property

End Class
