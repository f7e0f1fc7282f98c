' Writes and reads single registry values under a chosen root hive. Both functions map the
' RegistryHive enum to the matching Registry root key, open the subkey and then act on one named
' value. WriteToRegistry creates a missing subkey and reports success as a Boolean. RegValue only
' reads, and it reports problems through an optional ByRef message.
Imports System.Security.AccessControl

Imports Microsoft.Win32

Public Class ClsRegistry


    Public Shared Function WriteToRegistry(ByVal ParentKeyHive As RegistryHive, ByVal SubKeyName As String, ByVal ValueName As String, ByVal Value As Object) As Boolean
        Try
            Dim ParentKey As RegistryKey

            ' A hive not listed here leaves ParentKey as Nothing, so the call on it throws and the
            ' outer Catch returns False.
            Select Case ParentKeyHive
                Case RegistryHive.ClassesRoot
                    ParentKey = Registry.ClassesRoot
                Case RegistryHive.CurrentConfig
                    ParentKey = Registry.CurrentConfig
                Case RegistryHive.CurrentUser
                    ParentKey = Registry.CurrentUser
                Case RegistryHive.DynData
                    ParentKey = Registry.DynData
                Case RegistryHive.LocalMachine
                    ParentKey = Registry.LocalMachine
                Case RegistryHive.PerformanceData
                    ParentKey = Registry.PerformanceData
                Case RegistryHive.Users
                    ParentKey = Registry.Users
            End Select
            Dim Key As RegistryKey
            ' The subkey is opened writable first, and CreateSubKey runs only when it does not
            ' exist, so any values already in it are kept.
            Key = ParentKey.OpenSubKey(SubKeyName, True)
            If Key Is Nothing Then
                Key = ParentKey.CreateSubKey(SubKeyName)
            End If
            Try
                ' SetValue picks the registry kind from the runtime type of Value, so an Integer
                ' is stored as a DWord and a String as text.
                Key.SetValue(ValueName, Value)
            Finally
                Key.Close()
            End Try
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ' Returns registry values or empty string if error or no value
    Public Shared Function RegValue(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String, Optional ByRef ErrInfo As String = "") As String
        Dim ParentKey As RegistryKey
        Select Case Hive
            Case RegistryHive.ClassesRoot
                ParentKey = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                ParentKey = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                ParentKey = Registry.CurrentUser
            Case RegistryHive.DynData
                ParentKey = Registry.DynData
            Case RegistryHive.LocalMachine
                ParentKey = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                ParentKey = Registry.PerformanceData
            Case RegistryHive.Users
                ParentKey = Registry.Users
        End Select

        Dim RegKey As RegistryKey
        Dim Value As String
        Try
            ' Opened read-only. A missing subkey returns Nothing rather than throwing, so Value
            ' stays unset and the Finally block fills in the no-value message.
            RegKey = ParentKey.OpenSubKey(Key)
            If Not RegKey Is Nothing Then
                ' GetValue returns an Object that is converted to String here, so a DWord of 1
                ' comes back as "1".
                Value = RegKey.GetValue(ValueName)
            End If
        Catch ex As Exception
            ErrInfo = ex.Message
        Finally
            If Not RegKey Is Nothing Then RegKey.Close()
            ' This runs on every path. A Value left as Nothing compares equal to "" here, so a
            ' missing key or value also gets this message, while an exception message set in the
            ' Catch is kept.
            If ErrInfo = "" And Value = "" Then _
                ErrInfo = "No value found for requested registry key"
        End Try
        Return Value
    End Function

End Class
