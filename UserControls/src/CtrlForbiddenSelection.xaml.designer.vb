Partial Public Class CtrlForbiddenSelection
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector
    Implements System.Windows.Markup.IStyleConnector
    
    Friend WithEvents IMGCorner As System.Windows.Controls.Image
    
    Friend WithEvents imgClose As System.Windows.Controls.Image
    
    Friend WithEvents SearchAlfabet As APControls.SearchAlfabet
    
    Friend WithEvents LstForbidden As System.Windows.Controls.ListBox
    
    Friend WithEvents cm As System.Windows.Controls.ContextMenu
    
    Friend WithEvents RmAddNew As System.Windows.Controls.MenuItem
    
    Friend WithEvents RmUpdate As System.Windows.Controls.MenuItem
    
    Friend WithEvents RmDelete As System.Windows.Controls.MenuItem
    
    Friend WithEvents Rmatagrid As System.Windows.Controls.MenuItem
    
    Friend WithEvents imgAddNew As System.Windows.Controls.Image
    
    Friend WithEvents imgDelete As System.Windows.Controls.Image
    
    Friend WithEvents imgUpdate As System.Windows.Controls.Image
    
    Friend WithEvents BrdExtendedEditFooter As System.Windows.Controls.Border
    
    Friend WithEvents SptExtendedEditFooter As System.Windows.Controls.StackPanel
    
    Friend WithEvents imgUpdateExt As System.Windows.Controls.Image
    
    Friend WithEvents imgEdit As System.Windows.Controls.TextBlock
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/UserControls;component/ctrlforbiddenselection.xaml", System.UriKind.Relative)
        
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 2) Then
            Me.IMGCorner = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 3) Then
            Me.imgClose = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 4) Then
            Me.SearchAlfabet = CType(target,APControls.SearchAlfabet)
            Return
        End If
        If (connectionId = 5) Then
            Me.LstForbidden = CType(target,System.Windows.Controls.ListBox)
            Return
        End If
        If (connectionId = 6) Then
            Me.cm = CType(target,System.Windows.Controls.ContextMenu)
            Return
        End If
        If (connectionId = 7) Then
            Me.RmAddNew = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 8) Then
            Me.RmUpdate = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 9) Then
            Me.RmDelete = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 10) Then
            Me.Rmatagrid = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 11) Then
            Me.imgAddNew = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 12) Then
            Me.imgDelete = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 13) Then
            Me.imgUpdate = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 14) Then
            Me.BrdExtendedEditFooter = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 15) Then
            Me.SptExtendedEditFooter = CType(target,System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 16) Then
            Me.imgUpdateExt = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 17) Then
            Me.imgEdit = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        Me._contentLoaded = true
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Sub System_Windows_Markup_IStyleConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IStyleConnector.Connect
        If (connectionId = 1) Then
            
            AddHandler CType(target,System.Windows.Controls.Border).MouseEnter, New System.Windows.Input.MouseEventHandler(AddressOf Me.itemMouseOver)
        End If
    End Sub
End Class
