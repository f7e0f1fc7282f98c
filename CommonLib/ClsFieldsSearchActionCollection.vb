Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' The query builder of a grid: its criterion rows (ClsFieldsSearchAction) over the fields of
''' AllFields, shown by BuildScreen in the grid given, with a bar of buttons below them. SQL gives
''' the where-clause of the rows filled in.
''' </summary>
Public Class ClsFieldsSearchActionCollection
    Inherits CollectionBase

    Public Event SearchClick()
    Public Event HideClick()
    Public Event ViewSaveClick()
    Public Event ViewSaveAsClick()
    Public Event ViewDeleteClick()

    Public Property AllFields As New ClsFieldsSearchCollection

    Private Screen As Grid
    Private ReadOnly Bar As New StackPanel
    Private WithEvents BtnSearch As New Button
    Private WithEvents BtnAdd As New Button
    Private WithEvents BtnSave As New Button
    Private WithEvents BtnSaveAs As New Button
    Private WithEvents BtnDelete As New Button
    Private WithEvents BtnHide As New Button

    Public Sub New()
        Bar.Orientation = Orientation.Horizontal
        AddButton(BtnSearch, "Search")
        AddButton(BtnAdd, "Add criterion")
        AddButton(BtnSave, "Save")
        AddButton(BtnSaveAs, "Save as")
        AddButton(BtnDelete, "Delete")
        AddButton(BtnHide, "Hide")
    End Sub

    Private Sub AddButton(ByVal btn As Button, ByVal text As String)
        btn.Content = text
        btn.Margin = New Thickness(2)
        btn.Padding = New Thickness(6, 1, 6, 1)
        Bar.Children.Add(btn)
    End Sub

    Private Sub BtnSearch_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnSearch.Click
        RaiseEvent SearchClick()
    End Sub

    Private Sub BtnAdd_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnAdd.Click
        AddCriteria()
        BuildScreen()
    End Sub

    Private Sub BtnSave_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnSave.Click
        RaiseEvent ViewSaveClick()
    End Sub

    Private Sub BtnSaveAs_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnSaveAs.Click
        RaiseEvent ViewSaveAsClick()
    End Sub

    Private Sub BtnDelete_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnDelete.Click
        RaiseEvent ViewDeleteClick()
    End Sub

    Private Sub BtnHide_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnHide.Click
        RaiseEvent HideClick()
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As ClsFieldsSearchAction
        Get
            Return CType(List(index), ClsFieldsSearchAction)
        End Get
    End Property

    Public Function Add(ByVal row As ClsFieldsSearchAction) As Integer
        row.SetFields(AllFields)
        Return List.Add(row)
    End Function

    Public Sub AddCriteria()
        Add(New ClsFieldsSearchAction)
    End Sub

    Public Sub ClearAll()
        List.Clear()
    End Sub

    ''' <summary>
    ''' Save and Delete only apply to a stored query that may be changed.
    ''' </summary>
    Public Sub statusSearchButton(ByVal editable As Boolean)
        BtnSave.IsEnabled = editable
        BtnDelete.IsEnabled = editable
    End Sub

    Public Sub BuildScreen(ByVal grid As Grid)
        Screen = grid
        BuildScreen()
    End Sub

    ''' <summary>
    ''' Puts one row per criterion, then the button bar, into the grid given last.
    ''' </summary>
    Public Sub BuildScreen()
        If Screen Is Nothing Then Exit Sub
        Screen.Children.Clear()
        Screen.RowDefinitions.Clear()
        For i As Integer = 0 To Count - 1
            Place(Item(i), i)
        Next
        Place(Bar, Count)
    End Sub

    Private Sub Place(ByVal element As FrameworkElement, ByVal row As Integer)
        Dim parent As Panel = TryCast(element.Parent, Panel)
        If parent IsNot Nothing Then parent.Children.Remove(element)
        Dim line As New RowDefinition
        line.Height = GridLength.Auto
        Screen.RowDefinitions.Add(line)
        Grid.SetRow(element, row)
        Screen.Children.Add(element)
    End Sub

    ''' <summary>
    ''' The where-clause of the rows that have a value, each joined to the next by its And/Or;
    ''' "" when no row has one.
    ''' </summary>
    Public ReadOnly Property SQL As String
        Get
            Dim result As String = ""
            Dim joinWord As String = ""
            For i As Integer = 0 To Count - 1
                Dim part As String = Item(i).SqlWhere()
                If part = "" Then Continue For
                If result <> "" Then result &= " " & joinWord & " "
                result &= part
                joinWord = If(Item(i).CmbConditionAfter.Text = "Or", "Or", "And")
            Next
            Return result
        End Get
    End Property
End Class
