''' <summary>
''' Reports whether a named file exists in the user's application isolated store, opening and
''' disposing the store on each call.
''' </summary>
Public Class IsoStorage
    Shared Function fileExist(ByVal File As String)
        Using storage As System.IO.IsolatedStorage.IsolatedStorageFile = System.IO.IsolatedStorage.IsolatedStorageFile.GetUserStoreForApplication()
            Return storage.FileExists(File)
        End Using
    End Function
End Class
