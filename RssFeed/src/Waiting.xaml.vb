' A busy indicator that shows itself and runs its storyboard from construction until StopAn
' collapses it and halts the animation, while Start shows it and begins the animation again.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class Waiting
    Inherits UserControl
    Public Sub New()
        InitializeComponent()
        Start()

    End Sub

    Private Sub Start_Animation(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    Public Sub Start()
        LayoutRoot.Visibility = Windows.Visibility.Visible
        ' The storyboard is begun as controllable with this control as owner, so the later
        ' Stop(Me) in StopAn can halt it.
        IndicatorStoryboard.Begin(Me, True)
    End Sub
    Public Sub [StopAn]()
        LayoutRoot.Visibility = Windows.Visibility.Collapsed
        IndicatorStoryboard.Stop(Me)
    End Sub
    ' The indicator's animation: the control's resource keyed IndicatorStoryboard.
    Private ReadOnly Property IndicatorStoryboard As Storyboard
        Get
            Return CType(Resources("IndicatorStoryboard"), Storyboard)
        End Get
    End Property

End Class
