''' <summary>
''' Wraps a base SQL statement and a list of CriteriaWhere items, and splices their combined
''' condition into the statement ahead of any Order clause.
''' </summary>
Public Class ClsCriteria
    Inherits CollectionBase

    Private _Basicsql As String
    Private HasOrder As Boolean
    Private HasWhere As Boolean
    Private PositionOrder As Integer
    Private PositionWhere As Integer
    Private _Sqloutput As String
    Public Name As String
    '   Collect Where sql Declaration

    'Add a privacy Where
    Public Sub AddWhere(ByVal Table As String, ByVal Id As String)
        Dim MyWhere As CriteriaWhere
        'Add By UserID

        MyWhere = New CriteriaWhere
        MyWhere.WhereType = EWhereType.Simple
        MyWhere.FieldName = "UserID"
        MyWhere.FieldType = EFieldType.Guid
        MyWhere.Fieldvalue = user.UserID.ToString
        MyWhere.OperatorAfter = EOperatorAfter.Or
        Add(MyWhere)

        MyWhere = New CriteriaWhere
        MyWhere.WhereType = EWhereType.InWhere
        MyWhere.FieldNameWhere = "UserGroupID"
        MyWhere.FieldType = EFieldType.Guid
        MyWhere.In_FieldNameIDWhere = Table & "." & Id
        MyWhere.In_Table = "GroupTo" & Table
        MyWhere.FieldName = Id
        MyWhere.Fieldvalue = user.UserGroupID.ToString
        MyWhere.OperatorAfter = EOperatorAfter.Nothing
        Add(MyWhere)

        MyWhere = New CriteriaWhere
        MyWhere.WhereType = EWhereType.InWhere2
        MyWhere.FieldType = EFieldType.Guid
        MyWhere.In_Table = Table
        MyWhere.FieldNameWhere = Id
        MyWhere.FieldName = Id
        MyWhere.Fieldvalue = user.UserID.ToString
        MyWhere.OperatorAfter = EOperatorAfter.Nothing
        Add(MyWhere)
    End Sub

    'Basic Sql
    Public Property SqlBasic() As String
        Get
            Return _Basicsql
        End Get
        Set(ByVal Value As String)
            _Basicsql = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter always rebuilds from SqlBasic and the criteria, so the value given to the setter
    ''' is never read back.
    ''' </summary>
    Public Property SqlOutput() As String
        Get
            Return Build()
        End Get
        Set(ByVal Value As String)
            _Sqloutput = Value
        End Set
    End Property

    ''' <summary>
    ''' Example: "Select * From Links Order By Name" has Order at 21. The condition goes between the
    ''' first 20 characters and "Order By Name". With no criteria the added clause is empty
    ''' parentheses.
    ''' </summary>
    Public Function Build() As String
        Dim _Sql As String = ""
        Dim WhereSql As String
        Dim TopSql As String = ""
        Dim EndSql As String = ""

        WhereSql = BuildWhere()


        Select Case HasOrder
            Case False
                TopSql = SqlBasic
                EndSql = ""
            Case True
                TopSql = Strings.Left(SqlBasic, PositionOrder - 1)
                EndSql = Strings.Mid(SqlBasic, PositionOrder)
        End Select

        Select Case HasWhere
            Case False
                _Sql = TopSql & " Where (" & WhereSql & ")"
            Case True
                _Sql = TopSql & " And (" & WhereSql & ")"
        End Select

        _Sql &= " " & EndSql

        Return _Sql
    End Function

    Public Function BuildWhere() As String
        Dim Res As String
        Dim MyCriteriaWhere As CriteriaWhere
        Dim i As Integer

        Res = " "
        For i = 0 To List.Count - 1
            MyCriteriaWhere = CType(List(i), CriteriaWhere)
            Res &= MyCriteriaWhere.Sql()
        Next

        Return Res
    End Function

    Public Sub New(ByVal Sql As String)
        _Basicsql = Sql
        Analyze()
    End Sub

    'Property Items
    Default Public Property Item(ByVal Index As Integer) As CriteriaWhere
        Get
            Return CType(List(Index), CriteriaWhere)
        End Get

        Set(ByVal Value As CriteriaWhere)
            List(Index) = Value
        End Set
    End Property

    'Add Item
    Public Function Add(ByVal Item As CriteriaWhere) As Integer
        Return List.Add(Item)
    End Function

    'Check Where and Order, Point Positions
    Public Sub Analyze()
        PositionOrder = HasSqlWord("Order")
        If PositionOrder <> -1 Then
            HasOrder = True
        End If

        PositionWhere = HasSqlWord("Where")
        If PositionWhere <> -1 Then
            HasWhere = True
        End If
    End Sub

    ''' <summary>
    ''' Returns the 1-based position of the first match, or -1 when there is no match or the match
    ''' lies inside quotes.
    ''' </summary>
    Private Function HasSqlWord(ByVal Word As String) As Integer
        Dim i As Integer = 1
        Dim Position As Integer = -1
        Dim Pos As Integer
        Dim Ok As Boolean

        Pos = InStr(i, SqlBasic.ToUpper, Word.ToUpper, CompareMethod.Text)
        If Pos <> 0 Then
            Ok = BetweenBrack(Pos)
            If Ok = False Then
                Position = Pos
            End If
            i = i + 1
        End If

        Return Position
    End Function

    'Check if It's between Brack
    Private Function BetweenBrack(ByVal Position As Integer) As Boolean
        Dim Pos As Integer
        Dim i As Integer
        Dim j As Integer
        Dim Result As Boolean

        i = 1
        Do
            Pos = InStr(i, SqlBasic, "'", CompareMethod.Binary)
            If Pos = 0 Then
                Exit Do
            End If
            If Pos > Position Then
                Exit Do
            End If
            j = j + 1
            i = Pos + 1
        Loop

        If j Mod 2 = 0 Then
            Result = False
        Else
            Result = True
        End If

        Return Result
    End Function

End Class
