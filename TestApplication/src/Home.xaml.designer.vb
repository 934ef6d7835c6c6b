<Global.Microsoft.VisualBasic.CompilerServices.DesignerGeneratedAttribute()> _
Partial Public Class Home
    Inherits Global.System.Windows.Controls.Page
    
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid
    
    Friend WithEvents PageScrollViewer As Global.System.Windows.Controls.ScrollViewer
    
    Friend WithEvents ContentStackPanel As Global.System.Windows.Controls.StackPanel
    
    Friend WithEvents HeaderText As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents ContentText As Global.System.Windows.Controls.TextBlock
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Global.System.Windows.Application.LoadComponent(Me, New Global.System.Uri("/TestApplication;component/Views/Home.xaml", Global.System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"),Global.System.Windows.Controls.Grid)
        Me.PageScrollViewer = CType(Me.FindName("PageScrollViewer"),Global.System.Windows.Controls.ScrollViewer)
        Me.ContentStackPanel = CType(Me.FindName("ContentStackPanel"),Global.System.Windows.Controls.StackPanel)
        Me.HeaderText = CType(Me.FindName("HeaderText"),Global.System.Windows.Controls.TextBlock)
        Me.ContentText = CType(Me.FindName("ContentText"),Global.System.Windows.Controls.TextBlock)
    End Sub
End Class
