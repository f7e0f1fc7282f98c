''' <summary>
''' Builds a SQL statement by inserting a set of CriteriaWhere conditions into a base query. Setting
''' the base text, through the constructor or SqlBasic, runs Analyze, which records whether and
''' where an unquoted whole-word Order and Where appear. Build then reads those positions to place
''' the combined conditions before any Order clause, joining them with Where or And. Conditions live
''' in the inherited list and BuildWhere concatenates them in insertion order; AddWhere appends a
''' fixed three-part visibility filter for the current user.
''' </summary>
Public Class ClsCriteria
    Inherits CollectionBase

    ''' <summary>
    ''' Base query text; only the SqlBasic setter and the constructor run Analyze, so writing this
    ''' field any other way would leave the position fields stale.
    ''' </summary>
    Private _Basicsql As String
    Private HasOrder As Boolean
    Private HasWhere As Boolean
    ''' <summary>
    ''' 1-based start of the unquoted whole word Order in the base text, or -1; Build cuts the text
    ''' at this point.
    ''' </summary>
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
        ' First condition: the record's UserID equals the current user's, joined by Or to the
        ' group test that follows.
        MyWhere.WhereType = EWhereType.Simple
        MyWhere.FieldName = "UserID"
        MyWhere.FieldType = EFieldType.Guid
        MyWhere.Fieldvalue = user.UserID.ToString
        MyWhere.OperatorAfter = EOperatorAfter.Or
        Add(MyWhere)

        MyWhere = New CriteriaWhere
        ' Second condition: Table.Id In (Select Id From GroupToTable Where UserGroupID = the
        ' user's group), or Not In when user.EveryThingExceptThis is set.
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
        ' Third condition: emits text only when user.EveryThingExceptThis is True, and then
        ' supplies its own leading And, so its OperatorAfter stays Nothing.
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
            Analyze()
        End Set
    End Property

    Public Property SqlOutput() As String
        Get
            ' Rebuilt on every read from the current base text and criteria.
            Return Build()
        End Get
        Set(ByVal Value As String)
            _Sqloutput = Value
        End Set
    End Property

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
                ' Example: for "Select * From Map Order By Name" PositionOrder is 19, so TopSql is
                ' "Select * From Map " and EndSql is "Order By Name", and the conditions land
                ' before Order By.
                TopSql = Strings.Left(SqlBasic, PositionOrder - 1)
                EndSql = Strings.Mid(SqlBasic, PositionOrder)
        End Select

        ' With no Where in the base text one is started; otherwise the criteria are ANDed onto the
        ' existing condition. The parentheses keep any Or between criteria from mixing with that
        ' condition.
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

        ' Each criterion appends its own trailing connector, so the last one added must use
        ' OperatorAfter Nothing; with no criteria the result is a single space.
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
        HasOrder = (PositionOrder <> -1)

        PositionWhere = HasSqlWord("Where")
        HasWhere = (PositionWhere <> -1)
    End Sub

    ''' <summary>
    ''' Returns the 1-based position of the first whole-word match outside quotes, or -1 when there
    ''' is none.
    ''' </summary>
    Private Function HasSqlWord(ByVal Word As String) As Integer
        Dim i As Integer = 1
        Dim Position As Integer = -1
        Dim Pos As Integer
        Dim Ok As Boolean

        Do
            ' InStr is 1-based and returns 0 when nothing more matches; the search restarts one
            ' past each rejected hit, so "OrderID" or a quoted 'Order' is skipped and a later real
            ' Order is still found.
            Pos = InStr(i, SqlBasic.ToUpper, Word.ToUpper, CompareMethod.Text)
            If Pos = 0 Then
                Exit Do
            End If
            Ok = BetweenBrack(Pos)
            If Ok = False AndAlso IsWholeWord(Pos, Word.Length) Then
                Position = Pos
                Exit Do
            End If
            i = Pos + 1
        Loop

        Return Position
    End Function

    Private Function IsWholeWord(ByVal Position As Integer, ByVal Length As Integer) As Boolean
        ' Position is 1-based, so Position - 2 is the 0-based index of the character before the
        ' match and Position - 1 + Length the one after it. For example, Order at 19 checks
        ' indexes 17 and 23. A letter, digit or underscore on either side rejects the match.
        Dim Before As Integer = Position - 2
        Dim After As Integer = Position - 1 + Length
        If Before >= 0 AndAlso (Char.IsLetterOrDigit(SqlBasic(Before)) OrElse SqlBasic(Before) = "_"c) Then
            Return False
        End If
        If After < SqlBasic.Length AndAlso (Char.IsLetterOrDigit(SqlBasic(After)) OrElse SqlBasic(After) = "_"c) Then
            Return False
        End If
        Return True
    End Function

    'Check if It's between Brack
    Private Function BetweenBrack(ByVal Position As Integer) As Boolean
        Dim Pos As Integer
        Dim i As Integer
        Dim j As Integer
        Dim Result As Boolean

        ' Counts the single quotes before Position; an odd count means Position lies inside a
        ' string literal, e.g. in "Where Name = 'Order'" one quote precedes the O. A doubled quote
        ' adds two and leaves the parity unchanged.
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
