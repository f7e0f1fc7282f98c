Public Class ScreenSettings

    ''' <summary>
    ''' The window takes its size from the hosted control, so that control needs an explicit Width
    ''' and Height.
    ''' </summary>
    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.Width = CtrlSet.Width + 13
        Me.Height = CtrlSet.Height + 30
    End Sub

    Private Sub CtrlSet_CancelClick() Handles CtrlSet.CancelClick
        Me.Close()
    End Sub

    Private Sub CtrlSet_okClick() Handles CtrlSet.okClick
        Me.Close()
    End Sub
End Class
