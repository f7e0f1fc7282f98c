Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' One criterion row of the query builder: the field (CmbFields), the condition, the value (a text
''' box, a list or a date picker, by the kind of the field) and And/Or to the next row.
''' </summary>
Public Class ClsFieldsSearchAction
    Inherits StackPanel

    ''' <summary>The kinds of value input, in the order of ETypeField's five kinds.</summary>
    Public Enum ETypeSearch
        Text = 0
        Number = 1
        YesNo = 2
        List = 3
        [Date] = 4
    End Enum

    Public ReadOnly CmbFields As New ComboBox
    Public ReadOnly CmbCondition As New ComboBox
    Public ReadOnly txtValue As New TextBox
    Public ReadOnly CmbValue As New ComboBox
    Public ReadOnly DateValue As New ControlLibrary.DateControls.DatePicker
    Public ReadOnly CmbConditionAfter As New ComboBox

    Private _Field As ClsFieldsSearch
    Private _TypeSearch As ETypeSearch

    Public Sub New()
        Orientation = Orientation.Horizontal
        CmbFields.Width = 150
        CmbCondition.Width = 90
        txtValue.Width = 160
        CmbValue.Width = 160
        DateValue.Width = 160
        CmbConditionAfter.Width = 70
        For Each cmb As ComboBox In New ComboBox() {CmbFields, CmbCondition, CmbValue, CmbConditionAfter}
            cmb.IsEditable = True
            cmb.IsReadOnly = True
        Next
        For Each c As Control In New Control() {CmbFields, CmbCondition, txtValue, CmbValue, DateValue, CmbConditionAfter}
            c.Margin = New Thickness(2)
            Children.Add(c)
        Next
        CmbConditionAfter.Items.Add("And")
        CmbConditionAfter.Items.Add("Or")
        CmbConditionAfter.SelectedIndex = 0
        AddHandler CmbFields.SelectionChanged, AddressOf CmbFields_SelectionChanged
    End Sub

    Public Property Field As ClsFieldsSearch
        Get
            Return _Field
        End Get
        Set(ByVal value As ClsFieldsSearch)
            _Field = value
            TypeSearch = CType(value.TypeField, ETypeSearch)
        End Set
    End Property

    ''' <summary>
    ''' Shows the value input of the kind and fills the conditions (and the choices of a yes/no or
    ''' list field).
    ''' </summary>
    Public Property TypeSearch As ETypeSearch
        Get
            Return _TypeSearch
        End Get
        Set(ByVal value As ETypeSearch)
            _TypeSearch = value
            txtValue.Visibility = If(value = ETypeSearch.Text OrElse value = ETypeSearch.Number, Visibility.Visible, Visibility.Collapsed)
            CmbValue.Visibility = If(value = ETypeSearch.YesNo OrElse value = ETypeSearch.List, Visibility.Visible, Visibility.Collapsed)
            DateValue.Visibility = If(value = ETypeSearch.Date, Visibility.Visible, Visibility.Collapsed)
            CmbCondition.Items.Clear()
            Dim conditions As String() = {"=", "<", ">", "<=", ">=", "<>"}
            Select Case value
                Case ETypeSearch.Text : conditions = {"Contains", "=", "<>"}
                Case ETypeSearch.YesNo : conditions = {"="}
                Case ETypeSearch.List : conditions = {"=", "<>"}
            End Select
            For Each c As String In conditions
                CmbCondition.Items.Add(c)
            Next
            CmbCondition.SelectedIndex = 0
            CmbValue.Items.Clear()
            If value = ETypeSearch.YesNo Then
                CmbValue.Items.Add("Yes")
                CmbValue.Items.Add("No")
            ElseIf value = ETypeSearch.List AndAlso _Field IsNot Nothing Then
                For Each choice As Object In _Field.CmbValueList
                    CmbValue.Items.Add(choice)
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' The value entered, as ClsFieldsSearch.SqlWhere takes it; Nothing when none is chosen.
    ''' </summary>
    Public ReadOnly Property Value As Object
        Get
            Select Case TypeSearch
                Case ETypeSearch.YesNo
                    If CmbValue.SelectedIndex < 0 Then Return Nothing
                    Return CmbValue.SelectedIndex = 0
                Case ETypeSearch.List
                    Dim choice As ClsTextID = TryCast(CmbValue.SelectedItem, ClsTextID)
                    If choice Is Nothing Then Return Nothing
                    Return choice.ID
                Case ETypeSearch.Date
                    Return DateValue.SelectedDate
            End Select
            Return txtValue.Text
        End Get
    End Property

    ''' <summary>
    ''' The where-clause of this row, "" when it has no value.
    ''' </summary>
    Public Function SqlWhere() As String
        If Field Is Nothing Then Return ""
        Return Field.SqlWhere(CmbCondition.Text, Value)
    End Function

    ''' <summary>
    ''' Offers the fields of the collection the row joins, and shows the row's field (the first one
    ''' when it has none yet).
    ''' </summary>
    Friend Sub SetFields(ByVal fields As ClsFieldsSearchCollection)
        CmbFields.Items.Clear()
        For Each f As ClsFieldsSearch In fields
            CmbFields.Items.Add(f)
        Next
        If Field Is Nothing AndAlso fields.Count > 0 Then Field = fields(0)
        CmbFields.SelectedItem = Field
    End Sub

    Private Sub CmbFields_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        Dim chosen As ClsFieldsSearch = TryCast(CmbFields.SelectedItem, ClsFieldsSearch)
        If chosen IsNot Nothing AndAlso chosen IsNot _Field Then Field = chosen
    End Sub
End Class
