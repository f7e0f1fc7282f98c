Imports System.Windows
Imports APControls
Imports Crm

Partial Public Class GridGroups
    Inherits System.Windows.Controls.UserControl

    Private Sub BtnDeleteSpecial_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDeleteSpecial.Click
        If IsRowSelected Then
            Dim id As System.Guid = SelectValue
            Groups.Fetch(id)
            If clsMessageBox.MessageBoxYesNo("Attention. This action will delete all the items from the group " + Groups.GroupName + " in the favorites, rssfeeds, Search....", "Attention For this Delete") Then
                Dim ebuisiness As New ExportBuisiness
                ebuisiness.DeleteFullGroup(id)
                Me.DeleteRecord()
            End If


        Else
            clsMessageBox.MessageBoxOK("Select First a Row", "Albatorss Clouds", Window.GetWindow(Me))

        End If

    End Sub

End Class
