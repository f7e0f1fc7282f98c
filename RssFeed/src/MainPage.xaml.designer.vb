'''<summary>
'''MainPage
'''</summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainPage
    Inherits System.Windows.Controls.UserControl

    '''<summary>
    '''LayoutRoot Control
    '''</summary>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid

    '''<summary>
    '''GrdBrush Control
    '''</summary>
    Friend WithEvents GrdBrush As Global.System.Windows.Media.LinearGradientBrush

    '''<summary>
    '''RowExtraFunctons Control
    '''</summary>
    Friend WithEvents RowExtraFunctons As Global.System.Windows.Controls.RowDefinition

    '''<summary>
    '''BrdTop Control
    '''</summary>
    Friend WithEvents BrdTop As Global.System.Windows.Controls.Border

    '''<summary>
    '''ColImage Control
    '''</summary>
    Friend WithEvents ColImage As Global.System.Windows.Controls.ColumnDefinition

    '''<summary>
    '''ImageFeed Control
    '''</summary>
    Friend WithEvents ImageFeed As Global.System.Windows.Controls.Image

    '''<summary>
    '''TblName Control
    '''</summary>
    Friend WithEvents TblName As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''waitcontrol Control
    '''</summary>
    Friend WithEvents waitcontrol As Global.RssFeed.Waiting

    '''<summary>
    '''hpminmax Control
    '''</summary>
    Friend WithEvents hpminmax As Global.System.Windows.Controls.HyperlinkButton

    '''<summary>
    '''stpextra Control
    '''</summary>
    Friend WithEvents stpextra As Global.System.Windows.Controls.StackPanel

    '''<summary>
    '''hpplus Control
    '''</summary>
    Friend WithEvents hpplus As Global.System.Windows.Controls.HyperlinkButton

    '''<summary>
    '''hpAllRead Control
    '''</summary>
    Friend WithEvents hpAllRead As Global.System.Windows.Controls.HyperlinkButton

    '''<summary>
    '''hpAllFull Control
    '''</summary>
    Friend WithEvents hpAllFull As Global.System.Windows.Controls.HyperlinkButton

    '''<summary>
    '''hpRefresh Control
    '''</summary>
    Friend WithEvents hpRefresh As Global.System.Windows.Controls.HyperlinkButton

    '''<summary>
    '''hpNext Control
    '''</summary>
    Friend WithEvents hpNext As Global.System.Windows.Controls.HyperlinkButton

    '''<summary>
    '''hpFullScreen Control
    '''</summary>
    Friend WithEvents hpFullScreen As Global.System.Windows.Controls.HyperlinkButton

    '''<summary>
    '''hpAddToFavorites Control
    '''</summary>
    Friend WithEvents hpAddToFavorites As Global.System.Windows.Controls.HyperlinkButton

    '''<summary>
    '''txtUnread Control
    '''</summary>
    Friend WithEvents txtUnread As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''Scroll Control
    '''</summary>
    Friend WithEvents Scroll As Global.System.Windows.Controls.ScrollViewer

    '''<summary>
    '''backgroundImageBrush Control
    '''</summary>
    Friend WithEvents backgroundImageBrush As Global.System.Windows.Media.ImageBrush

    '''<summary>
    '''LstWebCloud Control
    '''</summary>
    Friend WithEvents LstWebCloud As Global.System.Windows.Controls.ListBox

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Global.System.Windows.Application.LoadComponent(Me, New System.Uri("/RssFeedPages;component/MainPage.xaml", System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), Global.System.Windows.Controls.Grid)
        Me.GrdBrush = CType(Me.FindName("GrdBrush"), Global.System.Windows.Media.LinearGradientBrush)
        Me.RowExtraFunctons = CType(Me.FindName("RowExtraFunctons"), Global.System.Windows.Controls.RowDefinition)
        Me.BrdTop = CType(Me.FindName("BrdTop"), Global.System.Windows.Controls.Border)
        Me.ColImage = CType(Me.FindName("ColImage"), Global.System.Windows.Controls.ColumnDefinition)
        Me.ImageFeed = CType(Me.FindName("ImageFeed"), Global.System.Windows.Controls.Image)
        Me.TblName = CType(Me.FindName("TblName"), Global.System.Windows.Controls.TextBlock)
        Me.waitcontrol = CType(Me.FindName("waitcontrol"), Global.RssFeed.Waiting)
        Me.hpminmax = CType(Me.FindName("hpminmax"), Global.System.Windows.Controls.HyperlinkButton)
        Me.stpextra = CType(Me.FindName("stpextra"), Global.System.Windows.Controls.StackPanel)
        Me.hpplus = CType(Me.FindName("hpplus"), Global.System.Windows.Controls.HyperlinkButton)
        Me.hpAllRead = CType(Me.FindName("hpAllRead"), Global.System.Windows.Controls.HyperlinkButton)
        Me.hpAllFull = CType(Me.FindName("hpAllFull"), Global.System.Windows.Controls.HyperlinkButton)
        Me.hpRefresh = CType(Me.FindName("hpRefresh"), Global.System.Windows.Controls.HyperlinkButton)
        Me.hpNext = CType(Me.FindName("hpNext"), Global.System.Windows.Controls.HyperlinkButton)
        Me.hpFullScreen = CType(Me.FindName("hpFullScreen"), Global.System.Windows.Controls.HyperlinkButton)
        Me.hpAddToFavorites = CType(Me.FindName("hpAddToFavorites"), Global.System.Windows.Controls.HyperlinkButton)
        Me.txtUnread = CType(Me.FindName("txtUnread"), Global.System.Windows.Controls.TextBlock)
        Me.Scroll = CType(Me.FindName("Scroll"), Global.System.Windows.Controls.ScrollViewer)
        Me.backgroundImageBrush = CType(Me.FindName("backgroundImageBrush"), Global.System.Windows.Media.ImageBrush)
        Me.LstWebCloud = CType(Me.FindName("LstWebCloud"), Global.System.Windows.Controls.ListBox)
    End Sub
End Class
