Public Class IsoStorage
    ''' <summary>
    ''' Has no As clause, so the return type is Object.
    ''' </summary>
    Shared Function fileExist(ByVal File As String)

    End Function
End Class
