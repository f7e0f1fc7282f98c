' Hosts the embedded PsWdsDetail editor in a window sized to it and passes on its outcome. The
' caller sets PsWds, and DefaulValues for a new record, then calls StatusUpdate or StatusAddNew,
' which hand these to the editor before showing it. When the editor signals OK, the ID it reports
' goes into PsWdID and Tag becomes "OK". When the editor cancels or Escape is pressed, Tag becomes
' "CANCEL". In both cases the window is only hidden, so the caller reads Tag and PsWdID
' afterwards.
Partial Public Class ScrPsWdsDetail
    Delegate Sub HideScreenCancelEventHandler()
    Event HideScreenCancel As HideScreenCancelEventHandler
    Delegate Sub HideScreenOkEventHandler()
    Event HideScreenOk As HideScreenOkEventHandler

    Public DefaulValues As New Collections.Hashtable

    Public Property ConnectionString As String
    Public Sub New()
        InitializeComponent()
        setscreen()
    End Sub

    Sub setscreen()
        ' Adds 15 to the width and 30 to the height of the editor's declared size. This runs only
        ' from the constructor.
        Me.Width = PsWdsDetail.Width + 15
        Me.Height = PsWdsDetail.Height + 30
    End Sub
    Property PsWds As Crm.ClsPsWds

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Dim status As Mode

    Sub StatusUpdate(PsWdID As Guid)
        ' PsWds must be set before this call, since it is passed to the editor as it is.
        PsWdsDetail.PsWds = PsWds
        PsWdsDetail.ShowForUpdate(PsWdID)

    End Sub

    Sub StatusAddNew()
        status = Mode.Addnew
        PsWdsDetail.PsWds = PsWds
        PsWdsDetail.DefaulValues = DefaulValues

        PsWdsDetail.ShowForAddNew()

    End Sub

    Property PsWdID As Guid = Nothing


    Private Sub PsWdsDetail_HideScreenOk(PsWdID As Guid) Handles PsWdsDetail.HideScreenOk
        _PsWdID = PsWdID
        Me.Tag = "OK"
        Me.Hide()
    End Sub
    Private Sub PsWdsDetail_HideScreenCancel() Handles PsWdsDetail.HideScreenCancel
        CancelClick()
    End Sub
    Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub

    Property HideSaveAndNew As Boolean
        Set(value As Boolean)
            If value Then
                PsWdsDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                PsWdsDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If

            _HideSaveAndNew = value
        End Set
        Get
            Return _HideSaveAndNew
        End Get
    End Property
    Private _HideSaveAndNew As Boolean

    Private Sub msgboxxaml_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = System.Windows.Input.Key.Escape Then
            CancelClick()
        End If
        If e.Key = System.Windows.Input.Key.Escape Then

        End If

    End Sub

End Class
