Imports System.IO
Imports Mono.Data.Sqlite
Imports Crm

' The tests share ClsGlobal's database and the Shared user, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Makes a fresh database file from Crm's Schema.sql (its text run once against a new file, as the
' README says) and points ClsGlobal at it, the way the program names its Jet file (*.Alb).
Public Module TestDatabase
    Public Function Create(Optional ByVal extension As String = ".Alb") As String
        ClsGlobal.CloseConnection()
        Dim file As String = Path.Combine(Path.GetTempPath(), "crm-" & Guid.NewGuid().ToString("N") & extension)
        Using connection As New SqliteConnection("Data Source=" & file)
            connection.Open()
            Using command As SqliteCommand = connection.CreateCommand()
                command.CommandText = System.IO.File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schema.sql"))
                command.ExecuteNonQuery()
            End Using
        End Using
        ClsGlobal.MSAccesFile = file
        Return file
    End Function
End Module
