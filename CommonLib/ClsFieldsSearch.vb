Imports System.Collections
Imports System.Globalization

''' <summary>
''' A field the query builder offers: the column Name used in the SQL, the Caption shown, its kind
''' and, for a list field, the choices (ClsTextID) of CmbValueList.
''' </summary>
Public Class ClsFieldsSearch
    Public Property Name As String = ""
    Public Property Caption As String = ""
    Public Property TypeField As ETypeField
    Public Property CmbValueList As New ArrayList

    Public Overrides Function ToString() As String
        Return Caption
    End Function

    ''' <summary>
    ''' The where-clause of one criterion on this field, or "" when no value is given. The value is
    ''' the text for text and number fields, a Boolean for yes/no, the chosen ID for a list and a
    ''' Date for a date. Condition is "Contains" (text only) or a comparison; anything else counts
    ''' as "=". Text is quoted with its quotes doubled, an ID that is a Guid is written as
    ''' {guid {...}} as the data layer does, and a date as a Jet #date#.
    ''' </summary>
    Public Function SqlWhere(ByVal condition As String, ByVal value As Object) As String
        If value Is Nothing OrElse TypeOf value Is String AndAlso CStr(value).Trim = "" Then Return ""
        Dim op As String = "="
        Select Case condition
            Case "<>", ">", "<", ">=", "<="
                op = condition
        End Select

        Dim literal As String
        Select Case TypeField
            Case ETypeField.Varchar
                If condition = "Contains" Then Return Name & " Like '%" & CStr(value).Replace("'", "''") & "%'"
                literal = "'" & CStr(value).Replace("'", "''") & "'"
            Case ETypeField.Numeric
                If Not IsNumeric(value) Then Return ""
                literal = CDbl(value).ToString(CultureInfo.InvariantCulture)
            Case ETypeField.Tinyint
                Return Name & " = " & If(CBool(value), "True", "False")
            Case ETypeField.Date
                literal = "#" & CDate(value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "#"
            Case Else
                Dim id As String = CStr(value)
                Dim g As Guid
                If Guid.TryParse(id, g) Then
                    literal = "{guid {" & g.ToString & "}}"
                ElseIf IsNumeric(id) Then
                    literal = CDbl(id).ToString(CultureInfo.InvariantCulture)
                Else
                    literal = "'" & id.Replace("'", "''") & "'"
                End If
        End Select
        Return Name & " " & op & " " & literal
    End Function
End Class
