' Saves, lists, reloads and deletes named search queries for a screen, each stored as a query
' header row plus one field row per search condition. Every lookup finds the header by query name
' and related screen, then reaches its field rows through the header's QueryID. Save rewrites the
' field rows from the live ClsFieldsSearchActionCollection, and Open rebuilds that collection from
' the stored rows and then calls BuildScreen.
Imports System
Imports Crm
Imports System.Windows.Controls
Imports CommonLib

Public Class ClsQueryManiputation

    ''' <summary>
    ''' Deletes every field row of the query before the header itself; the header must already
    ''' exist, because with no match ColList.Item(0) fails.
    ''' </summary>
    Public Shared Sub DeleteQuery(ByVal Query As QueryItem, ByVal RelatedScreen As String)
        Dim Clsquery As New Crm.ClsQuery
        ' Single quotes are doubled so that a name such as O'Neil stays inside the quoted filter
        ' literal, giving QueryName = 'O''Neil'.
        Dim ColList As DataView = Clsquery.GetListQuery(" QueryName = '" + Replace(Query.Name, "'", "''") + "' And RelatedScreen ='" + Replace(RelatedScreen, "'", "''") + "'")
        Dim clsActionFields As New CommonLib.ClsFieldsSearchAction
        Dim ClsQueryField As New ClsQueryField
        ' The first matching header is taken; any further headers with the same name and screen
        ' are ignored.
        Dim QueryID As String = CType(ColList.Item(0)("QueryID"), String)
        ColList = ClsQueryField.GetListQueryField(" QueryID=  " & QueryID)
        For j As Integer = 0 To ColList.Count - 1
            ClsQueryField.Fetch(CType(ColList.Item(j)("QeryFieldID"), Integer))
            ClsQueryField.Delete()
        Next

        Clsquery.Fetch(CType(QueryID, Long))
        Clsquery.Delete()
    End Sub

    ''' <summary>
    ''' The combo always starts with a fixed, non-editable "Everything" entry with Id 1 at index 0,
    ''' and that entry is selected when loading ends.
    ''' </summary>
    Public Shared Sub OpenQueries(ByVal CmbQueries As ComboBox, ByVal relatedScreen As String)
        CmbQueries.Items.Clear()
        Dim Query = New QueryItem
        Query.Name = "Everything"
        Query.Id = 1
        Query.Editable = False
        CmbQueries.Items.Add(Query)
        Dim Clsquery As New Crm.ClsQuery
        Dim ColList As DataView = Clsquery.GetListQuery(" RelatedScreen ='" + Replace(relatedScreen, "'", "''") + "'")
        ' The combo shows each QueryItem through its Name property.
        CmbQueries.DisplayMemberPath = "Name"
        For i As Integer = 0 To ColList.Count - 1
            Query = New QueryItem
            Query.Name = CType(ColList.Item(i)("QueryName"), String)
            Query.Id = CType(ColList.Item(i)("QueryId"), Integer)
            CmbQueries.Items.Add(Query)
        Next
        CmbQueries.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Assumes the named query exists for the screen, since Item(0) is read without a count check.
    ''' </summary>
    Public Shared Sub Open(QueryName As String, RelatedScreen As String, ColActionFields As ClsFieldsSearchActionCollection)
        ' The existing conditions are cleared first, so the loaded query replaces them instead of
        ' being appended.
        ColActionFields.ClearAll()

        Dim Clsquery As New Crm.ClsQuery
        Dim ColList As DataView = Clsquery.GetListQuery(" QueryName = '" & Replace(QueryName, "'", "''") & "' And RelatedScreen ='" & Replace(RelatedScreen, "'", "''") & "'")
        Dim clsActionFields As New CommonLib.ClsFieldsSearchAction
        Dim ClsQueryField As New ClsQueryField
        ColList = ClsQueryField.GetListQueryField(" QueryID=  " & CType(ColList.Item(0)("QueryID"), String))
        For j As Integer = 0 To ColList.Count - 1
            ClsQueryField.Fetch(CType(ColList.Item(j)("QeryFieldID"), Integer))

            clsActionFields = New CommonLib.ClsFieldsSearchAction
            ' Each new row starts on the first available field, then picks the stored field by
            ' matching the combo text below.
            clsActionFields.Field = ColActionFields.AllFields(0)
            ColActionFields.Add(clsActionFields)
            For z As Integer = 0 To clsActionFields.CmbFields.Items.Count - 1
                If clsActionFields.CmbFields.Items(z).ToString = ClsQueryField.Field Then
                    clsActionFields.CmbFields.SelectedIndex = z
                    Exit For
                End If
            Next
            clsActionFields.CmbFields.Text = ClsQueryField.Field
            ' The one stored FieldType feeds both the search type and the field type, so the value
            ' control restored below follows it.
            clsActionFields.TypeSearch = CType(ClsQueryField.FieldType, ClsFieldsSearchAction.ETypeSearch)
            clsActionFields.CmbCondition.Text = ClsQueryField.Condition
            clsActionFields.CmbConditionAfter.Text = ClsQueryField.ConditionAfter
            clsActionFields.Field.TypeField = CType(ClsQueryField.FieldType, CommonLib.ETypeField)
            Select Case (clsActionFields.Field.TypeField)
                Case CommonLib.ETypeField.Numeric, CommonLib.ETypeField.Varchar
                    clsActionFields.txtValue.Text = ClsQueryField.Value
                Case CommonLib.ETypeField.Tinyint
                    ' Tinyint values are saved as the combo's selected index, so "2" here selects
                    ' the third item.
                    clsActionFields.CmbValue.SelectedIndex = CType(ClsQueryField.Value, Integer)
                Case CommonLib.ETypeField.ComboBox
                    clsActionFields.CmbValue.Text = ClsQueryField.Value
                Case CommonLib.ETypeField.Date

                    clsActionFields.DateValue.Value = CType(ClsQueryField.Value, Date)
            End Select


        Next
        ColActionFields.BuildScreen()

    End Sub
    ''' <summary>
    ''' Creates the header if no query has this name and screen, otherwise updates the existing one.
    ''' All old field rows are then deleted and rewritten from the current conditions.
    ''' </summary>
    Public Shared Sub save(QueryName As String, RelatedScreen As String, ColActionFields As ClsFieldsSearchActionCollection)
        Dim Clsquery As New Crm.ClsQuery
        Dim ColList As DataView = Clsquery.GetListQuery(" QueryName = '" & Replace(QueryName, "'", "''") & "' And RelatedScreen ='" & Replace(RelatedScreen, "'", "''") & "'")
        If ColList.Count = 0 Then
            Clsquery.QueryName = QueryName
            Clsquery.RelatedScreen = RelatedScreen
            Clsquery.AddNew()
        Else
            Clsquery.Fetch(CType(ColList.Item(0)("QueryId"), Integer))
            Clsquery.QueryName = QueryName
            Clsquery.RelatedScreen = RelatedScreen
            Clsquery.Update()
        End If

        Dim ClsQueryField As New ClsQueryField
        ' The QueryID of the header just added or fetched keys both the deletion of the old rows
        ' and the new rows written below.
        ColList = ClsQueryField.GetListQueryField(" QueryID=  " & Clsquery.QueryID.ToString)
        For j As Integer = 0 To ColList.Count - 1
            ClsQueryField.Fetch(CType(ColList.Item(j)("QeryFieldID"), Integer))
            ClsQueryField.Delete()
        Next
        Dim clsActionFields As New CommonLib.ClsFieldsSearchAction
        For i As Integer = 0 To ColActionFields.Count - 1
            clsActionFields = CType(ColActionFields(i), CommonLib.ClsFieldsSearchAction)
            ' One ClsQueryField instance is reused, so every property is reassigned before each
            ' AddNew.
            ClsQueryField.QueryID = Clsquery.QueryID
            ClsQueryField.FieldType = clsActionFields.Field.TypeField
            ClsQueryField.Condition = clsActionFields.CmbCondition.Text
            ClsQueryField.ConditionAfter = clsActionFields.CmbConditionAfter.Text
            ClsQueryField.Field = clsActionFields.CmbFields.Text
            Select Case (clsActionFields.Field.TypeField)
                Case CommonLib.ETypeField.Tinyint
                    ' The index is stored as text, which Open converts back with CType to an
                    ' Integer.
                    ClsQueryField.Value = clsActionFields.CmbValue.SelectedIndex.ToString
                Case CommonLib.ETypeField.Numeric, CommonLib.ETypeField.Varchar
                    ClsQueryField.Value = clsActionFields.txtValue.Text
                Case CommonLib.ETypeField.Date
                    ' Dates are stored as the picker's display text and parsed back with CType to
                    ' a Date when the query is opened.
                    ClsQueryField.Value = clsActionFields.DateValue.Text
                Case CommonLib.ETypeField.ComboBox
                    ClsQueryField.Value = clsActionFields.CmbValue.Text
            End Select
            ClsQueryField.AddNew()

        Next
    End Sub


End Class
