''' <summary>
''' A screen part that works on a database of its own: the connection it reads and the identifier
''' the host gives it.
''' </summary>
Public Interface IDataConnection
    Property ConnectionString As Object
    Property UniqueIdentifier As Guid
End Interface
