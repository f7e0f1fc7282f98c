Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Windows.Browser


<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class rssmenu
    Inherits System.Windows.Controls.UserControl
    
    Friend WithEvents LayoutRoot As System.Windows.Controls.Grid
    
    Friend WithEvents RwFeeds As System.Windows.Controls.RowDefinition
    
    Friend WithEvents c1 As System.Windows.Controls.ColumnDefinition
    
    Friend WithEvents c2 As System.Windows.Controls.ColumnDefinition
    
    Friend WithEvents c3 As System.Windows.Controls.ColumnDefinition
    
    Friend WithEvents imgopen As System.Windows.Controls.Image
    
    Friend WithEvents imgSmall As System.Windows.Controls.Image
    
    Friend WithEvents hpSmaller As System.Windows.Controls.HyperlinkButton
    
    Friend WithEvents imgBigger As System.Windows.Controls.Image
    
    Friend WithEvents hpBigger As System.Windows.Controls.HyperlinkButton
    
    Friend WithEvents imghome As System.Windows.Controls.Image
    
    Friend WithEvents hpStart As System.Windows.Controls.HyperlinkButton
    
    Friend WithEvents imgclose As System.Windows.Controls.Image
    
    Friend WithEvents scrBasic As System.Windows.Controls.ScrollViewer
    
    Friend WithEvents StackBasic As System.Windows.Controls.StackPanel
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        System.Windows.Application.LoadComponent(Me, New System.Uri("/RssFeedPages;component/rssmenu.xaml", System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"),System.Windows.Controls.Grid)
        Me.RwFeeds = CType(Me.FindName("RwFeeds"),System.Windows.Controls.RowDefinition)
        Me.c1 = CType(Me.FindName("c1"),System.Windows.Controls.ColumnDefinition)
        Me.c2 = CType(Me.FindName("c2"),System.Windows.Controls.ColumnDefinition)
        Me.c3 = CType(Me.FindName("c3"),System.Windows.Controls.ColumnDefinition)
        Me.imgopen = CType(Me.FindName("imgopen"),System.Windows.Controls.Image)
        Me.imgSmall = CType(Me.FindName("imgSmall"),System.Windows.Controls.Image)
        Me.hpSmaller = CType(Me.FindName("hpSmaller"),System.Windows.Controls.HyperlinkButton)
        Me.imgBigger = CType(Me.FindName("imgBigger"),System.Windows.Controls.Image)
        Me.hpBigger = CType(Me.FindName("hpBigger"),System.Windows.Controls.HyperlinkButton)
        Me.imghome = CType(Me.FindName("imghome"),System.Windows.Controls.Image)
        Me.hpStart = CType(Me.FindName("hpStart"),System.Windows.Controls.HyperlinkButton)
        Me.imgclose = CType(Me.FindName("imgclose"),System.Windows.Controls.Image)
        Me.scrBasic = CType(Me.FindName("scrBasic"),System.Windows.Controls.ScrollViewer)
        Me.StackBasic = CType(Me.FindName("StackBasic"),System.Windows.Controls.StackPanel)
    End Sub
End Class
