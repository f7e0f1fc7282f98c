''' <summary>
''' The fields a grid offers to its query builder.
''' </summary>
Public Class ClsFieldsSearchCollection
    Inherits CollectionBase

    Default Public ReadOnly Property Item(ByVal index As Integer) As ClsFieldsSearch
        Get
            Return CType(List(index), ClsFieldsSearch)
        End Get
    End Property

    Public Function Add(ByVal field As ClsFieldsSearch) As Integer
        Return List.Add(field)
    End Function

    Public Sub ClearAll()
        List.Clear()
    End Sub
End Class
