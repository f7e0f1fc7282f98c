' Wraps per-site isolated storage with a file-existence check against the site user store and
' string settings kept in the site settings dictionary. GetSetting and Savesetting both consult
' SettingExists first, so reading an absent name yields an empty string and writing either
' overwrites or adds.
Imports System.Windows
Imports System.IO
Imports System.IO.IsolatedStorage
Public Class IsoSettings
    Public Shared Function fileExist(ByVal File As String)
        Using storage As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForSite
            If storage.FileExists(File) = True Then Return True Else Return False
        End Using
    End Function

    Public Shared Function SettingExists(name As String) As Boolean
        If Not System.IO.IsolatedStorage.IsolatedStorageSettings.SiteSettings.Contains(name) Then
            Return False
        End If
        Return True
    End Function
    Public Shared Function GetSetting(name As String) As String
        If SettingExists(name) Then
            Return System.IO.IsolatedStorage.IsolatedStorageSettings.SiteSettings.Item(name)
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Always returns True. The existence check picks between overwriting and adding, since Add on
    ''' a key already present would throw.
    ''' </summary>
    Public Shared Function Savesetting(name As String, value As String) As Boolean
        If IsoSettings.SettingExists(name) Then
            System.IO.IsolatedStorage.IsolatedStorageSettings.SiteSettings.Item(name) = value.ToString
        Else
            System.IO.IsolatedStorage.IsolatedStorageSettings.SiteSettings.Add(name, value)
        End If
        Return True
    End Function
End Class
