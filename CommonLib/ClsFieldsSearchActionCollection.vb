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
    Private ReadOnly Bar As New StackPanel With {.Orientation = Orientation.Horizontal}
    Private ReadOnly BtnSave As Button
    Private ReadOnly BtnDelete As Button

    Public Sub New()
        AddButton("Search", Sub() RaiseEvent SearchClick())
        AddButton("Add criterion", Sub()
                                       AddCriteria()
                                       BuildScreen()
                                   End Sub)
        BtnSave = AddButton("Save", Sub() RaiseEvent ViewSaveClick())
        AddButton("Save as", Sub() RaiseEvent ViewSaveAsClick())
        BtnDelete = AddButton("Delete", Sub() RaiseEvent ViewDeleteClick())
        AddButton("Hide", Sub() RaiseEvent HideClick())
    End Sub

    Private Function AddButton(ByVal text As String, ByVal onClick As Action) As Button
        Dim btn As New Button With {.Content = text, .Margin = New Thickness(2), .Padding = New Thickness(6, 1, 6, 1)}
        AddHandler btn.Click, Sub(sender, e) onClick()
        Bar.Children.Add(btn)
        Return btn
    End Function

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
        Screen.RowDefinitions.Add(New RowDefinition With {.Height = GridLength.Auto})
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
