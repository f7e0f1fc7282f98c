' Turns the per-user WarnonZoneCrossing value off and later writes it back. SetOff writes 0 only
' when the stored value is "1", and it returns what it read. SetToOriginal writes OriginalState
' back when the current value differs from it.
Imports System.Security.Permissions


Public Class Secure
    ' Key: "\SOFTWARE\Microsoft\Windows\CurrentVersion\Internet Settings"
    '     - Value not set = Always warn vs. Never warn
    ' SubKey name: "WarnonZoneCrossing"
    'Value: 1, DWord = Enable 'Warn
    '       0, DWord = Disable 'Warn
    Shared Key As String = "Software\Microsoft\Windows\CurrentVersion\Internet Settings"
    Shared SubKey As String = "WarnonZoneCrossing"
    Private Shared _OriginalState As String
    Public Shared Property OriginalState() As String
        Get
            Return _OriginalState
        End Get
        Set(ByVal value As String)
            _OriginalState = value
        End Set
    End Property
    Shared Function getState() As String
        Try
            Return ClsRegistry.RegValue(Microsoft.Win32.RegistryHive.CurrentUser, Key, SubKey)
        Catch ex As Exception
        End Try
    End Function
    Public Function SetOff() As String

        Try

            Dim Stt As String = ClsRegistry.RegValue(Microsoft.Win32.RegistryHive.CurrentUser, Key, SubKey)
            If Stt = "1" Then
                ' Passing the Integer 0 makes WriteToRegistry store a DWord.
                ClsRegistry.WriteToRegistry(Microsoft.Win32.RegistryHive.CurrentUser, Key, SubKey, 0)
            End If
            Return Stt
        Catch ex As Exception
        End Try
    End Function
    Public Sub SetToOriginal()
        Try
            ' This parses as (current = OriginalState) = False, so a write happens only when the
            ' two differ. An empty OriginalState makes CInt throw, and the Catch then leaves the
            ' registry unchanged.
            If ClsRegistry.RegValue(Microsoft.Win32.RegistryHive.CurrentUser, Key, SubKey) = OriginalState = False Then
                ClsRegistry.WriteToRegistry(Microsoft.Win32.RegistryHive.CurrentUser, Key, SubKey, CInt(OriginalState))
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
