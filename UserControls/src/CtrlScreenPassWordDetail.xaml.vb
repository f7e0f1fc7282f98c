Imports System.Windows
Imports APControls
Imports Crm
Public Class CtrlScreenPassWordDetail
    Public Event HideScreenOk(ByVal ID As Guid)
    Public Event HideScreenCancel()
    ''' <summary>
    ''' An empty logon puts the focus on the logon box; any other value fills that box and moves the
    ''' focus to the password box.
    ''' </summary>
    Sub setLogon(ByVal Lg As String)
        If Lg = "" Then
            TxtLogon.Focus()
        Else
            Me.TxtLogon.Text = Lg
            TxtPassWord.Focus()
        End If
    End Sub
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOK.Click
        Dim cUser As New ClsUsers()
        ' Single quotes are doubled so the typed logon stays inside the quoted filter value, and
        ' surrounding spaces are trimmed.
        Dim tbUser As DataView = cUser.GetListUsers("Logon ='" & TxtLogon.Text.Trim.Replace("'", "''") & "'")
        If tbUser.Count > 0 Then
            ' Only the first matching row is used when several users share a logon.
            cUser.Fetch(tbUser.Item(0)("UserID"))
            ' Ordinal comparison makes the password check exact and case-sensitive.
            If String.Equals(cUser.PassWord, TxtPassWord.Password, System.StringComparison.Ordinal) Then
                ' The constructor reads this value to prefill the logon box on the next opening.
                options.LastUser = cUser.UserID.ToString
                RaiseEvent HideScreenOk(cUser.UserID)
            Else
                clsMessageBox.MessageBoxOK("Password not correct", "Albatross Rss", Window.GetWindow(Me))
            End If
        Else
            clsMessageBox.MessageBoxOK("LogonID no found", "Albatross Rss", Window.GetWindow(Me))
        End If
    End Sub
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        RaiseEvent HideScreenCancel()
    End Sub
    Public Sub New()
        ' Cet appel est exigé par le concepteur.
        InitializeComponent()
        ' Any failure, such as an empty or malformed stored GUID, is ignored and leaves the logon
        ' box blank.
        Try
            Dim cUsers As New ClsUsers()

            If cUsers.Fetch(New Guid(options.LastUser)) Then
                TxtLogon.Text = cUsers.Logon
            End If
        Catch
        End Try
        BtnOK.Settext("Ok")
        BtnNew.Visibility = Windows.Visibility.Hidden

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().

    End Sub
End Class
