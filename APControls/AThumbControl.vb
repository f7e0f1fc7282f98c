Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media

''' <summary>
''' A tile of a list item showing the item's Name, kept within ItemWidth by ItemHeight (bound to
''' the size of the list item it stands in).
''' </summary>
Public Class AThumbControl
    Inherits UserControl

    ''' <summary>
    ''' Both sizes default to positive infinity, which as MaxWidth or MaxHeight sets no limit. The
    ''' two properties share one change callback, which tells them apart by e.Property.
    ''' </summary>
    Public Shared ReadOnly ItemWidthProperty As DependencyProperty =
        DependencyProperty.Register("ItemWidth", GetType(Double), GetType(AThumbControl), New PropertyMetadata(Double.PositiveInfinity, AddressOf ItemSizeChanged))
    Public Shared ReadOnly ItemHeightProperty As DependencyProperty =
        DependencyProperty.Register("ItemHeight", GetType(Double), GetType(AThumbControl), New PropertyMetadata(Double.PositiveInfinity, AddressOf ItemSizeChanged))

    ''' <summary>
    ''' The wrappers only call GetValue and SetValue, so a value set by a binding also goes through
    ''' ItemSizeChanged and caps the tile.
    ''' </summary>
    Public Property ItemWidth As Double
        Get
            Return CDbl(GetValue(ItemWidthProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(ItemWidthProperty, value)
        End Set
    End Property

    Public Property ItemHeight As Double
        Get
            Return CDbl(GetValue(ItemHeightProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(ItemHeightProperty, value)
        End Set
    End Property

    Public Sub New()
        Dim caption As New TextBlock
        caption.TextWrapping = TextWrapping.Wrap
        caption.TextAlignment = TextAlignment.Center
        caption.Margin = New Thickness(4)
        ' The caption binds to Name on the control's DataContext, so it shows whatever item the
        ' tile is given as data.
        caption.SetBinding(TextBlock.TextProperty, New Binding("Name"))
        Dim frame As New Border
        frame.Child = caption
        frame.BorderBrush = Brushes.DarkGray
        frame.BorderThickness = New Thickness(1)
        frame.CornerRadius = New CornerRadius(3)
        Content = frame
    End Sub

    ''' <summary>
    ''' The callback runs only when a value changes, so an unset size leaves MaxWidth or MaxHeight
    ''' at its own default. For example, ItemWidth = 120 sets MaxWidth to 120 and leaves MaxHeight
    ''' as it was.
    ''' </summary>
    Private Shared Sub ItemSizeChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim thumb As AThumbControl = CType(d, AThumbControl)
        Dim size As Double = CDbl(e.NewValue)
        If e.Property Is ItemWidthProperty Then thumb.MaxWidth = size Else thumb.MaxHeight = size
    End Sub
End Class
