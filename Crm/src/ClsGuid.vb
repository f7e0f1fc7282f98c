' Converts Guid values to strings through one shared GuidConverter instance.
Imports System.ComponentModel

Public Class ClsGuid
    Public Shared Gd As New GuidConverter

    Public Shared Function ToGuid(ByVal Uniqueidentifier As System.Guid) As String
        Return Gd.ConvertToString(Uniqueidentifier)
    End Function

End Class
