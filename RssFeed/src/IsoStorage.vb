Imports System.IO
Imports System.IO.IsolatedStorage
Public Class IsoStorage
    ''' <summary>
    ''' Checks the user store of this assembly, the one ClsFeedHistory writes to, not the site store.
    ''' </summary>
    Public Shared Function fileExist(ByVal File As String)
        Using storage As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForAssembly
            If storage.FileExists(File) = True Then Return True Else Return False
        End Using
    End Function

End Class
