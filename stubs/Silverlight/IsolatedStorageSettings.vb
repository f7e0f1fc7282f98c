' Stand-in for Silverlight's IsolatedStorageSettings.SiteSettings (not in the .NET Framework): named
' settings of the site, kept as name/value lines in a file of the user's isolated store and written on
' each change. Only the members RssFeed's IsoSettings calls.
Imports System.Collections.Generic
Imports System.IO

Namespace Global.System.IO.IsolatedStorage
    Public Class IsolatedStorageSettings
        Private Const FileName As String = "SiteSettings.txt"
        Private ReadOnly values As New Dictionary(Of String, Object)

        Public Shared ReadOnly Property SiteSettings As New IsolatedStorageSettings

        Private Sub New()
            Using store = IsolatedStorageFile.GetUserStoreForAssembly()
                If Not store.FileExists(FileName) Then Return
                Using reader As New StreamReader(store.OpenFile(FileName, FileMode.Open, FileAccess.Read))
                    Do While reader.Peek() >= 0
                        Dim parts = reader.ReadLine().Split(ControlChars.Tab)
                        ' The stub stores each value as text through CStr, so after a reload every
                        ' value reads back as a String. Silverlight's settings serialize the value
                        ' and keep its type.
                        values(parts(0)) = parts(1)
                    Loop
                End Using
            End Using
        End Sub

        Public Function Contains(ByVal key As String) As Boolean
            Return values.ContainsKey(key)
        End Function

        Default Public Property Item(ByVal key As String) As Object
            Get
                Return values(key)
            End Get
            Set(ByVal value As Object)
                values(key) = value
                Save()
            End Set
        End Property

        Public Sub Add(ByVal key As String, ByVal value As Object)
            values.Add(key, value)
            Save()
        End Sub

        Private Sub Save()
            Using store = IsolatedStorageFile.GetUserStoreForAssembly()
                Using writer As New StreamWriter(store.OpenFile(FileName, FileMode.Create, FileAccess.Write))
                    For Each pair In values
                        writer.WriteLine(pair.Key & ControlChars.Tab & CStr(pair.Value))
                    Next
                End Using
            End Using
        End Sub
    End Class
End Namespace
