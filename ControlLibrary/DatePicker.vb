Namespace DateControls
    ''' <summary>
    ''' A date picker whose Value is the chosen date (Date.MinValue while none is chosen).
    ''' </summary>
    Public Class DatePicker
        Inherits System.Windows.Controls.DatePicker

        Public Property Value As Date
            Get
                Return SelectedDate.GetValueOrDefault()
            End Get
            Set(ByVal value As Date)
                SelectedDate = value
            End Set
        End Property
    End Class
End Namespace
