' Module-level helpers for the user controls: a modal picker that turns a chosen saved connection
' into a connection string, a routine that clears the RSS refresh flag, and two routines that
' relabel a WPF Hyperlink. The picker dialog and the record loader are both built from the Access
' connection string made from options.ConnectionDatabase, so both read the same database.
Imports System.Windows

Module Connection
    ''' <summary>
    ''' Returns "" when the dialog is cancelled. It returns Nothing when the record can't be fetched
    ''' or has neither an Access file nor a plain connection string, so callers can tell a cancel
    ''' from a failure.
    ''' </summary>
    Function SelectConnection() As String
        Dim mylist As New ScrConnectionsSelection(Crm.ClsGlobal.buidconnectionStringAccess(options.ConnectionDatabase))
        mylist.setEditInvisible()
        mylist.LoadAlfabet()
        ' ShowDialog blocks until the dialog closes, so ReturnOk and ConnectionID are read only
        ' after the user has finished.
        mylist.ShowDialog()
        If mylist.ReturnOk Then
            Dim mydb As New Crm.ClsConnections
            mydb.ConnectionStringDatabase = Crm.ClsGlobal.buidconnectionStringAccess(options.ConnectionDatabase)

            If mydb.Fetch(mylist.ConnectionID) Then
                ' An Access file name takes priority, and the stored ConnectionString is used only
                ' when that name is empty.
                If mydb.AccesDatabase = "" Then
                    If mydb.ConnectionString <> "" Then
                        Return mydb.ConnectionString
                    Else
                        MessageBox.Show("Can't perform this on a connection with an enscription", "Impossible")
                    End If
                Else
                    Return Crm.ClsGlobal.buidconnectionStringAccess(mydb.AccesDatabase)
                End If
            End If
        Else
            Return ""
        End If
        Return Nothing
    End Function

    Public Sub RssRefreshNoNeeded()
        Refresh.Refresh_RssFeedAction = False
    End Sub

    Public Function handlesHp(ByVal hp As System.Windows.Documents.Hyperlink) As Object
        ' The label offers the opposite of the current layout, so one-line mode shows the
        ' multiple-line option and vice versa; clearing first leaves exactly one run in the link.
        If options.OneLineLayout = True Then
            Dim txtRun As New Documents.Run("Set Multiple Line Layout")
            hp.Inlines.Clear()
            hp.Inlines.Add(txtRun)

        Else
            Dim txtRun As New Documents.Run("Set One Line Layout")
            hp.Inlines.Clear()
            hp.Inlines.Add(txtRun)
        End If
        Return Nothing
    End Function

    Public Function handlesHpGroup(ByVal hp As System.Windows.Documents.Hyperlink, ByVal value As Integer) As Object
        ' Only 1 gives the list label; 0, 2 or any other value gives the group label.
        If value = 1 Then
            Dim txtRun As New Documents.Run("Set List Style")
            hp.Inlines.Clear()
            hp.Inlines.Add(txtRun)

        Else
            Dim txtRun As New Documents.Run("Set Group Style")
            hp.Inlines.Clear()
            hp.Inlines.Add(txtRun)
        End If
        Return Nothing
    End Function
End Module
