' A logon window that closes itself when its embedded control reports OK or cancel, leaving "OK"
' or "CANCEL" in Tag for the caller.
Imports System.Windows

Public Class ScreenLogon

    Public Property UserID As Guid

    Private Sub CtrlSet_HideScreenCancel() Handles CtrlSetS.HideScreenCancel
        Tag = "CANCEL"
        Me.Close()
    End Sub
    Public Sub SetLogon(ByVal Logon As String)
        CtrlSetS.setLogon(Logon)
    End Sub

    Private Sub CtrlSet_HideScreenOk(id As Guid) Handles CtrlSetS.HideScreenOk
        Tag = "OK"
        ' UserID is set only on the OK path.
        UserID = id
        Me.Close()
    End Sub
End Class
