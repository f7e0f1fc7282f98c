''' <summary>
''' Holds a single SQL string exposed through a read-write Sql property.
''' </summary>
Public Class ClsSql
    Private _Sql As String
    Public Property Sql() As String
        Get
            Return _Sql
        End Get
        Set(ByVal Value As String)
            _Sql = Value
        End Set
    End Property

End Class
