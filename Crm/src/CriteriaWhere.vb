''' <summary>
''' Describes one condition of a ClsCriteria filter and renders it as a SQL fragment through Sql,
''' which ClsCriteria.BuildWhere concatenates in list order. WhereType picks the form: a field
''' comparison, an In or Not In subquery, or an extra Not In exclusion, with the In choices driven
''' by user.EveryThingExceptThis. FieldType picks how the value is wrapped, and OperatorAfter picks
''' the trailing connector.
''' </summary>
Public Class CriteriaWhere
    Public WhereType As EWhereType
    Public FieldName As String
    Public FieldNameWhere As String
    Public Fieldvalue As String
    Public FieldType As EFieldType
    Public OperatorSQL As EOperatorSQL
    Public OperatorAfter As EOperatorAfter
    Public In_FieldNameIDWhere As String
    Public In_Table As String

    Public Sub New()
        ' These defaults give a simple equality followed by And, so a criterion left at the
        ' defaults cannot be the last in the list.
        WhereType = EWhereType.Simple
        OperatorSQL = EOperatorSQL.Is
        OperatorAfter = EOperatorAfter.And
    End Sub

    Public Function Sql() As String
        Dim StartBrack As String
        Dim EndBrack As String
        Dim _Sql As String = " "

        StartBrack = ""
        EndBrack = ""

        'Test If it's a string or a Guid then add ' or {guid { in BEGIN & END
        If FieldType = EFieldType.String Then
            StartBrack = "'"
            EndBrack = "'"
        End If
        If FieldType = EFieldType.Guid Then
            ' Guid values are wrapped as {guid {value}}; values of any other field type apart from
            ' String are written bare.
            StartBrack = "{guid {"
            EndBrack = "}}"
        End If


        Select Case WhereType
            Case EWhereType.Simple
                If FieldType = EFieldType.String Then
                    StartBrack = "'"
                    EndBrack = "'"
                End If
                'We're Composing standard where   FieldName = 'Fieldvalue' and --> _Sql = "FieldName = 'Fieldvalue' and
                _Sql = " " & FieldName
                Select Case OperatorSQL
                    Case EOperatorSQL.Is
                        _Sql &= " = "
                    Case EOperatorSQL.IsNot
                        _Sql &= " <> "
                End Select
                ' Example: FieldName Name, String type, value It's renders as " Name = 'It''s'".
                _Sql &= StartBrack & LiteralValue() & EndBrack

            Case EWhereType.InWhere
                If user.EveryThingExceptThis = False Then
                    _Sql = " " & In_FieldNameIDWhere & " In ("
                Else
                    _Sql = " " & In_FieldNameIDWhere & " Not In ("
                End If
                _Sql &= "  Select " & FieldName & " From " & In_Table & _
                        " Where " & FieldNameWhere & " = " & StartBrack & LiteralValue() & EndBrack & ")"
            Case EWhereType.InWhere2
                ' When the flag is False this case leaves the fragment as the initial single
                ' space; otherwise the fragment carries its own leading And.
                If user.EveryThingExceptThis = True Then
                    _Sql = ""
                    _Sql &= " And "
                    _Sql &= " " & In_Table & "." & FieldNameWhere & " Not In ( "
                    _Sql &= " Select " & FieldNameWhere & " from " & In_Table & _
                            " where privateItem = -1 and UserID <> {guid {" & Fieldvalue & "}} ) "
                End If
        End Select

        Select Case OperatorAfter
            Case EOperatorAfter.And
                _Sql &= " And "
            Case EOperatorAfter.Or
                _Sql &= " Or "
            ' Nothing, and any value not listed, appends no connector.
            Case EOperatorAfter.Nothing
            Case Else
        End Select

        _Sql &= " "

        Return _Sql
    End Function

    'Value as it is written inside the quotes of a string literal
    Private Function LiteralValue() As String
        ' Only String values are escaped, by doubling each quote; Guid values, other types and
        ' Nothing pass through unchanged.
        If FieldType = EFieldType.String AndAlso Fieldvalue IsNot Nothing Then
            Return Fieldvalue.Replace("'", "''")
        End If
        Return Fieldvalue
    End Function

End Class
